' Sends every request straight to the URL configured under GIS_MAP_URL in appSettings.
Imports System.Configuration

Partial Public Class gisMapHandler
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Response.Redirect(ConfigurationManager.AppSettings("GIS_MAP_URL"))
    End Sub

End Class
