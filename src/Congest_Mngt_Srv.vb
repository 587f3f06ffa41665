' Keeps congestion reports in step across three databases and a road-geometry table. A report is a
' CONGESTION_REPORTING row written through db, webDB and dpDB, plus a row in
' LLMMAP.JALAN_LEBUHRAYA_WGS that holds the stretch of road clipped between the report's kilometre
' points. Insert and Update open all three connections through OpenAll, lock the geometry table,
' and draw the next FID from the highest BULKCOPY_ID. They then write everything inside three
' transactions and commit them in turn, rolling all back on any error. Delete picks its rows from
' the database: GetFIDstr gathers expired reports that are still shown, their geometry rows are
' removed, and UpdateCR and UpdateWebCR hide those reports in each database.
Imports daltenor.Web.Framework
Imports daltenor.Web.DAL
Imports System.Data.Common
Imports Daltenor.eMonitor.EMonitorDB

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports DALTENOR.Shared
Imports Daltenor.eMonitor


Public Class Congest_Mngt_Srv
    Inherits BaseSrv
    Implements IBaseSrv

    Public Const SQL_SELECT_FOR_LIST As String = "SELECT ID,USERNAME,NAME,EMAIL_ADDRESS,ROLE_PROFILE_CODE,HIGHWAY_CODE,TO_CHAR(UPDATE_DATETIME,'DD-MON-YYYY HH24:MI:SS') UPDATE_DATETIME FROM USER_PROFILE"

    Public Const SQL_DELETE As String = "DELETE FROM USER_PROFILE WHERE ID = :ID"


    ''' <summary>
    ''' Returns 0 after hiding at least one expired report, 1 when none are found, and -1 when any
    ''' step throws, because the exception is caught here and not rethrown. Each statement runs on
    ''' its own, outside a shared transaction, so a failure midway leaves the earlier steps applied.
    ''' For example, geometry rows may already be gone while the reports still show.
    ''' </summary>
    Public Function Delete(ByVal dto As Daltenor.Web.Framework.BaseDTO) As Integer Implements Daltenor.Web.Framework.IBaseSrv.Delete
        Dim cmd As DbCommand

        Try
            Dim timeout As Integer = 30000

            ' GetFIDstr yields Nothing when no row qualifies. In Visual Basic, Nothing compares
            ' equal to "", so that case returns 1 without building an "IN ()" list, which would
            ' not be valid SQL.
            Dim strFID As String = GetFIDstr()
            If strFID <> "" Then
                'Use FID to find the data and delete the data in JALAN_LEBUHRAYA_WGS
                Dim strSQL As String = "DELETE LLMMAP.JALAN_LEBUHRAYA_WGS WHERE FID IN (" & strFID & ")"
                cmd = db.GetSqlStringCommand(strSQL)
                cmd.CommandTimeout = timeout
                db.ExecuteNonQuery(cmd)
                cmd.Connection.Close()

                ' The pauses total 250 + 125 + 125 + 500 = 1000 ms, added to every Delete call
                ' that finds rows.
                System.Threading.Thread.Sleep(250)

                'Update the SHOW_FLAG in CONGESTION_REPORTING Table and set it 0 
                UpdateCR(strFID, timeout)
                System.Threading.Thread.Sleep(125)
                ' The same FID list is applied to the two other databases. The "webDB" string
                ' selects webDB, and the "dpDB" call reaches dpDB because any other value falls to
                ' that branch.
                UpdateWebCR(strFID, timeout, "webDB")
                System.Threading.Thread.Sleep(125)
                UpdateWebCR(strFID, timeout, "dpDB")
                System.Threading.Thread.Sleep(500)
            Else
                Return 1
            End If

            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Builds a comma-separated list of FIDs for reports that are still shown (SHOW_FLAG = 1) but
    ''' whose EXPIRY_DATETIME has passed; for rows 1001, 1005 and 1010 it returns "1001,1005,1010".
    ''' Only FIDs above 999 qualify, which matches the range Insert and Update assign (1000 and up).
    ''' With no matching rows it returns Nothing, not an empty string.
    ''' </summary>
    Public Function GetFIDstr() As String
        Dim ds As New DataSet
        Dim cmd As DbCommand
        Dim strSQL As String
        Dim strFID As String
        Dim timeout As Integer
        Try
            strSQL = "SELECT FID FROM CONGESTION_REPORTING WHERE SHOW_FLAG = 1 AND EXPIRY_DATETIME < SYSDATE AND FID > 999 "
            cmd = db.GetSqlStringCommand(strSQL)
            cmd.CommandTimeout = timeout
            ds = db.ExecuteDataSet(cmd)
            If ds.Tables(0).Rows.Count > 0 Then
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    ' The first value starts the list and each later value is prefixed with a
                    ' comma, so no leading or trailing comma appears.
                    If i = 0 Then
                        strFID = ds.Tables(0).Rows(i).Item(0)
                    Else
                        strFID = strFID & "," & ds.Tables(0).Rows(i).Item(0)
                    End If
                Next
            End If
            Return strFID
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Hides reports in the main database whose FID is in the list. strFID must be a non-empty,
    ''' comma-separated list of numbers, as GetFIDstr produces, because it is spliced into the
    ''' statement text. The SHOW_FLAG=1 condition means rerunning with the same list changes no
    ''' further rows. Errors are rethrown to the caller.
    ''' </summary>
    Public Sub UpdateCR(ByVal strFID As String, ByVal timeout As Integer)
        Try
            Dim cmd As DbCommand
            Dim strSQL As String
            strSQL = "UPDATE CONGESTION_REPORTING SET SHOW_FLAG=0 WHERE SHOW_FLAG=1 AND FID IN (" & strFID & ") "
            cmd = db.GetSqlStringCommand(strSQL)
            cmd.CommandTimeout = timeout
            db.ExecuteNonQuery(cmd)
            cmd.Connection.Close()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same hide statement as UpdateCR against one of the two other databases: webdbType
    ''' "webDB" selects webDB and any other value selects dpDB. The same FID numbers are taken to
    ''' identify the same reports in all three databases, which Insert keeps true by writing one FID
    ''' to each.
    ''' </summary>
    Public Sub UpdateWebCR(ByVal strFID As String, ByVal timeout As Integer, ByVal webdbType As String)
        Try
            Dim cmd As DbCommand
            Dim strSQL As String
            strSQL = "UPDATE CONGESTION_REPORTING SET SHOW_FLAG=0 WHERE SHOW_FLAG=1 AND FID IN (" & strFID & ") "
            If webdbType = "webDB" Then
                cmd = webDB.GetSqlStringCommand(strSQL)
                cmd.CommandTimeout = timeout
                webDB.ExecuteNonQuery(cmd)
            Else
                cmd = dpDB.GetSqlStringCommand(strSQL)
                cmd.CommandTimeout = timeout
                dpDB.ExecuteNonQuery(cmd)
            End If
            cmd.Connection.Close()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Creates a report. It clips the road geometry named by obj.FID to the requested kilometre
    ''' range and stores it as a new geometry row, then inserts the report into all three databases
    ''' under one newly drawn FID. Returns 0 on success; on any failure every transaction is rolled
    ''' back and a generic exception is thrown.
    ''' </summary>
    Public Function Insert(ByVal dto As Daltenor.Web.Framework.BaseDTO) As Integer Implements Daltenor.Web.Framework.IBaseSrv.Insert
        Dim cnn As IDbConnection = db.CreateConnection()
        Dim cnnWEB As IDbConnection = webDB.CreateConnection()
        Dim cnnDP As IDbConnection = dpDB.CreateConnection()

        ' Connections are opened before any transaction starts. If one fails, OpenAll closes them
        ' all and the error leaves this method before the Try, so the Finally block is not
        ' reached.
        OpenAll(cnn, cnnWEB, cnnDP)

        ' The three transactions are independent. They are committed one after another at the end,
        ' not as one distributed transaction.
        Dim trans As IDbTransaction = cnn.BeginTransaction()
        Dim transWEB As IDbTransaction = cnnWEB.BeginTransaction()
        Dim transDP As IDbTransaction = cnnDP.BeginTransaction()

        Try
            Dim obj As Congest_Mngt_DTO = dto
            Dim cmd As DbCommand
            Dim command2 As DbCommand

            Dim FID As Integer
            Dim strSQL As String

            ' The block reads the dimension information for JALAN_LEBUHRAYA_WGS.GEOMETRY from the
            ' spatial metadata. It then clips the geometry of the row whose fid is ORFID between
            ' the KM_FROM and KM_TO measures with SDO_LRS.CLIP_GEOM_SEGMENT. The clipped shape is
            ' inserted as a new row with CLASSID 4, REVISIONNUMBER 0, and both FID and BULKCOPY_ID
            ' set to the new FID, and CONGESTION_STATUS stores the congestion level code.
            strSQL = "DECLARE " & _
                     "geom_segment MDSYS.SDO_GEOMETRY; " & _
                     "dim_array MDSYS.SDO_DIM_ARRAY; " & _
                     "BEGIN SELECT m.sdo_diminfo into dim_array " & _
                     "from MDSYS.SDO_GEOM_METADATA_TABLE m WHERE " & _
                     "m.sdo_table_name = 'JALAN_LEBUHRAYA_WGS' " & _
                     "AND m.sdo_column_name = 'GEOMETRY'; SELECT SDO_LRS.CLIP_GEOM_SEGMENT" & _
                      "(geometry, dim_array, :KM_FROM, :KM_TO) into geom_segment FROM llmmap." & _
                     "jalan_lebuhraya_wgs WHERE fid = :ORFID; INSERT INTO llmmap.jalan_lebuhraya_wgs " & _
                     "(CLASSID, REVISIONNUMBER, GEOMETRY, NAMA_JALAN, FID, BULKCOPY_ID, CONGESTION_STATUS)" & _
                      " values(4, 0, geom_segment,:NAMA_JALAN, :FID, :BULKCOPY_ID, :CONGESTION_LEVEL_CODE); END;"

            ' The exclusive lock is taken inside trans and held until commit or rollback. Because
            ' of this, two calls to Insert or Update cannot both read the same maximum BULKCOPY_ID
            ' and reuse it.
            db.ExecuteNonQuery(db.GetSqlStringCommand("LOCK TABLE LLMMAP.JALAN_LEBUHRAYA_WGS IN EXCLUSIVE MODE"), trans)
            FID = db.ExecuteScalar(CommandType.Text, "SELECT MAX(BULKCOPY_ID) FROM LLMMAP.JALAN_LEBUHRAYA_WGS")
            ' New FIDs start at 1000 and then step by one: a maximum of 250 gives 1000, and a
            ' maximum of 1000 gives 1001. Keeping generated FIDs at 1000 or above is what the FID
            ' filters in GetFIDstr and RetrieveDS rely on.
            If FID < 1000 Then
                FID = 1000
            Else
                FID = FID + 1
            End If

            command2 = db.GetSqlStringCommand(strSQL)
            ' ORFID is the source road's fid from the DTO, while FID and BULKCOPY_ID receive the
            ' newly drawn number. Delete later finds the segment by FID and Update finds it by
            ' BULKCOPY_ID.
            db.AddInParameter(command2, "ORFID", DbType.Decimal, obj.FID)
            db.AddInParameter(command2, "FID", DbType.Decimal, FID)
            db.AddInParameter(command2, "BULKCOPY_ID", DbType.Decimal, FID)
            db.AddInParameter(command2, "CONGESTION_LEVEL_CODE", DbType.String, obj.pCongestion_Level_Code)
            db.AddInParameter(command2, "NAMA_JALAN", DbType.String, obj.pStreetName)
            ' Kilometre values are multiplied by 1000 before clipping, so a range of 12.5 to 14 km
            ' becomes measures 12500 to 14000. The report row below keeps the kilometre values
            ' unscaled.
            db.AddInParameter(command2, "KM_FROM", DbType.Decimal, obj.pFrom_Km * 1000)
            db.AddInParameter(command2, "KM_TO", DbType.Decimal, obj.pTo_Km * 1000)
            db.ExecuteNonQuery(command2, trans)

            ' The report row carries the same new FID as the geometry row, which is the column
            ' RetrieveDS joins on (a.fid = b.fid).
            strSQL = Common.mQueryBuilderInsert("CONGESTION_REPORTING", "ARCHIVE_FLAG,CONGESTION_LEVEL_CODE,EVENT_DATETIME,EVENT_DURATION,FROM_KM,HIGHWAY_CODE,HIGHWAY_DIRECTION_CODE,TO_KM,FID,USER_CREATED,USER_MODIFIED,TIMESTAMP_CREATED,TIMESTAMP_MODIFIED,FROM_LOCATION,TO_LOCATION,EXPIRY_DATETIME", 1)

            cmd = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "ARCHIVE_FLAG", DbType.Decimal, obj.pArchive_Flag)
            db.AddInParameter(cmd, "CONGESTION_LEVEL_CODE", DbType.String, obj.pCongestion_Level_Code)
            db.AddInParameter(cmd, "EVENT_DATETIME", DbType.DateTime, obj.pEvent_Datetime)
            db.AddInParameter(cmd, "EVENT_DURATION", DbType.Decimal, obj.pEvent_Duration)
            db.AddInParameter(cmd, "FROM_KM", DbType.Decimal, obj.pFrom_Km)
            db.AddInParameter(cmd, "HIGHWAY_CODE", DbType.String, obj.pHighway_Code)
            db.AddInParameter(cmd, "HIGHWAY_DIRECTION_CODE", DbType.String, obj.pHighway_Direction_Code)
            db.AddInParameter(cmd, "TO_KM", DbType.Decimal, obj.pTo_Km)
            db.AddInParameter(cmd, "FID", DbType.Int32, FID)
            db.AddInParameter(cmd, "USER_CREATED", DbType.String, obj.user_created)
            db.AddInParameter(cmd, "USER_MODIFIED", DbType.String, obj.user_modified)
            db.AddInParameter(cmd, "TIMESTAMP_CREATED", DbType.DateTime, Now)
            db.AddInParameter(cmd, "TIMESTAMP_MODIFIED", DbType.DateTime, Now)
            db.AddInParameter(cmd, "EXPIRY_DATETIME", DbType.DateTime, obj.pExpiry_Datetime)
            db.AddInParameter(cmd, "FROM_LOCATION", DbType.String, obj.pFrom_Location)
            db.AddInParameter(cmd, "TO_LOCATION", DbType.String, obj.pTo_Location)
            db.ExecuteNonQuery(cmd, trans)

            ' Turning every ':' into '@' converts the colon placeholders into the '@' form used
            ' for webDB and dpDB. A literal colon anywhere in the statement text would be changed
            ' as well.
            strSQL = strSQL.Replace(":", "@")

            cmd = webDB.GetSqlStringCommand(strSQL)
            webDB.AddInParameter(cmd, "ARCHIVE_FLAG", DbType.Decimal, obj.pArchive_Flag)
            webDB.AddInParameter(cmd, "CONGESTION_LEVEL_CODE", DbType.String, obj.pCongestion_Level_Code)
            webDB.AddInParameter(cmd, "EVENT_DATETIME", DbType.DateTime, obj.pEvent_Datetime)
            webDB.AddInParameter(cmd, "EVENT_DURATION", DbType.Decimal, obj.pEvent_Duration)
            webDB.AddInParameter(cmd, "FROM_KM", DbType.Decimal, obj.pFrom_Km)
            webDB.AddInParameter(cmd, "HIGHWAY_CODE", DbType.String, obj.pHighway_Code)
            webDB.AddInParameter(cmd, "HIGHWAY_DIRECTION_CODE", DbType.String, obj.pHighway_Direction_Code)
            webDB.AddInParameter(cmd, "TO_KM", DbType.Decimal, obj.pTo_Km)
            webDB.AddInParameter(cmd, "FID", DbType.Int32, FID)
            webDB.AddInParameter(cmd, "USER_CREATED", DbType.String, obj.user_created)
            webDB.AddInParameter(cmd, "USER_MODIFIED", DbType.String, obj.user_modified)
            webDB.AddInParameter(cmd, "TIMESTAMP_CREATED", DbType.DateTime, Now)
            webDB.AddInParameter(cmd, "TIMESTAMP_MODIFIED", DbType.DateTime, Now)
            webDB.AddInParameter(cmd, "EXPIRY_DATETIME", DbType.DateTime, obj.pExpiry_Datetime)
            webDB.AddInParameter(cmd, "FROM_LOCATION", DbType.String, obj.pFrom_Location)
            webDB.AddInParameter(cmd, "TO_LOCATION", DbType.String, obj.pTo_Location)
            webDB.ExecuteNonQuery(cmd, transWEB)
            ' dpDB runs the very command object built by webDB, with the parameters webDB added,
            ' under dpDB's own transaction.
            dpDB.ExecuteNonQuery(cmd, transDP)

            ' The main database commits first, then webDB, then dpDB; each commit takes effect
            ' before the next one starts.
            trans.Commit()
            transWEB.Commit()
            transDP.Commit()

            Return 0
        Catch ex As Exception
            trans.Rollback()
            transWEB.Rollback()
            transDP.Rollback()

            ' Every failure, whether from locking, connecting, clipping or inserting, surfaces as
            ' this one message, and the original exception is not attached.
            Throw New Exception("KM out of range!")
        Finally
            ' Each connection is closed on success and failure alike.
            cnn.Close()
            cnnWEB.Close()
            cnnDP.Close()
        End Try
    End Function

    ''' <summary>
    ''' Opens the connections; if one cannot be opened, all are closed again and the error is
    ''' rethrown.
    ''' </summary>
    Private Shared Sub OpenAll(ByVal ParamArray connections() As IDbConnection)
        Try
            For Each cnn As IDbConnection In connections
                ' Connections open in the order given, so a failure on a later connection leaves
                ' earlier ones open until the Catch closes them all.
                cnn.Open()
            Next
        Catch
            For Each cnn As IDbConnection In connections
                cnn.Close()
            Next
            ' A bare Throw rethrows the original exception with its stack trace intact.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when a shown, unexpired report on the same highway and direction has a range
    ''' containing either the new FROM_KM or the new TO_KM, with both ends inclusive. With an
    ''' existing report at 10 to 20 km, a new range of 12 to 15 or 18 to 25 matches. A range of 5 to
    ''' 25 does not, because neither of its end points lies inside 10 to 20.
    ''' </summary>
    Public Function CheckIfExist(ByVal dto As Daltenor.Web.Framework.BaseDTO) As Boolean
        Try
            Dim obj As Congest_Mngt_DTO = dto
            Dim cmd As DbCommand
            Dim strSQL As String
            Dim intCheck As Integer
            strSQL = "SELECT * FROM CONGESTION_REPORTING WHERE HIGHWAY_CODE=:HIGHWAY_CODE AND HIGHWAY_DIRECTION_CODE=:HIGHWAY_DIRECTION_CODE AND SHOW_FLAG=1 " & _
            " AND ((FROM_KM <=:FROM_KM AND TO_KM >=:FROM_KM) OR (FROM_KM <=:TO_KM AND TO_KM >=:TO_KM)) AND EXPIRY_DATETIME > SYSDATE "
            cmd = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "HIGHWAY_CODE", DbType.String, obj.pHighway_Code)
            db.AddInParameter(cmd, "HIGHWAY_DIRECTION_CODE", DbType.String, obj.pHighway_Direction_Code)
            db.AddInParameter(cmd, "FROM_KM", DbType.Decimal, obj.pFrom_Km)
            db.AddInParameter(cmd, "TO_KM", DbType.Decimal, obj.pTo_Km)
            ' Only the row count matters; every column of each matching row is fetched and then
            ' discarded.
            intCheck = db.ExecuteDataSet(cmd).Tables(0).Rows.Count
            If intCheck = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Always returns Nothing.
    ''' </summary>
    Public Function RetrieveDR(ByVal param As String) As IDataReader Implements Daltenor.Web.Framework.IBaseSrv.RetrieveDR
        Return Nothing
    End Function

    ''' <summary>
    ''' Lists reports for display. With "Y" it returns hidden reports (SHOW_FLAG = 0) from
    ''' CONGESTION_REPORTING alone, with a blank road name and Status fixed to 'Expired'. Any other
    ''' value joins shown reports to their geometry rows by fid, keeps fids of 1000 and up, and
    ''' computes Status as 'Expired' or 'Active' from EXPIRY_DATETIME. Both queries sort by minutes
    ''' since EVENT_DATETIME, descending, so the oldest event comes first; an event two hours old
    ''' scores 120.
    ''' </summary>
    Public Function RetrieveDS(ByVal param As String) As DataSet Implements Daltenor.Web.Framework.IBaseSrv.RetrieveDS
        Dim sSQL As String = ""

        If param = "Y" Then
            sSQL = "SELECT to_char(b.TIMESTAMP_MODIFIED,'DD-Mon-YYYY HH24:MI:SS') TIMESTAMP_MODIFIED,b.USER_MODIFIED,'',b.HIGHWAY_DIRECTION_CODE,b.CONGESTION_LEVEL_CODE,b.FROM_KM,b.TO_KM,   'Expired' as Status ,b.FID,'' As Last FROM congestion_reporting b WHERE SHOW_FLAG=0 ORDER BY (sysdate-EVENT_DATETIME)*24*60 desc"
        Else
            sSQL = "SELECT to_char(b.TIMESTAMP_MODIFIED,'DD-Mon-YYYY HH24:MI:SS') TIMESTAMP_MODIFIED,b.USER_MODIFIED,a.NAMA_JALAN,b.HIGHWAY_DIRECTION_CODE,a.CONGESTION_STATUS,b.FROM_KM,b.TO_KM,   case        when EXPIRY_DATETIME < SYSDATE then 'Expired'    else 'Active'    end  as Status ,a.FID,'' As Last FROM LLMMAP.JALAN_LEBUHRAYA_WGS a, congestion_reporting b WHERE(a.fid = b.fid) AND a.fid >= 1000  AND SHOW_FLAG=1 " & _
            "ORDER BY (sysdate-EVENT_DATETIME)*24*60 desc"
        End If
        Dim ds As New DataSet
        Dim cmd As DbCommand
        cmd = db.GetSqlStringCommand(sSQL)
        ds = db.ExecuteDataSet(cmd)
        Return ds
    End Function
    ''' <summary>
    ''' Filtered listing. With pShowExpire "Y" the rows are all reports whose expiry has passed,
    ''' whatever their SHOW_FLAG, joined to HIGHWAY_PROFILE and HIGHWAY_DIRECTION for readable
    ''' names. Otherwise it returns the shown, geometry-joined set from the one-argument overload.
    ''' Each optional clause is appended with a leading AND and a trailing space, and its bind
    ''' parameter is added later under the same condition, so a placeholder and its parameter must
    ''' be added or skipped together.
    ''' </summary>
    Public Function RetrieveDS(ByVal pShowExpire As String, _
                                     ByVal pSearch As String, _
                                     ByVal pFromDate As String, _
                                     ByVal pToDate As String, _
                                     ByVal Highway As String, _
                                     ByVal Direction As String, _
                                     ByVal FromKM As Decimal, _
                                     ByVal ToKM As Decimal) As DataSet
        Try

            Dim sSQL As String = ""

            If pShowExpire = "Y" Then
                sSQL = "SELECT to_char(b.TIMESTAMP_MODIFIED,'DD-Mon-YYYY HH24:MI:SS') TIMESTAMP_MODIFIED,b.USER_MODIFIED,a.Description As Highway,c.Description As Direction,b.CONGESTION_LEVEL_CODE,b.FROM_KM,b.TO_KM,   'Expired' as Status ,b.FID,'' As Last FROM HIGHWAY_PROFILE a,congestion_reporting b,HIGHWAY_DIRECTION c WHERE (case        when EXPIRY_DATETIME < SYSDATE then 'Expired'    else 'Active'    end)='Expired'"
                ' The date filter applies only when both dates are given, as DD-MON-YYYY strings.
                ' The upper bound is extended to 23:59:59 so that reports created at any time on
                ' pToDate are included.
                If Not pFromDate = "" And Not pToDate = "" Then
                    sSQL = sSQL & "AND b.TIMESTAMP_CREATED>= TO_DATE(:P_FROM_DATE,'DD-MON-YYYY') AND b.TIMESTAMP_CREATED<= TO_DATE(:P_TO_DATE||' 23:59:59','DD-MON-YYYY HH24:MI:SS') "
                End If
                ' The search text is matched case-insensitively as a substring of any listed
                ' column. Numeric columns are compared through their text form, so searching "12"
                ' matches FROM_KM 12.5 and FID 1012.
                If Not pSearch = "" Then
                    sSQL = sSQL & "AND (UPPER(to_char(b.TIMESTAMP_MODIFIED,'DD-Mon-YYYY HH24:MI:SS')) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "     OR UPPER(b.USER_MODIFIED) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "     OR UPPER(b.HIGHWAY_DIRECTION_CODE) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "     OR UPPER(b.CONGESTION_LEVEL_CODE) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "     OR UPPER(b.FROM_KM) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "     OR UPPER(b.TO_KM) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "      OR UPPER(b.FID) LIKE UPPER('%'||:P_SEARCH||'%') )"
                End If
                ' The join conditions are appended after the optional filters. They sit in the
                ' WHERE clause, so dropping them would cross-join the tables.
                sSQL = sSQL & "AND b.highway_code=a.code and b.highway_direction_code=c.code "

            Else
                sSQL = "SELECT to_char(b.TIMESTAMP_MODIFIED,'DD-Mon-YYYY HH24:MI:SS') TIMESTAMP_MODIFIED,b.USER_MODIFIED,a.NAMA_JALAN,c.Description As Direction,a.CONGESTION_STATUS,b.FROM_KM,b.TO_KM,   case        when EXPIRY_DATETIME < SYSDATE then 'Expired'    else 'Active'    end  as Status ,a.FID,'' As Last FROM LLMMAP.JALAN_LEBUHRAYA_WGS a, congestion_reporting b,HIGHWAY_DIRECTION c,highway_profile d WHERE(a.fid = b.fid) AND a.fid >= 1000  AND SHOW_FLAG=1 "
                If Not pFromDate = "" And Not pToDate = "" Then
                    sSQL = sSQL & "AND b.TIMESTAMP_CREATED>= TO_DATE(:P_FROM_DATE,'DD-MON-YYYY') AND b.TIMESTAMP_CREATED<= TO_DATE(:P_TO_DATE||' 23:59:59','DD-MON-YYYY HH24:MI:SS') "
                End If
                ' Unlike the expired branch, this search also covers the road name, the congestion
                ' status and the computed Active/Expired status.
                If Not pSearch = "" Then
                    sSQL = sSQL & "AND (UPPER(to_char(b.TIMESTAMP_MODIFIED,'DD-Mon-YYYY HH24:MI:SS')) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "     OR UPPER(b.USER_MODIFIED) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "     OR UPPER(a.NAMA_JALAN) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "     OR UPPER(b.HIGHWAY_DIRECTION_CODE) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "     OR UPPER(a.CONGESTION_STATUS) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "     OR UPPER(b.FROM_KM) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "     OR UPPER(b.TO_KM) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "     OR UPPER(case        when EXPIRY_DATETIME < SYSDATE then 'Expired'    else 'Active'    end  ) LIKE UPPER('%'||:P_SEARCH||'%')" & _
                                  "     OR UPPER(a.FID) LIKE UPPER('%'||:P_SEARCH||'%'))"
                End If
                sSQL = sSQL & "AND b.highway_code=d.code and b.highway_direction_code=c.code "
            End If

            ' "ALL HIGHWAYS" in any letter case skips the highway filter. The direction filter is
            ' applied only when a specific highway is chosen, so a direction given on its own is
            ' ignored.
            If Not Highway.ToUpper = ("ALL HIGHWAYS") Then
                sSQL = sSQL & "AND b.HIGHWAY_CODE=:P_HIGHWAY "

                If Not Direction.ToUpper = ("ALL DIRECTIONS") Then
                    sSQL = sSQL & "AND b.HIGHWAY_DIRECTION_CODE=:P_DIRECTION "
                End If
            End If
            ' The kilometre filter tests FROM_KM alone, inclusive at both ends. With FromKM 10 and
            ' ToKM 20, a report covering 18 to 25 km is listed, while one covering 5 to 15 km is
            ' not.
            If Not IsNumeric(FromKM) Or Not IsNumeric(ToKM) Then
                sSQL = sSQL & "AND b.FROM_KM between 0 AND 0 "
            Else
                sSQL = sSQL & "AND b.FROM_KM between :P_FROM_KM AND :P_TO_KM "
            End If

            ' Same ordering as the one-argument overload: minutes since EVENT_DATETIME, largest
            ' first.
            sSQL = sSQL & "ORDER BY (sysdate-EVENT_DATETIME)*24*60 desc"

            Dim ds As New DataSet
            Dim cmd As DbCommand
            cmd = db.GetSqlStringCommand(sSQL)
            ' Parameters are added under the very conditions that added their placeholders above.
            If Not pFromDate = "" And Not pToDate = "" Then
                db.AddInParameter(cmd, "P_FROM_DATE", DbType.String, pFromDate)
                db.AddInParameter(cmd, "P_TO_DATE", DbType.String, pToDate)
            End If
            If Not pSearch = "" Then
                db.AddInParameter(cmd, "P_SEARCH", DbType.String, pSearch)
            End If
            If Not Highway.ToUpper = ("ALL HIGHWAYS") Then
                db.AddInParameter(cmd, "P_HIGHWAY", DbType.String, Highway)
                If Not Direction.ToUpper = ("ALL DIRECTIONS") Then
                    db.AddInParameter(cmd, "P_DIRECTION", DbType.String, Direction)
                End If
            End If
            If IsNumeric(FromKM) And IsNumeric(ToKM) Then
                db.AddInParameter(cmd, "P_FROM_KM", DbType.Decimal, FromKM)
                db.AddInParameter(cmd, "P_TO_KM", DbType.Decimal, ToKM)
            End If
            ds = db.ExecuteDataSet(cmd)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Loads the shown report with the given FID into a new DTO. When no row matches, the DTO comes
    ''' back with its default values rather than Nothing. If several rows match, each overwrites the
    ''' previous one and the last row read wins.
    ''' </summary>
    Public Function RetrieveDTO(ByVal param As String) As Daltenor.Web.Framework.BaseDTO Implements Daltenor.Web.Framework.IBaseSrv.RetrieveDTO
        Dim strSQL As String = "SELECT * FROM CONGESTION_REPORTING WHERE FID = :FID AND SHOW_FLAG=1"
        Dim dto As New Congest_Mngt_DTO
        Dim cmd As DbCommand
        Dim idr As IDataReader
        cmd = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmd, "FID", DbType.String, param)
        idr = db.ExecuteReader(cmd)
        ' ExecuteReader runs before the Try, so a failed query throws without a reader to close.
        ' Once the reader exists, Finally closes it even if a column read fails.
        Try
            Do While idr.Read
                dto.pHighway_Code = Common.DbNull(idr.Item("Highway_Code"), DataType.String)
                dto.pHighway_Direction_Code = Common.DbNull(idr.Item("Highway_Direction_Code"), DataType.String)
                dto.pFrom_Km = Common.DbNull(idr.Item("From_Km"), DataType.Integer)
                dto.pTo_Km = Common.DbNull(idr.Item("To_Km"), DataType.Decimal)
                dto.pCongestion_Level_Code = Common.DbNull(idr.Item("Congestion_Level_Code"), DataType.String)
                dto.pEvent_Datetime = Common.DbNull(idr.Item("Event_Datetime"), DataType.DateTime)
                dto.pEvent_Duration = Common.DbNull(idr.Item("Event_Duration"), DataType.Decimal)
                dto.pFrom_Location = Common.DbNull(idr.Item("FROM_LOCATION"), DataType.String)
                dto.pTo_Location = Common.DbNull(idr.Item("TO_LOCATION"), DataType.String)
                dto.pExpiry_Datetime = Common.DbNull(idr.Item("EXPIRY_DATETIME"), DataType.DateTime)
            Loop
        Finally
            idr.Close()
        End Try

        Return dto
    End Function

    ''' <summary>
    ''' Replaces a report. The CONGESTION_REPORTING row matched by highway, direction, SHOW_FLAG 1
    ''' and OLD_FID is updated in all three databases and given a newly drawn FID. Then the geometry
    ''' row whose BULKCOPY_ID is OLD_FID is deleted, and a fresh segment is clipped from the road
    ''' named by obj.FID. Returns 0 on success and throws the same generic exception as Insert on
    ''' failure.
    ''' </summary>
    Public Function Update(ByVal dto As Daltenor.Web.Framework.BaseDTO) As Integer Implements Daltenor.Web.Framework.IBaseSrv.Update
        Dim cnn As IDbConnection = db.CreateConnection()
        Dim cnnWEB As IDbConnection = webDB.CreateConnection()
        Dim cnnDP As IDbConnection = dpDB.CreateConnection()

        OpenAll(cnn, cnnWEB, cnnDP)

        Dim trans As IDbTransaction = cnn.BeginTransaction()
        Dim transWEB As IDbTransaction = cnnWEB.BeginTransaction()
        Dim transDP As IDbTransaction = cnnDP.BeginTransaction()

        Try
            ' The lock and the FID rule match Insert: the lock is held until commit, and the FID
            ' starts at 1000 or is one more than the largest BULKCOPY_ID.
            db.ExecuteNonQuery(db.GetSqlStringCommand("LOCK TABLE LLMMAP.JALAN_LEBUHRAYA_WGS IN EXCLUSIVE MODE"), trans)
            Dim FID As Integer = db.ExecuteScalar(CommandType.Text, "select max(BULKCOPY_ID) from llmmap.JALAN_LEBUHRAYA_WGS")
            If FID < 1000 Then
                FID = 1000
            Else
                FID = FID + 1
            End If
            Dim obj As Congest_Mngt_DTO = dto

            ' HIGHWAY_CODE and HIGHWAY_DIRECTION_CODE appear only in the WHERE clause, so they
            ' locate the row and are not changed. If nothing matches, zero rows are updated and
            ' the method still carries on with the geometry steps.
            Dim strSQL As String = "UPDATE CONGESTION_REPORTING set ARCHIVE_FLAG=:ARCHIVE_FLAG,CONGESTION_LEVEL_CODE=:CONGESTION_LEVEL_CODE,EVENT_DATETIME=:EVENT_DATETIME,EVENT_DURATION=:EVENT_DURATION,FROM_KM=:FROM_KM,TO_KM=:TO_KM,FID=:FID,USER_MODIFIED=:USER_MODIFIED,TIMESTAMP_MODIFIED=:TIMESTAMP_MODIFIED,FROM_LOCATION=:FROM_LOCATION,TO_LOCATION=:TO_LOCATION,EXPIRY_DATETIME=:EXPIRY_DATETIME WHERE HIGHWAY_CODE=:HIGHWAY_CODE AND HIGHWAY_DIRECTION_CODE=:HIGHWAY_DIRECTION_CODE AND SHOW_FLAG=:SHOW_FLAG AND FID=:OLD_FID"
            Dim cmd As DbCommand

            cmd = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "ARCHIVE_FLAG", DbType.Decimal, obj.pArchive_Flag)
            db.AddInParameter(cmd, "CONGESTION_LEVEL_CODE", DbType.String, obj.pCongestion_Level_Code)
            db.AddInParameter(cmd, "EVENT_DATETIME", DbType.DateTime, obj.pEvent_Datetime)
            db.AddInParameter(cmd, "EVENT_DURATION", DbType.Decimal, obj.pEvent_Duration)
            db.AddInParameter(cmd, "FROM_KM", DbType.Decimal, obj.pFrom_Km)
            db.AddInParameter(cmd, "HIGHWAY_CODE", DbType.String, obj.pHighway_Code)
            db.AddInParameter(cmd, "HIGHWAY_DIRECTION_CODE", DbType.String, obj.pHighway_Direction_Code)
            db.AddInParameter(cmd, "TO_KM", DbType.Decimal, obj.pTo_Km)
            db.AddInParameter(cmd, "FID", DbType.Decimal, FID)
            db.AddInParameter(cmd, "OLD_FID", DbType.Decimal, obj.OLD_FID)
            db.AddInParameter(cmd, "USER_MODIFIED", DbType.String, obj.user_modified)
            db.AddInParameter(cmd, "TIMESTAMP_MODIFIED", DbType.DateTime, Now)
            ' SHOW_FLAG is bound to 1, which limits the update to reports that are still shown.
            db.AddInParameter(cmd, "SHOW_FLAG", DbType.Int32, 1)
            db.AddInParameter(cmd, "EXPIRY_DATETIME", DbType.DateTime, obj.pExpiry_Datetime)

            db.AddInParameter(cmd, "FROM_LOCATION", DbType.String, obj.pFrom_Location)
            db.AddInParameter(cmd, "TO_LOCATION", DbType.String, obj.pTo_Location)
            db.ExecuteNonQuery(cmd, trans)

            ' Same colon-to-'@' conversion as Insert, with the same effect on any literal colon.
            strSQL = strSQL.Replace(":", "@")

            cmd = webDB.GetSqlStringCommand(strSQL)
            webDB.AddInParameter(cmd, "ARCHIVE_FLAG", DbType.Decimal, obj.pArchive_Flag)
            webDB.AddInParameter(cmd, "CONGESTION_LEVEL_CODE", DbType.String, obj.pCongestion_Level_Code)
            webDB.AddInParameter(cmd, "EVENT_DATETIME", DbType.DateTime, obj.pEvent_Datetime)
            webDB.AddInParameter(cmd, "EVENT_DURATION", DbType.Decimal, obj.pEvent_Duration)
            webDB.AddInParameter(cmd, "FROM_KM", DbType.Decimal, obj.pFrom_Km)
            webDB.AddInParameter(cmd, "HIGHWAY_CODE", DbType.String, obj.pHighway_Code)
            webDB.AddInParameter(cmd, "HIGHWAY_DIRECTION_CODE", DbType.String, obj.pHighway_Direction_Code)
            webDB.AddInParameter(cmd, "TO_KM", DbType.Decimal, obj.pTo_Km)
            webDB.AddInParameter(cmd, "FID", DbType.Decimal, FID)
            webDB.AddInParameter(cmd, "OLD_FID", DbType.Decimal, obj.OLD_FID)
            webDB.AddInParameter(cmd, "USER_MODIFIED", DbType.String, obj.user_modified)
            webDB.AddInParameter(cmd, "TIMESTAMP_MODIFIED", DbType.DateTime, Now)
            webDB.AddInParameter(cmd, "SHOW_FLAG", DbType.Int32, 1)
            webDB.AddInParameter(cmd, "EXPIRY_DATETIME", DbType.DateTime, obj.pExpiry_Datetime)
            webDB.AddInParameter(cmd, "FROM_LOCATION", DbType.String, obj.pFrom_Location)
            webDB.AddInParameter(cmd, "TO_LOCATION", DbType.String, obj.pTo_Location)
            webDB.ExecuteNonQuery(cmd, transWEB)

            ' dpDB reuses the webDB command and its parameters, as in Insert.
            dpDB.ExecuteNonQuery(cmd, transDP)

            'Update jalan_lebuhraya_wgs table as well
            Dim strSQL2 As String = "delete llmmap.jalan_lebuhraya_wgs where bulkcopy_id=:bulkcopy_id"
            Dim command2 As DbCommand
            command2 = db.GetSqlStringCommand(strSQL2)
            ' Insert and Update write the same number to FID and BULKCOPY_ID, so deleting by
            ' BULKCOPY_ID = OLD_FID removes the segment created for the previous FID.
            db.AddInParameter(command2, "bulkcopy_id", DbType.Decimal, obj.OLD_FID)
            db.ExecuteNonQuery(command2, trans)

            ' Same clipping block as Insert, except that the road-name placeholder is :JALAN.
            Dim strSQL3 As String = "DECLARE " & _
                     "geom_segment MDSYS.SDO_GEOMETRY; " & _
                     "dim_array MDSYS.SDO_DIM_ARRAY; " & _
                     "BEGIN SELECT m.sdo_diminfo into dim_array " & _
                     "from MDSYS.SDO_GEOM_METADATA_TABLE m WHERE " & _
                     "m.sdo_table_name = 'JALAN_LEBUHRAYA_WGS' " & _
                     "AND m.sdo_column_name = 'GEOMETRY'; SELECT SDO_LRS.CLIP_GEOM_SEGMENT" & _
                      "(geometry, dim_array, :KM_FROM, :KM_TO) into geom_segment FROM llmmap." & _
                     "jalan_lebuhraya_wgs WHERE fid = :ORFID; INSERT INTO llmmap.jalan_lebuhraya_wgs " & _
                     "(CLASSID, REVISIONNUMBER, GEOMETRY, NAMA_JALAN, FID, BULKCOPY_ID, CONGESTION_STATUS)" & _
                      " values(4, 0, geom_segment,:JALAN, :FID, :BULKCOPY_ID, :CONGESTION_LEVEL_CODE); END;"
            Dim command3 As DbCommand
            command3 = db.GetSqlStringCommand(strSQL3)
            db.AddInParameter(command3, "ORFID", DbType.Decimal, obj.FID)
            db.AddInParameter(command3, "FID", DbType.Decimal, FID)
            db.AddInParameter(command3, "BULKCOPY_ID", DbType.Decimal, FID)
            db.AddInParameter(command3, "CONGESTION_LEVEL_CODE", DbType.String, obj.pCongestion_Level_Code)
            ' Kilometres become measures by the same factor of 1000 as in Insert; 3.2 km becomes
            ' 3200.
            db.AddInParameter(command3, "KM_FROM", DbType.Decimal, obj.pFrom_Km * 1000)
            db.AddInParameter(command3, "KM_TO", DbType.Decimal, obj.pTo_Km * 1000)
            db.AddInParameter(command3, "JALAN", DbType.String, obj.pStreetName)
            db.ExecuteNonQuery(command3, trans)

            ' Commits in the same order as Insert: main database, then webDB, then dpDB.
            trans.Commit()
            transWEB.Commit()
            transDP.Commit()

            Return 0
        Catch ex As Exception
            trans.Rollback()
            transWEB.Rollback()
            transDP.Rollback()
            ' As in Insert, every failure reaches callers as this single message.
            Throw New Exception("KM out of range!")
        Finally
            cnn.Close()
            cnnWEB.Close()
            cnnDP.Close()
        End Try
    End Function
End Class
