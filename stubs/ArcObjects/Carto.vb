' Stand-in for the host API (ESRI.ArcGIS.Carto): the map, its layers and the active view.
Namespace ESRI.ArcGIS.Carto
    Public Interface IMap
    End Interface

    Public Interface IActiveViewEvents_Event
    End Interface
End Namespace
