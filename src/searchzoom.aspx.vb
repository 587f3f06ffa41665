Imports DALTENOR.Web.Framework
Imports DALTENOR.Web.DAL
Imports DALTENOR.Shared.eMonitor
Imports System.Configuration
Imports OSGeo.MapGuide


Partial Public Class searchzoom
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set inside RetrieveFeature and held for the page instance of the current request.
    ''' </summary>
    Dim featureService As MgFeatureService
    Dim layerFeatureResource As MgResourceIdentifier

    ''' <summary>
    ''' On each load, runs the search with CRITERIA and LAYERNAME taken from Request.Params, which
    ''' covers query string, form, cookies and server variables. The returned value is discarded.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        RetrieveFeature(Request.Params("CRITERIA"), Request.Params("LAYERNAME"))
    End Sub

    Private Function RetrieveFeature(ByVal Criteria As String, ByVal Layername As String) As String
        ' The web tier must be initialised from the configured file before any site connection is
        ' opened.
        MapGuideApi.MgInitializeWebTier(ConfigurationManager.AppSettings("MG_CONFIG"))

        Dim userInfo As MgUserInformation
        ' Uses the session id kept in Session("SESSION"); if that entry is missing, ToString on
        ' Nothing throws.
        userInfo = New OSGeo.MapGuide.MgUserInformation(Session("SESSION").ToString())
        Dim siteConnection As MgSiteConnection
        siteConnection = New MgSiteConnection()
        siteConnection.Open(userInfo)

        Dim resourceService As MgResourceService
        resourceService = CType(siteConnection.CreateService(MgServiceType.ResourceService), MgResourceService)
        featureService = CType(siteConnection.CreateService(MgServiceType.FeatureService), MgFeatureService)

        Dim map As MgMap
        map = New MgMap()
        ' Selects which stored map is opened by name through the resource service.
        If (MAPTYPE = "TMCMAP") Then
            map.Open(resourceService, "BASEMAP")
        Else
            map.Open(resourceService, "WEBMAP")
        End If

        Dim layer As MgLayer = CType(map.GetLayers().GetItem(Layername), MgLayer)

        Dim queryOptions As MgFeatureQueryOptions
        queryOptions = New MgFeatureQueryOptions()
        ' Criteria is passed unchanged as the feature filter, so it must already be valid filter
        ' syntax for that layer.
        queryOptions.SetFilter(Criteria)
        layerFeatureResource = New MgResourceIdentifier(layer.GetFeatureSourceId())
        Dim featureReader As MgFeatureReader = featureService.SelectFeatures(layerFeatureResource, layer.GetFeatureClassName(), queryOptions)


        Dim selection As MgSelection
        Dim selectionXml As String

        selection = New MgSelection(map)
        ' A count of 0 adds every feature the reader returns.
        selection.AddFeatures(layer, featureReader, 0)

        ' The XML is taken after AddFeatures has read the features, and only then is the reader
        ' closed.
        selectionXml = selection.ToXml()
        featureReader.Close()
        ZoomInSelection(selectionXml)

        Return Nothing
    End Function

    Private Function ZoomInSelection(ByVal selectionXml As String) As Integer
        Dim script As String


        ' The XML is embedded in a single-quoted script literal. The selection is set on the map
        ' frame four parents up before the map action runs on it.
        script = "parent.parent.parent.parent.viewerFrame.mapFrame.SetSelectionXML('" & selectionXml & "');parent.parent.parent.parent.viewerFrame.mapFrame.ExecuteMapAction(30);"
        ' A fresh Guid key keeps each registration from being treated as a duplicate of an earlier
        ' script.
        ScriptManager.RegisterStartupScript(Me, Page.GetType(), Guid.NewGuid().ToString(), script, True)

    End Function

End Class
