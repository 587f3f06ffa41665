' Bundles what one sign panel shows: its property values, its alarm list and its latest message,
' as assembled by VmsDAO.GetVmsPanelInfomation. The property object and the alarm list start as
' empty instances, so they read as non-Nothing until replaced. The message starts as Nothing until
' it is set.
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Public Class VmsPanelInformation

#Region "Fields & Properties"
    Private _vmsProperty As VmsProperty = New VmsProperty
    Private _alarms As List(Of Alarm) = New List(Of Alarm)
    Private _message As VmsMessage

    Public Property Alarms() As List(Of Alarm)
        Get
            Return _alarms
        End Get
        Set(ByVal value As List(Of Alarm))
            _alarms = value
        End Set
    End Property

    Public Property VmsProperty() As VmsProperty
        Get
            Return _vmsProperty
        End Get
        Set(ByVal value As VmsProperty)
            _vmsProperty = value
        End Set
    End Property

    Public Property Message() As VmsMessage
        Get
            Return _message
        End Get
        Set(ByVal value As VmsMessage)
            _message = value
        End Set
    End Property

#End Region

#Region "Constructor"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The given references are stored as passed, so Nothing arguments replace the empty defaults.
    ''' </summary>
    Public Sub New(ByVal pProperty As VmsProperty, ByVal pAlarm As List(Of Alarm), ByVal pMessage As VmsMessage)
        _vmsProperty = pProperty
        _alarms = pAlarm
        _message = pMessage
    End Sub

#End Region

End Class
