' Chooses the MapGuide web layout and, on the first request only, opens an anonymous MapGuide site
' session. The layout follows the "type" request parameter, or else the server clock. The session
' id goes into both a public field and the ASP.NET session under "SESSION".
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports OSGeo.MapGuide
Imports System.Configuration

Partial Public Class GISMap
    Inherits System.Web.UI.Page

    ' housekeeping variables
    Private featureService As MgFeatureService
    Private layerFeatureResource As MgResourceIdentifier

    ' selection
    Public selectionXml As String
    Public webLayout As String
    ''' <summary>
    ''' Assigned only on a first, non-postback load; on postbacks it keeps this empty default.
    ''' </summary>
    Public sessionId As String = ""

    Private Sub GISMap_InitComplete(sender As Object, e As System.EventArgs) Handles Me.InitComplete
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        modMain.MAPTYPE = Request.Params("type")

        ' Any other type, including a missing one, uses the server's local hour: 21:00 through
        ' 06:59 gets the night layout, 07:00 to 20:59 the day one.
        If MAPTYPE = "TMCMAP" Then
            webLayout = "Library://LLMTRAFIK/5_LAYOUTS/LLMTRAFIK.WebLayout"
        Else
            ' based on time check

            If DateTime.Now.Hour >= 21 Or DateTime.Now.Hour <= 6 Then
                ' hours 21 to 6 get the night layout
                webLayout = "Library://LLMTRAFIK/5_LAYOUTS/LLMWEB_UNKNOWN.WebLayout"
            Else
                webLayout = "Library://LLMTRAFIK/5_LAYOUTS/LLMWEB.WebLayout"
            End If
        End If

        Try
            If Not Page.IsPostBack Then
                ' initialize the web tier with the location of the config file
                Dim strPath As String = ConfigurationManager.AppSettings("MG_CONFIG")
                ' The web tier must be initialized before any MgSite is created or opened.
                MapGuideApi.MgInitializeWebTier(strPath)

                ' start a session with the site server
                Dim loginInfo As MgUserInformation = New MgUserInformation("Anonymous", "")
                Dim site As MgSite = New MgSite()
                site.Open(loginInfo)
                sessionId = site.CreateSession()
                Session("SESSION") = sessionId

            End If
        Catch ex As System.Exception
            Throw
        End Try

    End Sub
End Class
