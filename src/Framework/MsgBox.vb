Namespace Global.Daltenor.Web.Framework

    ''' <summary>
    ''' Shows a message box in the browser when the response for panel arrives.
    ''' </summary>
    Public Class MsgBox

        Public Enum MessageType
            Information
            [Error]
        End Enum

        Public Shared Sub Show(ByVal panel As Control, ByVal text As String, Optional ByVal type As MessageType = MessageType.Information)
            If type = MessageType.Error Then text = "Error: " & text
            ScriptManager.RegisterStartupScript(panel, panel.GetType(), Guid.NewGuid.ToString, "alert('" & HttpUtility.JavaScriptStringEncode(text) & "');", True)
        End Sub

    End Class

End Namespace
