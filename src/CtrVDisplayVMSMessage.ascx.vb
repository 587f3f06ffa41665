' Shows one sign: its properties, its message pages one after another (each for the page duration)
' between two wigwag lamps, and its open alarms.
Public Class CtrVDisplayVMSMessage
    Inherits System.Web.UI.UserControl

    Protected WithEvents lblLocation As Label
    Protected WithEvents lblLocalName As Label
    Protected WithEvents lblType As Label
    Protected WithEvents lblTimeStamp As Label
    Protected WithEvents divSign As HtmlGenericControl
    Protected WithEvents rptPages As Repeater
    Protected WithEvents rptAlarms As Repeater

    Public Sub DisplayMessage(ByVal panel As VmsPanelInformation)
        Dim msg As VmsMessage = panel.Message
        lblLocation.Text = Server.HtmlEncode(panel.VmsProperty.Location)
        lblLocalName.Text = Server.HtmlEncode(panel.VmsProperty.LocalName)
        lblType.Text = Server.HtmlEncode(panel.VmsProperty.Type)
        lblTimeStamp.Text = msg.RCCTimeStamp.ToString(DATE_FORMAT)

        ' Each page: its character image and, when the message has one, its pictogram. An empty
        ' page id is a blank page of this sign type.
        Dim pages As New List(Of KeyValuePair(Of String, String))
        For Each pageId As String In msg.AllPagesId
            If pageId = "" Then
                pages.Add(New KeyValuePair(Of String, String)(vmsRootFolder & VMS_EMPTY_MESSAGE_FOLDER & "/" & panel.VmsProperty.Type & ".png", ""))
            Else
                Dim folder As String = vmsRootFolder & msg.ImageFolder & "/"
                Dim pictogram As String = folder & VMS_PICTOGRAM_FOLDER & "/" & pageId & ".png"
                If Not IO.File.Exists(Server.MapPath(pictogram)) Then pictogram = ""
                pages.Add(New KeyValuePair(Of String, String)(folder & VMS_CHARACTER_FOLDER & "/" & pageId & ".png", pictogram))
            End If
        Next
        rptPages.DataSource = pages
        rptPages.DataBind()
        rptAlarms.DataSource = panel.Alarms
        rptAlarms.DataBind()
        rptAlarms.Visible = msg.HasAlarm

        Dim duration As Integer = CInt(Val(ConfigurationManager.AppSettings(VMS_PAGE_DURATION)))
        If duration <= 0 Then duration = vmsPageDuration
        ' Off: lamps dark; flash: both together; wigwag: one after the other.
        Dim script As String = "(function(){var s=document.getElementById('" & divSign.ClientID & "'),p=s.getElementsByTagName('div'),l=s.getElementsByTagName('span'),i=0,w=0,o=" & msg.WigwagOption & ";" &
            "function page(){for(var k=0;k<p.length;k++)p[k].style.display=(k==i)?'':'none';i=(i+1)%p.length;}" &
            "function lamp(){w=1-w;l[0].style.visibility=(o>0&&w)?'visible':'hidden';l[1].style.visibility=(o>0&&(o==1?w:1-w))?'visible':'hidden';}" &
            "page();lamp();clearInterval(window.vmsPageTimer);clearInterval(window.vmsLampTimer);" &
            "window.vmsPageTimer=setInterval(page," & duration * 1000 & ");window.vmsLampTimer=setInterval(lamp," & VMS_WIGWAG_DURATION & ");})();"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "vmsDisplay", script, True)
    End Sub

End Class
