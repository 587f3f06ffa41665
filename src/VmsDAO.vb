' Reads one sign's latest message, its property values and its alarms from the database held in
' modMain.db, and gathers them into a VmsPanelInformation. GetVmsPanelInfomation calls
' GetLatestVMSMessage, then AlarmDAO.GetAlarms, then GetVmsProperty, each with the same equipment
' code. It then flags the message when any alarm came back. Each query binds the equipment code as
' a named parameter and closes its reader in a Finally block, whether the read succeeds or throws.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.Common
Public Class VmsDAO

    Public Shared Function GetVmsProperty(ByVal equipmentCode As String) As VmsProperty
        Dim v As VmsProperty = New VmsProperty
        ' Each row of EQUIP_PROPERTY_VALUE is one code and value pair for the equipment, and the
        ' loop folds all the rows into a single VmsProperty.
        Dim query As String = "SELECT EQUIP_PROPERTY_CODE, EQUIP_PROPERTY_VALUE FROM EQUIP_PROPERTY_VALUE WHERE EQUIP_CODE = " + db.BuildParameterName("EQUIP_CODE")
        Dim cmd As DbCommand = db.GetSqlStringCommand(query)
        db.AddInParameter(cmd, "EQUIP_CODE", DbType.String, equipmentCode)
        Dim _dr As IDataReader = Nothing
        Try
            _dr = db.ExecuteReader(cmd)
            Do While _dr.Read()
                ' Codes other than the three in modMain are skipped. A code with no row leaves
                ' that field at VmsProperty's empty-string default, and a code seen twice keeps
                ' the value of the last row read.
                Select Case _dr.Item("EQUIP_PROPERTY_CODE")
                    Case VMS_PROPERTY_VMS_TYPE_ID
                        v.Type = _dr.Item("EQUIP_PROPERTY_VALUE")
                    Case VMS_PROPERTY_LOCATION_ID
                        v.Location = _dr.Item("EQUIP_PROPERTY_VALUE")
                    Case VMS_PROPERTY_LOCALE_NAME_ID
                        v.LocalName = _dr.Item("EQUIP_PROPERTY_VALUE")
                    Case Else
                        'do nothing; 
                End Select
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
        Return v
    End Function


    ''' <summary>
    ''' The message is fetched first because HasAlarm is set on it. GetLatestVMSMessage never
    ''' returns Nothing, so that assignment always has an object. HasAlarm stays False when the
    ''' alarm list is Nothing or empty.
    ''' </summary>
    Public Shared Function GetVmsPanelInfomation(ByVal pEquipmentCode As String) As VmsPanelInformation
        Dim vmsMsg As VmsMessage = GetLatestVMSMessage(pEquipmentCode)
        Dim vPanel As VmsPanelInformation = New VmsPanelInformation
        vPanel.Message = vmsMsg
        Dim l As List(Of Daltenor.Congest.Alarm) = AlarmDAO.GetAlarms(pEquipmentCode)
        vPanel.Alarms = l
        If l IsNot Nothing Then
            If l.Count > 0 Then
                vPanel.Message.HasAlarm = True
            End If
        End If
        vPanel.VmsProperty = GetVmsProperty(pEquipmentCode)
        Return vPanel
    End Function

    ''' <summary>
    ''' Runs the same three lookups as GetVmsPanelInfomation but returns only the message, and
    ''' HasAlarm is not set on this path.
    ''' </summary>
    Public Shared Function GetDisplayMessage(ByVal pEquipmentCode As String) As VmsMessage
        Dim vmsMsg As VmsMessage = GetLatestVMSMessage(pEquipmentCode)
        Dim vPanel As VmsPanelInformation = New VmsPanelInformation
        vPanel.Message = vmsMsg
        vPanel.Alarms = AlarmDAO.GetAlarms(pEquipmentCode)
        vPanel.VmsProperty = GetVmsProperty(pEquipmentCode)
        Return vmsMsg
    End Function

    ''' <summary>
    ''' Only the first row for the code is read. With no row, the blank VmsMessage made at the start
    ''' is returned, so EquipmentCode stays unset and the page counters stay at 1.
    ''' </summary>
    Private Shared Function GetLatestVMSMessage(ByVal pEquipmentCode As String) As VmsMessage
        Dim vmsMessage As New VmsMessage
        Dim query As String = "SELECT VMS_MSG,IMAGE_FOLDER, WIGWAG_OPTION, RCC_DATETIME FROM VMS_LOG_LATEST WHERE EQUIP_CODE = " + db.BuildParameterName("EQUIP_CODE")
        Dim cmd As DbCommand = db.GetSqlStringCommand(query)
        db.AddInParameter(cmd, "EQUIP_CODE", DbType.String, pEquipmentCode)
        Dim _dr As IDataReader = Nothing
        Try
            _dr = db.ExecuteReader(cmd)
            If _dr.Read Then
                vmsMessage = New VmsMessage
                With vmsMessage
                    .EquipmentCode = pEquipmentCode
                    .Message = _dr.Item("VMS_MSG")
                    .ImageFolder = _dr.Item("IMAGE_FOLDER")
                    .RCCTimeStamp = _dr.Item("RCC_DATETIME")
                    .WigwagOption = _dr.Item("WIGWAG_OPTION")
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
        Return vmsMessage
    End Function

End Class
