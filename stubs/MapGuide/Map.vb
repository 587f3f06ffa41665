' Stand-in for the OSGeo.MapGuide web API and the MapGuide server it talks to: maps, their layers
' (as set in the MG_CONFIG file) and selections. A selection's XML is this stand-in's own format:
' <FeatureSet><Layer id="name"><Class id="schema:class"><ID>identity value</ID>...</Class></Layer></FeatureSet>
Imports System.Xml.Linq

Namespace OSGeo.MapGuide

    Public Class MgLayerBase
        Friend Name, FeatureSourceId, FeatureClassName As String

        Public Function GetFeatureSourceId() As String
            Return FeatureSourceId
        End Function

        Public Function GetFeatureClassName() As String
            Return FeatureClassName
        End Function
    End Class

    Public Class MgLayer
        Inherits MgLayerBase
    End Class

    Public Class MgLayerCollection
        Friend ReadOnly Items As New List(Of MgLayer)

        Default Public ReadOnly Property Item(ByVal index As Integer) As MgLayer
            Get
                Return Items(index)
            End Get
        End Property

        Public Function GetItem(ByVal name As String) As MgLayer
            Dim layer As MgLayer = Items.Find(Function(l) l.Name = name)
            If layer Is Nothing Then Throw New KeyNotFoundException("No layer " & name & " in the map")
            Return layer
        End Function
    End Class

    Public Class MgMap
        Private _layers As MgLayerCollection

        ''' <summary>Opens a map of the config: its layers attribute lists the layer names.</summary>
        Public Sub Open(ByVal resourceService As MgResourceService, ByVal mapName As String)
            Dim cfg As XElement = MapGuideApi.Cfg()
            Dim map As XElement = cfg.Elements("Map").FirstOrDefault(Function(m) m.@name = mapName)
            If map Is Nothing Then Throw New KeyNotFoundException("No map " & mapName)
            _layers = New MgLayerCollection()
            For Each name As String In map.@layers.Split(","c)
                Dim l As XElement = cfg.Elements("Layer").First(Function(x) x.@name = name.Trim())
                _layers.Items.Add(New MgLayer With {.Name = l.@name, .FeatureSourceId = l.@featureSource, .FeatureClassName = l.@class})
            Next
        End Sub

        Public Function GetLayers() As MgLayerCollection
            If _layers Is Nothing Then Throw New InvalidOperationException("The map is not open")
            Return _layers
        End Function
    End Class

    Public Class MgSelectionBase
        ' identity values of the selected features, by layer
        Protected ReadOnly Selected As New Dictionary(Of MgLayerBase, List(Of String))

        ''' <summary>Reads a selection written by MgSelection.ToXml; its layers are found in the map.</summary>
        Public Sub New(ByVal map As MgMap, ByVal xmlSelectionString As String)
            If String.IsNullOrEmpty(xmlSelectionString) Then Return
            For Each l As XElement In XElement.Parse(xmlSelectionString).Elements("Layer")
                Selected(map.GetLayers().GetItem(l.@id)) = l.Descendants("ID").Select(Function(i) i.Value).ToList()
            Next
        End Sub

        ''' <summary>The layers with selected features, or Nothing when none is selected.</summary>
        Public Function GetLayers() As MgLayerCollection
            If Selected.Count = 0 Then Return Nothing
            Dim c As New MgLayerCollection()
            c.Items.AddRange(Selected.Keys.Cast(Of MgLayer))
            Return c
        End Function

        ''' <summary>A filter on the identity property matching the layer's selected features, e.g. "FID = 1000 OR FID = 1001".</summary>
        Public Function GenerateFilter(ByVal layer As MgLayerBase, ByVal className As String) As String
            If Not Selected.ContainsKey(layer) Then Return ""
            Dim id As MgPropertyDefinition = MgFeatureService.FindClass(layer.FeatureSourceId, className).GetIdentityProperties().GetItem(0)
            Return String.Join(" OR ", Selected(layer).Select(Function(v) id.GetName() & " = " & If(id.DataType = "String", "'" & v.Replace("'", "''") & "'", v)))
        End Function
    End Class

    Public Class MgSelection
        Inherits MgSelectionBase

        Public Sub New(ByVal map As MgMap)
            MyBase.New(map, Nothing)
        End Sub

        ''' <summary>Adds the reader's features (all of them when nFeatures is 0) by their identity value.</summary>
        Public Sub AddFeatures(ByVal layer As MgLayerBase, ByVal features As MgFeatureReader, ByVal nFeatures As Integer)
            Dim id As String = features.ClassDef.GetIdentityProperties().GetItem(0).GetName()
            If Not Selected.ContainsKey(layer) Then Selected(layer) = New List(Of String)
            Dim n As Integer = 0
            While (nFeatures = 0 OrElse n < nFeatures) AndAlso features.ReadNext()
                Selected(layer).Add(Convert.ToString(features.Value(id), Globalization.CultureInfo.InvariantCulture))
                n += 1
            End While
        End Sub

        Public Function ToXml() As String
            Return New XElement("FeatureSet", Selected.Where(Function(s) s.Value.Count > 0).Select(Function(s) _
                New XElement("Layer", New XAttribute("id", s.Key.Name),
                    New XElement("Class", New XAttribute("id", s.Key.FeatureClassName),
                        s.Value.Select(Function(v) New XElement("ID", v)))))).ToString(SaveOptions.DisableFormatting)
        End Function
    End Class

End Namespace
