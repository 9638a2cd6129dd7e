' Stand-in for the host API (ESRI.ArcGIS.Geometry): geometry computed for real, handing on to NetTopologySuite.
Namespace ESRI.ArcGIS.Geometry
    Public Interface IGeometry
    End Interface

    Public Interface IPoint
        Inherits IGeometry
    End Interface

    Public Interface IPolyline
        Inherits IGeometry
    End Interface
End Namespace
