Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports daltenor.Web.Framework
Imports DALTENOR.SHARED
Imports OSGeo.MapGuide
Imports System.Text.RegularExpressions
Imports System.Configuration
Imports System.IO

''' <summary>
''' Code-behind for the congestion card page, which creates, edits and deletes congestion records
''' and can also add a map marker. It plugs into the master card through the save, hidden-column and
''' validation events, and fills its controls from the congestion and map-marker services.
''' </summary>
Public Class Congestion_Management_Card
    Inherits MasterCardService
    Implements IMasterCard

    ''' <summary>
    ''' The congestion service and the DTO it reads and writes. RetrieveRecord replaces the DTO,
    ''' BindData4DTO fills it before a save, and the delete handler replaces it with a new empty
    ''' one.
    ''' </summary>
    Private svr As New Congest_Mngt_Srv
    Private dto As New Congest_Mngt_DTO

    ''' <summary>
    ''' The marker service and DTO, used only when a new congestion is saved with chkAddMarker
    ''' checked.
    ''' </summary>
    Private svrMarker As New Map_Marker_Srv
    Private dtoMarker As New Map_Marker_DTO

    ''' <summary>
    ''' The congestion id for this request, taken from the map selection or from the "id" query
    ''' parameter.
    ''' </summary>
    Private sId As String
    ''' <summary>
    ''' Used only by the catch block in SaveRecord to log failed saves.
    ''' </summary>
    Public mFileLogger As FileLogger = New FileLogger("\Log\Daltenor.Congest.txt")

    ''' <summary>
    ''' Casts the page's master to MasterCard so its events, PanelID and ErrorCode can be used.
    ''' </summary>
    Public ReadOnly Property Master() As MasterCard
        Get
            Return CType(Me.Page.Master, MasterCard)
        End Get
    End Property

    ''' <summary>
    ''' Runs on every request, postbacks included, so the master's SaveRecord, FillHiddenColumns and
    ''' ValidateColumns events always reach this page's handlers.
    ''' </summary>
    Private Sub Congestion_Management_Card_Init(sender As Object, e As System.EventArgs) Handles Me.Init

        Me.Master.ProgramName = "Congestion Management - Card"

        AddHandler Me.Master.SaveRecord, AddressOf Me.SaveRecord
        AddHandler Me.Master.FillHiddenColumns, AddressOf Me.FillHiddenColumns
        AddHandler Master.ValidateColumns, AddressOf ValidateColumns

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If Not Page.IsPostBack Then
                ' The mode is stored in ViewState only on first load, so later postbacks such as
                ' SaveRecord read it from there. SaveAndNew can change it to NEW.
                ViewState("RecAction") = Request.Params("action")
                ' The lists are bound before the mode switch so that RetrieveRecord can set
                ' SelectedValue on items that already exist.
                FillOptionList()

                Select Case ViewState("RecAction")
                    Case RecordAction.NEW.ToString
                        ' A new record takes its From/To KM from the "lat" and "long" query
                        ' parameters, and all three date boxes start at today.
                        txtFromKM.Text = Request("lat")
                        txtToKM.Text = Request("long")
                        txtEventdatetime.Text = Format(Now, "dd-MMM-yyyy")
                        txtCompleteDtAE.Text = Format(Now, "dd-MMM-yyyy")
                        txtCongestExpDt.Text = Format(Now, "dd-MMM-yyyy")

                        btnDeleteCongestion.Visible = False

                    Case RecordAction.EDIT.ToString
                        ' Markers can be added only with new records, so the marker panel and
                        ' checkbox are hidden when editing.
                        pnlAutoMarker.Visible = False
                        chkAddMarker.Visible = False

                        ' When opened from the map, the id comes from the MapGuide selection.
                        ' "FID" is kept in session for the delete handler, and "OLD_FID" is kept
                        ' for BindData4DTO on save.
                        If Request.Params("source") = "MAP" Then 'call from Map
                            sId = RetrieveCongestionId(Request.Params("SESSION"), ConfigurationManager.AppSettings("MG_CONFIG"), Request.Params("SELECTION"))

                            Session("FID") = sId
                            Session("OLD_FID") = sId
                            btnDeleteCongestion.Visible = True
                        Else
                            ' When not opened from the map, only OLD_FID is set. The delete
                            ' handler then takes the id from the query string again.
                            sId = Request.Params("id")
                            
                            Session("OLD_FID") = sId
                        End If

                        RetrieveRecord(sId)
                    Case RecordAction.VIEW.ToString

                End Select

            End If
        Catch ex As Exception
            ' Load errors appear as a browser alert. JavaScriptStringEncode escapes quotes in the
            ' message so it cannot end the script string early.
            Page.ClientScript.RegisterStartupScript(GetType(Page), "error", "<script type='text/javascript'>alert('" + HttpUtility.JavaScriptStringEncode(ex.Message) + "')</script>")
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the congestion id of the feature selected on the map. It opens a MapGuide site
    ''' connection for the given session, rebuilds the selection from the URL-encoded selection
    ''' text, queries the first selected layer's features with the selection filter, and reads their
    ''' BulkCopy_id.
    ''' </summary>
    Function RetrieveCongestionId(ByVal Session As String, ByVal MG_CONFIG As String, ByVal Key As String) As Integer
        ' The web tier must be initialised from the config file before any MapGuide connection or
        ' service object is created.
        MapGuideApi.MgInitializeWebTier(MG_CONFIG)
        Dim userInfo As MgUserInformation = New MgUserInformation(Session)
        Dim siteConnection As MgSiteConnection = New MgSiteConnection

        'Open connection
        siteConnection.Open(userInfo)

        ' The selection arrives URL-encoded in the request, so it is decoded before
        ' MgSelectionBase parses it.
        Dim uSTR As String = HttpUtility.UrlDecode(Key)

        ' Create services
        Dim _resourceService As MgResourceService = CType(siteConnection.CreateService(MgServiceType.ResourceService), MgResourceService)
        Dim _featureService As MgFeatureService = CType(siteConnection.CreateService(MgServiceType.FeatureService), MgFeatureService)

        ' Create the MgMap
        Dim _map As MgMap = New MgMap()
        ' The map state is opened from the session's resource named "BASEMAP", which is what the
        ' selection refers to.
        _map.Open(_resourceService, "BASEMAP")
        Dim _selection As New MgSelectionBase(_map, uSTR)

        ' get the selected features
        If (_selection.GetLayers() IsNot Nothing) Then 'there's no selected layer and feature, just disable the function
            ' Only the first selected layer is used. Selections on other layers are ignored.
            Dim _layer As MgLayerBase = _selection.GetLayers()(0)
            Dim _resource As MgResourceIdentifier = New MgResourceIdentifier(_layer.GetFeatureSourceId())

            ' The class definition comes from fixed schema and class names, not from the layer's
            ' own feature class. Its property list decides whether BulkCopy_id is read.
            Dim classDefinition As MgClassDefinition = _featureService.GetClassDefinition(_resource, "Schema1", "Jalan_Lebuhraya_wgs")

            ' get the features intersecting the selection geometry
            Dim strIdentityProp As String
            Dim prop As MgPropertyDefinition
            Dim mdfFeatureReader As MgFeatureReader
            Dim strFilter As String
            Dim qOptions As MgFeatureQueryOptions
            Dim retFID As Integer

            qOptions = New MgFeatureQueryOptions()
            ' GenerateFilter builds a filter that matches only the selected features, so
            ' SelectFeatures returns just those features.
            strFilter = _selection.GenerateFilter(_layer, _layer.GetFeatureClassName())
            qOptions.SetFilter(strFilter)
            mdfFeatureReader = _featureService.SelectFeatures(_resource, _layer.GetFeatureClassName(), qOptions)

            'Retrieve Identity Property Name for new Layer from MG Feature Service
            Dim identityProps As MgPropertyDefinitionCollection = classDefinition.GetIdentityProperties()
            For i As Integer = 0 To identityProps.GetCount - 1
                prop = identityProps.GetItem(i)
                strIdentityProp = prop.GetName
            Next i

            'Retrieve Feature ID
            While mdfFeatureReader.ReadNext()
                For i As Integer = 0 To classDefinition.GetProperties().GetCount - 1
                    Dim propDef = classDefinition.GetProperties().GetItem(i)
                    If (propDef.GetPropertyType() = MgFeaturePropertyType.DataProperty) Then
                        If propDef.GetName() = "BulkCopy_id" Then
                            retFID = mdfFeatureReader.GetInt64("BulkCopy_id")
                        End If
                    End If
                Next i
            End While
            mdfFeatureReader.Close()

            Return retFID
        End If
    End Function

    ''' <summary>
    ''' Reports the result of the save through the master's message box, based on the ErrorCode that
    ''' SaveRecord or ValidateColumns set.
    ''' </summary>
    Public Function AfterSaveRecord(ByVal sender As System.Object) As Integer Implements IMasterCard.AfterSaveRecord
        If Master.ErrorCode = Status.Success Then
            daltenor.Web.Framework.MsgBox.Show(Master.PanelID, "Congestion added successfully.")
        Else
            daltenor.Web.Framework.MsgBox.Show(Master.PanelID, "Failed to add congestion.")

        End If
    End Function

    Public Function FillHiddenColumns(ByVal sender As System.Object, ByVal e As SaveEventArgs) As Integer Implements IMasterCard.FillHiddenColumns

    End Function

    ''' <summary>
    ''' Binds the highway, direction, congestion-level, time and, for new records, marker-category
    ''' lists. Hour and minute pickers start at the current time.
    ''' </summary>
    Sub FillOptionList()

        cboHighway.DataSource = Map_Marker_Srv.RetrieveHighwayProfile
        cboHighway.DataTextField = "DESCRIPTION"
        cboHighway.DataValueField = "CODE"
        cboHighway.DataBind()

        ' When the session holds a default highway, it is preselected and its directions are
        ' loaded. The hidden FID, street name and highway id are then set from that highway and
        ' the first direction. Without a default, the direction list stays empty until a highway
        ' is chosen.
        If Not Me.Session("DEFAULT_HIGHWAY") Is Nothing Then
            cboHighway.SelectedValue = CStr(Me.Session("DEFAULT_HIGHWAY"))

            cboDirection.DataSource = Map_Marker_Srv.RetrieveHighwayDirection(cboHighway.SelectedItem.Value)
            cboDirection.DataTextField = "DESCRIPTION"
            cboDirection.DataValueField = "CODE"
            cboDirection.DataBind()

            hfdFid.Value = Map_Marker_Srv.RetrievFid(cboHighway.SelectedValue, cboDirection.SelectedValue)
            hfdStreetName.Value = Map_Marker_Srv.RetrievStreetName(cboHighway.SelectedValue, cboDirection.SelectedValue)
            hfdHighwayID.Value = Map_Marker_Srv.HighwayId(cboHighway.SelectedValue)

        End If

        cboCongestLevel.DataSource = Map_Marker_Srv.RetrievCongestion
        cboCongestLevel.DataTextField = "DESCRIPTION"
        cboCongestLevel.DataValueField = "CODE"
        cboCongestLevel.DataBind()

        ' The Common helpers fill the hour and minute lists. Each picker is then set to the
        ' current hour and minute values.
        Common.Hour24(cboFromHour)
        Common.Minute60(cboFromMinute)

        Dim d As Date = DateTime.Now
        Dim h As Integer = d.Hour
        Dim n As Integer = d.Minute

        cboFromHour.SelectedValue = h
        cboFromMinute.SelectedValue = n

        Common.Hour24(cboFromHourCongest)
        Common.Minute60(cboFromMinuteCongest)

        cboFromHourCongest.SelectedValue = h
        cboFromMinuteCongest.SelectedValue = n

        Common.Hour24(cboFromHourAE)
        Common.Minute60(cboFromMinuteAE)

        ' Only new records get the marker category list, its icon table and a current time on the
        ' AE pickers.
        If ViewState("RecAction") = RecordAction.NEW.ToString Then

            'Marker Category
            Dim data As DataSet = Map_Marker_Srv.RetrieveMarkerCategory
            cboCategory.DataSource = data
            cboCategory.DataTextField = "DESCRIPTION"
            cboCategory.DataValueField = "CODE"
            cboCategory.DataBind()

            ' Maps each category row's first column to its third and stores the table in session
            ' "MARKER_ICON". Hashtable.Add throws if two rows share a first-column value, and
            ' nothing is stored when there are no rows.
            Dim markerTable As Hashtable = New Hashtable
            If (data.Tables(0).Rows.Count > 0) Then 'generate marker type devices icon
                For Each cRow As System.Data.DataRow In data.Tables(0).Rows
                    markerTable.Add(cRow.Item(0), cRow.Item(2))
                Next
                Session("MARKER_ICON") = markerTable
            End If

            cboFromHourAE.SelectedValue = h
            cboFromMinuteAE.SelectedValue = n
        End If
        'End Marker Category

    End Sub

    'Retrieves an Profile by a specified ID
    Function RetrieveRecord(ByVal param As String) As Integer
        ' Loads the DTO and copies it into the controls. The direction list is rebound for the
        ' stored highway before the stored direction is selected, or that value would not exist
        ' among the items.
        dto = svr.RetrieveDTO(param)

        'highway code
        cboHighway.SelectedValue = dto.pHighway_Code

        cboDirection.DataSource = Map_Marker_Srv.RetrieveHighwayDirection(dto.pHighway_Code)
        cboDirection.DataTextField = "DESCRIPTION"
        cboDirection.DataValueField = "CODE"
        cboDirection.DataBind()
        cboDirection.SelectedValue = dto.pHighway_Direction_Code

        ' The FID and street name are rebuilt from the highway/direction pair, not read from the
        ' DTO.
        hfdFid.Value = Map_Marker_Srv.RetrievFid(cboHighway.SelectedValue, cboDirection.SelectedValue)
        hfdStreetName.Value = Map_Marker_Srv.RetrievStreetName(cboHighway.SelectedValue, cboDirection.SelectedValue)

        txtFromKM.Text = dto.pFrom_Km
        txtToKM.Text = dto.pTo_Km
        cboCongestLevel.SelectedValue = dto.pCongestion_Level_Code

        txtDuration.Text = dto.pEvent_Duration

        txtFromLocation.Text = dto.pFrom_Location
        txtToLocation.Text = dto.pTo_Location
        txtEventdatetime.Text = Format(dto.pEvent_Datetime, "dd-MMM-yyyy")
        ' The hour and minute are formatted and then converted to Integer. For example, 09:07
        ' gives 9 and 7, which are then set as the selected values.
        cboFromHour.SelectedValue = CInt(Format(dto.pEvent_Datetime, "HH"))
        cboFromMinute.SelectedValue = CInt(Format(dto.pEvent_Datetime, "mm"))

        ' Both the AE pickers and the congestion-expiry pickers show the expiry time. Only the
        ' congestion expiry date box is filled.
        cboFromHourAE.SelectedValue = CInt(Format(dto.pExpiry_Datetime, "HH"))
        cboFromMinuteAE.SelectedValue = CInt(Format(dto.pExpiry_Datetime, "mm"))

        cboFromHourCongest.SelectedValue = CInt(Format(dto.pExpiry_Datetime, "HH"))
        cboFromMinuteCongest.SelectedValue = CInt(Format(dto.pExpiry_Datetime, "mm"))
        txtCongestExpDt.Text = Format(dto.pExpiry_Datetime, "dd-MMM-yyyy")
    End Function

    'Saves the record of a DTO from the relevant BO
    Public Function SaveRecord(ByVal sender As System.Object, ByVal e As SaveEventArgs) As Integer Implements IMasterCard.SaveRecord

        ' Called by the master after validation. EDIT updates the record. Any other mode checks
        ' for a duplicate, inserts, and can add a marker. Unless the page was opened from the
        ' list, it then refreshes the opener's map.
        Try
            BindData4DTO()

            If ViewState("RecAction") = RecordAction.EDIT.ToString Then '-------update
                svr.Update(dto)
            Else
                ' A duplicate stops the save before insert, sets the master's error code, and
                ' shows a message.
                If svr.CheckIfExist(dto) Then
                    daltenor.Web.Framework.MsgBox.Show(Master.PanelID, "Congestion already exist.")
                    Master.ErrorCode = Status.Error
                    Return Status.Error
                End If

                If svr.Insert(dto) = Status.Success Then

                    ' The marker is created only after the congestion insert succeeds, so a marker
                    ' never exists without its congestion.
                    If chkAddMarker.Checked = True Then

                        ' An image is uploaded only when a file name was posted. UploadSuccecess
                        ' throws on a rejected file, so the catch below runs after the congestion
                        ' is already inserted, and no marker is added.
                        If FileUpload1.PostedFile.FileName <> "" Then
                            UploadSuccecess()
                        End If

                        BindData4DTOMarker()
                        svrMarker.Insert(dtoMarker)

                        ' Stores the id that the marker service reports as current after the
                        ' marker insert.
                        hdfId.Value = Map_Marker_Srv.GetCurrentId()
                    End If
                Else
                    Return Status.Error
                End If

            End If

            ' The refresh script calls window.opener.mapFrame, which only a map-opened card needs.
            If Request.Params("from_list") <> "true" Then
                RefreshMap()
            End If

            ' Save-and-new switches ViewState to NEW so the next save inserts instead of updates,
            ' and clears the KM boxes for fresh input.
            If e.SaveType = SaveType.SaveAndNew Then
                ViewState("RecAction") = RecordAction.NEW.ToString

                txtFromKM.Text = ""
                txtToKM.Text = ""
            End If

            Return Status.Success
        Catch ex As Exception
            ' Any failure, including conversions in BindData4DTO or an upload error, is logged,
            ' shown, and sets the error code that AfterSaveRecord reads.
            mFileLogger.WriteLine(1, "SaveRecord()", ex.Message)
            daltenor.Web.Framework.MsgBox.Show(Master.PanelID, ex.Message)
            Master.ErrorCode = Status.Error
            Return Status.Error
        End Try

    End Function

    ''' <summary>
    ''' Registers the opener-refresh script with a new Guid key, so a second registration in the
    ''' same response is not merged with the first.
    ''' </summary>
    Private Function RefreshMap() As Integer
        Dim script As String = "window.opener.mapFrame.Refresh();"
        ScriptManager.RegisterStartupScript(Master.PanelID, Master.PanelID.GetType(), Guid.NewGuid().ToString(), script, True)

    End Function

    'Binds data from the DTO
    Private Sub BindData4DTO()
        ' Copies the form into the DTO. It relies on ValidateColumns having confirmed that both KM
        ' values are numeric before the CDec calls.
        dto.pHighway_Code = cboHighway.SelectedValue
        dto.pHighway_ID = hfdHighwayID.Value

        dto.pHighway_Direction_Code = cboDirection.SelectedValue

        ' Keeps From KM at or below To KM. For example, From 12.5 and To 3.0 are stored as From
        ' 3.0 and To 12.5.
        If (CDec(txtFromKM.Text) > CDec(txtToKM.Text)) Then
            dto.pFrom_Km = CDec(txtToKM.Text)
            dto.pTo_Km = CDec(txtFromKM.Text)
        Else
            dto.pFrom_Km = CDec(txtFromKM.Text)
            dto.pTo_Km = CDec(txtToKM.Text)
        End If
        dto.pCongestion_Level_Code = cboCongestLevel.SelectedValue
        ' An empty hidden FID, such as after a highway change, is saved as 0.
        dto.FID = IIf(hfdFid.Value = "", 0, hfdFid.Value)

        ' OLD_FID comes from the session value set when an edit was loaded.
        dto.OLD_FID = Me.Session("OLD_FID")

        dto.pStreetName = hfdStreetName.Value
        dto.pEvent_Duration = CDec(txtDuration.Text)

        ' Builds the event time as text, e.g. "05-Mar-2020 14:30", from the date box and the
        ' picker texts, and converts it on assignment.
        dto.pEvent_Datetime = txtEventdatetime.Text & " " & cboFromHour.SelectedItem.Text & ":" & cboFromMinute.SelectedItem.Text

        dto.user_created = Me.Session("USERNAME")
        dto.user_modified = Me.Session("USERNAME")
        dto.create_datetime = Now
        dto.modified_datetime = Now

        dto.pFrom_Location = txtFromLocation.Text
        dto.pTo_Location = txtToLocation.Text

        ' A duration counts in minutes from the moment of saving. For example, "45" gives now plus
        ' 45 minutes. Otherwise the congestion expiry date and pickers are used.
        If Not String.IsNullOrEmpty(txtDuration.Text) Then
            Dim minute As Double
            minute = CDbl(txtDuration.Text)
            dto.pExpiry_Datetime = DateTime.Now.AddMinutes(minute)
        Else
            dto.pExpiry_Datetime = txtCongestExpDt.Text & " " & cboFromHourCongest.SelectedItem.Text & ":" & cboFromMinuteCongest.SelectedItem.Text
        End If
    End Sub

    ''' <summary>
    ''' Fills the marker DTO from the same form. Location is fixed at 0,0, the KM values are not
    ''' swapped, and the event and completion times are built from picker values with ":00" seconds.
    ''' </summary>
    Private Sub BindData4DTOMarker()
        dtoMarker.DESCRIPTION = txtDescription.Text
        ' isValueNull turns an empty timestamp string into Nothing.
        dtoMarker.EVENT_TIMESTAMP = isValueNull(txtEventdatetime.Text & " " & cboFromHour.SelectedValue & ":" & cboFromMinute.SelectedValue & ":00")

        dtoMarker.pDuration = CDec(txtDuration.Text)
        dtoMarker.LOCATION_X = 0
        dtoMarker.LOCATION_Y = 0
        dtoMarker.IMAGE_FILE = FileUpload1.FileName
        dtoMarker.HIGHWAY_CODE = cboHighway.SelectedValue
        If Not String.IsNullOrEmpty(txtDuration.Text) Then
            Dim minute As Double
            minute = CDbl(txtDuration.Text)
            dtoMarker.EXPIRY_DATE = DateTime.Now.AddMinutes(minute)
        Else
            dtoMarker.EXPIRY_DATE = CDate(txtCongestExpDt.Text & " " & cboFromHourCongest.SelectedItem.Text & ":" & cboFromMinuteCongest.SelectedItem.Text)
        End If

        ' Falls back to "ADMIN" when the session has no user name.
        dtoMarker.USER_CODE = IIf(Me.Session("USERNAME") Is Nothing, "ADMIN", Me.Session("USERNAME"))
        dtoMarker.COMPLETED_DATE = isValueNull(txtCompleteDtAE.Text & " " & cboFromHourAE.SelectedValue & ":" & cboFromMinuteAE.SelectedValue & ":00")

        dtoMarker.MARKER_CATEGORY = cboCategory.SelectedValue
        dtoMarker.pHigwhayDirection = cboDirection.SelectedValue
        dtoMarker.SHOW_STATUS = cboStatus.SelectedValue
        ' The icon is whatever URL imgIcon currently shows.
        dtoMarker.MARKER_ICON = imgIcon.ImageUrl
        dtoMarker.pFrom_Km = CDec(txtFromKM.Text)
        dtoMarker.pTo_Km = CDec(txtToKM.Text)
        dtoMarker.user_created = Me.Session("USERNAME")
        dtoMarker.user_modified = Me.Session("USERNAME")
        dtoMarker.create_datetime = Now
        dtoMarker.modified_datetime = Now
        dtoMarker.FID = IIf(hfdFid.Value = "", 0, hfdFid.Value)

    End Sub

    ''' <summary>
    ''' Returns Nothing for a null or empty value, and otherwise the value as a string.
    ''' </summary>
    Public Function isValueNull(ByVal value As Object) As String

        Return IIf(String.IsNullOrEmpty(value), Nothing, value)
    End Function

    ''' <summary>
    ''' Handler for the master's validation event. Checks run in order and stop at the first
    ''' failure, which shows a message and sets the master's error code. Only numeric KM values and
    ''' a non-empty duration are enforced.
    ''' </summary>
    Public Function ValidateColumns(ByVal sender As System.Object, ByVal e As SaveEventArgs) As Integer

        If Not IsNumeric(Me.txtFromKM.Text) Then
            MsgBox.Show(Master.PanelID, "Invalid [From KM]!")
            Me.txtFromKM.Focus()
            Master.ErrorCode = Status.Error
            Return Status.Error
        End If

        If Not IsNumeric(Me.txtToKM.Text) Then
            MsgBox.Show(Master.PanelID, "Invalid [To KM]!")
            Me.txtToKM.Focus()
            Master.ErrorCode = Status.Error
            Return Status.Error
        End If

        If String.IsNullOrEmpty(txtDuration.Text) Then
            MsgBox.Show(Master.PanelID, "Invalid [Duration]!")
            Master.ErrorCode = Status.Error
            Return Status.Error
        End If


    End Function

    ''' <summary>
    ''' Rebinds the directions for the new highway and inserts a placeholder at index 0, so the user
    ''' must pick a direction and raise cboDirection_SelectedIndexChanged. The FID is cleared until
    ''' that happens.
    ''' </summary>
    Private Sub cboHighway_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboHighway.SelectedIndexChanged
        cboDirection.DataSource = Map_Marker_Srv.RetrieveHighwayDirection(cboHighway.SelectedItem.Value)
        cboDirection.DataTextField = "DESCRIPTION"
        cboDirection.DataValueField = "CODE"
        cboDirection.DataBind()
        cboDirection.Items.Insert(0, "Select Highway Direction")
        hfdFid.Value = ""
    End Sub

    ''' <summary>
    ''' Recomputes the hidden FID, street name and highway id for the chosen highway/direction pair.
    ''' </summary>
    Protected Sub cboDirection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDirection.SelectedIndexChanged
        hfdFid.Value = Map_Marker_Srv.RetrievFid(cboHighway.SelectedValue, cboDirection.SelectedValue)
        hfdStreetName.Value = Map_Marker_Srv.RetrievStreetName(cboHighway.SelectedValue, cboDirection.SelectedValue)
        hfdHighwayID.Value = Map_Marker_Srv.HighwayId(cboHighway.SelectedValue)
    End Sub

    ''' <summary>
    ''' Deletes by FID, taken from the session when opened from the map, or from the "id" query
    ''' parameter otherwise. Only map-opened cards refresh the map, and the window closes after
    ''' either path.
    ''' </summary>
    Protected Sub btnDeleteCongestion_Click(sender As Object, e As EventArgs) Handles btnDeleteCongestion.Click
        Try
            dto = New Congest_Mngt_DTO
            If Request.Params("source") = "MAP" Then 'call from Map
                dto.FID = Me.Session("FID")
                svr.Delete(dto)
                Me.RefreshMap()
            Else 'call from Congestion Profile Maintenance
                dto.FID = Request.Params("id")
                svr.Delete(dto)
            End If
            CloseWindow()
        Catch ex As Exception
            daltenor.Web.Framework.MsgBox.Show(Master.PanelID, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Registers a script that closes the browser window, keyed by a new Guid like RefreshMap.
    ''' </summary>
    Private Function CloseWindow() As Integer
        Dim script As String = "window.close();"
        ScriptManager.RegisterStartupScript(Master.PanelID, Master.PanelID.GetType(), Guid.NewGuid().ToString(), script, True)

    End Function

    ''' <summary>
    ''' Saves the posted image under the page's Upload_Image folder. Returns True when saved and
    ''' False when no file was posted. Any rejection or error is rethrown as "Cannot upload file".
    ''' </summary>
    Private Function UploadSuccecess() As Boolean
        Try
            If FileUpload1.HasFile Then

                Dim sFullPath As String = FileUpload1.PostedFile.FileName

                Dim fExtension As String
                Dim fName As String
                Dim fSaveFile As String

                ' Splits the posted name into base and extension after the last backslash. For
                ' example, "C:\pics\a.b.png" gives "a.b" and "png", and is saved as "a.b.png".
                Dim regPattern As String = "^(?:.*\\)?(.+)\.(.+)$"
                Dim reg As Regex = New Regex(regPattern)
                Dim rMatch As Match = reg.Match(sFullPath)

                fExtension = rMatch.Groups(2).Captures(0).ToString()
                fName = rMatch.Groups(1).Captures(0).ToString()
                fSaveFile = Path.GetFileName(fName & "." & fExtension)

                ' The file is rejected unless MapMarker_Card.IsImageFileName accepts its name and
                ' the full target path stays inside the upload folder with a file name after it.
                Dim sUploadFolder As String = Path.GetFullPath(Server.MapPath(".\") & "Upload_Image\")
                Dim sTargetPath As String = Path.GetFullPath(Path.Combine(sUploadFolder, fSaveFile))
                If String.IsNullOrEmpty(fSaveFile) OrElse Not MapMarker_Card.IsImageFileName(fSaveFile) OrElse Not sTargetPath.StartsWith(sUploadFolder, StringComparison.OrdinalIgnoreCase) OrElse sTargetPath.Length <= sUploadFolder.Length Then
                    Throw New Exception("Cannot upload file")
                End If

                FileUpload1.PostedFile.SaveAs(sTargetPath)

                Return True
            End If
        Catch ex As Exception
            Throw New Exception("Cannot upload file")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Shows the marker panel only while the checkbox is ticked.
    ''' </summary>
    Protected Sub chkAddMarker_CheckedChanged(sender As Object, e As EventArgs) Handles chkAddMarker.CheckedChanged
        If chkAddMarker.Checked Then
            pnlAutoMarker.Visible = True
        Else
            pnlAutoMarker.Visible = False
        End If

    End Sub
End Class
