' Stand-in for the host API (ESRI.ArcGIS.Carto): the map with its layers, selection, active view and
' invalid areas. Drawing is a renderer and is not rebuilt: a refresh raises the view's draw events.
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto
    Public Enum esriViewDrawPhase
        esriViewNone = 0
        esriViewBackground = 1
        esriViewGeography = 2
        esriViewGeoSelection = 4
        esriViewGraphics = 8
        esriViewGraphicSelection = 16
        esriViewForeground = 32
        esriViewAll = 255
    End Enum

    Public Interface ILayer
        Property Name As String
        Property Visible As Boolean
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
        Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor
    End Interface

    Public Interface IFeatureSelection
        Property SelectionSet As ISelectionSet
        Sub Clear()
        Sub Add(feature As IFeature)
        Sub SelectionChanged()
    End Interface

    Public Class FeatureLayer
        Implements IFeatureLayer, IFeatureSelection, IGeoDataset
        Private m_class As IFeatureClass
        Private m_selection As ISelectionSet

        Public Property Name As String = "" Implements ILayer.Name
        Public Property Visible As Boolean = True Implements ILayer.Visible

        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
            Get
                Return m_class
            End Get
            Set(value As IFeatureClass)
                m_class = value
                m_selection = If(value Is Nothing, Nothing, New SelectionSet(CType(value, FeatureClass)))
            End Set
        End Property

        Public Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor Implements IFeatureLayer.Search
            Return m_class.Search(filter, recycling)
        End Function

        Public Property SelectionSet As ISelectionSet Implements IFeatureSelection.SelectionSet
            Get
                Return m_selection
            End Get
            Set(value As ISelectionSet)
                m_selection = value
            End Set
        End Property

        Public Sub Clear() Implements IFeatureSelection.Clear
            m_selection = New SelectionSet(CType(m_class, FeatureClass))
        End Sub

        Public Sub Add(feature As IFeature) Implements IFeatureSelection.Add
            m_selection.Add(feature.OID)
        End Sub

        ''' <summary>
        ''' Does nothing here; in ArcMap it fires the layer's selection-changed event.
        ''' </summary>
        Public Sub SelectionChanged() Implements IFeatureSelection.SelectionChanged
        End Sub

        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Return CType(m_class, IGeoDataset).Extent
            End Get
        End Property

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return CType(m_class, IGeoDataset).SpatialReference
            End Get
        End Property
    End Class

    Public Interface IMap
        Property Name As String
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layer(index As Integer) As ILayer
        Sub AddLayer(layer As ILayer)
        Sub DeleteLayer(layer As ILayer)
        Property SpatialReference As ISpatialReference
        Property MapScale As Double
        Property ReferenceScale As Double
        ReadOnly Property SelectionCount As Integer
        Sub SelectFeature(layer As ILayer, feature As IFeature)
        Sub ClearSelection()
        ReadOnly Property Layers(uid As Object, recursive As Boolean) As IEnumLayer
    End Interface

    Public Interface IActiveView
        Property Extent As IEnvelope
        ReadOnly Property FullExtent As IEnvelope
        ReadOnly Property ScreenDisplay As IScreenDisplay
        ReadOnly Property FocusMap As IMap
        Sub Refresh()
        Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope)
    End Interface

    Public Delegate Sub AfterDrawEventHandler(display As IDisplay, phase As esriViewDrawPhase)
    Public Delegate Sub ItemEventHandler(item As Object)

    Public Interface IActiveViewEvents_Event
        Event AfterDraw As AfterDrawEventHandler
        Event SelectionChanged As Action
        Event ItemAdded As ItemEventHandler
    End Interface

    ''' <summary>The map: its layers, graphics, spatial reference, selection and view. Refresh raises AfterDraw once per phase.</summary>
    Public Class Map
        Inherits GraphicsLayer
        Implements IMap, IActiveView, IActiveViewEvents_Event
        Private ReadOnly m_layers As New List(Of ILayer)
        Private ReadOnly m_display As New ScreenDisplay()
        Private m_sr As ISpatialReference

        Public Event AfterDraw As AfterDrawEventHandler Implements IActiveViewEvents_Event.AfterDraw
        Public Event SelectionChanged As Action Implements IActiveViewEvents_Event.SelectionChanged
        Public Event ItemAdded As ItemEventHandler Implements IActiveViewEvents_Event.ItemAdded

        Public Property Name As String = "Layers" Implements IMap.Name
        ''' <summary>
        ''' A stored value: setting it does not zoom. In ArcMap the scale follows the visible
        ''' extent, and setting it zooms the view.
        ''' </summary>
        Public Property MapScale As Double = 1 Implements IMap.MapScale
        Public Property ReferenceScale As Double Implements IMap.ReferenceScale

        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return m_layers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(index As Integer) As ILayer Implements IMap.Layer
            Get
                Return m_layers(index)
            End Get
        End Property

        ''' <summary>Adds the layer at the top; the first layer with a spatial reference gives the map its own, and the view takes in the layer's extent.</summary>
        Public Sub AddLayer(layer As ILayer) Implements IMap.AddLayer
            m_layers.Insert(0, layer)
            Dim ds As IGeoDataset = TryCast(layer, IGeoDataset)
            ' A layer that is not a geodataset leaves here, so ItemAdded is raised only for
            ' geodataset layers; ArcMap raises it for every layer added.
            If ds Is Nothing Then Exit Sub
            If m_sr Is Nothing Then m_sr = ds.SpatialReference
            Dim env As IEnvelope = ds.Extent
            If env IsNot Nothing AndAlso Not env.IsEmpty Then
                Dim full As IEnvelope = FullExtent
                full.Union(env)
                m_display.DisplayTransformation.VisibleBounds = full
            End If
            RaiseEvent ItemAdded(layer)
        End Sub

        ''' <summary>The map's layers in order (the filter is not read).</summary>
        Public ReadOnly Property Layers(uid As Object, recursive As Boolean) As IEnumLayer Implements IMap.Layers
            Get
                Return New EnumLayer(m_layers.ToList())
            End Get
        End Property

        Private Class EnumLayer
            Implements IEnumLayer
            Private ReadOnly m_items As List(Of ILayer)
            Private m_i As Integer
            Public Sub New(items As List(Of ILayer))
                m_items = items
            End Sub
            Public Function [Next]() As ILayer Implements IEnumLayer.Next
                If m_i >= m_items.Count Then Return Nothing
                m_i += 1
                Return m_items(m_i - 1)
            End Function
        End Class

        Public Sub DeleteLayer(layer As ILayer) Implements IMap.DeleteLayer
            ' Raises no event, unlike ArcMap, which raises ItemDeleted when a layer is removed.
            m_layers.Remove(layer)
        End Sub

        Public Property SpatialReference As ISpatialReference Implements IMap.SpatialReference
            Get
                Return m_sr
            End Get
            Set(value As ISpatialReference)
                m_sr = value
            End Set
        End Property

        Public ReadOnly Property SelectionCount As Integer Implements IMap.SelectionCount
            Get
                Return m_layers.OfType(Of IFeatureSelection)().Sum(Function(l) If(l.SelectionSet Is Nothing, 0, l.SelectionSet.Count))
            End Get
        End Property

        Public Sub SelectFeature(layer As ILayer, feature As IFeature) Implements IMap.SelectFeature
            CType(layer, IFeatureSelection).Add(feature)
            RaiseEvent SelectionChanged()
        End Sub

        Public Sub ClearSelection() Implements IMap.ClearSelection
            For Each l As IFeatureSelection In m_layers.OfType(Of IFeatureSelection)()
                l.Clear()
            Next
            RaiseEvent SelectionChanged()
        End Sub

        Public Property Extent As IEnvelope Implements IActiveView.Extent
            Get
                Return m_display.DisplayTransformation.VisibleBounds
            End Get
            Set(value As IEnvelope)
                m_display.DisplayTransformation.VisibleBounds = value
            End Set
        End Property

        Public ReadOnly Property FullExtent As IEnvelope Implements IActiveView.FullExtent
            Get
                Dim env As New Envelope()
                For Each ds As IGeoDataset In m_layers.OfType(Of IGeoDataset)()
                    Dim e As IEnvelope = ds.Extent
                    If e IsNot Nothing AndAlso Not e.IsEmpty Then env.Union(e)
                Next
                Return env
            End Get
        End Property

        Public ReadOnly Property ScreenDisplay As IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return m_display
            End Get
        End Property

        Public ReadOnly Property FocusMap As IMap Implements IActiveView.FocusMap
            Get
                Return Me
            End Get
        End Property

        ''' <summary>Redraws the view: each draw phase is raised in turn, inside StartDrawing/FinishDrawing.</summary>
        Public Sub Refresh() Implements IActiveView.Refresh
            ' The events run at once inside this call; in ArcMap, Refresh invalidates the view,
            ' and the draw with its AfterDraw events follows when the window repaints.
            For Each phase As esriViewDrawPhase In {esriViewDrawPhase.esriViewBackground, esriViewDrawPhase.esriViewGeography, esriViewDrawPhase.esriViewGeoSelection, esriViewDrawPhase.esriViewGraphics, esriViewDrawPhase.esriViewGraphicSelection, esriViewDrawPhase.esriViewForeground}
                m_display.StartDrawing(0, 0)
                RaiseEvent AfterDraw(m_display, phase)
                m_display.FinishDrawing()
            Next
        End Sub

        Public Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope) Implements IActiveView.PartialRefresh
            ' The data and envelope are ignored, and AfterDraw is raised at once with the phase as
            ' passed; ArcMap redraws only the given area, later, on repaint.
            m_display.StartDrawing(0, 0)
            RaiseEvent AfterDraw(m_display, phase)
            m_display.FinishDrawing()
        End Sub
    End Class

End Namespace
