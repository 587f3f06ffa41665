Imports Daltenor.Web.Framework
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Data
Imports System.Configuration
Imports OSGeo.MapGuide
Imports Daltenor.Web.DAL

''' <summary>
''' Code-behind for a pop-up card that creates, edits or deletes one map marker; it is opened either
''' from the map (source=MAP) or from another page, and after a save or delete it refreshes
''' whichever window opened it.
''' </summary>
Public Class MapMarker_Card
    Inherits MasterCardService
    Implements IMasterCard


    ''' <summary>
    ''' Hooks this card into the master page's save pipeline, so the master's SaveRecord,
    ''' FillHiddenColumns and ValidateColumns events run the methods below.
    ''' </summary>
    Private Sub MapMarker_Card_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Master.ProgramName = "Map Marker"
        AddHandler Master.SaveRecord, AddressOf SaveRecord
        AddHandler Master.FillHiddenColumns, AddressOf FillHiddenColumns
        AddHandler Master.ValidateColumns, AddressOf ValidateColumns
    End Sub

    'Local variables for Services and DTOs
    Dim svr As New Map_Marker_Srv
    ''' <summary>
    ''' A new page instance is built for every request, so this DTO starts empty each time; the
    ''' record ID has to survive postbacks in ViewState or hdfId instead.
    ''' </summary>
    Dim dto As New Map_Marker_DTO
    Dim sId As String

    ''' <summary>
    ''' Only the first GET sets up the form; on postbacks the controls keep their state and the
    ''' event handlers do the work.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If Not IsPostBack Then
                ' RecAction drives every later branch: NEW, EDIT or VIEW on load, and after a save
                ' it is switched to EDIT or NEW.
                Me.ViewState("RecAction") = Me.Request.Params("action") 'Action can be NEW or EDIT or VIEW
                ' FillOptionList must run before RetrieveRecord, because RetrieveRecord selects
                ' values in lists that only exist once they are bound.
                FillOptionList()
                Select Case Me.ViewState("RecAction")
                    Case RecordAction.NEW.ToString
                        txtEventDate.Text = Format(Now, "dd-MMM-yyyy")
                        txtExpiryDate.Text = Format(Now, "dd-MMM-yyyy")
                        txtCompleteDate.Text = Format(Now, "dd-MMM-yyyy")
                        btnDeleteMarker.Visible = False
                    Case RecordAction.EDIT.ToString
                        ' From the map, the marker is identified by a MapGuide session and
                        ' selection key posted in the form; from any other caller, a plain ID
                        ' comes in the query string.
                        If Request.Params("source") = "MAP" Then
                            sId = RetrieveMarkerId(Request.Form.Get("SESSION"), System.Configuration.ConfigurationManager.AppSettings("MG_CONFIG"), Request.Form.Get("Key"))
                        Else 'redirect from project_card.aspx
                            sId = Me.Request.Params("ID")
                        End If
                        ' Kept in ViewState so SaveRecord and btnDeleteMarker_Click know which row
                        ' to update or delete on later postbacks.
                        ViewState("MapMarkerid") = sId
                        RetrieveRecord(sId)
                        FileUpload1.Visible = True
                        btnDeleteMarker.Visible = True

                    Case RecordAction.VIEW.ToString
                End Select
            End If

        Catch ex As Exception
            ' The message is HTML-encoded for the label and JavaScript-encoded for the alert, so
            ' quotes or tags in it cannot break the page or the script.
            lblMessage.Text = Server.HtmlEncode(ex.Message)
            Page.ClientScript.RegisterStartupScript(GetType(Page), "error", "<script type='text/javascript'>alert('" & HttpUtility.JavaScriptStringEncode(ex.Message) & "')</script>")
        End Try
    End Sub
    ''' <summary>
    ''' Copies the form into the DTO; SaveRecord calls it first, in both NEW and EDIT mode.
    ''' </summary>
    Private Sub BindData4DTO()
        With dto
            ' Date, hour and minute are joined into "date HH:mm:00". An empty date box still
            ' yields text such as " 10:30:00", so isValueNull only returns Nothing when the whole
            ' string is empty.
            .COMPLETED_DATE = isValueNull(txtCompleteDate.Text + " " + cboCompletedHour.SelectedValue + ":" + cboCompletedMinute.SelectedValue + ":" + "00")
            .DESCRIPTION = txtDescription.Text
            .EVENT_TIMESTAMP = isValueNull(txtEventDate.Text + " " + cboEventHour.SelectedValue + ":" + cboEventMinute.SelectedValue + ":" + "00")
            .EXPIRY_DATE = isValueNull(txtExpiryDate.Text + " " + cboExpiryHour.SelectedValue + ":" + cboExpiryMinute.SelectedValue + ":" + "00")
            .HIGHWAY_CODE = cboHighway.SelectedValue
            ' Holds the client file name, or an empty string when nothing was posted; SaveRecord
            ' restores the stored name in EDIT mode when no new file comes in.
            .IMAGE_FILE = Me.FileUpload1.FileName
            ' With no KM From entered, the coordinates come from the lat and long request
            ' parameters; otherwise both are set to zero.
            If txtLocX.Text = "" Then
                .LOCATION_X = Me.Request.Params("lat")
                .LOCATION_Y = Me.Request.Params("long")
            Else
                .LOCATION_X = 0
                .LOCATION_Y = 0
            End If
            ' IIf evaluates both branches, but that is harmless here; an empty box gives a
            ' duration of 0.
            .Duration = IIf(txtDuration.Text = "", 0, txtDuration.Text)
            ' This replaces the EXPIRY_DATE set above. A duration is taken as minutes from now,
            ' e.g. "90" gives the current time plus 1.5 hours; otherwise the expiry date, hour and
            ' minute boxes are parsed with CDate.
            If Not String.IsNullOrEmpty(txtDuration.Text) Then
                Dim minute As Double = CDbl(txtDuration.Text)
                .EXPIRY_DATE = Date.Now.AddMinutes(minute)
            Else
                .EXPIRY_DATE = CDate(txtExpiryDate.Text + " " + cboExpiryHour.SelectedItem.Text + ":" + cboExpiryMinute.SelectedItem.Text)
            End If
            .pFrom_Km = IIf(txtLocX.Text = "", 0, txtLocX.Text)
            ' KM To falls back to KM From, so "12.5" with an empty To box gives a single-point
            ' range from 12.5 to 12.5.
            .pTo_Km = IIf(txtLocY.Text = "", .pFrom_Km, txtLocY.Text)
            .MARKER_CATEGORY = cboCategory.SelectedValue
            .MARKER_ICON = imgIcon.ImageUrl
            .SHOW_STATUS = cboStatus.SelectedValue 'Status(Publish/non-Publish)
            ' USER_CODE reads the USER_NAME session key and falls back to "ADMIN", while the
            ' created and modified user fields read the separate USERNAME key.
            .USER_CODE = IIf(Me.Session("USER_NAME") Is Nothing, "ADMIN", Me.Session("USER_NAME"))
            .user_created = Me.Session("USERNAME")
            .user_modified = Me.Session("USERNAME")
            .create_datetime = Now
            .modified_datetime = Now
            .FID = hfdFid.Value
            .pHigwhayDirection = cboDirection.SelectedValue
        End With

    End Sub
    ''' <summary>
    ''' Walks the control tree depth-first and only clears leaf controls. The type name must match
    ''' exactly, so subclasses of TextBox, CheckBox or RadioButton are left untouched.
    ''' </summary>
    Public Sub ResetFormControlValues(ByVal parent As Control)
        Dim ctl As Control
        Dim ctlType As String
        Dim oTextBox As TextBox
        Dim oCheckBox As CheckBox
        Dim oRadioButton As RadioButton
        For Each ctl In parent.Controls
            If ctl.Controls.Count > 0 Then
                Call ResetFormControlValues(ctl)
            Else
                ctlType = ctl.GetType().ToString()
                Select Case ctlType
                    Case "System.Web.UI.WebControls.TextBox"
                        oTextBox = CType(ctl, TextBox)
                        oTextBox.Text = ""
                    Case "System.Web.UI.WebControls.CheckBox"
                        oCheckBox = CType(ctl, CheckBox)
                        oCheckBox.Checked = False
                    Case "System.Web.UI.WebControls.RadioButton"
                        oRadioButton = CType(ctl, RadioButton)
                        oRadioButton.Checked = False
                End Select
            End If
        Next
    End Sub
    ''' <summary>
    ''' Turns an empty or null value into Nothing; any other value is returned unchanged as a
    ''' string.
    ''' </summary>
    Public Function isValueNull(ByVal value As Object) As String
        Return IIf(String.IsNullOrEmpty(CStr(value)), Nothing, value)
    End Function

    Protected Sub cboCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCategory.SelectedIndexChanged
        LoadMarkerImage()
    End Sub
    ''' <summary>
    ''' Looks up the icon file for the selected category in the MARKER_ICON session table that
    ''' FillOptionList builds; an unknown category leaves only the folder path.
    ''' </summary>
    Private Sub LoadMarkerImage()
        imgIcon.ImageUrl = "~/Images/Marker/" & CType(Me.Session("MARKER_ICON"), Hashtable)(cboCategory.SelectedValue)
    End Sub
    ''' <summary>
    ''' Saves the posted file into the Upload_Image folder under the page's directory, which is the
    ''' folder RetrieveRecord later shows images from. It returns False when there is no file, and
    ''' on any failure it shows the details and throws again so SaveRecord's handler reports it.
    ''' </summary>
    Private Function UploadSuccecess() As Boolean
        Try
            If FileUpload1.HasFile Then
                ' GetFileName drops any client-side path, so only the bare name is used on the
                ' server.
                Dim fileName As String = System.IO.Path.GetFileName(FileUpload1.PostedFile.FileName)
                If Not IsImageFileName(fileName) Then
                    Throw New Exception("Cannot upload file")
                End If
                FileUpload1.PostedFile.SaveAs(Server.MapPath(".\") & "Upload_Image\" & fileName)
                Return True
            End If
        Catch ex As Exception
            lblMessage.Text = FileUpload1.PostedFile.FileName & "<br />" & ex.Message
            lblMessage.Visible = True
            Throw New Exception("Cannot upload file")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Accepts a name whose extension appears among the installed GDI+ image decoders. Their
    ''' FilenameExtension looks like "*.JPG;*.JPEG;*.JPE;*.JFIF", and each pattern is trimmed to
    ''' ".JPG" and compared case-insensitively. Only the name is checked, not the file content.
    ''' </summary>
    Friend Shared Function IsImageFileName(ByVal fileName As String) As Boolean
        Dim ext As String = System.IO.Path.GetExtension(fileName)
        ' A name with no extension, such as "README", is rejected before the decoder list is
        ' scanned.
        If String.IsNullOrEmpty(ext) Then Return False
        For Each codec As System.Drawing.Imaging.ImageCodecInfo In System.Drawing.Imaging.ImageCodecInfo.GetImageDecoders()
            If codec.FilenameExtension Is Nothing Then Continue For
            For Each pattern As String In codec.FilenameExtension.Split(";"c)
                If String.Equals(pattern.Trim().TrimStart("*"c), ext, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        Next
        Return False
    End Function
    ''' <summary>
    ''' Clears every text box and check box on the page after a NEW save; other modes leave the form
    ''' as it is.
    ''' </summary>
    Public Function AfterSaveRecord(ByVal sender As System.Object) As Integer
        If Me.ViewState("RecAction") = RecordAction.NEW.ToString Then
            ResetFormControlValues(Me)
        End If
    End Function
    Public Function FillHiddenColumns(ByVal sender As Object, ByVal e As SaveEventArgs) As Integer
    End Function

    ''' <summary>
    ''' Binds the highway, direction and category lists and the hour and minute pickers. When the
    ''' session carries a default highway, its directions and FID are loaded straight away.
    ''' </summary>
    Public Sub FillOptionList()
        ' Fill Category List
        Dim cat As DataSet
        Try
            Me.cboHighway.DataSource = Map_Marker_Srv.RetrieveHighwayProfile()
            Me.cboHighway.DataTextField = "DESCRIPTION"
            Me.cboHighway.DataValueField = "CODE"
            cboHighway.Items.Insert(0, "Select Highway")
            Me.cboHighway.DataBind()
            If Not Me.Session("DEFAULT_HIGHWAY") Is Nothing Then
                cboHighway.SelectedValue = CStr(Me.Session("DEFAULT_HIGHWAY"))

                Me.cboDirection.DataSource = Map_Marker_Srv.RetrieveHighwayDirection(cboHighway.SelectedItem.Value)
                Me.cboDirection.DataTextField = "DESCRIPTION"
                Me.cboDirection.DataValueField = "CODE"

                'Load Data from SQL server in the field "CODE" and "DESCRIPTION"
                Me.cboDirection.DataBind()

                ' The FID depends on both the highway and the direction, so it is refetched
                ' whenever either changes.
                Me.hfdFid.Value = Map_Marker_Srv.RetrievFid(Me.cboHighway.SelectedValue, Me.cboDirection.SelectedValue)
            End If

            cat = Map_Marker_Srv.RetrieveMarkerCategory
            cboCategory.DataSource = cat
            cboCategory.DataTextField = "DESCRIPTION"
            cboCategory.DataValueField = "CODE"
            cboCategory.DataBind()
            Dim markerTable As New Hashtable
            If cat.Tables(0).Rows.Count > 0 Then
                For Each catRow As DataRow In cat.Tables(0).Rows
                    markerTable.Add(catRow(0), catRow(2))
                Next
                ' LoadMarkerImage reads this table on this request and on later category changes;
                ' with no category rows, it only works if a table was stored earlier in the
                ' session.
                Me.Session("MARKER_ICON") = markerTable
            End If
            Dim dtetime As DateTime = DateTime.Now
            Dim hr As Integer = dtetime.Hour
            Dim min As Integer = dtetime.Minute
            Common.Hour24(cboCompletedHour)
            Common.Minute60(cboCompletedMinute)
            Common.Hour24(cboEventHour)
            Common.Minute60(cboEventMinute)
            Common.Hour24(Me.cboExpiryHour)
            Common.Minute60(Me.cboExpiryMinute)
            ' Only new records default all three pickers to the current time; EDIT values come
            ' from RetrieveRecord.
            If Me.ViewState("RecAction") = RecordAction.NEW.ToString Then
                Me.cboExpiryHour.SelectedValue = hr
                Me.cboExpiryMinute.SelectedValue = min
                Me.cboCompletedHour.SelectedValue = hr
                Me.cboCompletedMinute.SelectedValue = min
                Me.cboEventHour.SelectedValue = hr
                Me.cboEventMinute.SelectedValue = min
            End If

            LoadMarkerImage()
        Catch ex As Exception
            Throw New Exception("Cannot fill lists: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the stored marker and spreads it over the controls. The three stored date strings must
    ''' match "dd-MMM-yyyy HH:mm:ss" in the current culture, or ParseExact throws and Page_Load
    ''' shows the error.
    ''' </summary>
    Public Function RetrieveRecord(ByVal param As String) As Integer Implements Daltenor.Web.Framework.IMasterCard.RetrieveRecord
        dto = svr.RetrieveDTO(param)
        Dim selCompletedDate As DateTime = DateTime.ParseExact(dto.COMPLETED_DATE, "dd-MMM-yyyy HH:mm:ss", Nothing)
        Dim selEventDate As DateTime = DateTime.ParseExact(dto.EVENT_TIMESTAMP, "dd-MMM-yyyy HH:mm:ss", Nothing)
        Dim selExpiryDate As DateTime = DateTime.ParseExact(dto.EXPIRY_DATE, "dd-MMM-yyyy HH:mm:ss", Nothing)

        txtCompleteDate.Text = Format(selCompletedDate, "dd-MMM-yyyy")
        ' The integer hour is turned into text such as "7", which has to match a value in the list
        ' built by Common.Hour24.
        cboCompletedHour.SelectedValue = selCompletedDate.Hour
        cboCompletedMinute.SelectedValue = selCompletedDate.Minute

        cboExpiryHour.SelectedValue = selExpiryDate.Hour
        cboExpiryMinute.SelectedValue = selExpiryDate.Minute

        cboEventHour.SelectedValue = selEventDate.Hour
        cboEventMinute.SelectedValue = selEventDate.Minute

        txtEventDate.Text = Format(selEventDate, "dd-MMM-yyyy")
        txtExpiryDate.Text = Format(selExpiryDate, "dd-MMM-yyyy")
        txtDuration.Text = dto.Duration
        txtDescription.Text = dto.DESCRIPTION
        cboHighway.SelectedValue = dto.HIGHWAY_CODE
        ' The upload control is hidden at this point, but Page_Load makes it visible again after
        ' this call in EDIT mode.
        FileUpload1.Visible = False
        txtLocX.Text = dto.pFrom_Km
        txtLocY.Text = dto.pTo_Km
        cboCategory.SelectedValue = dto.MARKER_CATEGORY
        imgIcon.ImageUrl = "~/Images/Marker/" & dto.MARKER_ICON
        cboStatus.SelectedValue = dto.SHOW_STATUS
        cboHighway.SelectedValue = dto.HIGHWAY_CODE

        'Direction
        Me.cboDirection.DataSource = Map_Marker_Srv.RetrieveHighwayDirection(cboHighway.SelectedItem.Value)
        Me.cboDirection.DataTextField = "DESCRIPTION"
        Me.cboDirection.DataValueField = "CODE"

        'Load Data from SQL server in the field "CODE" and "DESCRIPTION"
        Me.cboDirection.DataBind()
        ' The direction list is rebound for the stored highway before selecting, since the valid
        ' directions depend on that highway.
        Me.cboDirection.SelectedValue = dto.pHigwhayDirection

        If dto.IMAGE_FILE = "" Then
            Image.Visible = False
        Else
            Image.Visible = True
            Image.ImageUrl = "~/Upload_Image/" & dto.IMAGE_FILE
        End If
        Me.hfdFid.Value = Map_Marker_Srv.RetrievFid(Me.cboHighway.SelectedValue, Me.cboDirection.SelectedValue)
        Return Nothing
    End Function
    ''' <summary>
    ''' Called from the master's save event. EDIT updates the row identified by ViewState or hdfId;
    ''' NEW inserts and records the new ID; then the form is reset for SaveAndNew or switched to
    ''' EDIT.
    ''' </summary>
    Public Function SaveRecord(ByVal sender As System.Object, ByVal e As Daltenor.Web.Framework.SaveEventArgs) As System.Int32 Implements Daltenor.Web.Framework.IMasterCard.SaveRecord
        Try
            BindData4DTO()
            If Me.ViewState("RecAction") = RecordAction.EDIT.ToString Then
                dto.ID = Me.ViewState("MapMarkerid")
                If dto.ID = 0 Then
                    dto.ID = hdfId.Value
                End If
                If FileUpload1.HasFile Then
                    UploadSuccecess()
                Else
                    ' Without a new upload, the DTO's empty file name would overwrite the stored
                    ' one, so the current name is read back from the database.
                    dto.IMAGE_FILE = DirectCast(svr.RetrieveDTO(dto.ID), Map_Marker_DTO).IMAGE_FILE
                End If
                svr.Update(dto)
            ElseIf Me.ViewState("RecAction") = RecordAction.NEW.ToString Then
                If FileUpload1.PostedFile.FileName <> "" Then
                    UploadSuccecess()
                End If
                If svr.Insert(dto) = Status.Success Then
                    ' Remembers the inserted ID so that a second save on the same card updates
                    ' this record rather than inserting a new one.
                    hdfId.Value = Map_Marker_Srv.GetCurrentId
                End If
            End If
            If (e.SaveType = SaveType.SaveAndNew) Then
                Me.ViewState("RecAction") = RecordAction.NEW.ToString
                txtDescription.Text = ""
                txtLocX.Text = ""
                txtLocY.Text = ""
                txtDuration.Text = ""
                txtEventDate.Text = ""
                txtExpiryDate.Text = ""
                txtCompleteDate.Text = ""
                ' SaveAndNew keeps the highway, category and time pickers and clears only the text
                ' fields and the status choice; the dates get today's date again.
                cboStatus.SelectedIndex = 0
                txtEventDate.Text = Format(Now, "dd-MMM-yyyy")
                txtExpiryDate.Text = Format(Now, "dd-MMM-yyyy")
                txtCompleteDate.Text = Format(Now, "dd-MMM-yyyy")
                FileUpload1.Visible = True
            Else
                Me.ViewState("RecAction") = RecordAction.EDIT.ToString

            End If
            ' The opener is the map when source=MAP; otherwise the parent page is refreshed.
            If Request.Params("source") = "MAP" Then
                RefreshMap()
            Else
                RefreshParentWindow(Master.PanelID)
            End If
            Return Status.Success
        Catch ex As Exception
            MsgBox.Show(Master.PanelID, ex.Message)
            Master.ErrorCode = Status.Error
            Return Status.Error
        End Try

    End Function

    ''' <summary>
    ''' Checks run in order and stop at the first failure, which sets the master's ErrorCode.
    ''' </summary>
    Public Function ValidateColumns(ByVal sender As System.Object, ByVal e As Daltenor.Web.Framework.SaveEventArgs) As System.Int32 Implements Daltenor.Web.Framework.IMasterCard.ValidateColumns
        If String.IsNullOrEmpty(txtDescription.Text) Then
            MsgBox.Show(Master.PanelID, "Invalid [Description]!")
            txtDescription.Focus()
            Master.ErrorCode = Status.Error
            Return Status.Error
        End If
        ' KM From may be empty, but when filled it must be numeric.
        If Not txtLocX.Text = "" And Not IsNumeric(txtLocX.Text) Then
            MsgBox.Show(Master.PanelID, "Invalid KM From!")
            Master.ErrorCode = Status.Error
            Return Status.Error
        End If

        Try
            ' Hour and minute texts are joined without a separator for "HHmm", so they must be two
            ' digits each: "09" and "05" give "0905", while "9" and "5" would give "95" and fail.
            Dim na As DateTime = DateTime.ParseExact(txtEventDate.Text + " " + cboEventHour.SelectedItem.Text + cboEventMinute.SelectedItem.Text, "dd-MMM-yyyy HHmm", Nothing)
        Catch ex As Exception
            MsgBox.Show(Master.PanelID, "Invalid [Event Date]!")
            Master.ErrorCode = Status.Error
            Return Status.Error
        End Try
        Try
            Dim na As DateTime = DateTime.ParseExact(txtExpiryDate.Text + " " + cboExpiryHour.SelectedItem.Text + cboExpiryMinute.SelectedItem.Text, "dd-MMM-yyyy HHmm", Nothing)
        Catch ex As Exception
            MsgBox.Show(Master.PanelID, "Invalid [Expire Date]!")
            Master.ErrorCode = Status.Error
            Return Status.Error
        End Try
        Try

            Dim na As DateTime = DateTime.ParseExact(txtCompleteDate.Text + " " + cboCompletedHour.SelectedItem.Text + cboCompletedMinute.SelectedItem.Text, "dd-MMM-yyyy HHmm", Nothing)
        Catch ex As Exception
            MsgBox.Show(Master.PanelID, "Invalid [Completed Date]!")
            Master.ErrorCode = Status.Error
            Return Status.Error
        End Try
        Return Status.Success
    End Function

    ''' <summary>
    ''' Deletes the marker row by its ViewState ID, then calls Delete4Map to remove the map-side
    ''' entry. It refreshes the map only when opened from it, and closes the pop-up in either case.
    ''' </summary>
    Protected Sub btnDeleteMarker_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteMarker.Click
        dto.ID = Me.ViewState("MapMarkerid")
        Try
            Dim dbCommand As System.Data.Common.DbCommand
            ' ":ID" is a named bind parameter, so the ID is passed as a typed Int64 rather than
            ' built into the SQL text.
            dbCommand = db.GetSqlStringCommand("DELETE FROM MAP_MARKER WHERE ID = :ID")
            db.AddInParameter(dbCommand, "ID", DbType.Int64, dto.ID)
            db.ExecuteNonQuery(dbCommand)
            Map_Marker_Srv.Delete4Map(dto)

            If Request.Params("source") = "MAP" Then
                RefreshMap()
            End If
            CloseWindow()
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    'Call a javascript function to refresh the map when called by Map
    Private Function RefreshMap() As Integer
        Dim script As String
        script = "window.opener.mapFrame.Refresh();"
        ' A new GUID key on every call means ScriptManager never merges this registration with
        ' another one.
        ScriptManager.RegisterStartupScript(Master.PanelID, Master.PanelID.GetType(), Guid.NewGuid.ToString, script, True)

    End Function
    'Call a javascript close the window when save is done
    Private Function CloseWindow() As Integer
        Dim script As String
        script = "window.close();"
        ScriptManager.RegisterStartupScript(Master.PanelID, Master.PanelID.GetType(), Guid.NewGuid.ToString, script, True)

    End Function
    'Tunnel through to MapGuide and retrieve user selected feature in DBS
    Public Function RetrieveMarkerId(ByVal Session As String, ByVal MG_CONFIG As String, ByVal Key As String) As Integer
        Dim resID As Integer


        ' The web tier must be initialised from the config file before any MapGuide object is
        ' created.
        MapGuideApi.MgInitializeWebTier(MG_CONFIG)

        'connect to MapGuide
        Dim userInfo As MgUserInformation = New MgUserInformation(Session)
        Dim siteConn As MgSiteConnection = New MgSiteConnection()
        Dim svcResource As MgResourceService
        Dim svcFeature As MgFeatureService
        Dim mgMap As MgMap
        Dim resourceID As MgResourceIdentifier

        siteConn.Open(userInfo)
        Dim mgLayer As MgLayerBase
        Dim mgSelection As MgSelectionBase
        Dim keys As String
        keys = System.Web.HttpUtility.UrlDecode(Key)
        svcResource = CType(siteConn.CreateService(MgServiceType.ResourceService), MgResourceService)
        svcFeature = CType(siteConn.CreateService(MgServiceType.FeatureService), MgFeatureService)
        mgMap = New MgMap()
        ' Opens the session's runtime map stored under the name "BASEMAP"; it must already exist
        ' in the MapGuide session that is passed in.
        mgMap.Open(svcResource, "BASEMAP")
        ' The posted key is URL-decoded before use, because it arrives encoded in the form.
        mgSelection = New MgSelectionBase(mgMap, keys)

        If (Not mgSelection.GetLayers() Is Nothing) Then
            ' Only the first selected layer is read; any other selected layers are ignored.
            mgLayer = mgSelection.GetLayers()(0)
            Dim resID_Name As String
            resourceID = New MgResourceIdentifier(mgLayer.GetFeatureSourceId())
            Dim clsDef As MgClassDefinition = svcFeature.GetClassDefinition(resourceID, "Default", "map_marker")

            Dim options As MgFeatureQueryOptions = New MgFeatureQueryOptions()
            ' Turns the selection into a filter on that layer's feature class, so the reader
            ' returns only the selected features.
            keys = mgSelection.GenerateFilter(mgLayer, mgLayer.GetFeatureClassName())

            options.SetFilter(keys)
            Dim rdr As MgFeatureReader = svcFeature.SelectFeatures(resourceID, mgLayer.GetFeatureClassName(), options)

            'Get Identit Property
            Dim i, j As Integer
            Dim pDef As MgPropertyDefinition
            Dim pDefnCol As MgPropertyDefinitionCollection

            pDefnCol = clsDef.GetIdentityProperties()
            For i = 0 To pDefnCol.GetCount - 1
                pDef = pDefnCol.GetItem(i)
                resID_Name = pDef.GetName
            Next i

            While (rdr.ReadNext())
                ' The property list comes from the "map_marker" class in the "Default" schema.
                ' When several features are selected, the last row read sets the result.
                For j = 0 To clsDef.GetProperties.GetCount - 1
                    pDef = clsDef.GetProperties.GetItem(j)
                    If pDef.GetPropertyType = MgFeaturePropertyType.DataProperty Then
                        If pDef.GetName = "ID" Then
                            resID = rdr.GetInt32("ID")
                        End If
                    End If
                Next j
            End While
            rdr.Close()
        End If
        Return resID
    End Function

    ''' <summary>
    ''' Picking a direction completes the highway/direction pair needed to look up the FID.
    ''' </summary>
    Protected Sub cboDirection_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboDirection.SelectedIndexChanged
        Me.hfdFid.Value = Map_Marker_Srv.RetrievFid(Me.cboHighway.SelectedValue, Me.cboDirection.SelectedValue)
    End Sub

    ''' <summary>
    ''' Changing the highway changes the valid directions, so the list is rebound with a prompt at
    ''' the top. The FID is cleared until a direction is chosen.
    ''' </summary>
    Protected Sub cboHighway_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboHighway.SelectedIndexChanged
        Me.cboDirection.DataSource = Map_Marker_Srv.RetrieveHighwayDirection(Me.cboHighway.SelectedItem.Value)
        Me.cboDirection.DataTextField = "DESCRIPTION"
        Me.cboDirection.DataValueField = "CODE"
        'Load Data from SQL server in the field "CODE" and "DESCRIPTION"
        Me.cboDirection.DataBind()
        Me.cboDirection.Items.Insert(0, "Select Highway Direction")
        Me.hfdFid.Value = ""
    End Sub
End Class
