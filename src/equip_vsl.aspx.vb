''' <summary>
''' Shows the latest speed-limit log entry for the equipment named by the Code query parameter.
''' Page_Load hands that code to mLoadLogLatest, which fills the labels from each returned row in
''' turn, so the last row wins. The speed limit goes into two labels, and an empty result changes
''' nothing.
''' </summary>
Public Class equip_vsl
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call mLoadLogLatest(Request.Params("Code"))

    End Sub

    Private Sub mLoadLogLatest(ByVal equipCode As String)
        Dim ds As DataSet


        ds = Daltenor.eMonitor.clsVSL.GetVSLLogLatest(equipCode)
        If (Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0) Then

            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1

                lblSpeedLimit.Text = ds.Tables(0).Rows(i)("SPEED_LIMIT")
                lblEquipName.Text = ds.Tables(0).Rows(i)("EQUIP_CODE")
                lblEventDateTime.Text = Format(ds.Tables(0).Rows(i)("EVENT_DATETIME"), "dd-MMM-yyyy hh:mm:ss tt")
                lblSpeedLimitText.Text = ds.Tables(0).Rows(i)("SPEED_LIMIT")
                lblMessage.Text = ds.Tables(0).Rows(i)("MESSAGE")

            Next

        End If

    End Sub
End Class
