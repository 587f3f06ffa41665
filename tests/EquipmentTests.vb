Imports System.Net
Imports System.Text.RegularExpressions

' The equipment pages (issue 5), through the running site.
Public Class EquipmentTests
    ''' <summary>
    ''' xUnit builds a new class instance for each test, so each test gets its own SiteClient.
    ''' </summary>
    Private ReadOnly c As New SiteClient()

    <Fact>
    Public Sub Vms_ShowsPagesPropertiesOpenAlarmsAndRefreshes()
        ' Sign images follow VMS_Root/<code>/Character or Pictogram/P<n>.png; VMS-01 has two
        ' character pages but one pictogram.
        Dim html As String = c.GetPage("equip_vms.aspx?Code=VMS-01")
        Assert.Contains("VMS_Root/VMS-01/Character/P1.png", html)
        Assert.Contains("VMS_Root/VMS-01/Character/P2.png", html)
        Assert.Contains("VMS_Root/VMS-01/Pictogram/P1.png", html)
        Assert.DoesNotContain("Pictogram/P2.png", html)      ' no pictogram for page 2
        Assert.Contains("KM 12.5 NKVE EB", html)
        Assert.Contains(">Subang<", html)
        Assert.Contains("FULL MATRIX", html)
        Assert.Contains("Pixel failure", html)
        Assert.DoesNotContain("Door open", html)
        ' The page posts back UpdatePanel1 every 60000 ms, once a minute; the regex escapes the
        ' parentheses and braces of that script.
        Assert.Matches("setInterval\(function \(\) \{ __doPostBack\('UpdatePanel1', ''\); \}, 60000\)", html)
        ' the refresh posts back and the sign is shown again
        Assert.Contains("VMS-01/Character/P2.png", c.PostBack(html, "UpdatePanel1", Nothing, False))
    End Sub

    <Fact>
    Public Sub Vms_SignWithoutMessage_ShowsNoSign()
        ' VMS-02 has no message, so the panel renders without any character image or location
        ' text.
        Dim html As String = c.GetPage("equip_vms.aspx?Code=VMS-02")
        Assert.Contains("UpdatePanel1", html)
        Assert.DoesNotContain("Character/", html)
        Assert.DoesNotContain("KM 25.0 NKVE WB", html)
    End Sub

    <Fact>
    Public Sub Cctv_ShowsSnapshotThroughEncryptedLink()
        Dim html As String = c.GetPage("equip_cctv.aspx?Code=CCTV-01&HighwayCode=NKVE")
        ' The snapshot source points back to equip_cctv.aspx with an ImagePath query, and the
        ' group captures the link without its quotes.
        Dim src As Match = Regex.Match(html, "src=""(equip_cctv\.aspx\?ImagePath=[^""]+)""")
        Assert.True(src.Success, html)
        Assert.DoesNotContain("camera", src.Value)           ' the path travels encrypted
        Assert.DoesNotContain("not available", html)
        ' The link is HTML-decoded first, because an encoded ampersand would break the query. The
        ' image is then fetched from the site root and its first two bytes are compared.
        Dim bytes As Byte() = New WebClient().DownloadData(SiteClient.Root & WebUtility.HtmlDecode(src.Groups(1).Value))
        Assert.Equal(New Byte() {&HFF, &HD8}, bytes.Take(2).ToArray())
    End Sub

    <Fact>
    Public Sub Cctv_NoSnapshot_SaysNotAvailable()
        Dim html As String = c.GetPage("equip_cctv.aspx?Code=CCTV-02&HighwayCode=NKVE")
        Assert.Contains("Camera image is currently not available.", html)
        Assert.DoesNotContain("ImagePath=", html)
    End Sub

    <Fact>
    Public Sub DeviceLogPages_ShowLatestLog()
        Dim et As String = c.GetPage("equip_et.aspx?Code=ET-01")
        Assert.Contains("05-Mar-2024 08:15:00", et)
        Assert.Contains(">PASS<", et)
        Assert.Contains("images/icons/EQUIP_ET.png", et)
        Dim his As String = c.GetPage("equip_his.aspx?Code=HIS-01")
        Assert.Contains("ROAD WORKS AHEAD", his)
        Assert.Contains("/Data/HIS/HIS-01/MESSAGE.png", his)
        Dim lcs As String = c.GetPage("equip_lcs.aspx?Code=LCS-01")
        Assert.Contains("NORTHBOUND LANE 1", lcs)
        Assert.Contains("images/icons/EQUIP_LCS.png", lcs)
        ' A CLOSE row for LCS-02 makes the page switch to the closed lane icon.
        Scalar("LLM2", "INSERT INTO LCS_LOG_LATEST VALUES ('LCS-02', LOCALTIMESTAMP(0), 'SOUTHBOUND LANE 2', 'CLOSE')")
        Assert.Contains("images/icons/EQUIP_LCS_CLOSE.png", c.GetPage("equip_lcs.aspx?Code=LCS-02"))
        Dim vsl As String = c.GetPage("equip_vsl.aspx?Code=VSL-01")
        Assert.Contains(">80<", vsl)
        Assert.Contains("REDUCE SPEED", vsl)
    End Sub

    <Fact>
    Public Sub Wds_ShowsReadingsAndSituationsInWords()
        Dim html As String = c.GetPage("equip_wds.aspx?Code=WDS-01")
        Assert.Contains(">28 °C<", html)                  ' 27.5 rounds to even
        Assert.Contains(">41 km/h<", html)
        Assert.Contains(">Strong wind<", html)
        Assert.Contains(">Wet<", html)
        Assert.Contains(">Haze<", html)
    End Sub

    <Theory>
    <InlineData("equip_et.aspx")>
    <InlineData("equip_his.aspx")>
    <InlineData("equip_lcs.aspx")>
    <InlineData("equip_vsl.aspx")>
    <InlineData("equip_wds.aspx")>
    Public Sub CodeWithoutLog_ShowsEmptyPage(ByVal page As String)
        ' VMS-02 has no log in any of these device tables, so each page renders its form with
        ' nothing filled in; the regex fails if any lbl span starts with text.
        Dim html As String = c.GetPage(page & "?Code=VMS-02")
        Assert.Contains("id=""form1""", html)
        Assert.DoesNotMatch("<span id=""lbl\w+"">[^<]", html)   ' every label stays empty
    End Sub
End Class
