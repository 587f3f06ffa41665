' Stand-in for AjaxControlToolkit's CalendarExtender (the toolkit is not served here). It keeps the
' properties the markup sets and draws no calendar: dates are typed into the target text box in
' Format (dd-MMM-yyyy), which it shows as the box's placeholder; the popup button focuses the box.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace AjaxControlToolkit

    Public Class CalendarExtender
        Inherits Control

        Public Property TargetControlID As String
        Public Property Format As String = "d"
        Public Property PopupButtonID As String

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Dim target As TextBox = TryCast(NamingContainer.FindControl(TargetControlID), TextBox)
            If target Is Nothing Then Return
            target.Attributes("placeholder") = Format
            If String.IsNullOrEmpty(PopupButtonID) Then Return
            Dim button As ImageButton = TryCast(NamingContainer.FindControl(PopupButtonID), ImageButton)
            If button IsNot Nothing Then button.OnClientClick = "document.getElementById('" & target.ClientID & "').focus();return false;"
        End Sub

    End Class

End Namespace
