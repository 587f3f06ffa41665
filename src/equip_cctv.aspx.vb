Imports Daltenor.Congest.clsCommon
Public Class equip_cctv
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Runs on every request, including the follow-up request that only wants the image bytes,
        ' so the image and label state is set up before showImage runs.
        Call mLoadCamera()

        If (Not Page.IsPostBack) Then
            If (Request.Params("ImagePath") <> "") Then
                Call showImage()
            End If
        End If

    End Sub

    Private Sub showImage()

        ' Query-string decoding turns plus signs into spaces, so spaces are turned back into plus
        ' signs before the encrypted path is decrypted.
        Dim strImagePath As String = DALTENOR.Utility.DecryptText(Request.Params("ImagePath").Replace(" ", "+"))
        Response.ContentType = "image/jpeg"
        Response.BinaryWrite(Daltenor.Web.DAL.clsCommon.GetBytesFromUrl(strImagePath))
        ' Ending the response keeps any page markup from following the image bytes.
        Response.End()
    End Sub

    Private Sub mLoadCamera()

        Dim strImgUrl As String
        Dim caId As String = Request.Params("Code")
        Dim highwayCode As String = Request.Params("HighwayCode")
        Dim strImagePath As String
        ' For Code CAM_01 and HighwayCode N1 the path is the configured root followed by
        ' N1/CAM_01.web.jpg.
        strImagePath = System.Configuration.ConfigurationManager.AppSettings("camRootFolder") _
                       & highwayCode & "/" & caId & ".web.jpg"

        ' The codes may not lead the path out of the camera folder.
        If New Uri(strImagePath).AbsoluteUri.StartsWith(New Uri(System.Configuration.ConfigurationManager.AppSettings("camRootFolder")).AbsoluteUri) _
           AndAlso Daltenor.Web.DAL.clsCommon.IsCamImageValid(strImagePath, "WEB") Then
            ' The browser never gets the plain path: the image tag points back to this page with
            ' the encrypted path, which Page_Load hands to showImage.
            strImgUrl = DALTENOR.Utility.EncryptText(strImagePath)
            imgCam.ImageUrl = "equip_cctv.aspx?ImagePath=" & strImgUrl
            lblCam.Visible = False
            imgCam.Visible = True
        Else
            imgCam.Visible = False
            lblCam.Text = "Camera image is currently not available."
            lblCam.ForeColor = System.Drawing.Color.Red
            lblCam.Style.Add("font-family", "Verdana")
            lblCam.Style.Add("font-size", "11px")
            lblCam.Visible = True
        End If

        If (Request.Params("ImagePath") Is Nothing) Then
            ' Underscores become spaces for display, so CAM_01 shows as CAM 01; the label text is
            ' HTML-encoded because it comes from the query string.
            lblTitle.Text = Server.HtmlEncode(caId.Replace("_", " ")) & "<br />"
            Page.Title = caId.Replace("_", " ")
        End If
    End Sub
End Class
