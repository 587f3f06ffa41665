Namespace Global.Daltenor.Web.Framework

    ''' <summary>SaveType 1 = Save, 2 = Save and New, 3 = Save and Close.</summary>
    Public Class SaveEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Save passes 1, 2 or 3 by button. Save itself treats only 3 differently, closing the
        ''' window after a successful save, so any difference between Save (1) and Save and New (2)
        ''' rests with the handlers that read this value.
        ''' </summary>
        Public Property SaveType As Integer
    End Class

    Public Interface IMasterCard
        Function AfterSaveRecord(ByVal sender As Object) As Integer
        Function FillHiddenColumns(ByVal sender As Object, ByVal e As SaveEventArgs) As Integer
        Function SaveRecord(ByVal sender As Object, ByVal e As SaveEventArgs) As Integer
        Function RetrieveRecord(ByVal param As String) As Integer
        Function ValidateColumns(ByVal sender As Object, ByVal e As SaveEventArgs) As Integer
    End Interface

    ''' <summary>
    ''' Base of the card pages (they run in MasterCard.master). A card re-implements the members of
    ''' IMasterCard it marks with Implements; the others answer Success here.
    ''' </summary>
    Public Class MasterCardService
        Inherits Page
        Implements IMasterCard

        ''' <summary>
        ''' These are Private, so they are reachable only through IMasterCard. A card that
        ''' re-implements a member gets its own function mapped instead, and one that does not
        ''' answers Status.Success (0) here, so a caller through the interface never has to ask
        ''' which members a card supplies.
        ''' </summary>
        Private Function BaseAfterSaveRecord(ByVal sender As Object) As Integer Implements IMasterCard.AfterSaveRecord
            Return Status.Success
        End Function

        Private Function BaseFillHiddenColumns(ByVal sender As Object, ByVal e As SaveEventArgs) As Integer Implements IMasterCard.FillHiddenColumns
            Return Status.Success
        End Function

        Private Function BaseSaveRecord(ByVal sender As Object, ByVal e As SaveEventArgs) As Integer Implements IMasterCard.SaveRecord
            Return Status.Success
        End Function

        Private Function BaseRetrieveRecord(ByVal param As String) As Integer Implements IMasterCard.RetrieveRecord
            Return Status.Success
        End Function

        Private Function BaseValidateColumns(ByVal sender As Object, ByVal e As SaveEventArgs) As Integer Implements IMasterCard.ValidateColumns
            Return Status.Success
        End Function
    End Class

    ''' <summary>
    ''' Code of MasterCard.master: program name and the Save, Save and New, Save and Close buttons.
    ''' Each raises ValidateColumns, FillHiddenColumns and SaveRecord in that order and stops as
    ''' soon as a handler sets ErrorCode to Status.Error (-1).
    ''' </summary>
    Public Class MasterCard
        Inherits MasterPage

        Protected WithEvents lblProgramName As Label
        Protected WithEvents btnSave As Button
        Protected WithEvents btnSaveNew As Button
        Protected WithEvents btnSaveClose As Button
        Public WithEvents PanelID As UpdatePanel

        ''' <summary>
        ''' This is the outcome of one Save run: handlers report failure by setting Status.Error
        ''' (-1), and any other value lets the next step run.
        ''' </summary>
        Public Property ErrorCode As Integer

        Public Event SaveRecord(ByVal sender As Object, ByVal e As SaveEventArgs)
        Public Event FillHiddenColumns(ByVal sender As Object, ByVal e As SaveEventArgs)
        Public Event ValidateColumns(ByVal sender As Object, ByVal e As SaveEventArgs)

        Public Property ProgramName As String
            Get
                Return lblProgramName.Text
            End Get
            Set(ByVal value As String)
                lblProgramName.Text = value
            End Set
        End Property

        Private Sub Save(ByVal saveType As Integer)
            Dim e As New SaveEventArgs With {.SaveType = saveType}
            ' Starting from Success means a handler that never touches ErrorCode counts as
            ' passing, and so does a page that handles none of the events, since RaiseEvent with
            ' no handler does nothing.
            ErrorCode = Status.Success
            RaiseEvent ValidateColumns(Me, e)
            ' Checked after every step: a ValidateColumns handler that sets -1 keeps
            ' FillHiddenColumns and SaveRecord from running, and neither a message nor a close
            ' follows.
            If ErrorCode = Status.Error Then Return
            RaiseEvent FillHiddenColumns(Me, e)
            If ErrorCode = Status.Error Then Return
            RaiseEvent SaveRecord(Me, e)
            If ErrorCode = Status.Error Then Return
            If saveType = 3 Then
                ' A fresh Guid as key keeps this registration from clashing with any other startup
                ' script in the same response.
                ScriptManager.RegisterStartupScript(PanelID, PanelID.GetType(), Guid.NewGuid.ToString, "window.close();", True)
            Else
                ' Registered through PanelID so the alert reaches the browser on a partial
                ' postback of that panel.
                MsgBox.Show(PanelID, "Record saved.")
            End If
        End Sub

        Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
            Save(1)
        End Sub

        Private Sub btnSaveNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveNew.Click
            Save(2)
        End Sub

        Private Sub btnSaveClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveClose.Click
            Save(3)
        End Sub

    End Class

End Namespace
