Option Explicit On
Public Class equip_et
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call mLoadLogLatest(Request.Params("Code"))
    End Sub

    ''' <summary>
    ''' Each returned row overwrites the same labels, so the page ends up showing the last row; a
    ''' Nothing result or an empty first table leaves every label and the image untouched.
    ''' </summary>
    Private Sub mLoadLogLatest(ByVal equipCode As String)
        Dim ds As DataSet

        ds = Daltenor.eMonitor.clsET.GetETLogLatest(equipCode)
        If (Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0) Then

            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                With ds.Tables(0).Rows(i)

                    lblEquipCode.Text = .Item("EQUIP_CODE")
                    ' The hh and tt pair gives a twelve-hour time followed by an AM or PM marker.
                    lblDateTime.Text = Format(.Item("EVENT_DATETIME"), "dd-MMM-yyyy hh:mm:ss tt")
                    lblMessage.Text = .Item("MESSAGE")

                    ' Only PASS and FAIL choose an icon from the configured equipment folder; any
                    ' other message leaves the image URL as it was.
                    Select Case .Item("MESSAGE")
                        Case "PASS"
                            img.ImageUrl = System.Configuration.ConfigurationManager.AppSettings("equipRootFolder") & "EQUIP_ET.png"
                        Case "FAIL"
                            img.ImageUrl = System.Configuration.ConfigurationManager.AppSettings("equipRootFolder") & "EQUIP_ET_NOT_CONNECTED.png"
                    End Select
                End With
            Next
        End If

    End Sub

End Class
