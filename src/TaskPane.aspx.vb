Imports OSGeo.MapGuide
Imports System.Data
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Daltenor.Web.Framework
Imports Microsoft.Practices.EnterpriseLibrary.Data

Partial Public Class TaskPane
    Inherits System.Web.UI.Page

    Private featureService As MgFeatureService
    Private layerFeatureResource As MgResourceIdentifier

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Binds the highway list only on the first request, so postback events such as ItemCommand
        ' run against the rows already rendered instead of a freshly rebound list.
        If Not Page.IsPostBack Then
            LoadHighway()
        End If
    End Sub
    Private Sub LoadHighway()
        Dim ds As New DataSet
        Dim sql As String = "SELECT CODE, DESCRIPTION,HIGHWAY_NO,HIGHWAY_ID FROM HIGHWAY_PROFILE WHERE STATUS=1 ORDER BY DESCRIPTION"

        ' The WEBLAYOUT request parameter is matched as a substring, so any layout value
        ' containing LLMWEB reads from webDB and every other value reads from db; both run the
        ' same active-highway query sorted by description.
        If Request.Params("WEBLAYOUT").Contains("LLMWEB") Then
            ds = webDB.ExecuteDataSet(CommandType.Text, sql)
        Else
            ds = db.ExecuteDataSet(CommandType.Text, sql)
        End If

        rptHighway.DataSource = ds
        rptHighway.DataBind()

    End Sub

    Protected Sub cboHighway_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboHighway.SelectedIndexChanged
        RetrieveFeature(cboHighway.SelectedValue)
    End Sub

    Private Function RetrieveFeature(ByVal HighwayNo As String) As String
        Try
            ' The web tier is initialised from the MG_CONFIG app setting before any MapGuide
            ' object is created, and this is repeated on every call.
            MapGuideApi.MgInitializeWebTier(ConfigurationManager.AppSettings("MG_CONFIG"))
            ' Reuses the MapGuide session id kept in the ASP.NET session; if it is missing,
            ' ToString throws and the Catch below reports the error.
            Dim userInfo As MgUserInformation = New MgUserInformation(Session("SESSION").ToString())
            '-- define user information
            Dim siteConnection As MgSiteConnection = New MgSiteConnection()
            siteConnection.Open(userInfo)
            '--define site connection and open connection
            Dim resourceService As MgResourceService = siteConnection.CreateService(MgServiceType.ResourceService)
            '-- create a resource service
            featureService = siteConnection.CreateService(MgServiceType.FeatureService)

            Dim map As MgMap = New MgMap()
            ' MAPTYPE picks which stored map is opened, BASEMAP or WEBMAP, and the EXPRESSWAY
            ' layer is then looked up in that map.
            If MAPTYPE = "TMCMAP" Then
                map.Open(resourceService, "BASEMAP")
            Else
                map.Open(resourceService, "WEBMAP")
            End If

            Dim layer As MgLayer = map.GetLayers.GetItem("EXPRESSWAY")
            Dim filterOption As MgFeatureQueryOptions = New MgFeatureQueryOptions()
            ' Single quotes are doubled so the highway number stays inside the filter's string
            ' literal, e.g. E1 gives No_Jalan = 'E1' and O'K gives No_Jalan = 'O''K'.
            filterOption.SetFilter("No_Jalan = '" & Replace(HighwayNo, "'", "''") & "'")
            '-- how we query or filter the features 
            layerFeatureResource = New MgResourceIdentifier(layer.GetFeatureSourceId)
            ' The feature source and class come from the layer itself, so the filter applies to
            ' whatever data the EXPRESSWAY layer points at.
            Dim featureReader As MgFeatureReader = featureService.SelectFeatures(layerFeatureResource, layer.GetFeatureClassName, filterOption)
            '-- retrieve the feature and load it to feature reader
            '-- Retrieve javascript selection string of the feature in Xml format
            Dim selectSet As MgSelection = New MgSelection(map)
            ' Every feature the reader returns is added to a selection tied to the opened map,
            ' which is then turned into selection XML for the browser.
            selectSet.AddFeatures(layer, featureReader, 0)
            Dim propertiesString As String = selectSet.ToXml
            ' The reader is closed only after the XML has been built, since AddFeatures consumes
            ' it.
            featureReader.Close()
            'Call javascript zoom method
            ZoomInSelection(propertiesString)
            Return Nothing
        Catch ex As Exception
            ' Any MapGuide, session or layer failure is shown in a message box inside
            ' UpdatePanel1, and the function returns without zooming.
            MsgBox.Show(UpdatePanel1, ex.Message, MsgBox.MessageType.Error)
        End Try
    End Function
    Private Function ZoomInSelection(ByVal selectionXml As String) As Integer
        Dim jScript As String
        Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
        ' Serialize turns the XML into a quoted JavaScript string with quotes and line breaks
        ' escaped, so the XML cannot break the generated call to the map frame two levels up.
        jScript = "window.parent.parent.mapFrame.SetSelectionXML(" & serializer.Serialize(selectionXml) & ");"
        jScript += "window.parent.parent.mapFrame.ExecuteMapAction(10);"
        ' A new GUID key makes each registration unique, so a second zoom in the same request is
        ' not dropped as a duplicate; ScriptManager delivers the script during UpdatePanel partial
        ' postbacks too.
        ScriptManager.RegisterStartupScript(Me, Page.GetType, Guid.NewGuid.ToString(), jScript, True)
    End Function

    Private Sub rptHighway_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles rptHighway.ItemCommand

        Try
            Dim myItem As RepeaterItem = e.Item
            ' Only data rows carry the two labels; header, footer and separator items are skipped.
            If myItem.ItemType = ListItemType.Item OrElse myItem.ItemType = ListItemType.AlternatingItem Then
                Dim lblHighwayCode As Label = myItem.FindControl("lblHighwayCode")
                Dim lblCode As Label = myItem.FindControl("lblCode")


                ' The row's code is remembered in the session as the default highway before the
                ' map zooms to that highway's features.
                If e.CommandName = "goToHighway" Then
                     Session("DEFAULT_HIGHWAY") = lblCode.Text
                     RetrieveFeature(lblHighwayCode.Text)
                End If

            End If
        Catch ex As Exception
            MsgBox.Show(UpdatePanel1, ex.Message, MsgBox.MessageType.Error)
        End Try

    End Sub

    Protected Sub imgBtnSearch_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgBtnSearch.Click
        Dim WEBMAP As String

        If WEBMAP = "TMCMAP" Then
            WEBMAP = "BASEMAP"
        Else
            WEBMAP = "WEBMAP"
        End If

        ' The search text becomes a LIKE pattern with quotes doubled, e.g. Klang gives NAME like
        ' '%Klang%'; the POI dropdown value is used as the layer name.
        mGetPOI(Server.HtmlEncode(Request.Params("SESSION")), WEBMAP, cboPOI.SelectedValue, "NAME like '%" & txtPoiSearch.Text.Replace("'", "''") & "%'")

    End Sub
    ''' <summary>
    ''' Opens a MapGuide connection, filters the chosen POI layer with CRITERIA and renders the
    ''' matches as an HTML table in Literal1.
    ''' </summary>
    Private Sub mGetPOI(ByVal SESSION As String, ByVal MAPNAME As String, ByVal LAYERNAME As String, ByVal CRITERIA As String)

        Try
            Dim SESSION_ID As String
            Dim MapGuideServerConfigFilePath As String
            SESSION_ID = Server.HtmlEncode(Request.Params("SESSION"))
            MapGuideServerConfigFilePath = ConfigurationManager.AppSettings("MG_CONFIG")
            MapGuideApi.MgInitializeWebTier(MapGuideServerConfigFilePath)
            Dim userInfo As MgUserInformation = New MgUserInformation(SESSION_ID)
            Dim siteConnection As MgSiteConnection = New MgSiteConnection()
            siteConnection.Open(userInfo)
            Dim resourceService As MgResourceService = siteConnection.CreateService(MgServiceType.ResourceService)
            Dim featureService As MgFeatureService = siteConnection.CreateService(MgServiceType.FeatureService)

            'Open the Map depends on map types
            Dim currentMapDefinition As MgMap = New MgMap()
            If MAPTYPE = "TMCMAP" Then
                currentMapDefinition.Open(resourceService, "BASEMAP")
            Else
                currentMapDefinition.Open(resourceService, "WEBMAP")
            End If

            'Set poi criteria
            Select Case LAYERNAME
                ' Each known layer name adds a fixed category condition to the name filter; any
                ' other layer name is queried with the name filter alone.
                Case "BALAI_POLIS"
                    CRITERIA = CRITERIA & " AND CATEGORY='06011505'"

                Case "BALAI_BOMBA"
                    CRITERIA = CRITERIA & " AND CATEGORY='06010900'"

                Case "HOSPITAL"
                    CRITERIA = CRITERIA & " AND CATEGORY='05050700'"

                Case "KLINIK"
                    CRITERIA = CRITERIA & " AND (CATEGORY='05050201' OR CATEGORY='05050202')"

                Case "RNR"
                    CRITERIA = CRITERIA & " AND CATEGORY='10021400'"

            End Select

            ' GetItem needs a layer whose name matches the dropdown value exactly; otherwise an
            ' exception reaches the Catch below.
            Dim layer As MgLayerBase = currentMapDefinition.GetLayers.GetItem(LAYERNAME)
            Dim resource As New MgResourceIdentifier(layer.GetFeatureSourceId)
            Dim featClassDef As MgClassDefinition
            Dim PRecord As Integer = 0
            Dim myFeatureReader As MgFeatureReader
            Dim PropertyName As String
            Dim i As Integer

            ' The class definition is read with fixed schema and class names, independent of the
            ' layer's own class name used for the query.
            featClassDef = featureService.GetClassDefinition(resource, "Schema1", "MAPIT-POI")
            If Not currentMapDefinition.GetLayers Is Nothing Then
                'query base on criteria
                Dim options As MgFeatureQueryOptions = New MgFeatureQueryOptions()
                options.SetFilter(CRITERIA)
                myFeatureReader = featureService.SelectFeatures(resource, layer.GetFeatureClassName, options)

                Dim mpcProps As MgPropertyDefinitionCollection
                Dim mspdProp As MgPropertyDefinition
                mpcProps = featClassDef.GetIdentityProperties
                For i = 0 To mpcProps.GetCount - 1
                    mspdProp = mpcProps.GetItem(i)
                    PropertyName = mspdProp.GetName
                Next

                ' Literal1 is cleared first so results from an earlier search are not appended to.
                Literal1.Text = ""
                Literal1.Text &= "<table width=""100%"" style=""border: solid 2"" cellpadding=""0"" cellspacing=""2"">"
                Literal1.Text &= "<tr>"
                Literal1.Text &= "<td class='tblcontent' align='Left'>Name</td>"
                Literal1.Text &= "<td class='tblcontent' align='Left'>Road Name</td>"
                Literal1.Text &= "</tr>"

                While myFeatureReader.ReadNext

                    Literal1.Text &= "<tr bgcolor=""#87CEEB"" onmouseover=""selectrow_mouseover(this)"" onmouseout=""selectrow_onmouseout(this,true)"">"
                    ' Each row's click calls the page's client zoom function with the feature's
                    ' FeatId; names are HTML-encoded so characters such as < or & show as text.
                    Literal1.Text &= "<td class='tblcontent' onclick=""zoom(" & myFeatureReader.GetInt32("FeatId") & ",'FeatId')"" align='Left'>" & Server.HtmlEncode(myFeatureReader.GetString("NAME")) & "</td>"
                    Literal1.Text &= "<td class='tblcontent' align='Left'>" & Server.HtmlEncode(myFeatureReader.GetString("ROAD_NAME")) & "</td>"
                    Literal1.Text &= "</tr>"

                    ' PRecord counts rendered rows so an empty result can be detected after the
                    ' loop.
                    PRecord = PRecord + 1
                End While
                myFeatureReader.Close()

                Literal1.Text &= "</table>"

                If PRecord = 0 Then
                    ' With no matches, the whole table, header included, is replaced by a single
                    ' message.
                    Literal1.Text = "Your search did not return any results."
                End If
            End If

        Catch ex As Exception
            MsgBox.Show(UpdatePanel1, ex.Message, MsgBox.MessageType.Error)
        End Try

    End Sub
End Class
