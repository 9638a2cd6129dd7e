' Stand-in for the host API (ESRI.ArcGIS.Geometry): the enums and interfaces the plug-in uses. The classes are in
' GeometryClasses.vb and GeometryParts.vb, the hand-over to NetTopologySuite in GeometryNts.vb, spatial references
' in SpatialReference.vb.
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Geometry
    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
        esriGeometryEnvelope = 5
        esriGeometryPath = 6
        esriGeometryRing = 11
        esriGeometryLine = 13
        esriGeometryCircularArc = 14
        esriGeometryBag = 17
    End Enum

    Public Enum esriGeometryDimension
        esriGeometry0Dimension = 1
        esriGeometry1Dimension = 2
        esriGeometry2Dimension = 4
    End Enum

    ''' <summary>How a curve is extended past its ends: flags, tangent at the from end (1) and at the to end (4).</summary>
    Public Enum esriSegmentExtension
        esriNoExtension = 0
        esriExtendTangentAtFrom = 1
        esriExtendTangentAtTo = 4
        esriExtendTangents = 5
    End Enum

    Public Enum esriArcOrientation
        esriArcClockwise = 0
        esriArcCounterClockwise = 1
        esriArcMinor = 2
        esriArcMajor = 3
    End Enum

    Public Structure WKSPoint
        Public X As Double
        Public Y As Double
    End Structure

    Public Interface IGeometry
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property Dimension As esriGeometryDimension
        Property SpatialReference As ISpatialReference
        ReadOnly Property IsEmpty As Boolean
        ''' <summary>A new envelope, detached from the geometry.</summary>
        ReadOnly Property Envelope As IEnvelope
        Sub Project(newReferenceSystem As ISpatialReference)
        Sub SetEmpty()
        Sub QueryEnvelope(outEnvelope As IEnvelope)
        Sub SnapToSpatialReference()
    End Interface

    Public Interface IZAware
        Property ZAware As Boolean
    End Interface

    Public Interface IMAware
        Property MAware As Boolean
    End Interface

    Public Interface IZ
        Sub SetConstantZ(zLevel As Double)
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X As Double
        Property Y As Double
        Property Z As Double
        Property M As Double
        Property ID As Integer
        Sub PutCoords(X As Double, Y As Double)
        Sub QueryCoords(ByRef X As Double, ByRef Y As Double)
    End Interface

    Public Interface IConstructPoint
        ''' <summary>The point at distance from p in direction inAngle (radians, counter-clockwise from +x).</summary>
        Sub ConstructAngleDistance(p As IPoint, inAngle As Double, distance As Double)
    End Interface

    Public Interface IEnvelope
        Inherits IGeometry
        Property XMin As Double
        Property YMin As Double
        Property XMax As Double
        Property YMax As Double
        ReadOnly Property Width As Double
        ReadOnly Property Height As Double
        ReadOnly Property LowerLeft As IPoint
        ReadOnly Property LowerRight As IPoint
        ReadOnly Property UpperLeft As IPoint
        ReadOnly Property UpperRight As IPoint
        Sub PutCoords(XMin As Double, YMin As Double, XMax As Double, YMax As Double)
        ''' <summary>asRatio: scale about the centre by dx, dy; otherwise grow each side by dx, dy.</summary>
        Sub Expand(dx As Double, dy As Double, asRatio As Boolean)
        Sub Union(inEnvelope As IEnvelope)
    End Interface

    Public Interface ICurve
        Inherits IGeometry
        ReadOnly Property Length As Double
        ''' <summary>Get gives a copy; set moves the first vertex.</summary>
        Property FromPoint As IPoint
        Property ToPoint As IPoint
        ReadOnly Property IsClosed As Boolean
        Sub QueryFromPoint(fromPt As IPoint)
        Sub QueryToPoint(toPt As IPoint)
        ''' <summary>Fills outPoint with the point at that distance (or ratio) along the curve.</summary>
        Sub QueryPoint(extension As esriSegmentExtension, distanceAlongCurve As Double, asRatio As Boolean, outPoint As IPoint)
        Sub QueryPointAndDistance(extension As esriSegmentExtension, inPoint As IPoint, asRatio As Boolean, outPoint As IPoint,
                                  ByRef distanceAlongCurve As Double, ByRef distanceFromCurve As Double, ByRef bRightSide As Boolean)
        ''' <summary>Fills tangent with a line of the given length from the point along the curve, in the curve's direction.</summary>
        Sub QueryTangent(extension As esriSegmentExtension, distanceAlongCurve As Double, asRatio As Boolean, length As Double, tangent As ILine)
        Sub ReverseOrientation()
    End Interface

    Public Interface ISegment
        Inherits ICurve
    End Interface

    Public Interface ILine
        Inherits ISegment
        Sub PutCoords(fromPt As IPoint, toPt As IPoint)
        ''' <summary>Radians, counter-clockwise from +x.</summary>
        ReadOnly Property Angle As Double
    End Interface

    Public Interface ICircularArc
        Inherits ISegment
        ReadOnly Property CenterPoint As IPoint
        ''' <summary>Setting the other orientation makes the arc its complement.</summary>
        Property IsCounterClockwise As Boolean
        ReadOnly Property Radius As Double
        ''' <summary>Radians, positive for counter-clockwise arcs, negative for clockwise ones.</summary>
        ReadOnly Property CentralAngle As Double
        ReadOnly Property FromAngle As Double
        ReadOnly Property ToAngle As Double
        Sub PutCoords(center As IPoint, fromPt As IPoint, toPt As IPoint, arcOrientation As esriArcOrientation)
    End Interface

    Public Interface IEllipticArc
        Inherits ISegment
        ReadOnly Property CentralAngle As Double
        ReadOnly Property FromAngle(isCWAngle As Boolean) As Double
        ReadOnly Property ToAngle(isCWAngle As Boolean) As Double
    End Interface

    Public Interface IConstructCircularArc
        ''' <summary>A full circle starting and ending at angle 0.</summary>
        Sub ConstructCircle(center As IPoint, radius As Double, isCCW As Boolean)
        Sub ConstructEndPointsRadius(fromPt As IPoint, toPt As IPoint, isCCW As Boolean, radius As Double, isMinor As Boolean)
        ''' <summary>The minor arc whose end tangents meet tangentDistance from each end.</summary>
        Sub ConstructEndPointsTangent(fromPt As IPoint, toPt As IPoint, isCCW As Boolean, tangentDistance As Double)
    End Interface

    Public Interface IPath
        Inherits ICurve
    End Interface

    Public Interface IRing
        Inherits ICurve
        Sub Close()
        ''' <summary>True for a clockwise ring, the outside of an area.</summary>
        ReadOnly Property IsExterior As Boolean
    End Interface

    Public Interface IPolycurve
        Inherits ICurve
        ''' <summary>Every segment becomes lines no longer than maxSegmentLength (0: any), arcs within maxDeviation.</summary>
        Sub Densify(maxSegmentLength As Double, maxDeviation As Double)
        ''' <summary>Arcs become lines turning at most maxDeviationAngle (radians) each; lines are cut to maxSegmentLength.</summary>
        Sub DensifyByAngle(maxSegmentLength As Double, maxDeviationAngle As Double)
        Sub Generalize(maxAllowableOffset As Double)
        Sub SplitAtPoint(splitPoint As IPoint, projectOnto As Boolean, createPart As Boolean, ByRef SplitHappened As Boolean,
                         ByRef newPartIndex As Integer, ByRef newSegmentIndex As Integer)
    End Interface

    Public Interface IPolycurve2
        Inherits IPolycurve
    End Interface

    Public Interface IPolyline
        Inherits IPolycurve2
        ''' <summary>Replaces the stretch between the first and last places reshapePath crosses or touches the line.</summary>
        Function Reshape(reshapePath As IPath) As Boolean
    End Interface

    Public Interface IPolyline4
        Inherits IPolyline
    End Interface

    Public Interface IPolygon
        Inherits IPolycurve2
        Sub SimplifyPreserveFromTo()
    End Interface

    Public Interface IPolygon2
        Inherits IPolygon
    End Interface

    Public Interface IPolygon4
        Inherits IPolygon2
    End Interface

    Public Interface IArea
        ''' <summary>Exterior rings (clockwise) count positive, interior rings (counter-clockwise) negative.</summary>
        ReadOnly Property Area As Double
        ReadOnly Property Centroid As IPoint
        ReadOnly Property LabelPoint As IPoint
    End Interface

    Public Interface IMultipoint
        Inherits IGeometry
    End Interface

    Public Interface IGeometryBag
        Inherits IGeometry
    End Interface

    Public Interface IPointCollection
        ReadOnly Property PointCount As Integer
        ''' <summary>A copy of the vertex; UpdatePoint writes one back.</summary>
        ReadOnly Property Point(i As Integer) As IPoint
        Sub AddPoint(inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        Sub AddPointCollection(newPoints As IPointCollection)
        Sub UpdatePoint(i As Integer, p As IPoint)
    End Interface

    Public Interface IPointCollection4
        Inherits IPointCollection
    End Interface

    Public Interface ISegmentCollection
        ReadOnly Property SegmentCount As Integer
        ''' <summary>The segment itself, not a copy.</summary>
        ReadOnly Property Segment(i As Integer) As ISegment
        ''' <summary>Adds a copy; on a polyline or polygon a segment that does not continue the last part starts a new one.</summary>
        Sub AddSegment(inSegment As ISegment, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        Sub AddSegmentCollection(newSegments As ISegmentCollection)
        Sub InsertSegmentCollection(index As Integer, newSegments As ISegmentCollection)
        Sub RemoveSegments(index As Integer, count As Integer, closeGap As Boolean)
    End Interface

    Public Interface IGeometryCollection
        ReadOnly Property GeometryCount As Integer
        ''' <summary>The part or member itself, not a copy.</summary>
        ReadOnly Property Geometry(i As Integer) As IGeometry
        Sub AddGeometry(inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        Sub AddGeometries(count As Integer, ByRef newGeometries As IGeometry)
        Sub AddGeometryCollection(newGeometries As IGeometryCollection)
        Sub GeometriesChanged()
    End Interface

    Public Interface ITopologicalOperator
        ReadOnly Property Boundary As IGeometry
        Function Buffer(distance As Double) As IGeometry
        Function ConvexHull() As IGeometry
        Function Intersect(other As IGeometry, resultDimension As esriGeometryDimension) As IGeometry
        Function Union(other As IGeometry) As IGeometry
        Function Difference(other As IGeometry) As IGeometry
        ''' <summary>Polygons: the parts left and right of the cutter's direction.</summary>
        Sub Cut(cutter As IPolyline, ByRef leftGeom As IGeometry, ByRef rightGeom As IGeometry)
        ''' <summary>Polygons: rings made valid, exterior rings clockwise, holes counter-clockwise.</summary>
        Sub Simplify()
        Property IsKnownSimple As Boolean
    End Interface

    Public Interface ITopologicalOperator2
        Inherits ITopologicalOperator
    End Interface

    Public Interface IRelationalOperator
        Function Contains(other As IGeometry) As Boolean
        Function Within(other As IGeometry) As Boolean
        Function Disjoint(other As IGeometry) As Boolean
        Function Touches(other As IGeometry) As Boolean
        Function Crosses(other As IGeometry) As Boolean
        Function Overlaps(other As IGeometry) As Boolean
        Function Equals(other As IGeometry) As Boolean
        ''' <summary>relationDescription holds a DE-9IM pattern such as "RELATE(G1, G2, 'T********')" or just the pattern.</summary>
        Function Relation(other As IGeometry, relationDescription As String) As Boolean
    End Interface

    Public Interface IProximityOperator
        Function ReturnDistance(other As IGeometry) As Double
        Function ReturnNearestPoint(p As IPoint, extension As esriSegmentExtension) As IPoint
    End Interface

    Public Interface IConstructCurve
        ''' <summary>Positive offsets go to the right of the curve. offsetHow, as flags: 2 mitered (the default), 4 bevelled, 8 rounded; 1 simple (the offset curve always is).</summary>
        Sub ConstructOffset(inCurve As IPolycurve, offset As Double, Optional ByRef offsetHow As Object = Nothing, Optional ByRef bevelRatio As Object = Nothing)
    End Interface

    Public Interface ITransform2D
        Sub Move(dx As Double, dy As Double)
    End Interface

    Public Interface IGeometryBridge2
        ''' <summary>Replaces the vertices of the collection by these points, joined by lines.</summary>
        Sub SetWKSPoints(pPointCollection As IPointCollection4, ByRef pointStructures As WKSPoint())
    End Interface
End Namespace
