' Shows the latest weather-station log entry for the equipment code in the "Code" request
' parameter. mLoadWDSInfo fetches a DataSet, then fills the labels, turning coded wind, surface
' and visibility values into text through clsWDSLogLatest helpers.
Imports System.Data

Partial Public Class equip_wds
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        mLoadWDSInfo(Request.Params("Code"))
    End Sub

    Private Sub mLoadWDSInfo(ByVal equipCode As String)
        Dim ds As DataSet = Daltenor.eMonitor.clsWDSLogLatest.GetWDSLogLatest(equipCode)

        If Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
            ' Each pass overwrites the same labels, so with several rows the last row's values are
            ' shown. With no rows the labels are left untouched.
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                Me.lblDateTime.Text = ds.Tables(0).Rows(i).Item("EVENT_DATETIME")
                Me.lblTemperature.Text = CInt(ds.Tables(0).Rows(i).Item("TEMPERATURE")) & " °C"
                Me.lblWindSpeed.Text = CInt(ds.Tables(0).Rows(i).Item("WIND_SPEED")) & " km/h"
                Me.lblWindSituation.Text = Daltenor.eMonitor.clsWDSLogLatest.mWDSGetWindSituation(CInt(ds.Tables(0).Rows(i).Item("WIND_SITUATION")))
                Me.lblSurfaceStatus.Text = Daltenor.eMonitor.clsWDSLogLatest.mWDSGetSurfaceStatus(CInt(ds.Tables(0).Rows(i).Item("SURFACE_STATUS")))
                Me.lblVisibilitySituation.Text = Daltenor.eMonitor.clsWDSLogLatest.mWDSGetVisibilitySituation(CInt(ds.Tables(0).Rows(i).Item("VISIBILITY_SITUATION")))
            Next
        End If
    End Sub
End Class
