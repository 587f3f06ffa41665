Imports System.Data
Imports System.Data.Common

Public Class AlarmDAO
    
    ''' <summary>
    ''' Returns every ALARM_LOG row for one equipment code whose status is anything but RECOVERED,
    ''' compared case-insensitively through UPPER. Rows with "Recovered" or "RECOVERED" are dropped
    ''' and "Active" is kept. An unknown code yields an empty list, never Nothing.
    ''' </summary>
    Public Shared Function GetAlarms(ByVal pEquipmentCode As String) As List(Of Alarm)
        Dim alarms As New List(Of Alarm)
        Dim sql As String
        Dim alarm As Alarm
        sql = "SELECT DESCRIPTION, STATUS "
        sql += "FROM ALARM_LOG WHERE EQUIP_CODE=:EQUIP_CODE AND UPPER(STATUS) <> 'RECOVERED'"
        Dim reader As IDataReader = Nothing
        Try
            Dim cmd As DbCommand = db.GetSqlStringCommand(sql)
            db.AddInParameter(cmd, "EQUIP_CODE", DbType.String, pEquipmentCode)
            reader = db.ExecuteReader(cmd)
            While (reader.Read)
                alarm = New Alarm
                ' A NULL column arrives as DBNull, which CType cannot turn into a String, so such
                ' a row raises an exception and stops the read.
                alarm.Description = CType(reader("DESCRIPTION"), String)
                alarm.Status = CType(reader("STATUS"), String)
                alarms.Add(alarm)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the reader is released either way. The reader is
            ' Nothing only when the command failed before ExecuteReader returned.
            If reader IsNot Nothing Then reader.Close()
        End Try
        Return alarms
    End Function

    ''' <summary>
    ''' Uses the same open-alarm filter as GetAlarms, widened to every equipment code in the given
    ''' EQUIP_PROFILE group. EQUIP_CODE is included so callers can tell the returned rows apart.
    ''' </summary>
    Public Shared Function GetLcsAlarms(ByVal pEquipmentGroupCode As String) As DataSet
        Dim sql As String
        sql = "SELECT EQUIP_CODE, DESCRIPTION, STATUS "
        sql += "FROM ALARM_LOG WHERE EQUIP_CODE IN (SELECT CODE FROM EQUIP_PROFILE WHERE EQUIP_GROUP_CODE=:EQUIP_GROUP_CODE) AND UPPER(STATUS) <> 'RECOVERED'"
        Try
            Dim cmd As DbCommand = db.GetSqlStringCommand(sql)
            db.AddInParameter(cmd, "EQUIP_GROUP_CODE", DbType.String, pEquipmentGroupCode)
            Return db.ExecuteDataSet(cmd)
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Lists each distinct alarm description logged on one highway for one equipment type. The
    ''' single-column GROUP BY acts as DISTINCT. The equipmentCode argument is matched against
    ''' EQUIP_TYPE_CODE, and recovered alarms are not excluded here.
    ''' </summary>
    Public Shared Function GetAlarmTypeByHighway(ByVal highwayCode As String, ByVal equipmentCode As String) As DataSet
        Dim sql As String
        sql = "SELECT ALARM_LOG.DESCRIPTION  FROM ALARM_LOG,EQUIP_PROFILE WHERE ALARM_LOG.EQUIP_CODE =  EQUIP_PROFILE.CODE AND EQUIP_PROFILE.HIGHWAY_CODE = :HIGHWAY_CODE AND EQUIP_PROFILE.EQUIP_TYPE_CODE = :EQUIPMENT_CODE GROUP BY ALARM_LOG.DESCRIPTION ORDER BY ALARM_LOG.DESCRIPTION"
        Dim cmd As DbCommand = db.GetSqlStringCommand(sql)
        db.AddInParameter(cmd, "HIGHWAY_CODE", DbType.String, highwayCode)
        db.AddInParameter(cmd, "EQUIPMENT_CODE", DbType.String, equipmentCode)

        Return db.ExecuteDataSet(cmd)
    End Function
End Class
