Namespace Global.Daltenor.Web.Framework

    Public Class SearchEventArgs
        Inherits EventArgs
        Public Property SearchText As String
    End Class

    Public Class DeleteEventArgs
        Inherits EventArgs
    End Class

    Public Class GridViewDataBoundEventArgs
        Inherits EventArgs
    End Class

    Public Class GridViewRowDoubleClickEventArgs
        Inherits EventArgs
        Public Property Row As GridViewRow
    End Class

    ''' <summary>
    ''' What a list page does when its master page raises Search, Delete, GridViewDataBound and
    ''' GridViewRowDoubleClick.
    ''' </summary>
    Public Interface IMasterList
        Function DeleteRecord(ByVal sender As Object, ByVal e As DeleteEventArgs) As Integer
        Function GridViewDataBounding(ByVal sender As Object, ByVal e As GridViewDataBoundEventArgs) As Integer
        Function GridViewRowDoubleClick(ByVal sender As Object, ByVal e As GridViewRowDoubleClickEventArgs) As Integer
        Function SearchRecord(ByVal sender As Object, ByVal e As SearchEventArgs) As Integer
        Function RetrieveRecord(ByVal param As String) As Integer
    End Interface

    ''' <summary>
    ''' Base of the list pages (they run in MasterList.master).
    ''' </summary>
    Public Class MasterListService
        Inherits Page
    End Class

    ''' <summary>
    ''' Code of MasterList.master: program name, search box, New and Delete buttons and the grid
    ''' ParentGridView, whose column 0 is the check box chkSelect and whose other columns come
    ''' from the page's query. A double-click on a row posts back its index among the rows shown
    ''' through hfdRow and btnRow.
    ''' </summary>
    Public Class MasterList
        Inherits MasterPage

        Protected WithEvents lblProgramName As Label
        Protected WithEvents txtSearch As TextBox
        Protected WithEvents btnSearch As Button
        Protected WithEvents btnNew As Button
        Protected WithEvents btnDelete As Button
        Protected WithEvents hfdRow As HiddenField
        Protected WithEvents btnRow As Button
        Public WithEvents ParentGridView As GridView
        Public WithEvents PanelID As UpdatePanel
        ' On a postback, the rows as the browser showed them (read back before the page's Load
        ' binds the grid again) and the keys of those the user checked.
        Private mShownRows As List(Of GridViewRow)
        Private mCheckedKeys As HashSet(Of String)

        Public Event Search(ByVal sender As Object, ByVal e As SearchEventArgs)
        Public Event Delete(ByVal sender As Object, ByVal e As DeleteEventArgs)
        Public Event GridViewDataBound(ByVal sender As Object, ByVal e As GridViewDataBoundEventArgs)
        Public Event GridViewRowDoubleClick(ByVal sender As Object, ByVal e As GridViewRowDoubleClickEventArgs)

        Public Property ProgramName As String
            Get
                Return lblProgramName.Text
            End Get
            Set(ByVal value As String)
                lblProgramName.Text = value
            End Set
        End Property

        ''' <summary>The New button opens url with action=NEW and query.</summary>
        Public Sub OpenWindowNew(ByVal url As String, ByVal query As String, ByVal width As Integer, ByVal height As Integer)
            btnNew.OnClientClick = OpenScript(url, "action=NEW", query, width, height) & "return false;"
        End Sub

        ''' <summary>Opens url with action=EDIT and query when this response reaches the browser.</summary>
        Public Sub OpenWindowWithParam(ByVal url As String, ByVal query As String, ByVal e As GridViewRowDoubleClickEventArgs, ByVal width As Integer, ByVal height As Integer)
            ScriptManager.RegisterStartupScript(PanelID, PanelID.GetType(), Guid.NewGuid.ToString, OpenScript(url, "action=EDIT", query, width, height), True)
        End Sub

        Private Shared Function OpenScript(ByVal url As String, ByVal action As String, ByVal query As String, ByVal width As Integer, ByVal height As Integer) As String
            Dim target As String = url & "?" & action & If(String.IsNullOrEmpty(query), "", "&" & query)
            Return "window.open('" & HttpUtility.JavaScriptStringEncode(target) & "','_blank','width=" & width & ",height=" & height & ",resizable=yes,scrollbars=yes');"
        End Function

        ''' <summary>Header text, width and alignment of grid column index.</summary>
        Public Sub FormatColumn(ByVal index As Integer, ByVal header As String, ByVal width As Integer, ByVal align As HorizontalAlign)
            If ParentGridView.HeaderRow IsNot Nothing AndAlso index < ParentGridView.HeaderRow.Cells.Count Then
                ParentGridView.HeaderRow.Cells(index).Text = header
            End If
            For Each row As GridViewRow In GridRows()
                If index < row.Cells.Count Then
                    row.Cells(index).Width = Unit.Pixel(width)
                    row.Cells(index).HorizontalAlign = align
                End If
            Next
        End Sub

        ''' <summary>Shows the dates of grid column index in format.</summary>
        Public Sub FormatDateColumn(ByVal index As Integer, ByVal format As String)
            Dim value As Date
            For Each row As GridViewRow In ParentGridView.Rows
                If index < row.Cells.Count AndAlso Date.TryParse(HttpUtility.HtmlDecode(row.Cells(index).Text), value) Then
                    row.Cells(index).Text = value.ToString(format)
                End If
            Next
        End Sub

        Private Function GridRows() As List(Of GridViewRow)
            Dim rows As New List(Of GridViewRow)(ParentGridView.Rows.Cast(Of GridViewRow))
            If ParentGridView.HeaderRow IsNot Nothing Then rows.Add(ParentGridView.HeaderRow)
            Return rows
        End Function

        Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
            RaiseEvent Search(Me, New SearchEventArgs With {.SearchText = txtSearch.Text.Trim})
        End Sub

        Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
            RaiseEvent Delete(Me, New DeleteEventArgs)
        End Sub

        Private Sub MasterList_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
            AddHandler Page.PreLoad, AddressOf Page_PreLoad
        End Sub

        Private Sub Page_PreLoad(ByVal sender As Object, ByVal e As EventArgs)
            If Not IsPostBack Then Return
            mShownRows = ParentGridView.Rows.Cast(Of GridViewRow).ToList()
            mCheckedKeys = New HashSet(Of String)(mShownRows.Where(Function(r) CType(r.FindControl("chkSelect"), CheckBox).Checked).Select(AddressOf RowKey))
        End Sub

        Private Shared Function RowKey(ByVal row As GridViewRow) As String
            Return String.Join(vbTab, row.Cells.Cast(Of TableCell).Skip(1).Select(Function(c) c.Text))
        End Function

        ''' <summary>After the page has formatted the new rows, the rows the user checked are checked again.</summary>
        Private Sub ParentGridView_DataBound(ByVal sender As Object, ByVal e As EventArgs) Handles ParentGridView.DataBound
            RaiseEvent GridViewDataBound(Me, New GridViewDataBoundEventArgs)
            If mCheckedKeys Is Nothing Then Return
            For Each row As GridViewRow In ParentGridView.Rows
                CType(row.FindControl("chkSelect"), CheckBox).Checked = mCheckedKeys.Contains(RowKey(row))
            Next
        End Sub

        Private Sub ParentGridView_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles ParentGridView.RowDataBound
            If e.Row.RowType = DataControlRowType.DataRow Then
                e.Row.Attributes("ondblclick") = "document.getElementById('" & hfdRow.ClientID & "').value='" & e.Row.RowIndex & "';document.getElementById('" & btnRow.ClientID & "').click();"
            End If
        End Sub

        Private Sub btnRow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRow.Click
            Dim index As Integer
            If Integer.TryParse(hfdRow.Value, index) AndAlso index >= 0 AndAlso index < mShownRows.Count Then
                RaiseEvent GridViewRowDoubleClick(Me, New GridViewRowDoubleClickEventArgs With {.Row = mShownRows(index)})
            End If
        End Sub

    End Class

End Namespace
