' TEMPORARY shim of the geometry stand-in (the real one is written on another branch and replaces this file).
Namespace ESRI.ArcGIS.esriSystem
    Public Interface IClone
        Function Clone() As IClone
    End Interface
End Namespace

Namespace ESRI.ArcGIS.Geometry
    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
        esriGeometryEnvelope = 5
    End Enum
    Public Interface ISpatialReference
    End Interface
    Public Interface IGeometry
        ReadOnly Property GeometryType As esriGeometryType
        Property SpatialReference As ISpatialReference
        ReadOnly Property IsEmpty As Boolean
        ReadOnly Property Envelope As IEnvelope
        Sub Project(sr As ISpatialReference)
    End Interface
    Public Interface IPoint
        Inherits IGeometry
        Property X As Double
        Property Y As Double
        Sub PutCoords(x As Double, y As Double)
    End Interface
    Public Interface IPolyline
        Inherits IGeometry
    End Interface
    Public Interface IEnvelope
        Inherits IGeometry
        ReadOnly Property XMin As Double
        ReadOnly Property YMin As Double
        ReadOnly Property XMax As Double
        ReadOnly Property YMax As Double
        ReadOnly Property Width As Double
        ReadOnly Property Height As Double
        Sub PutCoords(a As Double, b As Double, c As Double, d As Double)
        Sub Union(e As IEnvelope)
    End Interface
    Public Class Point
        Implements IPoint
        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference
        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
        Public ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
        Public Property X As Double Implements IPoint.X
        Public Property Y As Double Implements IPoint.Y
        Public Sub Project(sr As ISpatialReference) Implements IGeometry.Project
        End Sub
        Public Sub PutCoords(x As Double, y As Double) Implements IPoint.PutCoords
        End Sub
    End Class
    Public Class Envelope
        Implements IEnvelope
        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference
        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
        Public ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
        Public ReadOnly Property XMin As Double Implements IEnvelope.XMin
        Public ReadOnly Property YMin As Double Implements IEnvelope.YMin
        Public ReadOnly Property XMax As Double Implements IEnvelope.XMax
        Public ReadOnly Property YMax As Double Implements IEnvelope.YMax
        Public ReadOnly Property Width As Double Implements IEnvelope.Width
        Public ReadOnly Property Height As Double Implements IEnvelope.Height
        Public Sub Project(sr As ISpatialReference) Implements IGeometry.Project
        End Sub
        Public Sub PutCoords(a As Double, b As Double, c As Double, d As Double) Implements IEnvelope.PutCoords
        End Sub
        Public Sub Union(e As IEnvelope) Implements IEnvelope.Union
        End Sub
    End Class
    Public Module GeometryNts
        Public Function ToNts(geometry As IGeometry) As NetTopologySuite.Geometries.Geometry
            Throw New NotImplementedException()
        End Function
        Public Function FromNts(geometry As NetTopologySuite.Geometries.Geometry) As IGeometry
            Throw New NotImplementedException()
        End Function
    End Module
End Namespace
