Imports System.Data.Common
Imports Daltenor.Congest

Namespace Global.Daltenor.eMonitor

    ' Each device type keeps its latest state in a *_LOG_LATEST table of db, one row a device
    ' (an LCS one a lane).
    Friend Module modLogLatest
        ''' <summary>
        ''' Returns the named columns of every row of table whose EQUIP_CODE matches. Table and
        ''' columns go into the SQL text as given, so callers pass fixed names, while the equipment
        ''' code goes as a bound parameter.
        ''' </summary>
        Friend Function GetLogLatest(ByVal table As String, ByVal columns As String, ByVal equipCode As String) As DataSet
            Dim cmd As DbCommand = modMain.db.GetSqlStringCommand("SELECT " & columns & " FROM " & table & " WHERE EQUIP_CODE = :EQUIP_CODE")
            modMain.db.AddInParameter(cmd, "EQUIP_CODE", DbType.String, equipCode)
            ' An unknown code gives a table with no rows rather than Nothing, so callers check
            ' Rows.Count before reading row 0.
            Return modMain.db.ExecuteDataSet(cmd)
        End Function
    End Module

    Public Class clsET
        Public Shared Function GetETLogLatest(ByVal equipCode As String) As DataSet
            Return GetLogLatest("ET_LOG_LATEST", "EQUIP_CODE, EVENT_DATETIME, MESSAGE", equipCode)
        End Function
    End Class

    Public Class clsHIS
        Public Shared Function GetHISLogLatest(ByVal equipCode As String) As DataSet
            Return GetLogLatest("HIS_LOG_LATEST", "EQUIP_CODE, EVENT_DATETIME, MESSAGE, IMAGE_FOLDER", equipCode)
        End Function
    End Class

    Public Class clsLCS
        Public Shared Function GetLCSLogLatest(ByVal equipCode As String) As DataSet
            ' LANE_DIRECTION tells apart the several rows one device has here.
            Return GetLogLatest("LCS_LOG_LATEST", "EQUIP_CODE, EVENT_DATETIME, LANE_DIRECTION, LANE_STATE", equipCode)
        End Function
    End Class

    Public Class clsVSL
        Public Shared Function GetVSLLogLatest(ByVal equipCode As String) As DataSet
            Return GetLogLatest("VSL_LOG_LATEST", "EQUIP_CODE, EVENT_DATETIME, SPEED_LIMIT, MESSAGE", equipCode)
        End Function
    End Class

    Public Class clsWDSLogLatest
        Public Shared Function GetWDSLogLatest(ByVal equipCode As String) As DataSet
            ' WIND_SITUATION, SURFACE_STATUS and VISIBILITY_SITUATION come back as codes; the
            ' functions below turn them into words.
            Return GetLogLatest("WDS_LOG_LATEST", "EQUIP_CODE, EVENT_DATETIME, TEMPERATURE, WIND_SPEED, WIND_SITUATION, SURFACE_STATUS, VISIBILITY_SITUATION", equipCode)
        End Function

        ' The station reports each situation as a code; the page shows it in words.
        Public Shared Function mWDSGetWindSituation(ByVal code As Integer) As String
            ' Code 0 gives "Calm" and 3 gives "Gale"; 4 or -1 gives "Unknown".
            Return Word(code, "Calm", "Light breeze", "Strong wind", "Gale")
        End Function

        Public Shared Function mWDSGetSurfaceStatus(ByVal code As Integer) As String
            Return Word(code, "Dry", "Damp", "Wet", "Flooded")
        End Function

        Public Shared Function mWDSGetVisibilitySituation(ByVal code As Integer) As String
            Return Word(code, "Clear", "Haze", "Fog", "Dense fog")
        End Function

        ''' <summary>
        ''' The code indexes words directly, so each list's order is its code order. Any code from 0
        ''' to words.Length - 1 picks a word, and anything else gives "Unknown" instead of throwing.
        ''' </summary>
        Private Shared Function Word(ByVal code As Integer, ByVal ParamArray words As String()) As String
            If code >= 0 AndAlso code < words.Length Then Return words(code)
            Return "Unknown"
        End Function
    End Class

End Namespace
