' Stand-in for the host API (ESRI.ArcGIS.EditorExt): the map topology and its graph, as TopologyTools calls them.
' Declarations only: no job reaches TopologyTools, and the host example loads no topology extension.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.EditorExt
    Public Interface ITopologyExtension
        Inherits IExtension
        ReadOnly Property MapTopology As IMapTopology2
    End Interface

    Public Interface IMapTopology2
        Sub ClearClasses()
        Sub AddLayer(featureLayer As IFeatureLayer)
        Property ClusterTolerance As Double
        ReadOnly Property Cache As ITopologyGraph
    End Interface

    Public Interface ITopologyGraph
        Sub Build(extent As IEnvelope, preserveSelection As Boolean)
        ReadOnly Property Edges As IEnumTopologyEdge
    End Interface

    Public Interface IEnumTopologyEdge
        ReadOnly Property Count As Integer
        Function [Next]() As ITopologyEdge
    End Interface

    Public Interface ITopologyEdge
        ReadOnly Property Geometry As IGeometry
        Function Parents() As IEnumTopologyParent
        Function LeftParents(boundedByEdge As Boolean) As IEnumTopologyParent
        Function RightParents(boundedByEdge As Boolean) As IEnumTopologyParent
    End Interface

    Public Interface IEnumTopologyParent
        ReadOnly Property Count As Integer
        Function [Next]() As esriTopologyParent
        Sub Reset()
    End Interface

    Public Structure esriTopologyParent
        Public m_pFC As IFeatureClass
        Public m_FID As Integer
    End Structure
End Namespace
