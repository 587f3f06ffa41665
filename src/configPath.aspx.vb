''' <summary>
''' Shows the MG_CONFIG application setting in a label whenever the page loads.
''' </summary>
Public Class configPath
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Label1.Text = System.Configuration.ConfigurationManager.AppSettings("MG_CONFIG")
    End Sub

End Class
