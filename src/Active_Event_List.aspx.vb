' Lists map markers as active events in a grid hosted by a list master page, filtered by highway,
' marker category and a date range. Init wires the master's search, delete, data-bound and
' double-click events to this page. Every load and every timer tick re-query and rebind the grid
' through RetrieveRecord. Grid column 9 carries the record ID, which deletion and the double-click
' card window both read, so the column layout must stay in step with what the service returns.
Imports System.Configuration.ConfigurationManager
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Daltenor.Web.Framework
Imports Daltenor.Shared
Imports Daltenor.Web.DAL
Imports System.Collections.Generic
Imports System.Data.Common


Public Class Active_Event_List
    Inherits Daltenor.Web.Framework.MasterListService
    Implements Daltenor.Web.Framework.IMasterList


    ''' <summary>
    ''' One service and one DTO per request; deletes reuse the DTO and only change its ID before
    ''' each call.
    ''' </summary>
    Dim srvMapMarker As New Map_Marker_Srv
    Dim dtoMap_Marker As New Map_Marker_DTO

    Public Shadows ReadOnly Property Master() As Daltenor.Web.Framework.MasterList
        Get
            Return DirectCast(Page.Master, Daltenor.Web.Framework.MasterList)
        End Get
    End Property

    ''' <summary>
    ''' AddHandler registrations are not kept across requests, so they are attached on every Init,
    ''' before Load and the master's postback events run.
    ''' </summary>
    Private Sub Active_Event_List_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Me.Master.ProgramName = "Active Event - List"
        Title = "Traffic Portal"
        AddHandler Me.Master.Search, AddressOf SearchRecord
        AddHandler Me.Master.Delete, AddressOf DeleteRecord
        AddHandler Me.Master.GridViewDataBound, AddressOf Me.GridViewDataBounding
        AddHandler Me.Master.GridViewRowDoubleClick, AddressOf Me.GridViewRowDoubleClick

      
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            If Not IsPostBack Then

                BindHighway()
                ' The setting is read as seconds and scaled to milliseconds, e.g. 2.5 becomes
                ' 2500; it is set only on first load.
                Timer1.Interval = CInt(CDbl(System.Configuration.ConfigurationManager.AppSettings("activeEventInterval")) * 1000)

            End If
            Me.Master.OpenWindowNew("Map_Marker_Card.aspx", "", 750, 375)

            ' Runs on postbacks too, so the grid always reflects the current highway, category and
            ' date selections.
            RetrieveRecord("")

        Catch ex As Exception
            MsgBox.Show(Me.Master.PanelID, ex.Message, MsgBox.MessageType.Error)
        Finally


        End Try

    End Sub
    Private Sub BindHighway()
        ddlHighway.DataSource = Map_Marker_Srv.RetrieveHighwayProfile()
        ddlHighway.DataValueField = "CODE"
        ddlHighway.DataTextField = "DESCRIPTION"
        ddlHighway.DataBind()
        ' Inserted after DataBind so binding does not wipe it; the blank entry is the initial
        ' selection and its empty value goes to Retrieve.
        ddlHighway.Items.Insert(0, "")
        ddlMarkerType.DataSource = Map_Marker_Srv.RetrieveMarkerCategory()
        ddlMarkerType.DataValueField = "CODE"
        ddlMarkerType.DataTextField = "DESCRIPTION"
        ddlMarkerType.DataBind()
        ' "ALL" is passed to Retrieve as the category value when no specific category is chosen.
        ddlMarkerType.Items.Insert(0, "ALL")
    End Sub

    Private Sub BindMarkerType()

    End Sub
    Public Function DeleteRecord(ByVal sender As Object, ByVal e As Daltenor.Web.Framework.DeleteEventArgs) As Integer Implements Daltenor.Web.Framework.IMasterList.DeleteRecord

        Try


            For Each gvr As System.Web.UI.WebControls.GridViewRow In Master.ParentGridView.Rows
                Dim chk As CheckBox
                chk = DirectCast(gvr.FindControl("chkSelect"), CheckBox)
                If chk IsNot Nothing Then
                    If chk.Checked = True Then
                        ' Column 9 is the ID column set up in GridViewDataBounding; CInt throws if
                        ' that cell text is not numeric.
                        dtoMap_Marker.ID = CInt(gvr.Cells(9).Text)
                        srvMapMarker.Delete(dtoMap_Marker)

                    End If
                End If
            Next
            ' Re-query after all checked rows are deleted so removed markers disappear from the
            ' grid.
            RetrieveRecord("")
            Master.ParentGridView.DataBind()

          
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Function

    Public Function GridViewDataBounding(ByVal sender As Object, ByVal e As Daltenor.Web.Framework.GridViewDataBoundEventArgs) As Integer Implements Daltenor.Web.Framework.IMasterList.GridViewDataBounding

        With Master
            ' These indexes must match the column order of the DataTable bound in RetrieveRecord,
            ' or headers and date formats land on the wrong data.
            .FormatColumn(1, "Modified Datetime", 150, HorizontalAlign.Center)
            .FormatColumn(2, "User Modified", 150, HorizontalAlign.Left)
            .FormatColumn(3, "Description", 450, HorizontalAlign.Left)
            .FormatColumn(4, "Highway", 400, HorizontalAlign.Left)
            .FormatColumn(5, "Marker Category", 100, HorizontalAlign.Center)
            .FormatColumn(6, "Event Datetime", 220, HorizontalAlign.Center)
            .FormatColumn(7, "Expire Datetime", 220, HorizontalAlign.Center)
            .FormatColumn(8, "Status", 70, HorizontalAlign.Center)
            .FormatColumn(9, "ID", 20, HorizontalAlign.Center)

            .FormatDateColumn(1, "dd-MMM-yyyy HH:mm:ss")
            .FormatDateColumn(6, "dd-MMM-yyyy HH:mm:ss")
            .FormatDateColumn(7, "dd-MMM-yyyy HH:mm:ss")
        End With
    End Function

    Public Function GridViewRowDoubleClick(ByVal sender As Object, ByVal e As Daltenor.Web.Framework.GridViewRowDoubleClickEventArgs) As Integer Implements Daltenor.Web.Framework.IMasterList.GridViewRowDoubleClick

        Try
            ' The row's ID from column 9 is passed in the query string together with the FROMEVENT
            ' and SOURCE flags.
            Master.OpenWindowWithParam("Map_Marker_Card.aspx", "FROMEVENT=True&SOURCE=FORM&ID=" & e.Row.Cells(9).Text, e, 750, 375)
        Catch ex As Exception
            MsgBox.Show(Me.Master.PanelID, ex.Message, MsgBox.MessageType.Error)
        End Try
    End Function

    Public Function RetrieveRecord(ByVal searchStr As String) As Integer Implements IMasterList.RetrieveRecord

        ' Only the first table of the returned DataSet is bound; on load and tick the search text
        ' is empty.
        Dim objDT As DataTable = srvMapMarker.Retrieve(searchStr, ddlHighway.SelectedValue, ddlMarkerType.SelectedValue, txtFromDate.Text, txtToDate.Text).Tables(0)
        Master.ParentGridView.DataSource = objDT
        Master.ParentGridView.DataBind()
        Return 0
    End Function

    Public Function SearchRecord(ByVal sender As Object, ByVal e As Daltenor.Web.Framework.SearchEventArgs) As Integer Implements Daltenor.Web.Framework.IMasterList.SearchRecord

        RetrieveRecord(e.SearchText)

    End Function
    Protected Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        ' Expired markers are updated first so the refreshed grid shows their new state.
        Map_Marker_Srv.mUpadateExpiredMarkers()
        RetrieveRecord("")

    End Sub

    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click

        Dim strSQL As String = ""
        Dim objCmd As DbCommand
        Dim objDS As New DataSet

        Try
            dtoMap_Marker = New Map_Marker_DTO
            ' Selects markers whose expiry_date is before the database's current time, then
            ' deletes each one through the service, one row at a time.
            strSQL = "SELECT * FROM map_marker WHERE SYSDATE > expiry_date "
            objCmd = db.GetSqlStringCommand(strSQL)
            objDS = db.ExecuteDataSet(objCmd)
            For i As Integer = 0 To objDS.Tables(0).Rows.Count - 1
                dtoMap_Marker.ID = CInt(objDS.Tables(0).Rows(i)("ID"))
                srvMapMarker.Delete(dtoMap_Marker)
            Next
            RetrieveRecord("")

        Catch ex As Exception
            Throw ex
        Finally
        End Try

    End Sub
End Class
