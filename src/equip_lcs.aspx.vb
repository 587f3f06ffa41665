Option Explicit On
Public Class equip_lcs
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call mLoadLogLatest(Request.Params("Code"))
    End Sub

    ''' <summary>
    ''' Each returned row overwrites the labels, so the last row is what shows; a Nothing or empty
    ''' result leaves the labels unset.
    ''' </summary>
    Private Sub mLoadLogLatest(ByVal equipCode As String)
        Dim ds As DataSet

        ds = Daltenor.eMonitor.clsLCS.GetLCSLogLatest(equipCode)
        If (Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0) Then

            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                With ds.Tables(0).Rows(i)

                    lblEquipName.Text = .Item("EQUIP_CODE")
                    ' The event time is shown in its default string form rather than a fixed
                    ' format.
                    lblEventDateTime.Text = .Item("EVENT_DATETIME")
                    lblLaneDirection.Text = .Item("LANE_DIRECTION")

                    ' Only the exact value CLOSE shows the closed icon; every other state shows
                    ' the open-lane icon. The image tag goes into the label as raw markup.
                    If .Item("LANE_STATE") = "CLOSE" Then
                        lblLCSState.Text = "<img src=images/icons/EQUIP_LCS_CLOSE.png />"
                    Else
                        lblLCSState.Text = "<img src=images/icons/EQUIP_LCS.png />"
                    End If
                End With
            Next

        End If

    End Sub
End Class
