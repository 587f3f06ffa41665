' Lists congestion records in the master page's grid, filtered by highway, direction, date range,
' kilometre range, an expired flag and the master's search text. Page_Init wires the master's
' search, delete, data-bound and double-click events to this page's handlers. RetrieveRecord is
' the main load path: it runs on every page load, every timer tick, every search and after row
' deletion. The expired checkbox handler repeats that load using the master's search box text.
' Validate gates both loads on the date format, and btnDelete runs a bulk delete followed by three
' update calls.
Imports System.Configuration
Imports System.Web.UI.WebControls
Imports Daltenor.Web.Framework

Public Class Congestion_Management_List
    Inherits MasterListService
    Implements IMasterList

    ''' <summary>
    ''' Shared across handlers; DeleteRecord overwrites dto.FID for each checked row, while
    ''' btnDelete replaces dto with a fresh instance.
    ''' </summary>
    Private svr As New Congest_Mngt_Srv
    Private dto As New Congest_Mngt_DTO

    Private sId As String

    ''' <summary>
    ''' DirectCast throws InvalidCastException if the page is hosted by a master that is not
    ''' MasterList.
    ''' </summary>
    Public Shadows ReadOnly Property Master() As MasterList
        Get
            Return DirectCast(Page.Master, MasterList)
        End Get
    End Property

    ' set event handler for search record, delete record, GridViewDataBound
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Handlers are attached on every request, postbacks included, because event wiring is not
        ' kept between requests. It must happen before the master raises these events.
        Master.ProgramName = "Congestion Management - List"
        AddHandler Master.Search, AddressOf SearchRecord
        AddHandler Master.Delete, AddressOf DeleteRecord
        AddHandler Master.GridViewDataBound, AddressOf GridViewDataBounding
        AddHandler Master.GridViewRowDoubleClick, AddressOf GridViewRowDoubleClick
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If Page.IsPostBack = False Then
                ' The setting is read as seconds and converted to milliseconds, so a value of "60"
                ' gives 60000. A non-numeric value throws, and the outer catch reports it.
                Timer1.Interval = ConfigurationManager.AppSettings("congestionInterval") * 1000

                cboHighway.DataSource = Map_Marker_Srv.RetrieveHighwayProfile()
                cboHighway.DataTextField = "DESCRIPTION"
                cboHighway.DataValueField = "CODE"
                cboHighway.DataBind()
                ' Insert(0, String) makes "All Highways" both the text and the value, so that
                ' string reaches RetrieveDS as the highway filter when selected.
                cboHighway.Items.Insert(0, "All Highways")

            End If
            ' This runs on postbacks too, so the grid is reloaded here before any event handler in
            ' the same request reloads it again.
            RetrieveRecord("")

            ' set event handler for openening window form
            Master.OpenWindowNew("Congestion_Management_Card.aspx", "from_list=true", 800, 600)
        Catch ex As Exception
            MsgBox.Show(Master.PanelID, ex.Message, MsgBox.MessageType.Error)
        End Try
    End Sub

    ' delete record from dao
    Public Function DeleteRecord(ByVal sender As Object, ByVal e As DeleteEventArgs) As Integer Implements IMasterList.DeleteRecord
        Dim objChkSelect As CheckBox
        Dim objGVR As GridViewRow

        Try
            ' Column 9 holds the record ID, matching the "ID" header set in GridViewDataBounding.
            ' Rows without a chkSelect control are skipped, and each checked row is deleted by its
            ' own service call.
            For Each objGVR In Master.ParentGridView.Rows
                objChkSelect = CType(objGVR.FindControl("chkSelect"), CheckBox)
                If objChkSelect Is Nothing = False Then
                    If objChkSelect.Checked = True Then
                        dto.FID = objGVR.Cells(9).Text
                        svr.Delete(dto)
                    End If
                End If
            Next
            ' Reloads the grid so the deleted rows disappear. Exceptions from the deletes
            ' propagate to the master's caller.
            RetrieveRecord("")
            Master.ParentGridView.DataBind()
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GridViewDataBounding(ByVal sender As Object, ByVal e As GridViewDataBoundEventArgs) As Integer Implements IMasterList.GridViewDataBounding
        Try
            With Master
                ' Indices must match the column order returned by RetrieveDS. Indices 8 (Status)
                ' and 9 (ID) are also read by DeleteRecord and GridViewRowDoubleClick, so
                ' reordering columns requires changing those methods too.
                .FormatColumn(1, "Modify Datetime", 150, HorizontalAlign.Center)
                .FormatColumn(2, "User Modify", 150, HorizontalAlign.Left)
                .FormatColumn(3, "Highway", 300, HorizontalAlign.Left)
                .FormatColumn(4, "Direction", 100, HorizontalAlign.Left)
                .FormatColumn(5, "Congestion Status", 120, HorizontalAlign.Center)
                .FormatColumn(6, "From", 50, HorizontalAlign.Center)
                .FormatColumn(7, "To", 50, HorizontalAlign.Center)
                .FormatColumn(8, "Status", 70, HorizontalAlign.Center)

                .FormatColumn(9, "ID", 30, HorizontalAlign.Center)
                .FormatColumn(10, "", 300, HorizontalAlign.Left)
            End With
        Catch ex As Exception
            MsgBox.Show(Master.PanelID, ex.Message, MsgBox.MessageType.Error)
        End Try
    End Function

    Public Function GridViewRowDoubleClick(ByVal sender As Object, ByVal e As GridViewRowDoubleClickEventArgs) As Integer Implements IMasterList.GridViewRowDoubleClick
        Try
            ' Both branches open the same card with the same size, so any row whose ID is not "0"
            ' opens it whatever its status. Rows with ID "0" do nothing, and errors are silently
            ' ignored.
            If e.Row.Cells(8).Text <> "Expired" And e.Row.Cells(9).Text <> "0" Then
                Master.OpenWindowWithParam("Congestion_Management_Card.aspx", "from_list=true&id=" & e.Row.Cells(9).Text, e, 780, 700)
            ElseIf e.Row.Cells(8).Text = "Expired" And e.Row.Cells(9).Text <> "0" Then
                Master.OpenWindowWithParam("Congestion_Management_Card.aspx", "from_list=true&id=" & e.Row.Cells(9).Text, e, 780, 700)
            End If
        Catch ex As Exception
        End Try
    End Function

    ' search record to retrieve
    Public Function SearchRecord(ByVal sender As Object, ByVal e As SearchEventArgs) As Integer Implements IMasterList.SearchRecord
        ' Only the search text comes from the event; all other filters are read from the page
        ' controls inside RetrieveRecord.
        RetrieveRecord(e.SearchText)
    End Function

    ' retrieve record
    Public Function RetrieveRecord(ByVal param As String) As Integer Implements IMasterList.RetrieveRecord
        Dim sExpired As String

        Try
            ' The service receives the expired filter as "Y" or "N".
            If chkExpired.Checked = True Then
                sExpired = "Y"
            Else
                sExpired = "N"
            End If
            ' When Validate fails, it has already shown its message, and the grid is not rebound.
            If Validate() = True Then

                ' Dates are trimmed but kilometre values are passed as typed. The direction value
                ' may be "All Directions", or empty if the direction list was never bound.
                Master.ParentGridView.DataSource = svr.RetrieveDS(sExpired, _
                    param, _
                    txtFromDate.Text.Trim, _
                    txtToDate.Text.Trim, _
                    cboHighway.SelectedValue, _
                    cboDirection.SelectedValue, _
                    txtFromKM.Text, _
                    txtToKM.Text)
                Master.ParentGridView.DataBind()
            End If
            ' A function ending through the catch returns the default 0 as well, so callers cannot
            ' tell failure from success by the result.
            Return 0
        Catch ex As Exception
            MsgBox.Show(Master.PanelID, ex.Message, MsgBox.MessageType.Error)
        End Try
    End Function

    Protected Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Page_Load has already run RetrieveRecord("") on this tick's postback.
        RetrieveRecord("")
    End Sub

    Protected Sub chkExpired_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkExpired.CheckedChanged
        Dim sExpired As String
        Dim txtSearch As TextBox
        Try
            If chkExpired.Checked = True Then
                sExpired = "Y"
            Else
                sExpired = "N"
            End If
            ' Reusing the master's search text keeps the current search when the checkbox changes.
            ' If the control is missing, the resulting exception is swallowed by the empty catch.
            txtSearch = CType(Master.FindControl("txtSearch"), TextBox)
            If Validate() = True Then
                Master.ParentGridView.DataSource = svr.RetrieveDS(sExpired, _
                        txtSearch.Text.Trim, _
                        txtFromDate.Text.Trim, _
                        txtToDate.Text.Trim, _
                        cboHighway.SelectedValue, _
                        cboDirection.SelectedValue, _
                        txtFromKM.Text, _
                        txtToKM.Text)
                Master.ParentGridView.DataBind()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Function Validate() As Boolean
        Dim dDate As Date
        Try
            ' Dates are checked only when both are filled; a single date goes to the service
            ' unchecked. The format is a two-digit day, an abbreviated month name and a four-digit
            ' year, parsed with current-culture month names because no provider is given.
            If txtFromDate.Text.Trim <> "" And txtToDate.Text.Trim <> "" Then
                Try
                    dDate = Date.ParseExact(txtFromDate.Text.Trim, "dd-MMM-yyyy", Nothing)
                Catch ex As Exception
                    MsgBox.Show(Master.PanelID, "Date From is not valid", MsgBox.MessageType.Error)
                    Return False
                End Try
                Try
                    dDate = Date.ParseExact(txtToDate.Text.Trim, "dd-MMM-yyyy", Nothing)
                Catch ex As Exception
                    MsgBox.Show(Master.PanelID, "Date To is not valid", MsgBox.MessageType.Error)
                    Return False
                End Try
            End If
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub cboHighway_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboHighway.SelectedIndexChanged
        ' The direction list is rebuilt from the selected highway's value, which is the literal
        ' "All Highways" when the first item is chosen.
        cboDirection.DataSource = Map_Marker_Srv.RetrieveHighwayDirection(cboHighway.SelectedItem.Value)
        cboDirection.DataTextField = "DESCRIPTION"
        cboDirection.DataValueField = "CODE"
        cboDirection.DataBind()
        ' "All Directions" becomes both the text and the value of the first item.
        cboDirection.Items.Insert(0, "All Directions")
    End Sub

    Protected Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim i As Integer
        Dim sMsg As String = ""
        Dim sFID As String = ""

        Try
            i = 0
            sMsg = "No congestions to be deleted."
            ' A fresh DTO with no FID is passed to Delete, so the deleted rows depend on the
            ' service alone. Per the comments below, return code 1 means nothing to delete and any
            ' other non-success code means failure.
            dto = New Congest_Mngt_DTO()

            Try
                i = svr.Delete(dto)
                If i = Status.Success Then
                    sMsg = "Congestions deleted."
                ElseIf i = 1 Then  '1=NO RECORDS TO DELETE
                    sMsg = "No congestions to be deleted."
                Else   ' 2=FAIL
                    sMsg = "Unable to delete congestions 01"
                End If
            Catch ex As Exception
                sMsg = "Unable to delete congestions 01"
                MsgBox.Show(Me.Master.PanelID, "ERROR 00")
            End Try

            Try
                ' The FID string is fetched whatever the delete returned. An empty string skips
                ' all three updates below.
                sFID = svr.GetFIDstr()
            Catch ex As Exception
                MsgBox.Show(Me.Master.PanelID, "ERROR 01")
            End Try

            ' The three updates run in order, UpdateCR, then UpdateWebCR for "webDB", then for
            ' "dpDB". Each has its own catch so one failure does not stop the next.
            If sFID <> "" Then
                Try
                    'UPDATE CONGEST_REPORT
                    svr.UpdateCR(sFID, 30000)
                Catch ex As Exception
                    MsgBox.Show(Me.Master.PanelID, "ERROR 02")
                End Try
            End If

            ' This pause blocks the request thread, so the handler takes at least two seconds.
            Threading.Thread.Sleep(1000)

            If sFID <> "" Then
                Try
                    'UPDATE WEB CONGEST_REPORT eMonitor WEB
                    svr.UpdateWebCR(sFID, 30000, "webDB")
                Catch ex As Exception
                    MsgBox.Show(Me.Master.PanelID, "ERROR 04")
                End Try
            End If

            Threading.Thread.Sleep(1000)

            If sFID <> "" Then
                Try
                    'UPDATE WEB CONGEST_REPORT eMonitor DP
                    svr.UpdateWebCR(sFID, 30000, "dpDB")
                Catch ex As Exception
                    MsgBox.Show(Me.Master.PanelID, "ERROR 06")
                End Try
            End If


            ' The final message reflects only the delete result; update failures were reported by
            ' their own messages.
            MsgBox.Show(Me.Master.PanelID, sMsg)

        Catch ex As Exception
            MsgBox.Show(Me.Master.PanelID, "Unable to delete congestions 02")
        End Try
    End Sub

End Class
