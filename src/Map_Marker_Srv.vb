' Maintains highway map markers. Shared lookup queries return code and description lists, and
' Insert, Update and Delete write a marker to the main database db first. Each of those then
' repeats the change on the webDB and dpDB databases through Insert4Map, Update4Map and
' Delete4Map. When a saved marker has LOCATION_X equal to 0, its coordinates come from its
' kilometre position on the road geometry, using four steps in order: InsertFromToKM stages a
' point in TEMP_MARKER, GetFromToKMSpatial reads it back, UpdateMarkerLocation stores it and
' DeleteTempMarker removes the staging row. A new marker's ID is read after the main insert by
' GetCurrentId, which uses the MAP_MARKER_SEQ sequence.
Imports daltenor.Web.Framework
Imports Microsoft.VisualBasic
Imports System.Data.Common
''' <summary>
''' Implements IBaseSrv through RetrieveDTO, RetrieveDR, RetrieveDS, Insert, Update and Delete; the
''' remaining public members are helpers called by these or by outside code.
''' </summary>
Public Class Map_Marker_Srv
    Inherits BaseSrv
    Implements IBaseSrv

    ''' <summary>
    ''' Joins each marker to its highway profile by HIGHWAY_CODE and formats the three dates as
    ''' DD-MON-YYYY HH24:MI:SS text. The string ends after the join condition with a space, so
    ''' RetrieveDS can append further AND conditions directly.
    ''' </summary>
    Public Const SQL_SELECT_FOR_LIST As String = "SELECT ID,MAP_MARKER.DESCRIPTION,HIGHWAY_PROFILE.DESCRIPTION,TO_CHAR(EVENT_TIMESTAMP,'DD-MON-YYYY HH24:MI:SS')  EVENT_TIMESTAMP ,TO_CHAR(EXPIRY_DATE,'DD-MON-YYYY HH24:MI:SS') EXPIRY_DATE ,TO_CHAR(COMPLETED_DATE,'DD-MON-YYYY HH24:MI:SS') COMPLETED_DATE,'' FROM MAP_MARKER,HIGHWAY_PROFILE WHERE HIGHWAY_PROFILE.CODE =  HIGHWAY_CODE "
    Public Const SQL_DELETE As String = "DELETE FROM MAP_MARKER WHERE ID = :ID"


    ''' <summary>
    ''' Returns every highway code and description, sorted by description. Any failure is rethrown
    ''' as a plain Exception carrying only the original message.
    ''' </summary>
    Public Shared Function RetrieveHighwayProfile() As DataSet
        Try
            Dim lQuery As String
            lQuery = "SELECT CODE,DESCRIPTION FROM HIGHWAY_PROFILE ORDER BY DESCRIPTION"
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            Return db.ExecuteDataSet(oCmd)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns the direction codes for one highway, in no set order; errors are rethrown with Throw
    ''' ex.
    ''' </summary>
    Public Shared Function RetrieveHighwayDirection(ByVal HighwayCode As String) As DataSet
        Try
            Dim lQuery As String
            lQuery = "SELECT CODE,DESCRIPTION FROM HIGHWAY_DIRECTION WHERE HIGHWAY_CODE=:HIGHWAY_CODE"
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            db.AddInParameter(oCmd, "HIGHWAY_CODE", DbType.String, HighwayCode)

            Return db.ExecuteDataSet(oCmd)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns all congestion level codes and descriptions, in no set order.
    ''' </summary>
    Public Shared Function RetrievCongestion() As DataSet
        Try
            Dim lQuery As String
            lQuery = "SELECT CODE,DESCRIPTION FROM VDS_CONGESTION_LEVEL_SETTING"
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            Return db.ExecuteDataSet(oCmd)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Looks up the road-geometry feature ID for a highway and direction; this is the kind of FID
    ''' that InsertFromToKM expects. The result is the first column of the first row, so with no
    ''' matching row the row lookup fails and surfaces as a plain Exception holding only the
    ''' message.
    ''' </summary>
    Public Shared Function RetrievFid(ByVal Highway_Code As String, ByVal Direction_Code As String) As Integer
        Try

            Dim lQuery As String
            lQuery = "SELECT FID FROM JALAN_LEBUHRAYA_WGS WHERE HIGHWAY_CODE=:HIGHWAY_CODE AND DIRECTION_CODE=:DIRECTION_CODE"
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            db.AddInParameter(oCmd, "HIGHWAY_CODE", DbType.String, Highway_Code)
            db.AddInParameter(oCmd, "DIRECTION_CODE", DbType.String, Direction_Code)
            Return db.ExecuteDataSet(oCmd).Tables(0).Rows(0)(0)


        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as RetrievFid but returns the street name column; no match raises a plain
    ''' Exception.
    ''' </summary>
    Public Shared Function RetrievStreetName(ByVal Highway_Code As String, ByVal Direction_Code As String) As String
        Try

            Dim lQuery As String
            lQuery = "SELECT NAMA_JALAN FROM JALAN_LEBUHRAYA_WGS WHERE HIGHWAY_CODE=:HIGHWAY_CODE AND DIRECTION_CODE=:DIRECTION_CODE"
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            db.AddInParameter(oCmd, "HIGHWAY_CODE", DbType.String, Highway_Code)
            db.AddInParameter(oCmd, "DIRECTION_CODE", DbType.String, Direction_Code)
            Return db.ExecuteDataSet(oCmd).Tables(0).Rows(0)(0)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the HIGHWAY_ID of the profile with the given code; an unknown code makes the row
    ''' lookup fail, rethrown as a plain Exception.
    ''' </summary>
    Public Shared Function HighwayId(ByVal Highway_Code As String) As String
        Try
            Dim lQuery As String
            lQuery = "SELECT HIGHWAY_ID FROM HIGHWAY_PROFILE WHERE CODE=:CODE"
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            db.AddInParameter(oCmd, "CODE", DbType.String, Highway_Code)
            Return db.ExecuteDataSet(oCmd).Tables(0).Rows(0)(0)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns incident types with their icon column, sorted by description.
    ''' </summary>
    Public Shared Function RetrieveIncidentTypeProfile() As DataSet
        Try
            Dim lQuery As String
            lQuery = "SELECT CODE,DESCRIPTION,INCIDENT_TYPE_ICON FROM INCIDENT_TYPE_PROFILE ORDER BY DESCRIPTION"
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            Return db.ExecuteDataSet(oCmd)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns marker categories with their icon column, sorted by description; CODE values are
    ''' what MARKER_CATEGORY holds.
    ''' </summary>
    Public Shared Function RetrieveMarkerCategory() As DataSet
        Try
            Dim lQuery As String
            lQuery = "SELECT CODE,DESCRIPTION,MARKER_ICON FROM MAP_MARKER_CATEGORY ORDER BY DESCRIPTION"
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            Return db.ExecuteDataSet(oCmd)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns usernames and names of all users, sorted by name.
    ''' </summary>
    Public Shared Function RetrieveUserProfile() As DataSet
        Try
            Dim lQuery As String
            lQuery = "SELECT USERNAME,NAME FROM USER_PROFILE ORDER BY NAME"
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            Return db.ExecuteDataSet(oCmd)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads one marker by ID for editing, joined to its category to pick up MARKER_ICON, with
    ''' dates already formatted as text. The ID is bound as a string.
    ''' </summary>
    Public Function RetrieveDTO(ByVal param As String) As BaseDTO Implements IBaseSrv.RetrieveDTO
        Dim lQuery As String
        lQuery = "SELECT TO_CHAR(COMPLETED_DATE,'DD-MON-YYYY HH24:MI:SS') COMPLETED_DATE, MAP_MARKER.DESCRIPTION,TO_CHAR(EVENT_TIMESTAMP,'DD-MON-YYYY HH24:MI:SS') EVENT_TIMESTAMP, " +
                    "TO_CHAR(EXPIRY_DATE,'DD-MON-YYYY HH24:MI:SS') EXPIRY_DATE,FROM_KM,TO_KM,HIGHWAY_CODE,HIGHWAY_DIRECTION_CODE," +
                    "IMAGE_FILE,LOCATION_X,LOCATION_Y,MARKER_CATEGORY,SHOW_STATUS,USER_CODE,Map_Marker_Category.MARKER_ICON,Event_Duration FROM MAP_MARKER,Map_Marker_Category WHERE MAP_MARKER.Marker_Category=Map_Marker_Category.CODE AND ID = :ID"

        Dim DTO As New Map_Marker_DTO
        Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
        db.AddInParameter(oCmd, "ID", DbType.String, param)
        ' The reader is opened before the Try, so a failed query propagates directly; once it is
        ' open, Finally closes it even if a field assignment throws.
        Dim dataReader As IDataReader = db.ExecuteReader(oCmd)
        Try
            ' The inner join with Map_Marker_Category drops a marker whose category has no match;
            ' the loop then never runs and an empty DTO is returned. If several rows came back,
            ' each would overwrite the previous one.
            While dataReader.Read
                ' Nullable columns pass through isDBValueNull so DBNull becomes Nothing;
                ' DESCRIPTION and HIGHWAY_CODE are assigned as read.
                DTO.COMPLETED_DATE = isDBValueNull(dataReader("COMPLETED_DATE"))
                DTO.DESCRIPTION = dataReader("DESCRIPTION")
                DTO.EVENT_TIMESTAMP = isDBValueNull(dataReader("EVENT_TIMESTAMP"))
                DTO.EXPIRY_DATE = isDBValueNull(dataReader("EXPIRY_DATE"))
                DTO.HIGHWAY_CODE = dataReader("HIGHWAY_CODE")
                DTO.IMAGE_FILE = isDBValueNull(dataReader("IMAGE_FILE"))
                DTO.LOCATION_X = isDBValueNull(dataReader("LOCATION_X"))
                DTO.LOCATION_Y = isDBValueNull(dataReader("LOCATION_Y"))
                DTO.MARKER_CATEGORY = isDBValueNull(dataReader("MARKER_CATEGORY"))
                DTO.MARKER_ICON = isDBValueNull(dataReader("MARKER_ICON"))
                DTO.SHOW_STATUS = isDBValueNull(dataReader("SHOW_STATUS"))
                DTO.USER_CODE = isDBValueNull(dataReader("USER_CODE"))
                DTO.pFrom_Km = isDBValueNull(dataReader("From_Km"))
                DTO.pTo_Km = isDBValueNull(dataReader("To_Km"))
                ' Stored in pHigwhayDirection, which Insert and Insert4Map send back as
                ' HIGHWAY_DIRECTION_CODE.
                DTO.pHigwhayDirection = isDBValueNull(dataReader("HIGHWAY_DIRECTION_CODE"))
                DTO.Duration = isDBValueNull(dataReader("EVENT_DURATION"))
            End While
        Finally
            dataReader.Close()
        End Try
        Return DTO
    End Function

    ''' <summary>
    ''' Turns DBNull into Nothing and anything else into its String form, since the return type is
    ''' String; numeric columns such as LOCATION_X therefore pass through text before reaching the
    ''' DTO. IIf evaluates both branches, which does no harm here because neither has side effects.
    ''' </summary>
    Public Function isDBValueNull(ByVal [value] As Object) As String
        Return IIf(IsDBNull(value), Nothing, [value])
    End Function

    ''' <summary>
    ''' Deletes by ID in the main database, then in webDB and dpDB through Delete4Map, which runs
    ''' only if the main delete did not throw. Returns 0 on success; the affected-row count is
    ''' ignored, so an unknown ID still returns 0.
    ''' </summary>
    Public Function Delete(ByVal dto As BaseDTO) As Integer Implements IBaseSrv.Delete
        Try
            Dim oCmd As DbCommand = db.GetSqlStringCommand(SQL_DELETE)
            db.AddInParameter(oCmd, "ID", DbType.Int64, DirectCast(dto, Map_Marker_DTO).ID)
            db.ExecuteNonQuery(oCmd)
            Delete4Map(dto)
        Catch ex As Exception
            Throw ex
        End Try
        Return 0
    End Function


    Public Shared Sub Delete4Map(ByVal dto As BaseDTO)
        Try
            ' One command, built by webDB, is executed first on webDB and then on dpDB; if the
            ' webDB call throws, dpDB is not touched.
            Dim oCmd As DbCommand = webDB.GetSqlStringCommand("DELETE FROM MAP_MARKER WHERE ID = @ID")
            webDB.AddInParameter(oCmd, "ID", DbType.Int64, DirectCast(dto, Map_Marker_DTO).ID)
            webDB.ExecuteNonQuery(oCmd)
            dpDB.ExecuteNonQuery(oCmd)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Function Insert(ByVal pDto As BaseDTO) As Integer Implements IBaseSrv.Insert
        Try
            Dim DTO As Map_Marker_DTO = DirectCast(pDto, Map_Marker_DTO)
            Dim lQuery As String
            ' ID is not among the inserted columns; the marker's ID is read afterwards from
            ' MAP_MARKER_SEQ.CURRVAL through GetCurrentId.
            lQuery = mQueryBuilderInsert("MAP_MARKER", "DESCRIPTION,LOCATION_X,LOCATION_Y,IMAGE_FILE,HIGHWAY_CODE,HIGHWAY_DIRECTION_CODE,EVENT_TIMESTAMP,EXPIRY_DATE,USER_CODE,COMPLETED_DATE,MARKER_CATEGORY,SHOW_STATUS,USER_CREATED,USER_MODIFIED,TIMESTAMP_CREATED,TIMESTAMP_MODIFIED,FROM_KM,TO_KM,EVENT_DURATION", 1)
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            db.AddInParameter(oCmd, "DESCRIPTION", DbType.String, DTO.DESCRIPTION)
            db.AddInParameter(oCmd, "LOCATION_X", DbType.Double, DTO.LOCATION_X)
            db.AddInParameter(oCmd, "LOCATION_Y", DbType.Double, DTO.LOCATION_Y)
            db.AddInParameter(oCmd, "FROM_KM", DbType.Decimal, DTO.pFrom_Km)
            db.AddInParameter(oCmd, "TO_KM", DbType.Decimal, DTO.pTo_Km)
            db.AddInParameter(oCmd, "IMAGE_FILE", DbType.String, DTO.IMAGE_FILE)
            db.AddInParameter(oCmd, "HIGHWAY_CODE", DbType.String, DTO.HIGHWAY_CODE)
            db.AddInParameter(oCmd, "HIGHWAY_DIRECTION_CODE", DbType.String, DTO.pHigwhayDirection)
            db.AddInParameter(oCmd, "EVENT_TIMESTAMP", DbType.Date, DTO.EVENT_TIMESTAMP)
            db.AddInParameter(oCmd, "EXPIRY_DATE", DbType.Date, DTO.EXPIRY_DATE)
            db.AddInParameter(oCmd, "USER_CODE", DbType.String, DTO.USER_CODE)
            db.AddInParameter(oCmd, "COMPLETED_DATE", DbType.Date, DTO.COMPLETED_DATE)
            db.AddInParameter(oCmd, "MARKER_CATEGORY", DbType.String, DTO.MARKER_CATEGORY)
            db.AddInParameter(oCmd, "SHOW_STATUS", DbType.String, DTO.SHOW_STATUS)
            db.AddInParameter(oCmd, "USER_CREATED", DbType.String, DTO.user_created)
            db.AddInParameter(oCmd, "USER_MODIFIED", DbType.String, DTO.user_modified)
            ' Creation and modification timestamps both take the application server clock at the
            ' moment of the insert.
            db.AddInParameter(oCmd, "TIMESTAMP_CREATED", DbType.DateTime, Now)
            db.AddInParameter(oCmd, "TIMESTAMP_MODIFIED", DbType.DateTime, Now)
            db.AddInParameter(oCmd, "EVENT_DURATION", DbType.Int32, DTO.Duration)
            db.ExecuteNonQuery(oCmd)
            ' LOCATION_X of 0 is treated as a request to derive coordinates from the kilometre.
            ' Example: pFrom_Km 12.5 on the road with DTO.FID makes InsertFromToKM stage the point
            ' at measure 12500. GetFromToKMSpatial then copies its X and Y into the DTO, and
            ' UpdateMarkerLocation writes them to the new row before the staging row is deleted.
            If (DTO.LOCATION_X = 0) Then
                ' Reads MAP_MARKER_SEQ.CURRVAL, so it depends on the insert above having drawn
                ' from that sequence in the same database session.
                DTO.ID = GetCurrentId()
                InsertFromToKM(DTO.ID, DTO.FID, DTO.pFrom_Km)
                ' LOCATION_X and LOCATION_Y are DTO properties passed ByRef, so VB copies the
                ' values set inside GetFromToKMSpatial back into the DTO after the call. If
                ' nothing was staged, "KM out of range!" leaves Insert here after the main row is
                ' already written, and Insert4Map does not run.
                GetFromToKMSpatial(DTO.ID, DTO.LOCATION_X, DTO.LOCATION_Y)
                UpdateMarkerLocation(DTO.ID, DTO.pFrom_Km, DTO.pTo_Km, DTO.LOCATION_X, DTO.LOCATION_Y)
                DeleteTempMarker(DTO.ID)
            End If
            ' Runs for every successful main insert, copying the marker, with any derived
            ' coordinates, to webDB and dpDB.
            Insert4Map(DTO)

            Return 0
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs one PL/SQL block that locates the point at the given measure along the road geometry
    ''' with feature ID fid and stores it in TEMP_MARKER under markerId, committing inside the
    ''' block. Returns 0, or -1 on any failure without rethrowing. Callers only notice a failure
    ''' when GetFromToKMSpatial then finds no staged row.
    ''' </summary>
    Public Function InsertFromToKM(ByVal markerId As Integer, ByVal fid As Integer, ByVal fromKM As Decimal) As Integer
        Try
            Dim lQuery As String
            lQuery = "DECLARE GEOM_SEGMENT MDSYS.SDO_GEOMETRY;BEGIN SELECT SDO_LRS.LOCATE_PT(A.GEOMETRY, :FROM_KM, 0) INTO GEOM_SEGMENT FROM LLMMAP.JALAN_LEBUHRAYA_WGS A WHERE A.FID = :FID;INSERT INTO TEMP_MARKER VALUES(:ID,GEOM_SEGMENT);COMMIT;END;"
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            ' The kilometre value is scaled by 1000 before use as the measure, so 12.5 becomes
            ' 12500.
            db.AddInParameter(oCmd, "FROM_KM", DbType.Decimal, fromKM * 1000)
            db.AddInParameter(oCmd, "FID", DbType.Decimal, fid)
            db.AddInParameter(oCmd, "ID", DbType.Int32, markerId)
            db.ExecuteNonQuery(oCmd)
            Return 0
        Catch ex As Exception
            Return -1
        End Try

    End Function


    ''' <summary>
    ''' Writes the first vertex of the temporary point geometry into LocationX/LocationY. If
    ''' there is no row (the KM lies beyond the road) or the query fails, it throws "KM out of
    ''' range!".
    ''' </summary>
    Public Function GetFromToKMSpatial(ByVal MarkerId As Integer, ByRef LocationX As Decimal, ByRef LocationY As Decimal)
        Dim lQuery As String = "SELECT R.ID, T.X, T.Y FROM TEMP_MARKER R,TABLE(SDO_UTIL.GETVERTICES(R.GEOMETRY)) T WHERE R.ID =:MARKERID"
        Dim ds As New DataSet
        Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
        db.AddInParameter(oCmd, "MARKERID", DbType.Int32, MarkerId)
        Try
            ds = db.ExecuteDataSet(oCmd)
            ' Columns 1 and 2 are T.X and T.Y; column 0 is R.ID.
            LocationX = ds.Tables(0).Rows(0)(1)
            LocationY = ds.Tables(0).Rows(0)(2)
        Catch ex As Exception
            Throw New Exception("KM out of range!")
        End Try
    End Function

    ''' <summary>
    ''' Writes from/to km and coordinates onto the main-database row with this ID. Returns -1
    ''' instead of throwing, so a failed write does not stop Insert or Update.
    ''' </summary>
    Public Function UpdateMarkerLocation(ByVal markerId As Integer, ByVal fromKM As Decimal, ByVal toKM As Decimal, ByVal LocationX As Decimal, ByVal LocationY As Decimal) As Integer
        Try
            Dim lQuery As String
            lQuery = mQueryBuilderUpdate("MAP_MARKER", "FROM_KM,TO_KM,LOCATION_X,LOCATION_Y", "ID", 1)
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            db.AddInParameter(oCmd, "FROM_KM", DbType.Decimal, fromKM)
            db.AddInParameter(oCmd, "TO_KM", DbType.Decimal, toKM)
            db.AddInParameter(oCmd, "LOCATION_X", DbType.Decimal, LocationX)
            db.AddInParameter(oCmd, "LOCATION_Y", DbType.Decimal, LocationY)
            db.AddInParameter(oCmd, "ID", DbType.Int32, markerId)
            db.ExecuteNonQuery(oCmd)
            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Clears the staging row so TEMP_MARKER keeps nothing for this ID after a calculation;
    ''' otherwise a later recalculation for the same ID would find more than one row to read from.
    ''' </summary>
    Public Function DeleteTempMarker(ByVal markerId As Integer) As Integer
        Try
            Dim lQuery As String
            lQuery = "DELETE TEMP_MARKER WHERE ID=" & markerId
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            db.ExecuteNonQuery(oCmd)
            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Copies a new marker to webDB and dpDB under the same ID as the main row, so Update4Map and
    ''' Delete4Map can later find it by that ID.
    ''' </summary>
    Public Sub Insert4Map(ByVal pDto As BaseDTO)
        Try
            Dim DTO As Map_Marker_DTO = DirectCast(pDto, Map_Marker_DTO)
            Dim lQuery As String
            lQuery = mQueryBuilderInsert("MAP_MARKER", "ID,DESCRIPTION,LOCATION_X,LOCATION_Y,FROM_KM,TO_KM,IMAGE_FILE,HIGHWAY_CODE,EVENT_TIMESTAMP,EXPIRY_DATE,USER_CODE,COMPLETED_DATE,MARKER_CATEGORY,HIGHWAY_DIRECTION_CODE,SHOW_STATUS,MARKER_ICON,EVENT_DURATION,TIMESTAMP_MODIFIED", 0)
            Dim oCmd As DbCommand = webDB.GetSqlStringCommand(lQuery)
            ' The ID written to the display copies is the one the main database's sequence gave
            ' this session's insert.
            DTO.ID = GetCurrentId()
            webDB.AddInParameter(oCmd, "ID", DbType.Int32, DTO.ID)
            webDB.AddInParameter(oCmd, "DESCRIPTION", DbType.String, DTO.DESCRIPTION)
            webDB.AddInParameter(oCmd, "LOCATION_X", DbType.Double, DTO.LOCATION_X)
            webDB.AddInParameter(oCmd, "LOCATION_Y", DbType.Double, DTO.LOCATION_Y)
            webDB.AddInParameter(oCmd, "FROM_KM", DbType.Double, DTO.pFrom_Km)
            webDB.AddInParameter(oCmd, "TO_KM", DbType.Double, DTO.pTo_Km)
            webDB.AddInParameter(oCmd, "IMAGE_FILE", DbType.String, DTO.IMAGE_FILE)
            webDB.AddInParameter(oCmd, "HIGHWAY_CODE", DbType.String, DTO.HIGHWAY_CODE)
            webDB.AddInParameter(oCmd, "EVENT_TIMESTAMP", DbType.Date, DTO.EVENT_TIMESTAMP)
            webDB.AddInParameter(oCmd, "EXPIRY_DATE", DbType.Date, DTO.EXPIRY_DATE)
            webDB.AddInParameter(oCmd, "USER_CODE", DbType.String, DTO.USER_CODE)
            webDB.AddInParameter(oCmd, "COMPLETED_DATE", DbType.Date, DTO.COMPLETED_DATE)
            webDB.AddInParameter(oCmd, "MARKER_CATEGORY", DbType.String, DTO.MARKER_CATEGORY)
            webDB.AddInParameter(oCmd, "HIGHWAY_DIRECTION_CODE", DbType.String, DTO.pHigwhayDirection)
            webDB.AddInParameter(oCmd, "SHOW_STATUS", DbType.String, DTO.SHOW_STATUS)
            ' The icon path is built from the category code, e.g. category ACC gives
            ' ~/Images/Marker/Marker_ACC.png; the main-database insert does not set this column.
            webDB.AddInParameter(oCmd, "MARKER_ICON", DbType.String, "~/Images/Marker/Marker_" & DTO.MARKER_CATEGORY & ".png")
            webDB.AddInParameter(oCmd, "EVENT_DURATION", DbType.String, DTO.Duration)
            webDB.AddInParameter(oCmd, "TIMESTAMP_MODIFIED", DbType.String, DTO.modified_datetime)
            webDB.ExecuteNonQuery(oCmd)
            ' The same command, built by webDB, is executed on dpDB as well; if the webDB call
            ' throws, dpDB gets no row.
            dpDB.ExecuteNonQuery(oCmd)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Has no body, so it returns Nothing.
    ''' </summary>
    Public Function RetrieveDR(ByVal param As String) As IDataReader Implements IBaseSrv.RetrieveDR

    End Function

    ''' <summary>
    ''' An empty param lists every marker. Otherwise param is matched case-insensitively as a
    ''' substring against the marker and highway descriptions, MOBILE_MSG and the three formatted
    ''' dates; for example, jam is bound as %jam%.
    ''' </summary>
    Public Function RetrieveDS(ByVal param As String) As DataSet Implements IBaseSrv.RetrieveDS
        Try
            If param = "" Then
                Return db.ExecuteDataSet(CommandType.Text, SQL_SELECT_FOR_LIST)
            Else

                Dim lQuery As String
                lQuery = SQL_SELECT_FOR_LIST
                ' The opening parenthesis here and the closing one in the last appended line group
                ' the OR terms, so the join condition still applies to every match.
                lQuery &= "AND (UPPER(MAP_MARKER.DESCRIPTION) LIKE UPPER(:DESCRIPTION) "
                lQuery &= "OR UPPER(HIGHWAY_PROFILE.DESCRIPTION) LIKE UPPER(:DESCRIPTION) "
                lQuery &= "OR UPPER(MOBILE_MSG) LIKE UPPER(:DESCRIPTION) "
                lQuery &= "OR UPPER(TO_CHAR(EVENT_TIMESTAMP,'DD-MON-YYYY HH24:MI:SS')) LIKE UPPER(:DESCRIPTION) "
                lQuery &= "OR UPPER(TO_CHAR(EXPIRY_DATE,'DD-MON-YYYY HH24:MI:SS')) LIKE UPPER(:DESCRIPTION) "
                lQuery &= "OR UPPER(TO_CHAR(COMPLETED_DATE,'DD-MON-YYYY HH24:MI:SS')) LIKE UPPER(:DESCRIPTION)) "
                Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
                db.AddInParameter(oCmd, "DESCRIPTION", DbType.String, "%" & param & "%")
                Return db.ExecuteDataSet(oCmd)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Updates the main row by ID. When LOCATION_X is 0, it recalculates the coordinates with the
    ''' same four steps as Insert, using the existing ID, and then repeats the update on webDB and
    ''' dpDB. HIGHWAY_DIRECTION_CODE is not in the updated column list, so the stored direction
    ''' stays as it was.
    ''' </summary>
    Public Function Update(ByVal pDto As BaseDTO) As Integer Implements IBaseSrv.Update
        Try
            Dim DTO As Map_Marker_DTO = DirectCast(pDto, Map_Marker_DTO)
            Dim lQuery As String
            lQuery = mQueryBuilderUpdate("MAP_MARKER", "DESCRIPTION,LOCATION_X,LOCATION_Y,FROM_KM,TO_KM,IMAGE_FILE,HIGHWAY_CODE,EVENT_TIMESTAMP,EXPIRY_DATE,USER_CODE,COMPLETED_DATE,MARKER_CATEGORY,MARKER_ICON,SHOW_STATUS,USER_MODIFIED,TIMESTAMP_MODIFIED,EVENT_DURATION", "ID", 1)
            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            db.AddInParameter(oCmd, "DESCRIPTION", DbType.String, DTO.DESCRIPTION)
            db.AddInParameter(oCmd, "LOCATION_X", DbType.Double, DTO.LOCATION_X)
            db.AddInParameter(oCmd, "LOCATION_Y", DbType.Double, DTO.LOCATION_Y)
            db.AddInParameter(oCmd, "FROM_KM", DbType.Decimal, DTO.pFrom_Km)
            db.AddInParameter(oCmd, "TO_KM", DbType.Decimal, DTO.pTo_Km)
            db.AddInParameter(oCmd, "IMAGE_FILE", DbType.String, DTO.IMAGE_FILE)
            db.AddInParameter(oCmd, "HIGHWAY_CODE", DbType.String, DTO.HIGHWAY_CODE)
            db.AddInParameter(oCmd, "EVENT_TIMESTAMP", DbType.Date, DTO.EVENT_TIMESTAMP)
            db.AddInParameter(oCmd, "EXPIRY_DATE", DbType.Date, DTO.EXPIRY_DATE)
            db.AddInParameter(oCmd, "USER_CODE", DbType.String, DTO.USER_CODE)
            db.AddInParameter(oCmd, "COMPLETED_DATE", DbType.Date, DTO.COMPLETED_DATE)
            db.AddInParameter(oCmd, "MARKER_CATEGORY", DbType.String, DTO.MARKER_CATEGORY)
            db.AddInParameter(oCmd, "MARKER_ICON", DbType.String, DTO.MARKER_ICON)
            db.AddInParameter(oCmd, "SHOW_STATUS", DbType.String, DTO.SHOW_STATUS)
            db.AddInParameter(oCmd, "ID", DbType.String, DTO.ID)
            db.AddInParameter(oCmd, "USER_MODIFIED", DbType.String, DTO.user_modified)
            db.AddInParameter(oCmd, "TIMESTAMP_MODIFIED", DbType.DateTime, Now)
            db.AddInParameter(oCmd, "EVENT_DURATION", DbType.Int32, DTO.Duration)
            db.ExecuteNonQuery(oCmd)
            If (DTO.LOCATION_X = 0) Then
                InsertFromToKM(DTO.ID, DTO.FID, DTO.pFrom_Km)
                GetFromToKMSpatial(DTO.ID, DTO.LOCATION_X, DTO.LOCATION_Y)
                UpdateMarkerLocation(DTO.ID, DTO.pFrom_Km, DTO.pTo_Km, DTO.LOCATION_X, DTO.LOCATION_Y)
                DeleteTempMarker(DTO.ID)
            End If
            Update4Map(DTO)
            Return 0
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes the edited fields to webDB and dpDB by ID. TIMESTAMP_MODIFIED comes from the server
    ''' clock here, whereas Insert4Map takes it from DTO.modified_datetime.
    ''' </summary>
    Public Sub Update4Map(ByVal pDto As BaseDTO)
        Try
            Dim DTO As Map_Marker_DTO = DirectCast(pDto, Map_Marker_DTO)
            Dim lQuery As String
            lQuery = mQueryBuilderUpdate("MAP_MARKER", "DESCRIPTION,LOCATION_X,LOCATION_Y,FROM_KM,TO_KM,IMAGE_FILE,HIGHWAY_CODE,EVENT_TIMESTAMP,EXPIRY_DATE,COMPLETED_DATE,USER_CODE,MARKER_CATEGORY,MARKER_ICON,SHOW_STATUS,EVENT_DURATION,TIMESTAMP_MODIFIED", "ID", 0)
            Dim oCmd As DbCommand = webDB.GetSqlStringCommand(lQuery)

            webDB.AddInParameter(oCmd, "DESCRIPTION", DbType.String, DTO.DESCRIPTION)
            webDB.AddInParameter(oCmd, "LOCATION_X", DbType.Double, DTO.LOCATION_X)
            webDB.AddInParameter(oCmd, "LOCATION_Y", DbType.Double, DTO.LOCATION_Y)
            webDB.AddInParameter(oCmd, "FROM_KM", DbType.Double, DTO.pFrom_Km)
            webDB.AddInParameter(oCmd, "TO_KM", DbType.Double, DTO.pTo_Km)
            webDB.AddInParameter(oCmd, "IMAGE_FILE", DbType.String, DTO.IMAGE_FILE)
            webDB.AddInParameter(oCmd, "HIGHWAY_CODE", DbType.String, DTO.HIGHWAY_CODE)
            webDB.AddInParameter(oCmd, "EVENT_TIMESTAMP", DbType.Date, DTO.EVENT_TIMESTAMP)
            webDB.AddInParameter(oCmd, "EXPIRY_DATE", DbType.Date, DTO.EXPIRY_DATE)
            webDB.AddInParameter(oCmd, "USER_CODE", DbType.String, DTO.USER_CODE)
            webDB.AddInParameter(oCmd, "COMPLETED_DATE", DbType.Date, DTO.COMPLETED_DATE)
            webDB.AddInParameter(oCmd, "MARKER_CATEGORY", DbType.String, DTO.MARKER_CATEGORY)
            webDB.AddInParameter(oCmd, "MARKER_ICON", DbType.String, DTO.MARKER_ICON)
            webDB.AddInParameter(oCmd, "SHOW_STATUS", DbType.String, DTO.SHOW_STATUS)
            webDB.AddInParameter(oCmd, "EVENT_DURATION", DbType.String, DTO.Duration)
            webDB.AddInParameter(oCmd, "TIMESTAMP_MODIFIED", DbType.DateTime, Date.Now)
            webDB.AddInParameter(oCmd, "ID", DbType.String, DTO.ID)

            webDB.ExecuteNonQuery(oCmd)
            ' The command built by webDB is executed again on dpDB; a webDB failure skips dpDB.
            dpDB.ExecuteNonQuery(oCmd)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Returns MAP_MARKER_SEQ.CURRVAL, the sequence value last drawn in the current database
    ''' session; the query fails if that session has not drawn from the sequence yet. The number is
    ''' returned as String and converted by the caller's assignment.
    ''' </summary>
    Public Shared Function GetCurrentId() As String
        Try
            Dim query As String
            query = "SELECT MAP_MARKER_SEQ.CURRVAL FROM DUAL"
            Dim oCmd As DbCommand = db.GetSqlStringCommand(query)
            Return db.ExecuteScalar(oCmd)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Adds a WHERE clause only for filters that are set: a non-blank pDesc as a case-insensitive
    ''' substring, a non-empty pHighway, and the from/to event date bounds. A pMarkerType other than
    ''' ALL adds the category filter. Each clause gets its parameter under the same test further
    ''' down, so both groups of If blocks must change together. Status is Expired once SYSDATE
    ''' passes EXPIRY_DATE, and rows are sorted by EXPIRY_DATE.
    ''' </summary>
    Public Function Retrieve(ByVal pDesc As String, ByVal pHighway As String, ByVal pMarkerType As String, ByVal pFromDate As String, ByVal pToDate As String) As DataSet
        Dim lQuery As String = "  SELECT Map_Marker.TIMESTAMP_MODIFIED,Map_Marker.USER_MODIFIED,Map_Marker.Description, HIGHWAY_PROFILE.DESCRIPTION As Highway,Marker_Category,Event_Timestamp,EXPIRY_DATE, case when SYSDATE>EXPIRY_DATE then 'Expired' else 'Active' end  as Status,ID FROM  Map_Marker,HIGHWAY_PROFILE WHERE HIGHWAY_PROFILE.CODE =  Highway_Code "
        ' Members are called on pDesc, pHighway, pFromDate and pToDate, so Nothing in any of them
        ' throws. pMarkerType is compared with <>, which treats Nothing as an empty string and so
        ' still adds the category filter.
        If pDesc.Trim.Length > 0 Then
            lQuery &= " AND UPPER(Map_Marker.Description) LIKE UPPER(:Description) "
        End If
        If pHighway.Length > 0 Then
            lQuery &= " AND HIGHWAY_PROFILE.CODE = :HIGHWAY_CODE "
        End If
        If pMarkerType <> "ALL" Then
            lQuery &= " AND Marker_Category = :Marker_Category "
        End If
        If pFromDate.Length > 0 Then
            lQuery &= " AND Event_Timestamp >= :Event_Date_From "
        End If
        If pToDate.Length > 0 Then
            lQuery &= " AND Event_Timestamp <= :Event_Date_To "
        End If
        lQuery &= " ORDER BY EXPIRY_DATE ASC "
        Try

            Dim oCmd As DbCommand = db.GetSqlStringCommand(lQuery)
            ' The Length is used as a Boolean; any non-zero length is True, matching the test that
            ' added the clause.
            If pDesc.Trim.Length Then
                db.AddInParameter(oCmd, "Description", DbType.String, "%" & pDesc & "%")
            End If
            If pMarkerType <> "ALL" Then
                db.AddInParameter(oCmd, "Marker_Category", DbType.String, pMarkerType)
            End If
            If pHighway.Length > 0 Then
                db.AddInParameter(oCmd, "HIGHWAY_CODE", DbType.String, pHighway)
            End If
            If pFromDate.Length > 0 Then
                db.AddInParameter(oCmd, "Event_Date_From", DbType.Date, pFromDate)
            End If
            If pToDate.Length > 0 Then
                db.AddInParameter(oCmd, "Event_Date_To", DbType.Date, pToDate)
            End If

            Return db.ExecuteDataSet(oCmd)


        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Sets EXPIRY_STATUS to 0 on markers past their expiry date in webDB and then dpDB, each with
    ''' its own command. Any exception is caught and dropped, so a webDB failure also skips dpDB
    ''' without telling the caller.
    ''' </summary>
    Public Shared Sub mUpadateExpiredMarkers()
        Try
            Dim lQuery As String = "UPDATE MAP_MARKER SET EXPIRY_STATUS=0 WHERE GETDATE() > EXPIRY_DATE"
            Dim oCmd As DbCommand = webDB.GetSqlStringCommand(lQuery)
            webDB.ExecuteNonQuery(oCmd)
            oCmd = dpDB.GetSqlStringCommand(lQuery)
            dpDB.ExecuteNonQuery(oCmd)
        Catch ex As Exception

        End Try
    End Sub

End Class
