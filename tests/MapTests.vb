Imports System.Collections.Specialized
Imports System.Configuration
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Services.Protocols
Imports Microsoft.Practices.EnterpriseLibrary.Data.Oracle

' The map pages (issue 4) over the map server stand-in, through the running site.
Public Class MapTests
    Private Const Cfg As String = "App_Data/mapguide.config"
    Private ReadOnly c As New SiteClient()

    ' GISMap.aspx as the viewer gets it: the query of the viewer's address.
    Private Function OpenMap(Optional ByVal query As String = "") As NameValueCollection
        Dim src As String = Regex.Match(c.GetPage("GISMap.aspx" & query), "ajaxviewer\.aspx\?([^""]*)""").Groups(1).Value
        Return HttpUtility.ParseQueryString(WebUtility.HtmlDecode(src))
    End Function

    ' The selection XML a page hands the viewer (SetSelectionXML), Nothing when there is none.
    Private Shared Function Selection(ByVal html As String) As String
        Dim m As Match = Regex.Match(html, "SetSelectionXML\(['""](.*?)['""]\);")
        Return If(m.Success, Regex.Unescape(m.Groups(1).Value), Nothing)
    End Function

    Private Function Zoom(ByVal layer As String, ByVal criteria As String) As String
        Return Selection(c.GetPage("searchzoom.aspx?LAYERNAME=" & layer & "&CRITERIA=" & Uri.EscapeDataString(criteria)))
    End Function

    ' The identity values in a selection.
    Private Shared Function Ids(ByVal selection As String) As List(Of Integer)
        Return Regex.Matches(selection, "<ID>(-?\d+)</ID>").Cast(Of Match).Select(Function(m) CInt(m.Groups(1).Value)).ToList()
    End Function

    <Fact>
    Public Sub GISMap_PicksLayoutAndOpensSession()
        Dim q = OpenMap("?type=TMCMAP")
        Assert.Equal("Library://LLMTRAFIK/5_LAYOUTS/LLMTRAFIK.WebLayout", q("WEBLAYOUT"))
        Assert.Matches("^[0-9a-f-]{36}_en$", q("SESSION"))
        ' any other type goes by the hour: 21 to 6 o'clock is the night layout
        Dim n As Date = Now
        Dim night As Boolean = n.Hour >= 21 Or n.Hour <= 6
        Assert.Equal(If(night, "Library://LLMTRAFIK/5_LAYOUTS/LLMWEB_UNKNOWN.WebLayout", "Library://LLMTRAFIK/5_LAYOUTS/LLMWEB.WebLayout"), OpenMap("?type=WEB")("WEBLAYOUT"))
    End Sub

    <Fact>
    Public Sub TaskPane_ChoosesHighwayAndSearchesPoi()
        Dim html As String = c.GetPage("TaskPane.aspx?SESSION=" & OpenMap()("SESSION") & "&WEBLAYOUT=Library://LLMTRAFIK/5_LAYOUTS/LLMWEB.WebLayout")
        Dim link As Match = Regex.Match(html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Shah Alam Expressway<")
        Assert.True(link.Success, html)
        html = c.PostBack(html, link.Groups(1).Value, Nothing, False)
        Assert.Equal("<FeatureSet><Layer id=""EXPRESSWAY""><Class id=""Schema1:EXPRESSWAY""><ID>2</ID></Class></Layer></FeatureSet>", Selection(html))
        ' DEFAULT_HIGHWAY now preselects the highway of a new congestion report
        Assert.Contains("<option selected=""selected"" value=""KESAS"">", c.GetPage("Congestion_Management_Card.aspx?action=NEW"))
        ' clinics are two categories
        Dim found As String = c.PostBack(html, "imgBtnSearch.x", Pairs("imgBtnSearch.x", "4", "imgBtnSearch.y", "4", "cboPOI", "KLINIK", "txtPoiSearch", "KLINIK"))
        Assert.Contains(">KLINIK KESIHATAN BANGI</td><td class='tblcontent' align='Left'>JALAN BANGI<", found)
        Assert.Contains("zoom(7,'FeatId')", found)
        Assert.DoesNotContain("HOSPITAL KAJANG", found)
        Dim none As String = c.PostBack(found, "imgBtnSearch.x", Pairs("imgBtnSearch.x", "4", "imgBtnSearch.y", "4", "cboPOI", "HOSPITAL", "txtPoiSearch", "BANGI"))
        Assert.Contains("Your search did not return any results.", none)
    End Sub

    <Fact>
    Public Sub SearchZoom_SelectsMatchingFeatures()
        OpenMap()
        Assert.Equal("<FeatureSet><Layer id=""HOSPITAL""><Class id=""Schema1:MAPIT-POI""><ID>4</ID><ID>5</ID></Class></Layer></FeatureSet>", Zoom("HOSPITAL", "NAME LIKE 'HOSPITAL%'"))
    End Sub

    <Fact>
    Public Sub CardsFromMap_FindTheirRecord_EditAndDelete()
        Const P As String = "ctl00$ContentPlaceHolder1$"
        Dim sid As String = OpenMap()("SESSION")
        ' a congestion report saved on the card (Shah Alam Expressway westbound); the map shows it
        c.PostBack(c.GetPage("TaskPane.aspx?WEBLAYOUT=LLMWEB"), "rptHighway$ctl01$lnkHighway", Nothing, False)
        Dim card As String = c.PostBack(c.GetPage("Congestion_Management_Card.aspx?action=NEW"), P & "cboDirection", Pairs(P & "cboDirection", "KESAS-WB"), False)
        c.PostBack(card, "ctl00$btnSave", Pairs(P & "txtFromKM", "3", P & "txtToKM", "4", P & "txtDuration", "60", P & "txtFromLocation", "Map test start"))
        Dim fid As Integer = Ids(Zoom("CONGESTION", "BulkCopy_id >= 1000")).Max()
        ' opened from the map (the viewer passes the selection URL-encoded; the card decodes it once more)
        Dim sel As String = Uri.EscapeDataString(Zoom("CONGESTION", "BulkCopy_id = " & fid))
        card = c.GetPage("Congestion_Management_Card.aspx?action=EDIT&source=MAP&SESSION=" & sid & "&SELECTION=" & Uri.EscapeDataString(sel))
        Assert.Contains("value=""Map test start""", card)
        ' edited to KM 4.5, expiring at once: a new segment on the map
        c.PostBack(card, "ctl00$btnSave", Pairs(P & "txtToKM", "4.5", P & "txtDuration", "0"))
        Dim newFid As Integer = Ids(Zoom("CONGESTION", "BulkCopy_id >= 1000")).Max()
        Assert.NotEqual(fid, newFid)
        sel = Uri.EscapeDataString(Zoom("CONGESTION", "BulkCopy_id = " & newFid))
        card = c.GetPage("Congestion_Management_Card.aspx?action=EDIT&source=MAP&SESSION=" & sid & "&SELECTION=" & Uri.EscapeDataString(sel))
        Assert.Matches("value=""4\.50*"" name=""" & Regex.Escape(P) & "txtToKM""", card)
        ' deleted: the expired report (by the database clock, in whole seconds) leaves the map
        Threading.Thread.Sleep(1500)
        c.PostBack(card, P & "btnDeleteCongestion")
        Assert.Equal("<FeatureSet />", Zoom("CONGESTION", "BulkCopy_id = " & newFid))

        ' a marker saved by the program's own service, opened from the map by a posted form, then deleted
        Dim stamp As String = Now.ToString("dd-MMM-yyyy HH:mm:ss")
        Assert.Equal(0, New Map_Marker_Srv().Insert(New Map_Marker_DTO With {.DESCRIPTION = "Map test marker", .EVENT_TIMESTAMP = stamp,
            .COMPLETED_DATE = stamp, .EXPIRY_DATE = Now.AddHours(1).ToString("dd-MMM-yyyy HH:mm:ss"), .HIGHWAY_CODE = "KESAS", .pHigwhayDirection = "KESAS-WB",
            .LOCATION_X = "101.45", .LOCATION_Y = "3.01", .Duration = 60, .MARKER_CATEGORY = "ACC", .SHOW_STATUS = "1", .USER_CODE = "ADMIN"}))
        Dim key As String = Zoom("MAP_MARKER", "DESCRIPTION = 'Map test marker'")
        Assert.Single(Ids(key))
        Dim marker As String = c.PostBack("<form action=""Map_Marker_Card.aspx?action=EDIT&amp;source=MAP"">", "Key", Pairs("Key", Uri.EscapeDataString(key), "SESSION", sid))
        Assert.Contains("value=""Map test marker""", marker)
        c.PostBack(marker, P & "btnDeleteMarker")
        Assert.Equal("<FeatureSet />", Zoom("MAP_MARKER", "DESCRIPTION = 'Map test marker'"))
    End Sub

    <Fact>
    Public Sub Handler_RedirectsToMap_ConfigPathShowsSetting()
        c.GetPage("gisMapHandler.aspx")
        Assert.EndsWith("/GISMap.aspx", c.LastUrl)
        Assert.Contains(">App_Data/mapguide.config</span>", c.GetPage("configPath.aspx"))
    End Sub

    <Fact>
    Public Sub TestCongestion_ClipsSegmentFromTypedValues()
        OpenMap()
        Dim html As String = c.GetPage("TestCongestion.aspx")
        ' a value that is no number clips nothing
        c.PostBack(html, "Button1", Pairs("txtId", "901", "txtKmFrom", "one", "txtKmTo", "2500", "txtCongestLevel", "H"))
        Assert.Equal("<FeatureSet />", Zoom("CONGESTION", "BulkCopy_id = 901"))
        ' a segment of road 3 under the typed id and level
        c.PostBack(html, "Button1", Pairs("txtId", "900", "txtKmFrom", "1000", "txtKmTo", "2500.5", "txtCongestLevel", "H"))
        Try
            Assert.Equal(New List(Of Integer) From {3}, Ids(Zoom("CONGESTION", "BulkCopy_id = 900 AND CONGESTION_STATUS = 'H' AND NAMA_JALAN = 'aaa'")))
        Finally
            ' the segment carries road 3's FID, which later clips of road 3 must find only once
            Dim cs As String = ConfigurationManager.OpenExeConfiguration(GetType(MapTests).Assembly.Location).ConnectionStrings.ConnectionStrings("LLM2").ConnectionString
            Dim db As New OracleDatabase(cs)
            Dim cmd = db.GetSqlStringCommand("DELETE FROM LLMMAP.JALAN_LEBUHRAYA_WGS WHERE BULKCOPY_ID = :ID")
            db.AddInParameter(cmd, "ID", DbType.Int32, 900)
            db.ExecuteNonQuery(cmd)
        End Try
    End Sub

    <Fact>
    Public Sub MapGuideWS_AnswersTheCardsIds()
        Dim sid As String = OpenMap()("SESSION")
        Dim svc As New mapGuideWS.mapGuideDataSvc With {.Url = "http://127.0.0.1:8080/mapGuideDataSvc.asmx"}
        Dim marker As Integer = Ids(Zoom("MAP_MARKER", "ID >= 0")).First()
        Dim report As Integer = Ids(Zoom("CONGESTION", "BulkCopy_id >= 1000")).First()
        Assert.Equal(marker, svc.RetrieveMarkerId(sid, Cfg, Zoom("MAP_MARKER", "ID = " & marker)))
        Assert.Equal(report, svc.RetrieveCongestionId(sid, Cfg, Zoom("CONGESTION", "BulkCopy_id = " & report)))
        ' a selected marker that is gone has no id; a session the map server did not open is refused
        Assert.Equal(0, svc.RetrieveMarkerId(sid, Cfg, "<FeatureSet><Layer id=""MAP_MARKER""><Class id=""Default:map_marker""><ID>-1</ID></Class></Layer></FeatureSet>"))
        Assert.Throws(Of SoapException)(Function() svc.RetrieveMarkerId("no-such-session", Cfg, Zoom("MAP_MARKER", "ID = " & marker)))
    End Sub
End Class
