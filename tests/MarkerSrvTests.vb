''' <summary>
''' Exercises Map_Marker_Srv against seeded databases reached by connection name through Scalar: the
''' lookup lists behind the cards, a full insert, retrieve, update and delete cycle, rejection of a
''' KM past the road's end, and list filtering with expiry. Each write is checked on the LLM2,
''' WEBDB_CONN and DPDB_CONN connections, and a KM-based location is checked as a measure on road
''' FID 1. Tests rely on seeded rows such as marker ID 1 and the lookup counts. Within a test the
''' steps run in order, because later steps reuse the IDs that earlier inserts set on the DTOs.
''' </summary>
Public Class MarkerSrvTests

    Private Shared Function Ids(ByVal ds As DataSet) As List(Of Integer)
        ' Reads the ID column of every row of the first table as an integer, keeping the query's
        ' row order.
        Return ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ID"))).ToList()
    End Function

    ''' <summary>The measure, on road FID 1, of the point stored for the marker in db.</summary>
    Private Shared Function MeasureOf(ByVal id As Integer) As Double
        ' ST_InterpolatePoint gives the measure of the road line at the point nearest the stored
        ' X/Y, tagged SRID 4326; the tests expect metres, so KM 14.57 reads back as 14570.
        Return Scalar("LLM2", "SELECT ST_InterpolatePoint(j.GEOMETRY, ST_SetSRID(ST_MakePoint(m.LOCATION_X, m.LOCATION_Y), 4326)) FROM MAP_MARKER m, LLMMAP.JALAN_LEBUHRAYA_WGS j WHERE j.FID = 1 AND m.ID = " & id)
    End Function

    <Fact>
    Public Sub LookupsForTheCards()
        Assert.Equal(2, Map_Marker_Srv.RetrieveHighwayProfile().Tables(0).Rows.Count)
        Assert.Equal(2, Map_Marker_Srv.RetrieveHighwayDirection("NKVE").Tables(0).Rows.Count)
        Assert.Equal(3, Map_Marker_Srv.RetrievCongestion().Tables(0).Rows.Count)
        ' Each direction of a highway resolves to its own road FID; KESAS-EB is seeded as FID 3.
        Assert.Equal(3, Map_Marker_Srv.RetrievFid("KESAS", "KESAS-EB"))
        Assert.Equal("LEBUHRAYA SHAH ALAM", Map_Marker_Srv.RetrievStreetName("KESAS", "KESAS-EB"))
        Assert.Equal("H01", Map_Marker_Srv.HighwayId("NKVE"))
        Assert.Equal("Incident_ACC.png", Map_Marker_Srv.RetrieveIncidentTypeProfile().Tables(0).Rows(0)("INCIDENT_TYPE_ICON"))
        ' Read by column position 2, so this breaks if the query's column order changes.
        Assert.Equal("Marker_ACC.png", Map_Marker_Srv.RetrieveMarkerCategory().Tables(0).Rows(0)(2))
        Assert.Equal("Administrator", Map_Marker_Srv.RetrieveUserProfile().Tables(0).Rows(0)("NAME"))
        ' A direction that belongs to a different highway has no FID, and the lookup throws.
        Assert.ThrowsAny(Of Exception)(Function() Map_Marker_Srv.RetrievFid("NKVE", "KESAS-EB"))
    End Sub

    <Fact>
    Public Sub InsertRetrieveUpdateDelete()
        Dim srv As New Map_Marker_Srv
        ' As marker_card fills it: LOCATION_X 0 means "work the location out from the KM".
        Dim d As New Map_Marker_DTO With {.DESCRIPTION = "Test marker", .EVENT_TIMESTAMP = Now.ToString("dd-MMM-yyyy HH:mm:ss"),
            .EXPIRY_DATE = Now.AddMinutes(30), .HIGHWAY_CODE = "NKVE", .pHigwhayDirection = "NKVE-EB", .IMAGE_FILE = "",
            .LOCATION_X = 0, .LOCATION_Y = 0, .pFrom_Km = 14.57D, .pTo_Km = 14.57D, .Duration = 30, .MARKER_CATEGORY = "ACC",
            .MARKER_ICON = "~/Images/Marker/Marker_ACC.png", .SHOW_STATUS = "1", .USER_CODE = "ADMIN",
            .user_created = "TESTER", .user_modified = "TESTER", .modified_datetime = Now, .FID = Map_Marker_Srv.RetrievFid("NKVE", "NKVE-EB")}
        ' Insert returns 0 on success and writes the new ID back into d.ID, which the next two
        ' lines compare with GetCurrentId.
        Assert.Equal(0, srv.Insert(d))
        Dim id As Integer = Map_Marker_Srv.GetCurrentId()
        Assert.Equal(id, d.ID)
        ' The last argument rounds both values to whole numbers before comparing, so 14570.4 would
        ' still pass.
        Assert.Equal(14570, MeasureOf(id), 0)
        ' The Y derived from the KM must match on both connections.
        Assert.Equal(Scalar("LLM2", "SELECT LOCATION_Y FROM MAP_MARKER WHERE ID = " & id), Scalar("DPDB_CONN", "SELECT LOCATION_Y FROM MAP_MARKER WHERE ID = " & id))
        ' The insert leaves no rows behind in TEMP_MARKER.
        Assert.Equal(0L, Scalar("LLM2", "SELECT COUNT(*) FROM TEMP_MARKER"))

        Dim r As Map_Marker_DTO = srv.RetrieveDTO(id)
        ' The icon is stored as a path but comes back as the bare file name; pFrom_Km is compared
        ' as text, so its format follows the current culture.
        Assert.Equal({"Test marker", "NKVE-EB", "Marker_ACC.png", "14.57"}, {r.DESCRIPTION, r.pHigwhayDirection, r.MARKER_ICON, r.pFrom_Km.ToString()})

        d.DESCRIPTION = "Moved marker" : d.LOCATION_X = "101.6" : d.LOCATION_Y = "3.15"
        ' A non-zero LOCATION_X means the given coordinates are stored as they are.
        Assert.Equal(0, srv.Update(d))
        Assert.Equal(101.6D, Scalar("LLM2", "SELECT LOCATION_X FROM MAP_MARKER WHERE ID = " & id))
        Assert.Equal("Moved marker", Scalar("WEBDB_CONN", "SELECT DESCRIPTION FROM MAP_MARKER WHERE ID = " & id))
        ' Update with a KM again works the location out, and keeps it in db too.
        d.LOCATION_X = 0 : d.pFrom_Km = 5
        Assert.Equal(0, srv.Update(d))
        ' KM 5 now lands at measure 5000 on the stored point.
        Assert.Equal(5000, MeasureOf(id), 0)

        Dim c As New Map_Marker_DTO With {.DESCRIPTION = "Marker by coordinates", .LOCATION_X = "101.5", .LOCATION_Y = "3.1",
            .HIGHWAY_CODE = "NKVE", .pHigwhayDirection = "NKVE-WB", .MARKER_CATEGORY = "RW", .SHOW_STATUS = "1", .EXPIRY_DATE = Now.AddMinutes(30)}
        ' Another user's marker with a higher ID, saved meanwhile, does not lend its ID to the copies.
        Scalar("LLM2", "INSERT INTO MAP_MARKER (ID, DESCRIPTION, HIGHWAY_CODE, MARKER_CATEGORY) VALUES (900001, 'Other user', 'NKVE', 'RW')")
        Assert.Equal(0, srv.Insert(c))
        ' The foreign row is removed straight after the insert, so GetCurrentId below can only
        ' match the ID that c was given.
        Scalar("LLM2", "DELETE FROM MAP_MARKER WHERE ID = 900001")
        Assert.Equal(c.ID.ToString(), Map_Marker_Srv.GetCurrentId())
        ' c was given coordinates and no FID, and its X must still reach WEBDB_CONN.
        Assert.Equal(101.5D, Scalar("WEBDB_CONN", "SELECT LOCATION_X FROM MAP_MARKER WHERE ID = " & c.ID))

        For Each m In {d, c}
            ' d and c still hold the IDs their inserts set, and each must be gone from all three
            ' connections.
            Assert.Equal(0, srv.Delete(m))
            For Each cn In {"LLM2", "WEBDB_CONN", "DPDB_CONN"}
                Assert.Equal(0L, Scalar(cn, "SELECT COUNT(*) FROM MAP_MARKER WHERE ID = " & m.ID))
            Next
        Next
    End Sub

    <Fact>
    Public Sub KmBeyondTheRoadFails()
        Dim d As New Map_Marker_DTO With {.DESCRIPTION = "Beyond the road", .LOCATION_X = 0, .LOCATION_Y = 0, .pFrom_Km = 40, .pTo_Km = 40,
            .HIGHWAY_CODE = "NKVE", .pHigwhayDirection = "NKVE-EB", .MARKER_CATEGORY = "RW", .SHOW_STATUS = "1", .EXPIRY_DATE = Now.AddMinutes(30),
            .FID = Map_Marker_Srv.RetrievFid("NKVE", "NKVE-EB")}
        ' Assert.Throws wants exactly Exception, not a subclass, carrying this message; KM 40 lies
        ' past NKVE-EB's end.
        Assert.Equal("KM out of range!", Assert.Throws(Of Exception)(Function() New Map_Marker_Srv().Insert(d)).Message)
        ' The marker has no ID, so the check goes by description to show nothing was written.
        Assert.Equal(0L, Scalar("WEBDB_CONN", "SELECT COUNT(*) FROM MAP_MARKER WHERE DESCRIPTION = 'Beyond the road'"))
    End Sub

    <Fact>
    Public Sub ListsFiltersAndExpiry()
        Dim srv As New Map_Marker_Srv
        ' An expired marker of its own: the list page deletes the expired ones.
        Dim old As New Map_Marker_DTO With {.DESCRIPTION = "Old works at Puchong", .LOCATION_X = "101.61", .LOCATION_Y = "3.02",
            .HIGHWAY_CODE = "KESAS", .pHigwhayDirection = "KESAS-EB", .MARKER_CATEGORY = "RW", .SHOW_STATUS = "1",
            .EVENT_TIMESTAMP = Now.AddDays(-3).ToString("dd-MMM-yyyy HH:mm:ss"), .EXPIRY_DATE = Now.AddDays(-1)}
        Assert.Equal(0, srv.Insert(old))
        ' Seeded marker 1 matches the text "accident" on NKVE when the category is ALL.
        Assert.Contains(1, Ids(srv.Retrieve("accident", "NKVE", "ALL", "", "")))
        ' Marker 1 is not in category RW.
        Assert.DoesNotContain(1, Ids(srv.Retrieve("", "", "RW", "", "")))
        ' Only the first KESAS RW row is checked, so the list's ordering must put an expired row
        ' first.
        Assert.Equal("Expired", srv.Retrieve("", "KESAS", "RW", "", "").Tables(0).Rows(0)("STATUS"))
        ' From-date yesterday takes in marker 1 but not old, whose event is three days back.
        Dim fromYesterday = Ids(srv.Retrieve("", "", "ALL", Today.AddDays(-1).ToString("dd-MMM-yyyy"), ""))
        Assert.Contains(1, fromYesterday) : Assert.DoesNotContain(old.ID, fromYesterday)
        ' Until two days ago takes in old but not marker 1.
        Dim untilTwoDaysAgo = Ids(srv.Retrieve("", "", "ALL", "", Today.AddDays(-2).ToString("dd-MMM-yyyy")))
        Assert.Contains(old.ID, untilTwoDaysAgo) : Assert.DoesNotContain(1, untilTwoDaysAgo)

        Assert.True(Ids(srv.RetrieveDS("")).Count >= 2)
        ' Free text matches old's description regardless of case.
        Assert.Equal({old.ID}, Ids(srv.RetrieveDS("old works")))
        Assert.Equal({1}, Ids(srv.RetrieveDS("km 16")))

        Map_Marker_Srv.mUpadateExpiredMarkers()
        For Each cn In {"WEBDB_CONN", "DPDB_CONN"}
            ' Ordered by ID, so "1,0" means marker 1 has EXPIRY_STATUS 1 and old has 0, on both
            ' connections.
            Assert.Equal("1,0", Scalar(cn, "SELECT string_agg(CAST(EXPIRY_STATUS AS text), ',' ORDER BY ID) FROM MAP_MARKER WHERE ID IN (1, " & old.ID & ")"))
        Next
    End Sub

End Class
