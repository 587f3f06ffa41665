Imports System.Net
Imports System.Text.RegularExpressions

' The active event list and the marker card (issue 3) in their master pages, through the running site.
Public Class MarkerPagesTests
    Private ReadOnly c As New SiteClient()
    ''' <summary>
    ''' LLM2 comes first on purpose: Count reports in this order, and Skip(1) relies on it to reach
    ''' only the two display databases.
    ''' </summary>
    Private Shared ReadOnly Dbs() As String = {"LLM2", "WEBDB_CONN", "DPDB_CONN"}

    ''' <summary>A marker on NKVE eastbound at KM 16 in the three databases, expiring after interval.</summary>
    Private Shared Function AddMarker(ByVal description As String, ByVal interval As String) As String
        ' LLM2 assigns the ID through RETURNING ID, and the same ID is then copied into the
        ' display databases with fewer columns. interval is an interval literal, such as '1 day'
        ' or '-1 minute'; a negative value gives a marker that has already expired.
        Dim id As String = Scalar("LLM2", "INSERT INTO MAP_MARKER (DESCRIPTION, HIGHWAY_CODE, HIGHWAY_DIRECTION_CODE, MARKER_CATEGORY, SHOW_STATUS, EVENT_TIMESTAMP, EXPIRY_DATE, COMPLETED_DATE, FROM_KM, TO_KM, EVENT_DURATION, IMAGE_FILE) " &
            "VALUES ('" & description & "', 'NKVE', 'NKVE-EB', 'RW', '0', LOCALTIMESTAMP(0), LOCALTIMESTAMP(0) + INTERVAL '" & interval & "', LOCALTIMESTAMP(0), 16, 16, 60, 'crash.png') RETURNING ID").ToString
        For Each n In {"WEBDB_CONN", "DPDB_CONN"}
            Scalar(n, "INSERT INTO MAP_MARKER (ID, DESCRIPTION, HIGHWAY_CODE, EXPIRY_DATE) VALUES (" & id & ", '" & description & "', 'NKVE', LOCALTIMESTAMP(0) + INTERVAL '" & interval & "')")
        Next
        Return id
    End Function

    Private Shared Function Count(ByVal where As String) As String
        ' Counts are joined in Dbs order, so "1,1,0" would mean the row is missing only from
        ' DPDB_CONN.
        Return String.Join(",", Dbs.Select(Function(n) Scalar(n, "SELECT COUNT(*) FROM MAP_MARKER WHERE " & where)))
    End Function

    ''' <summary>A new marker card with NKVE eastbound chosen.</summary>
    Private Function NewCard(Optional ByVal query As String = "") As String
        Dim html As String = c.GetPage("Map_Marker_Card.aspx?action=NEW" & query)
        ' The direction is posted on the page returned by the highway postback, not on the first
        ' page.
        html = c.PostBack(html, P & "cboHighway", Pairs(P & "cboHighway", "NKVE"), False)
        Return c.PostBack(html, P & "cboDirection", Pairs(P & "cboDirection", "NKVE-EB"), False)
    End Function

    <Fact>
    Public Sub List_ShowsMarkersFiltersAndOpensTheCard()
        Dim html As String = c.GetPage("Active_Event_List.aspx")
        ' Column 9 holds the marker ID, and row 1 is the seeded Subang accident; columns 3, 4, 5
        ' and 8 hold description, highway name, category and status.
        Dim row As String() = GridRows(html).Single(Function(r) r(9) = "1")
        Assert.Equal({"Accident near Subang toll", "New Klang Valley Expressway", "ACC", "Active"}, {row(3), row(4), row(5), row(8)})
        Assert.Matches("^\d\d-\w{3}-\d{4} \d\d:\d\d:\d\d$", row(6))
        Assert.DoesNotContain("1", Ids(c.PostBack(html, P & "ddlHighway", Pairs(P & "ddlHighway", "KESAS"), False)))
        Assert.DoesNotContain("1", Ids(c.PostBack(html, P & "ddlMarkerType", Pairs(P & "ddlMarkerType", "RW"), False)))
        Dim tomorrow As String = Today.AddDays(1).ToString("dd-MMM-yyyy")
        ' A from-date of tomorrow leaves no rows, and an impossible date such as 31-Feb raises an
        ' alert instead.
        Assert.Empty(Ids(c.PostBack(html, P & "txtFromDate", Pairs(P & "txtFromDate", tomorrow), False)))
        Assert.Contains("alert('Error: ", c.PostBack(html, P & "txtFromDate", Pairs(P & "txtFromDate", "31-Feb-2024"), False))
        ' The lowercase "subang" still finds the marker, so the search ignores case.
        html = c.PostBack(html, "ctl00$btnSearch", Pairs("ctl00$txtSearch", "subang"))
        Assert.Equal({"1"}, Ids(html))
        ' hfdRow 0 picks the first grid row, and the response opens its card in EDIT mode. The URL
        ' is escaped inside the script, hence Regex.Unescape.
        html = c.PostBack(html, "ctl00$btnRow", Pairs("ctl00$hfdRow", "0"))
        Assert.Equal("Map_Marker_Card.aspx?action=EDIT&FROMEVENT=True&SOURCE=FORM&ID=1", Regex.Unescape(Regex.Match(html, "window\.open\('([^']*)'").Groups(1).Value))
        Assert.Contains("window.open('Map_Marker_Card.aspx?action=NEW'", WebUtility.HtmlDecode(html))
    End Sub

    <Fact>
    Public Sub List_TimerMarksExpiredMarkersInTheDisplayDatabases()
        Dim id As String = AddMarker("Timer test", "-1 minute")
        ' One tick of Timer1 is enough to set EXPIRY_STATUS to 0 in both display databases for the
        ' marker that expired a minute ago.
        c.PostBack(c.GetPage("Active_Event_List.aspx"), P & "Timer1", Nothing, False)
        Assert.Equal("0,0", String.Join(",", Dbs.Skip(1).Select(Function(n) Scalar(n, "SELECT EXPIRY_STATUS FROM MAP_MARKER WHERE ID = " & id))))
    End Sub

    <Fact>
    Public Sub List_DeletesCheckedRowsAndExpiredMarkers()
        Dim active As String = AddMarker("Checked test", "1 day"), expired As String = AddMarker("Expired test", "-1 minute")
        Dim html As String = c.PostBack(c.GetPage("Active_Event_List.aspx"), "ctl00$btnSearch", Pairs("ctl00$txtSearch", "checked test"))
        ' Column 0 gives the checkbox field name of the row, which is posted as "on".
        html = c.PostBack(html, "ctl00$btnDelete", Pairs(GridRows(html).Single(Function(r) r(9) = active)(0), "on"))
        ' Deleting checked rows removes only the checked marker from all three databases. The
        ' expired one stays listed until the page's own btnDelete is posted.
        Assert.DoesNotContain(active, Ids(html))
        Assert.Contains(expired, Ids(html))
        Assert.Equal("0,0,0", Count("ID = " & active))
        c.PostBack(html, P & "btnDelete")
        Assert.Equal("0,0,0", Count("ID = " & expired))
    End Sub

    <Fact>
    Public Sub Card_NewSavesWithTheRoadLocationThenSaveAndNew()
        Dim html As String = NewCard()
        html = c.PostBack(html, P & "cboCategory", Pairs(P & "cboCategory", "RW"), False)
        Assert.Contains("src=""Images/Marker/Marker_RW.png""", html)
        ' txtLocX is a KM on the road: KM 10 is saved as FROM_KM 10, with LOCATION_X set to a
        ' point between 101.4 and 101.7.
        html = PostCard(c, html, "ctl00$btnSaveNew", Pairs(P & "txtDescription", "Card test", P & "txtLocX", "10", P & "txtDuration", "30", P & "cboStatus", "0"))
        Assert.Contains("Record saved.", html)
        ' Save and New clears the description for the next entry.
        Assert.Equal("", SiteClient.FormFields(html)(P & "txtDescription"))
        Assert.Equal("1,1,1", Count("DESCRIPTION = 'Card test' AND MARKER_CATEGORY = 'RW' AND SHOW_STATUS = '0' AND FROM_KM = 10 AND LOCATION_X BETWEEN 101.4 AND 101.7"))
    End Sub

    <Fact>
    Public Sub Card_NewTakesLatAndLongFromTheQuery()
        ' The lat value 101.55 is stored as LOCATION_X and long 3.11 as LOCATION_Y.
        Dim html As String = PostCard(c, NewCard("&lat=101.55&long=3.11"), "ctl00$btnSave", Pairs(P & "txtDescription", "Map click test"))
        Assert.Contains("Record saved.", html)
        Assert.Equal("1,1,1", Count("DESCRIPTION = 'Map click test' AND LOCATION_X = 101.55 AND LOCATION_Y = 3.11"))
    End Sub

    <Fact>
    Public Sub Card_RefusesNoDescriptionAndNonImageFiles_SavesImages()
        Dim html As String = NewCard()
        Assert.Contains("Invalid [Description]!", PostCard(c, html, "ctl00$btnSave", Pairs(P & "txtLocX", "10")))
        ' A .txt upload is refused and nothing is stored in any database.
        Assert.Contains("Cannot upload file", PostCard(c, html, "ctl00$btnSave", Pairs(P & "txtDescription", "Text file test", P & "txtLocX", "10"), "notes.txt", {65, 66}))
        Assert.Equal("0,0,0", Count("DESCRIPTION = 'Text file test'"))
        Dim png() As Byte = {137, 80, 78, 71, 13, 10, 26, 10}
        ' A PNG upload is saved under Upload_Image with its own file name and can be downloaded at
        ' full length.
        Assert.Contains("Record saved.", PostCard(c, html, "ctl00$btnSave", Pairs(P & "txtDescription", "Image test", P & "txtLocX", "10"), "road-test.png", png))
        Assert.Equal("1,1,1", Count("DESCRIPTION = 'Image test' AND IMAGE_FILE = 'road-test.png'"))
        Assert.Equal(png.Length, New WebClient().DownloadData(SiteClient.Root & "Upload_Image/road-test.png").Length)
    End Sub

    <Fact>
    Public Sub Card_EditShowsUpdatesAndDeletes()
        Dim id As String = AddMarker("Edit test", "1 day")
        Dim html As String = c.GetPage("Map_Marker_Card.aspx?action=EDIT&FROMEVENT=True&SOURCE=FORM&ID=" & id)
        Dim f = SiteClient.FormFields(html)
        ' The edit card shows FROM_KM 16 in txtLocX.
        Assert.Equal({"Edit test", "16", "NKVE-EB", "RW", "0"}, {f(P & "txtDescription"), f(P & "txtLocX"), f(P & "cboDirection"), f(P & "cboCategory"), f(P & "cboStatus")})
        Assert.Contains("src=""Upload_Image/crash.png""", html)
        ' Saving without a file keeps the stored crash.png.
        Assert.Contains("Record saved.", c.PostBack(html, "ctl00$btnSave", Pairs(P & "txtDescription", "Edit test 2", P & "cboStatus", "1")))
        Assert.Equal("1,1,1", Count("ID = " & id & " AND DESCRIPTION = 'Edit test 2' AND SHOW_STATUS = '1' AND IMAGE_FILE = 'crash.png'"))
        Dim png() As Byte = {137, 80, 78, 71, 13, 10, 26, 10}
        Assert.Contains("Record saved.", PostCard(c, html, "ctl00$btnSave", Pairs(P & "txtDescription", "Edit test 3"), "edit-test.png", png))
        Assert.Equal("1,1,1", Count("ID = " & id & " AND IMAGE_FILE = 'edit-test.png'"))
        Assert.Equal(png.Length, New WebClient().DownloadData(SiteClient.Root & "Upload_Image/edit-test.png").Length)
        ' Deleting from an edit card closes the window and removes the marker from all three
        ' databases.
        Assert.Contains("window.close();", c.PostBack(c.GetPage("Map_Marker_Card.aspx?action=EDIT&SOURCE=FORM&ID=" & id), P & "btnDeleteMarker"))
        Assert.Equal("0,0,0", Count("ID = " & id))
    End Sub

    <Fact>
    Public Sub Card_SavesItsOwnMarkerWhateverOtherCardsTheSessionOpened()
        Dim a As String = AddMarker("Window test A", "1 day"), b As String = AddMarker("Window test B", "1 day")
        Dim first As String = c.GetPage("Map_Marker_Card.aspx?action=EDIT&SOURCE=FORM&ID=" & a)
        c.GetPage("Map_Marker_Card.aspx?action=EDIT&SOURCE=FORM&ID=" & b)
        ' Two edit cards are opened first in the same session. The new card must still save its
        ' own record, so its second save renames C to C2 and leaves B unchanged.
        Dim html As String = PostCard(c, NewCard(), "ctl00$btnSave", Pairs(P & "txtDescription", "Window test C", P & "txtLocX", "10"))
        Assert.Contains("Record saved.", PostCard(c, html, "ctl00$btnSave", Pairs(P & "txtDescription", "Window test C2")))
        Assert.Equal("1,1,1", Count("ID = " & b & " AND DESCRIPTION = 'Window test B'"))
        Assert.Equal("1,1,1", Count("DESCRIPTION = 'Window test C2'"))
        ' Deleting from the first card removes only marker a, even after the session has opened
        ' other cards.
        c.PostBack(first, P & "btnDeleteMarker")
        Assert.Equal("0,0,0", Count("ID = " & a))
        Assert.Equal("1,1,1", Count("ID = " & b))
    End Sub
End Class
