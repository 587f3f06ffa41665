' Carries one sign message from the latest log row, plus display state such as paging, blinking
' and wigwag swap. Message holds page ids joined by modMain.TRAFFIC_DATA_DELIMITER. AllPagesId
' splits that text on every read, and PageCount counts the pieces. VmsDAO fills the stored fields
' and sets HasAlarm when the sign has alarms.
Imports Microsoft.VisualBasic
Public Class VmsMessage

#Region "Fields & Properties"
    Private _equipmentCode As String
    Private _message As String
    Private _imageFolder As String
    Private _rccTimeStamp As DateTime
    Private _wigwagOption As Integer
    Private _pageDuration As Integer
    Private _pageBlink As Boolean
    ''' <summary>
    ''' Both counters start at 1, not 0, on every new instance, including the blank one VmsDAO
    ''' returns when no log row exists.
    ''' </summary>
    Private _currentPage As Integer = 1
    Private _wigwagSwap As Integer = 1
    Private _hasAlarm As Boolean

    Public Property EquipmentCode() As String
        Get
            Return _equipmentCode
        End Get
        Set(ByVal value As String)
            _equipmentCode = value
        End Set
    End Property

    ''' <summary>
    ''' Split builds a new array on every read, so "A|B|C" gives three ids. An empty message gives
    ''' one empty id. A Nothing message skips the Return, and the getter yields Nothing.
    ''' </summary>
    Public ReadOnly Property AllPagesId() As String()
        Get
            If _message IsNot Nothing Then
                Return _message.Split(modMain.TRAFFIC_DATA_DELIMITER)
            End If
        End Get
    End Property

    Public Property Message() As String
        Get
            Return _message
        End Get
        Set(ByVal value As String)
            _message = value
        End Set
    End Property

    Public Property ImageFolder() As String
        Get
            Return _imageFolder
        End Get
        Set(ByVal value As String)
            _imageFolder = value
        End Set
    End Property

    Public Property RCCTimeStamp() As DateTime
        Get
            Return _rccTimeStamp
        End Get
        Set(ByVal value As DateTime)
            _rccTimeStamp = value
        End Set
    End Property

    Public Property WigwagOption() As Integer
        Get
            Return _wigwagOption
        End Get
        Set(ByVal value As Integer)
            _wigwagOption = value
        End Set
    End Property

    Public Property PageDuration() As Integer
        Get
            Return _pageDuration
        End Get
        Set(ByVal value As Integer)
            _pageDuration = value
        End Set
    End Property

    Public Property PageBlink() As Boolean
        Get
            Return _pageBlink
        End Get
        Set(ByVal value As Boolean)
            _pageBlink = value
        End Set
    End Property

    ''' <summary>
    ''' Worked cases: "A|B|C" gives 3, an empty string gives 1 because Split returns one element,
    ''' and Nothing gives 0. The split runs twice per call when the message is set.
    ''' </summary>
    Public ReadOnly Property PageCount() As Integer
        Get
            If Me.AllPagesId IsNot Nothing Then
                Return Me.AllPagesId.Length
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property CurrentPage() As Integer
        Get
            Return _currentPage
        End Get
        Set(ByVal value As Integer)
            _currentPage = value
        End Set
    End Property

    Public Property WigwagSwap() As Integer
        Get
            Return _wigwagSwap
        End Get
        Set(ByVal value As Integer)
            _wigwagSwap = value
        End Set
    End Property

    Public Property HasAlarm() As Boolean
        Get
            Return _hasAlarm
        End Get
        Set(ByVal value As Boolean)
            _hasAlarm = value
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Strings start as Nothing, so PageCount is 0 until Message is assigned.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The Boolean argument goes into an Integer field, so VB stores True as -1 and False as 0.
    ''' </summary>
    Public Sub New(ByVal pEquipCode As String, ByVal pMessage As String, ByVal pImageFolder As String, ByVal pRccTimeStamp As DateTime, ByVal pWigwagOption As Boolean)
        _equipmentCode = pEquipCode
        _message = pMessage
        _imageFolder = pImageFolder
        _rccTimeStamp = pRccTimeStamp
        _wigwagOption = pWigwagOption
    End Sub

#End Region

End Class
