Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>What the list and card pages (issue 3) are read and posted with.</summary>
Friend Module PageForm
    ''' <summary>
    ''' The prefix of control names inside the content placeholder; P &amp; "cboHighway" is the name
    ''' the form posts.
    ''' </summary>
    Friend Const P As String = "ctl00$ContentPlaceHolder1$"

    ''' <summary>
    ''' Takes alternating keys and values; a key given twice keeps its last value, and an odd count
    ''' throws on kv(i + 1).
    ''' </summary>
    Function Pairs(ParamArray kv() As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i As Integer = 0 To kv.Length - 1 Step 2
            d(kv(i)) = kv(i + 1)
        Next
        Return d
    End Function

    ''' <summary>The grid's data rows as cell texts; cell 0 is the name of the row's check box.</summary>
    Function GridRows(ByVal html As String) As List(Of String())
        ' Only rows with an ondblclick attribute count as data rows. A cell starting with an input
        ' gives that input's name; any other cell gives its text with tags removed, entities
        ' decoded and spaces trimmed.
        Return Regex.Matches(html, "<tr[^>]*ondblclick[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match).Select(
            Function(r) Regex.Matches(r.Groups(1).Value, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline).Cast(Of Match).Select(
                Function(td) If(td.Groups(1).Value.StartsWith("<input"), Regex.Match(td.Groups(1).Value, "name=""([^""]*)""").Groups(1).Value,
                                WebUtility.HtmlDecode(Regex.Replace(td.Groups(1).Value, "<[^>]+>", "")).Trim)).ToArray()).ToList()
    End Function

    ''' <summary>Column 9 of the grid: the record ids.</summary>
    Function Ids(ByVal html As String) As List(Of String)
        Return GridRows(html).Select(Function(r) r(9)).ToList()
    End Function

    ''' <summary>Posts a card back as a browser posts its multipart form, file input included (empty
    ''' unless a file is given); SiteClient posts url-encoded forms, which carry no file input.</summary>
    Function PostCard(ByVal c As SiteClient, ByVal html As String, ByVal button As String, ByVal values As Dictionary(Of String, String), Optional ByVal fileName As String = "", Optional ByVal data() As Byte = Nothing) As String
        ' Starts from every field the page's form holds, marks the button as pressed with a value
        ' of "x", then lays the given values over them.
        Dim fields As Dictionary(Of String, String) = SiteClient.FormFields(html)
        fields(button) = "x"
        For Each kv In values
            fields(kv.Key) = kv.Value
        Next
        Dim b As String = Guid.NewGuid.ToString("N")
        Dim body As New IO.MemoryStream
        ' GetByteCount gives the byte length of the UTF-8 text, which differs from the character
        ' count once a value holds a character outside ASCII.
        Dim put = Sub(s As String) body.Write(Text.Encoding.UTF8.GetBytes(s), 0, Text.Encoding.UTF8.GetByteCount(s))
        For Each kv In fields
            put("--" & b & vbCrLf & "Content-Disposition: form-data; name=""" & kv.Key & """" & vbCrLf & vbCrLf & kv.Value & vbCrLf)
        Next
        ' The file part is always sent last, with no bytes when data is Nothing; the CRLF before
        ' the closing boundary ends its body.
        put("--" & b & vbCrLf & "Content-Disposition: form-data; name=""" & P & "FileUpload1""; filename=""" & fileName & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
        If data IsNot Nothing Then body.Write(data, 0, data.Length)
        put(vbCrLf & "--" & b & "--" & vbCrLf)
        ' The action is HTML-decoded, as an &amp; in the attribute would otherwise reach the URL,
        ' and is resolved against the client's last URL; the client's cookies go with it so the
        ' post stays in the same session.
        Dim action As String = WebUtility.HtmlDecode(Regex.Match(html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Dim url As New Uri(New Uri(c.LastUrl), action)
        Using w As New WebClient()
            w.Headers("Content-Type") = "multipart/form-data; boundary=" & b
            w.Headers("Cookie") = c.Cookies.GetCookieHeader(url)
            Return Text.Encoding.UTF8.GetString(w.UploadData(url, body.ToArray))
        End Using
    End Function
End Module

' The congestion list and card (issue 3) in their master pages, through the running site.
Public Class CongestionPagesTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test has its own client and session.
    ''' </summary>
    Private ReadOnly c As New SiteClient()

    ''' <summary>A new card with the highway and then the direction chosen.</summary>
    Private Function NewCard(ByVal direction As String) As String
        ' A direction such as "NKVE-WB" gives "NKVE", the part before the hyphen, which is chosen
        ' first in the highway box before the direction.
        Dim html As String = c.GetPage("Congestion_Management_Card.aspx?action=NEW&from_list=true")
        html = c.PostBack(html, P & "cboHighway", Pairs(P & "cboHighway", direction.Split("-"c)(0)), False)
        Return c.PostBack(html, P & "cboDirection", Pairs(P & "cboDirection", direction), False)
    End Function

    ''' <summary>
    ''' Returns the newest shown report with that From KM and direction, which is why each test uses
    ''' its own KM figures; the Object from Scalar is converted to Integer on return.
    ''' </summary>
    Private Function SaveNew(ByVal direction As String, ByVal fromKm As String, ByVal toKm As String, ByVal duration As String) As Integer
        Assert.Contains("Record saved.", c.PostBack(NewCard(direction), "ctl00$btnSave", Pairs(P & "txtFromKM", fromKm, P & "txtToKM", toKm, P & "txtDuration", duration)))
        Return Scalar("LLM2", "SELECT MAX(FID) FROM CONGESTION_REPORTING WHERE SHOW_FLAG = 1 AND FROM_KM = " & fromKm & " AND HIGHWAY_DIRECTION_CODE = '" & direction & "'")
    End Function

    ''' <summary>
    ''' SHOW_FLAG of the report in each of the three databases, e.g. "1,1,1" when shown in all of
    ''' them and "0,0,0" when retired in all of them; a database with no such row gives a NULL,
    ''' which joins as an empty text.
    ''' </summary>
    Private Shared Function Shown(ByVal fid As Integer) As String
        Return String.Join(",", {"LLM2", "WEBDB_CONN", "DPDB_CONN"}.Select(Function(n) Scalar(n, "SELECT MAX(SHOW_FLAG) FROM CONGESTION_REPORTING WHERE FID = " & fid)))
    End Function

    <Fact>
    Public Sub List_ShowsReportsFiltersAndRefreshes()
        Dim html As String = c.GetPage("Congestion_Management_List.aspx")
        ' Skip(4) compares columns 4 to 10: direction, level, From KM, To KM, status, id and an
        ' empty last cell.
        Assert.Contains(GridRows(html), Function(r) r.Skip(4).SequenceEqual({"Eastbound (to Jalan Duta)", "H", "5.0", "8.0", "Active", "1001", ""}))
        html = c.PostBack(html, P & "cboHighway", Pairs(P & "cboHighway", "KESAS"), False)
        Assert.DoesNotContain("1001", Ids(html))
        ' A From KM of 6 leaves out 1001, whose From KM is 5.0.
        html = c.PostBack(html, P & "cboHighway", Pairs(P & "cboHighway", "All Highways", P & "txtFromKM", "6"), False)
        Assert.DoesNotContain("1001", Ids(html))
        Dim tomorrow As String = Today.AddDays(1).ToString("dd-MMM-yyyy")
        ' A range of tomorrow only matches no report.
        html = c.PostBack(html, P & "txtToDate", Pairs(P & "txtFromKM", "0", P & "txtFromDate", tomorrow, P & "txtToDate", tomorrow), False)
        Assert.Empty(Ids(html))
        ' The search "admin" finds rows whose column 2 reads "ADMIN", so the search does not
        ' depend on case; the dates are cleared with it.
        html = c.PostBack(html, "ctl00$btnSearch", Pairs("ctl00$txtSearch", "admin", P & "txtFromDate", "", P & "txtToDate", ""))
        Assert.Contains("1001", Ids(html))
        Assert.All(GridRows(html), Sub(r) Assert.Equal("ADMIN", r(2)))
        html = c.PostBack(html, P & "chkExpired", Pairs(P & "chkExpired", "on", "ctl00$txtSearch", ""), False)
        Assert.Contains("1000", Ids(html))
        Assert.All(GridRows(html), Sub(r) Assert.Equal("Expired", r(8)))
        ' A Timer1 postback on a freshly loaded list shows 1001 again.
        Assert.Contains("1001", Ids(c.PostBack(c.GetPage("Congestion_Management_List.aspx"), P & "Timer1", Nothing, False)))
    End Sub

    <Fact>
    Public Sub List_MalformedDateSaysSoAndKeepsTheGrid()
        Dim html As String = c.PostBack(c.GetPage("Congestion_Management_List.aspx"), P & "txtToDate", Pairs(P & "txtFromDate", "31-Foo-2020", P & "txtToDate", "01-Jan-2021"), False)
        Assert.Contains("Date From is not valid", html)
        Assert.Contains("1001", Ids(html))
    End Sub

    <Fact>
    Public Sub List_ExpiredBoxKeepsTheSearchText()
        ' A search on a direction code, kept when the expired box is ticked afterwards, so every
        ' row shown is westbound.
        Dim html As String = c.PostBack(c.GetPage("Congestion_Management_List.aspx"), "ctl00$btnSearch", Pairs("ctl00$txtSearch", "NKVE-WB"))
        html = c.PostBack(html, P & "chkExpired", Pairs(P & "chkExpired", "on"), False)
        Assert.Contains("1000", Ids(html))
        Assert.All(GridRows(html), Sub(r) Assert.Equal("Westbound (to Bukit Raja)", r(4)))
    End Sub

    <Fact>
    Public Sub List_DeleteRetiresExpiredReports()
        For Each n In {"LLM2", "WEBDB_CONN", "DPDB_CONN"}
            ' The same expired report, FID 9301, is written in all three databases, so one delete
            ' must retire it in each; the second press then finds nothing to delete.
            Scalar(n, "INSERT INTO CONGESTION_REPORTING (FID, HIGHWAY_CODE, FROM_KM, TO_KM, EXPIRY_DATETIME, SHOW_FLAG) VALUES (9301, 'NKVE', 1, 2, LOCALTIMESTAMP - INTERVAL '1 hour', 1)")
        Next
        Dim html As String = c.PostBack(c.GetPage("Congestion_Management_List.aspx"), P & "btnDelete")
        Assert.Contains("Congestions deleted.", html)
        Assert.Equal("0,0,0", Shown(9301))
        Assert.Contains("No congestions to be deleted.", c.PostBack(html, P & "btnDelete"))
    End Sub

    <Fact>
    Public Sub List_MasterDeleteOfCheckedRows()
        ' A duration of 0 makes the report expire at once; the pause of over a second puts its
        ' expiry time in the past before the list is loaded.
        Dim fid As Integer = SaveNew("KESAS-EB", "26", "27", "0")
        Threading.Thread.Sleep(1500)
        Dim html As String = c.GetPage("Congestion_Management_List.aspx")
        Dim row As String() = GridRows(html).Single(Function(r) r(9) = fid.ToString)
        Assert.Equal("Expired", row(8))
        ' Posting the row's check-box name with "on" ticks it before the master page's delete
        ' button is pressed.
        html = c.PostBack(html, "ctl00$btnDelete", Pairs(row(0), "on"))
        Assert.DoesNotContain(fid.ToString, Ids(html))
        Assert.Equal("0,0,0", Shown(fid))
    End Sub

    <Fact>
    Public Sub Card_NewFillsRoadAndSavesReportWithSegment()
        Dim html As String = NewCard("NKVE-WB")
        Dim hidden = SiteClient.FormFields(html)
        ' Choosing the direction fills the hidden road fields: the segment's FID, its street name
        ' and highway id.
        Assert.Equal({"2", "LEBUHRAYA BARU LEMBAH KLANG", "H01"}, {hidden(P & "hfdFid"), hidden(P & "hfdStreetName"), hidden(P & "hfdHighwayID")})
        ' From KM 12 and To KM 10 are given in reverse; the row is then found with FROM_KM 10 and
        ' TO_KM 12, so the report is stored in ascending order.
        html = c.PostBack(html, "ctl00$btnSave", Pairs(P & "txtFromKM", "12", P & "txtToKM", "10", P & "cboCongestLevel", "M", P & "txtDuration", "60", P & "txtFromLocation", "Sungai Buloh", P & "txtToLocation", "Kota Damansara"))
        Assert.Contains("Record saved.", html)
        Dim fid As Integer = Scalar("LLM2", "SELECT FID FROM CONGESTION_REPORTING WHERE FROM_KM = 10 AND TO_KM = 12 AND FROM_LOCATION = 'Sungai Buloh'")
        Assert.Equal("1,1,1", Shown(fid))
        ' The congestion level M also lands on the road segment of the same FID.
        Assert.Equal("M", Scalar("LLM2", "SELECT CONGESTION_STATUS FROM LLMMAP.JALAN_LEBUHRAYA_WGS WHERE FID = " & fid))
    End Sub

    <Fact>
    Public Sub Card_RefusesEmptyDurationOverlapAndKmOffTheRoad()
        Dim html As String = NewCard("NKVE-EB")
        Assert.Contains("Invalid [Duration]!", c.PostBack(html, "ctl00$btnSave", Pairs(P & "txtFromKM", "6", P & "txtToKM", "7", P & "txtDuration", "")))
        ' The same 6 to 7 KM with a duration overlaps a report already there; the count below
        ' shows neither refused post wrote a row.
        Assert.Contains("Congestion already exist.", c.PostBack(html, "ctl00$btnSave", Pairs(P & "txtFromKM", "6", P & "txtToKM", "7", P & "txtDuration", "60")))
        Assert.Equal(0L, Scalar("LLM2", "SELECT COUNT(*) FROM CONGESTION_REPORTING WHERE FROM_KM = 6"))
        html = c.PostBack(html, "ctl00$btnSaveClose", Pairs(P & "txtFromKM", "90", P & "txtToKM", "91", P & "txtDuration", "60"))
        Assert.Contains("KM out of range!", html)
        ' On an error Save and Close leaves the card open.
        Assert.DoesNotContain("window.close();", html)
    End Sub

    <Fact>
    Public Sub Card_WithAddMarkerAddsAMarkerToo()
        ' Ticking Add Marker posts back first, so the marker fields and file input are on the
        ' page.
        Dim html As String = c.PostBack(NewCard("KESAS-EB"), P & "chkAddMarker", Pairs(P & "chkAddMarker", "on"), False)
        ' A .txt upload is refused, and no marker row is written.
        Assert.Contains("Cannot upload file", PostCard(c, html, "ctl00$btnSave", Pairs(P & "txtFromKM", "28", P & "txtToKM", "29", P & "txtDuration", "30", P & "txtDescription", "Jam notes"), "notes.txt", {65, 66}))
        Assert.Equal(0L, Scalar("LLM2", "SELECT COUNT(*) FROM MAP_MARKER WHERE DESCRIPTION = 'Jam notes'"))
        html = PostCard(c, html, "ctl00$btnSave", Pairs(P & "txtFromKM", "24", P & "txtToKM", "25", P & "txtDuration", "30", P & "txtDescription", "Jam at Kota Kemuning", P & "cboCategory", "LC"), "jam.gif", {71, 73, 70})
        Assert.Contains("Record saved.", html)
        Assert.Equal("jam.gif", Scalar("WEBDB_CONN", "SELECT IMAGE_FILE FROM MAP_MARKER WHERE DESCRIPTION = 'Jam at Kota Kemuning'"))
        ' The same post also saved the congestion report itself.
        Assert.Equal(1L, Scalar("LLM2", "SELECT COUNT(*) FROM CONGESTION_REPORTING WHERE FROM_KM = 24 AND HIGHWAY_DIRECTION_CODE = 'KESAS-EB'"))
        For Each n In {"LLM2", "WEBDB_CONN", "DPDB_CONN"}
            Assert.Equal("LC KESAS", Scalar(n, "SELECT MARKER_CATEGORY || ' ' || HIGHWAY_CODE FROM MAP_MARKER WHERE DESCRIPTION = 'Jam at Kota Kemuning'"))
        Next
    End Sub

    <Fact>
    Public Sub Card_EditOpenedByDoubleClickUpdatesTheReport()
        Dim fid As Integer = SaveNew("KESAS-WB", "14", "15", "60")
        Dim html As String = c.GetPage("Congestion_Management_List.aspx")
        ' hfdRow carries the row's index in the grid and btnRow stands in for the double click;
        ' the reply opens the card by script, and Regex.Unescape undoes the backslash escapes in
        ' that script text.
        html = c.PostBack(html, "ctl00$btnRow", Pairs("ctl00$hfdRow", Ids(html).IndexOf(fid.ToString).ToString))
        Dim url As String = Regex.Unescape(Regex.Match(html, "window\.open\('([^']*)'").Groups(1).Value)
        Assert.Equal("Congestion_Management_Card.aspx?action=EDIT&from_list=true&id=" & fid, url)
        html = c.GetPage(url)
        Assert.Equal({"14", "15", "KESAS-WB"}, {SiteClient.FormFields(html)(P & "txtFromKM"), SiteClient.FormFields(html)(P & "txtToKM"), SiteClient.FormFields(html)(P & "cboDirection")})
        Assert.Contains("Record saved.", c.PostBack(html, "ctl00$btnSave", Pairs(P & "txtToKM", "16")))
        ' Editing writes a new report with a higher FID, found here in DPDB_CONN, and the next
        ' line shows the old one is no longer shown.
        Assert.Equal(1L, Scalar("DPDB_CONN", "SELECT COUNT(*) FROM CONGESTION_REPORTING WHERE FROM_KM = 14 AND TO_KM = 16 AND FID > " & fid))
        Assert.Equal(0L, Scalar("LLM2", "SELECT COUNT(*) FROM CONGESTION_REPORTING WHERE SHOW_FLAG = 1 AND FID = " & fid))
    End Sub

    <Fact>
    Public Sub Cards_ShowALoadErrorAsAnAlert()
        Assert.Contains("integer: \""12\u0027\""')", c.GetPage("Congestion_Management_Card.aspx?action=EDIT&from_list=true&id=12'"))
        Assert.Contains("integer: \""12\u0027\""')", c.GetPage("Map_Marker_Card.aspx?action=EDIT&SOURCE=FORM&ID=12'"))
    End Sub

    <Fact>
    Public Sub Card_DeleteRetiresTheExpiredReportAndCloses()
        Dim fid As Integer = SaveNew("KESAS-WB", "18", "19", "0")
        Threading.Thread.Sleep(1500)
        ' Deleting an expired report from its card closes the window, retires the report in all
        ' three databases and removes its road segment row.
        Dim html As String = c.PostBack(c.GetPage("Congestion_Management_Card.aspx?action=EDIT&from_list=true&id=" & fid), P & "btnDeleteCongestion")
        Assert.Contains("window.close();", html)
        Assert.Equal("0,0,0", Shown(fid))
        Assert.Equal(0L, Scalar("LLM2", "SELECT COUNT(*) FROM LLMMAP.JALAN_LEBUHRAYA_WGS WHERE FID = " & fid))
    End Sub
End Class
