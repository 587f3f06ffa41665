''' <summary>
''' Tests that drive Congest_Mngt_Srv against live databases and check each step by querying the
''' LLM2, WEBDB_CONN and DPDB_CONN connections. Report builds the input a test inserts or updates,
''' Fids pulls the FID column from a listing, and Segment reads back the clipped map segment for a
''' FID. Segment returns start and end measures plus congestion status as one string, or Nothing
''' once the segment is gone. The tests rely on rows with FIDs 1000, 1001 and 1002 already present,
''' and on NKVE and KESAS road geometry. Within a test the steps must run in order, because later
''' checks read FIDs that earlier calls created.
''' </summary>
Public Class CongestionSrvTests

    ''' <summary>A report as Congestion_Management_Card fills it.</summary>
    Private Shared Function Report(ByVal hw As String, ByVal dir As String, ByVal fromKm As Decimal, ByVal toKm As Decimal, ByVal expiryMinutes As Double) As Congest_Mngt_DTO
        ' FID and street name are looked up from highway and direction. The event starts ten
        ' minutes ago and expires expiryMinutes from now, so a negative value gives a report that
        ' has already expired.
        Return New Congest_Mngt_DTO With {.pHighway_Code = hw, .pHighway_Direction_Code = dir,
            .FID = Map_Marker_Srv.RetrievFid(hw, dir), .pStreetName = Map_Marker_Srv.RetrievStreetName(hw, dir),
            .pFrom_Km = fromKm, .pTo_Km = toKm, .pCongestion_Level_Code = "H", .pEvent_Duration = 60,
            .pEvent_Datetime = Now.AddMinutes(-10), .pExpiry_Datetime = Now.AddMinutes(expiryMinutes),
            .user_created = "TESTER", .user_modified = "TESTER", .pFrom_Location = "A", .pTo_Location = "B"}
    End Function

    Private Shared Function Fids(ByVal ds As DataSet) As List(Of Integer)
        Return ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("FID"))).ToList()
    End Function

    Private Shared Function Segment(ByVal fid As Integer) As Object
        ' The FID must match both FID and BULKCOPY_ID, so only the segment written for that report
        ' is found. Its measures are scaled, so KM 20 to 22 reads "20000-22000".
        Return Scalar("LLM2", "SELECT ST_M(ST_StartPoint(GEOMETRY)) || '-' || ST_M(ST_EndPoint(GEOMETRY)) || ' ' || CONGESTION_STATUS FROM LLMMAP.JALAN_LEBUHRAYA_WGS WHERE FID = " & fid & " AND BULKCOPY_ID = " & fid)
    End Function

    <Fact>
    Public Sub InsertCheckRetrieveUpdateAndList()
        Dim srv As New Congest_Mngt_Srv
        Dim d = Report("NKVE", "NKVE-EB", 20, 22, 60)
        Assert.False(srv.CheckIfExist(d))
        ' A return of 0 marks a successful insert, and a copy is expected in both other databases.
        Assert.Equal(0, srv.Insert(d))
        Dim fid As Integer = Scalar("LLM2", "SELECT FID FROM CONGESTION_REPORTING WHERE FROM_KM = 20 AND SHOW_FLAG = 1")
        Assert.True(fid >= 1000)
        Assert.Equal("20000-22000 H", Segment(fid))
        For Each c In {"WEBDB_CONN", "DPDB_CONN"}
            Assert.Equal(1L, Scalar(c, "SELECT COUNT(*) FROM CONGESTION_REPORTING WHERE FROM_KM = 20 AND TO_KM = 22 AND FID = " & fid))
        Next
        ' The range 21-23 overlaps the stored 20-22 on the same direction, so it counts as
        ' existing; the same range on the opposite direction does not.
        Assert.True(srv.CheckIfExist(Report("NKVE", "NKVE-EB", 21, 23, 60)))
        Assert.False(srv.CheckIfExist(Report("NKVE", "NKVE-WB", 21, 23, 60)))

        Dim r As Congest_Mngt_DTO = srv.RetrieveDTO(fid)
        Assert.Equal({"NKVE-EB", "20", "22", "H"}, {r.pHighway_Direction_Code, r.pFrom_Km.ToString(), r.pTo_Km.ToString(), r.pCongestion_Level_Code})

        ' Update with OLD_FID replaces the report: a larger FID is issued and the old segment is
        ' removed.
        d.OLD_FID = fid : d.pFrom_Km = 23 : d.pTo_Km = 24
        Assert.Equal(0, srv.Update(d))
        Dim newFid As Integer = Scalar("LLM2", "SELECT FID FROM CONGESTION_REPORTING WHERE FROM_KM = 23 AND SHOW_FLAG = 1")
        Assert.True(newFid > fid)
        Assert.Null(Segment(fid))
        Assert.Equal("23000-24000 H", Segment(newFid))
        Assert.Equal(1L, Scalar("DPDB_CONN", "SELECT COUNT(*) FROM CONGESTION_REPORTING WHERE FROM_KM = 23 AND FID = " & newFid))

        Assert.Contains(newFid, Fids(srv.RetrieveDS("N")))
        Assert.Contains(1000, Fids(srv.RetrieveDS("Y")))
        ' The highway, direction and KM 0-100 filters keep newFid and 1001 but drop 1002.
        Dim shown = Fids(srv.RetrieveDS("N", "", "", "", "NKVE", "NKVE-EB", 0, 100))
        Assert.Contains(newFid, shown) : Assert.Contains(1001, shown) : Assert.DoesNotContain(1002, shown)
        ' "tester" finds reports created by "TESTER", and the range 23..23 keeps only the report
        ' starting at KM 23.
        Assert.Equal({newFid}, Fids(srv.RetrieveDS("N", "tester", "", "", "ALL HIGHWAYS", "", 23, 23)))
        Dim expired = Fids(srv.RetrieveDS("Y", "", Today.AddDays(-1).ToString("dd-MMM-yyyy"), Today.ToString("dd-MMM-yyyy"), "ALL HIGHWAYS", "", 0, 100))
        Assert.Contains(1002, expired) : Assert.DoesNotContain(1000, expired)
    End Sub

    <Fact>
    Public Sub KmBeyondTheRoadOrNoRoadFails()
        Dim srv As New Congest_Mngt_Srv
        ' KM 40-41 lies beyond the NKVE-EB road, so the insert throws and nothing is written.
        Assert.Equal("KM out of range!", Assert.Throws(Of Exception)(Function() srv.Insert(Report("NKVE", "NKVE-EB", 40, 41, 60))).Message)
        Dim noRoad = Report("NKVE", "NKVE-EB", 1.5D, 2, 60)
        ' FID 99 has no road to clip, which fails with the same message.
        noRoad.FID = 99
        Assert.Equal("KM out of range!", Assert.Throws(Of Exception)(Function() srv.Insert(noRoad)).Message)
        Assert.Equal(0L, Scalar("WEBDB_CONN", "SELECT COUNT(*) FROM CONGESTION_REPORTING WHERE FROM_KM IN (40, 1.5)"))
        Assert.Equal(0L, Scalar("LLM2", "SELECT COUNT(*) FROM CONGESTION_REPORTING WHERE FROM_KM IN (40, 1.5)"))
        ' An update that cannot clip its new segment keeps the report and its old segment.
        Dim d = Report("KESAS", "KESAS-WB", 8, 9, 60)
        Assert.Equal(0, srv.Insert(d))
        d.OLD_FID = Scalar("LLM2", "SELECT FID FROM CONGESTION_REPORTING WHERE HIGHWAY_DIRECTION_CODE = 'KESAS-WB' AND FROM_KM = 8")
        d.pTo_Km = 90
        ' KM 8 to 90 cannot be clipped, so the update throws and the old segment stays.
        Assert.Equal("KM out of range!", Assert.Throws(Of Exception)(Function() srv.Update(d)).Message)
        Assert.Equal("8000-9000 H", Segment(d.OLD_FID))
    End Sub

    <Fact>
    Public Sub DeleteRetiresExpiredReports()
        Dim srv As New Congest_Mngt_Srv
        ' An expiry of -1 minute makes the report expired from the start.
        Assert.Equal(0, srv.Insert(Report("KESAS", "KESAS-EB", 3, 4, -1)))
        Dim fid As Integer = Scalar("LLM2", "SELECT FID FROM CONGESTION_REPORTING WHERE HIGHWAY_DIRECTION_CODE = 'KESAS-EB' AND FROM_KM = 3")
        Assert.Contains(fid.ToString(), srv.GetFIDstr().Split(","c))
        ' Delete with an empty DTO retires every expired report: it returns 0, drops the segment
        ' and sets SHOW_FLAG to 0 in all three databases.
        Assert.Equal(0, srv.Delete(New Congest_Mngt_DTO))
        Assert.Null(Segment(fid))
        For Each c In {"LLM2", "WEBDB_CONN", "DPDB_CONN"}
            Assert.Equal(0, Scalar(c, "SELECT MAX(SHOW_FLAG) FROM CONGESTION_REPORTING WHERE FID = " & fid))
        Next
        Assert.Null(srv.GetFIDstr())
        ' With nothing left to retire, GetFIDstr gives Nothing and Delete returns 1.
        Assert.Equal(1, srv.Delete(New Congest_Mngt_DTO))
    End Sub

End Class
