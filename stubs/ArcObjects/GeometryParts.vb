' Stand-in for the host API (ESRI.ArcGIS.Geometry): curves. Segments (lines and true circular arcs), paths and rings
' (lists of segments), polylines and polygons (lists of paths or rings). Lengths, areas, points along, nearest points
' and extents are computed on the arcs themselves; NetTopologySuite sees them densified (GeometryNts.vb).
Imports ESRI.ArcGIS.esriSystem
Imports NG = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry
    ''' <summary>A curve as its segments in order; the ICurve members work along them.</summary>
    Public MustInherit Class CurveBase
        Inherits GeometryBase
        Implements ICurve

        ''' <summary>The segments in order, across all parts.</summary>
        Friend MustOverride Function SegmentList() As List(Of SegmentBase)
        Friend MustOverride Function FirstVertex() As Point
        Friend MustOverride Function LastVertex() As Point
        Friend MustOverride Sub SetFirstVertex(p As IPoint)
        Friend MustOverride Sub SetLastVertex(p As IPoint)
        Public MustOverride Sub ReverseOrientation() Implements ICurve.ReverseOrientation

        Public ReadOnly Property Length As Double Implements ICurve.Length
            Get
                Return SegmentList().Sum(Function(s) s.SegLength())
            End Get
        End Property

        Public Property FromPoint As IPoint Implements ICurve.FromPoint
            Get
                Dim p As Point = FirstVertex()
                Return If(p Is Nothing, New Point(), Geo.CopyPoint(p, m_sr))
            End Get
            Set(value As IPoint)
                SetFirstVertex(value)
            End Set
        End Property

        Public Property ToPoint As IPoint Implements ICurve.ToPoint
            Get
                Dim p As Point = LastVertex()
                Return If(p Is Nothing, New Point(), Geo.CopyPoint(p, m_sr))
            End Get
            Set(value As IPoint)
                SetLastVertex(value)
            End Set
        End Property

        Public Overridable ReadOnly Property IsClosed As Boolean Implements ICurve.IsClosed
            Get
                Return SegmentList().Count > 0 AndAlso Geo.Same(FirstVertex(), LastVertex())
            End Get
        End Property

        Public Sub QueryFromPoint(fromPt As IPoint) Implements ICurve.QueryFromPoint
            CType(fromPt, IClone).Assign(FromPoint)
        End Sub

        Public Sub QueryToPoint(toPt As IPoint) Implements ICurve.QueryToPoint
            CType(toPt, IClone).Assign(ToPoint)
        End Sub

        Public Sub QueryPoint(extension As esriSegmentExtension, distanceAlongCurve As Double, asRatio As Boolean, outPoint As IPoint) Implements ICurve.QueryPoint
            Dim x As Double, y As Double, dx As Double, dy As Double
            If Not Locate(extension, distanceAlongCurve, asRatio, x, y, dx, dy) Then outPoint.SetEmpty() : Return
            outPoint.PutCoords(x, y)
            outPoint.SpatialReference = m_sr
        End Sub

        Public Sub QueryTangent(extension As esriSegmentExtension, distanceAlongCurve As Double, asRatio As Boolean, length As Double, tangent As ILine) Implements ICurve.QueryTangent
            Dim x As Double, y As Double, dx As Double, dy As Double
            If Not Locate(extension, distanceAlongCurve, asRatio, x, y, dx, dy) Then tangent.SetEmpty() : Return
            tangent.PutCoords(Geo.Pt(x, y), Geo.Pt(x + dx * length, y + dy * length))
            tangent.SpatialReference = m_sr
        End Sub

        ''' <summary>The point and unit tangent at a distance along; past the ends it is clamped, or follows the end
        ''' tangent where the extension allows.</summary>
        Private Function Locate(extension As esriSegmentExtension, d As Double, asRatio As Boolean, ByRef x As Double, ByRef y As Double, ByRef dx As Double, ByRef dy As Double) As Boolean
            Dim segs As List(Of SegmentBase) = SegmentList()
            If segs.Count = 0 Then
                Dim p As Point = FirstVertex()
                If p Is Nothing Then Return False
                x = p.X : y = p.Y : dx = 1 : dy = 0
                Return True
            End If
            Dim total As Double = segs.Sum(Function(s) s.SegLength())
            If asRatio Then d *= total
            If d < 0 Then
                segs(0).TangentAt(0, dx, dy)
                segs(0).PointAt(0, x, y)
                If (extension And esriSegmentExtension.esriExtendTangentAtFrom) <> 0 Then x += dx * d : y += dy * d
                Return True
            End If
            For Each s As SegmentBase In segs
                Dim len As Double = s.SegLength()
                If d <= len OrElse s Is segs(segs.Count - 1) Then
                    Dim t As Double = If(len > 0, Math.Min(1, d / len), 0)
                    s.PointAt(t, x, y)
                    s.TangentAt(t, dx, dy)
                    If d > len AndAlso (extension And esriSegmentExtension.esriExtendTangentAtTo) <> 0 Then x += dx * (d - len) : y += dy * (d - len)
                    Return True
                End If
                d -= len
            Next
            Return False
        End Function

        Public Sub QueryPointAndDistance(extension As esriSegmentExtension, inPoint As IPoint, asRatio As Boolean, outPoint As IPoint,
                                         ByRef distanceAlongCurve As Double, ByRef distanceFromCurve As Double, ByRef bRightSide As Boolean) Implements ICurve.QueryPointAndDistance
            Dim x As Double, y As Double, dx As Double, dy As Double
            Nearest(extension, inPoint.X, inPoint.Y, x, y, distanceAlongCurve, dx, dy)
            distanceFromCurve = Math.Sqrt((inPoint.X - x) ^ 2 + (inPoint.Y - y) ^ 2)
            bRightSide = dx * (inPoint.Y - y) - dy * (inPoint.X - x) < 0
            If asRatio AndAlso Length > 0 Then distanceAlongCurve /= Length
            outPoint.PutCoords(x, y)
            outPoint.SpatialReference = m_sr
        End Sub

        ''' <summary>The nearest place on the segments (or on the end tangents the extension allows): point, distance along and tangent.</summary>
        Friend Sub Nearest(extension As esriSegmentExtension, px As Double, py As Double, ByRef x As Double, ByRef y As Double, ByRef along As Double, ByRef dx As Double, ByRef dy As Double)
            Dim segs As List(Of SegmentBase) = SegmentList()
            Dim best As Double = Double.PositiveInfinity, start As Double = 0
            If segs.Count = 0 Then
                Dim p As Point = FirstVertex()
                If p IsNot Nothing Then x = p.X : y = p.Y
                along = 0 : dx = 1 : dy = 0
                Return
            End If
            For Each s As SegmentBase In segs
                Dim t As Double = s.NearestAt(px, py), sx As Double, sy As Double
                s.PointAt(t, sx, sy)
                Dim d As Double = (px - sx) ^ 2 + (py - sy) ^ 2
                If d < best Then
                    best = d : x = sx : y = sy : along = start + t * s.SegLength()
                    s.TangentAt(t, dx, dy)
                End If
                start += s.SegLength()
            Next
            Dim ends As New List(Of Object()) From {New Object() {segs(0), 0.0, esriSegmentExtension.esriExtendTangentAtFrom, 0.0},
                                                    New Object() {segs(segs.Count - 1), 1.0, esriSegmentExtension.esriExtendTangentAtTo, start}}
            For Each e As Object() In ends
                If (extension And CType(e(2), esriSegmentExtension)) = 0 Then Continue For
                Dim s As SegmentBase = CType(e(0), SegmentBase), ex As Double, ey As Double, tx As Double, ty As Double
                s.PointAt(CDbl(e(1)), ex, ey)
                s.TangentAt(CDbl(e(1)), tx, ty)
                Dim k As Double = (px - ex) * tx + (py - ey) * ty
                If (CDbl(e(1)) = 0 AndAlso k < 0) OrElse (CDbl(e(1)) = 1 AndAlso k > 0) Then
                    Dim d As Double = (px - ex - k * tx) ^ 2 + (py - ey - k * ty) ^ 2
                    If d < best Then best = d : x = ex + k * tx : y = ey + k * ty : along = CDbl(e(3)) + k : dx = tx : dy = ty
                End If
            Next
        End Sub

        Public Overrides Function ReturnNearestPoint(p As IPoint, extension As esriSegmentExtension) As IPoint
            If Dimension = esriGeometryDimension.esriGeometry2Dimension AndAlso Contains(p) Then Return Geo.CopyPoint(p, m_sr)
            Dim x As Double, y As Double, along As Double, dx As Double, dy As Double
            Nearest(extension, p.X, p.Y, x, y, along, dx, dy)
            Return Geo.Pt(x, y, m_sr)
        End Function

        Friend Overrides Sub AddBounds(b As Bounds)
            For Each s As SegmentBase In SegmentList()
                s.AddSegmentBounds(b)
            Next
            Dim p As Point = FirstVertex()
            If p IsNot Nothing Then b.Add(p.X, p.Y)
        End Sub

        ''' <summary>Twice the signed area the segments enclose (counter-clockwise positive), arcs exactly.</summary>
        Friend Function SignedArea2() As Double
            Return SegmentList().Sum(Function(s) s.Area2())
        End Function
    End Class

    ''' <summary>A segment: from and to points and the curve between them.</summary>
    Public MustInherit Class SegmentBase
        Inherits CurveBase
        Implements ISegment
        Friend m_from As New Point(), m_to As New Point()

        Friend MustOverride Function SegLength() As Double
        ''' <summary>The point at fraction t (0..1) of the length.</summary>
        Friend MustOverride Sub PointAt(t As Double, ByRef x As Double, ByRef y As Double)
        ''' <summary>The unit direction of travel at fraction t.</summary>
        Friend MustOverride Sub TangentAt(t As Double, ByRef dx As Double, ByRef dy As Double)
        ''' <summary>The fraction (0..1) of the segment's point nearest to (px, py).</summary>
        Friend MustOverride Function NearestAt(px As Double, py As Double) As Double
        Friend MustOverride Sub AddSegmentBounds(b As Bounds)
        Friend MustOverride Function Area2() As Double
        ''' <summary>Fractions where densifying puts vertices: pieces no longer than maxLength (0: any), arcs turning at most maxAngle.</summary>
        Friend MustOverride Function Stops(maxLength As Double, maxAngle As Double) As List(Of Double)
        ''' <summary>Two segments of the same kind, split at fraction t.</summary>
        Friend MustOverride Function SplitAt(t As Double) As SegmentBase()
        ''' <summary>Moves the ends; an arc keeps its centre and orientation.</summary>
        Friend MustOverride Sub SetEnds(fromPt As IPoint, toPt As IPoint)

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry1Dimension
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return m_from.IsEmpty OrElse m_to.IsEmpty
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_from.SetEmpty()
            m_to.SetEmpty()
        End Sub

        Friend Overrides Function SegmentList() As List(Of SegmentBase)
            Return If(IsEmpty, New List(Of SegmentBase)(), New List(Of SegmentBase) From {Me})
        End Function

        Friend Overrides Function FirstVertex() As Point
            Return If(m_from.IsEmpty, Nothing, m_from)
        End Function

        Friend Overrides Function LastVertex() As Point
            Return If(m_to.IsEmpty, Nothing, m_to)
        End Function

        Friend Overrides Sub SetFirstVertex(p As IPoint)
            SetEnds(p, m_to)
        End Sub

        Friend Overrides Sub SetLastVertex(p As IPoint)
            SetEnds(m_from, p)
        End Sub

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            Return {m_from, m_to}
        End Function

        Friend Function CopySegment() As SegmentBase
            Return CType(Clone(), SegmentBase)
        End Function
    End Class

    Public Class Line
        Inherits SegmentBase
        Implements ILine

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryLine
            End Get
        End Property

        Public Sub PutCoords(fromPt As IPoint, toPt As IPoint) Implements ILine.PutCoords
            m_from = Geo.CopyPoint(fromPt)
            m_to = Geo.CopyPoint(toPt)
        End Sub

        Public ReadOnly Property Angle As Double Implements ILine.Angle
            Get
                Return Math.Atan2(m_to.Y - m_from.Y, m_to.X - m_from.X)
            End Get
        End Property

        Friend Overrides Function SegLength() As Double
            Return Math.Sqrt((m_to.X - m_from.X) ^ 2 + (m_to.Y - m_from.Y) ^ 2)
        End Function

        Friend Overrides Sub PointAt(t As Double, ByRef x As Double, ByRef y As Double)
            x = m_from.X + t * (m_to.X - m_from.X)
            y = m_from.Y + t * (m_to.Y - m_from.Y)
        End Sub

        Friend Overrides Sub TangentAt(t As Double, ByRef dx As Double, ByRef dy As Double)
            Dim len As Double = SegLength()
            If len = 0 Then dx = 1 : dy = 0 : Return
            dx = (m_to.X - m_from.X) / len
            dy = (m_to.Y - m_from.Y) / len
        End Sub

        Friend Overrides Function NearestAt(px As Double, py As Double) As Double
            Dim len2 As Double = (m_to.X - m_from.X) ^ 2 + (m_to.Y - m_from.Y) ^ 2
            If len2 = 0 Then Return 0
            Return Math.Max(0, Math.Min(1, ((px - m_from.X) * (m_to.X - m_from.X) + (py - m_from.Y) * (m_to.Y - m_from.Y)) / len2))
        End Function

        Friend Overrides Sub AddSegmentBounds(b As Bounds)
            b.Add(m_from.X, m_from.Y)
            b.Add(m_to.X, m_to.Y)
        End Sub

        Friend Overrides Function Area2() As Double
            Return m_from.X * m_to.Y - m_to.X * m_from.Y
        End Function

        Friend Overrides Function Stops(maxLength As Double, maxAngle As Double) As List(Of Double)
            Dim n As Integer = If(maxLength > 0, CInt(Math.Ceiling(SegLength() / maxLength)), 1)
            Return Enumerable.Range(1, Math.Max(n, 1) - 1).Select(Function(i) i / n).ToList()
        End Function

        Friend Overrides Function SplitAt(t As Double) As SegmentBase()
            Dim x As Double, y As Double
            PointAt(t, x, y)
            Dim a As New Line(), b As New Line()
            a.PutCoords(m_from, Geo.Pt(x, y))
            b.PutCoords(Geo.Pt(x, y), m_to)
            Return {a, b}
        End Function

        Friend Overrides Sub SetEnds(fromPt As IPoint, toPt As IPoint)
            PutCoords(fromPt, toPt)
        End Sub

        Public Overrides Sub ReverseOrientation()
            Dim p As Point = m_from
            m_from = m_to
            m_to = p
        End Sub

        Friend Overrides Sub Transform(t As XYTransform)
            m_from.Transform(t)
            m_to.Transform(t)
        End Sub

        Friend Overrides Sub CopyFrom(src As GeometryBase)
            Dim s As SegmentBase = CType(src, SegmentBase)
            PutCoords(s.m_from, s.m_to)
        End Sub
    End Class

    Public Class LineClass
        Inherits Line
    End Class

    ''' <summary>A true circular arc: centre, from and to points and the signed central angle (positive counter-clockwise).</summary>
    Public Class CircularArc
        Inherits SegmentBase
        Implements ICircularArc, IConstructCircularArc
        Friend m_center As New Point()
        Friend m_central As Double

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryCircularArc
            End Get
        End Property

        Public ReadOnly Property CenterPoint As IPoint Implements ICircularArc.CenterPoint
            Get
                Return Geo.CopyPoint(m_center, m_sr)
            End Get
        End Property

        Public Property IsCounterClockwise As Boolean Implements ICircularArc.IsCounterClockwise
            Get
                Return m_central > 0
            End Get
            Set(value As Boolean)
                If value <> (m_central > 0) Then m_central = If(value, 2 * Math.PI + m_central, m_central - 2 * Math.PI)
            End Set
        End Property

        Public ReadOnly Property Radius As Double Implements ICircularArc.Radius
            Get
                Return Math.Sqrt((m_from.X - m_center.X) ^ 2 + (m_from.Y - m_center.Y) ^ 2)
            End Get
        End Property

        Public ReadOnly Property CentralAngle As Double Implements ICircularArc.CentralAngle
            Get
                Return m_central
            End Get
        End Property

        Public ReadOnly Property FromAngle As Double Implements ICircularArc.FromAngle
            Get
                Return Math.Atan2(m_from.Y - m_center.Y, m_from.X - m_center.X)
            End Get
        End Property

        Public ReadOnly Property ToAngle As Double Implements ICircularArc.ToAngle
            Get
                Return Math.Atan2(m_to.Y - m_center.Y, m_to.X - m_center.X)
            End Get
        End Property

        ''' <summary>Clockwise or counter-clockwise from fromPt round to toPt (a full circle where they coincide), or the
        ''' minor or major of the two.</summary>
        Public Sub PutCoords(center As IPoint, fromPt As IPoint, toPt As IPoint, arcOrientation As esriArcOrientation) Implements ICircularArc.PutCoords
            m_center = Geo.CopyPoint(center)
            m_from = Geo.CopyPoint(fromPt)
            m_to = Geo.CopyPoint(toPt)
            Dim full As Boolean = Geo.Same(m_from, m_to)
            Dim ccw As Double = If(full, 2 * Math.PI, Geo.Norm2Pi(ToAngle - FromAngle))
            Dim cw As Double = If(full, -2 * Math.PI, ccw - 2 * Math.PI)
            Select Case arcOrientation
                Case esriArcOrientation.esriArcCounterClockwise : m_central = ccw
                Case esriArcOrientation.esriArcClockwise : m_central = cw
                Case esriArcOrientation.esriArcMinor : m_central = If(ccw <= Math.PI, ccw, cw)
                Case Else : m_central = If(ccw > Math.PI, ccw, cw)
            End Select
        End Sub

        Public Sub ConstructCircle(center As IPoint, radius As Double, isCCW As Boolean) Implements IConstructCircularArc.ConstructCircle
            Dim p As Point = Geo.Pt(center.X + radius, center.Y)
            PutCoords(center, p, p, If(isCCW, esriArcOrientation.esriArcCounterClockwise, esriArcOrientation.esriArcClockwise))
        End Sub

        ''' <summary>The centre lies left of the chord for a counter-clockwise minor arc (or clockwise major), right otherwise;
        ''' a radius under half the chord is taken as half the chord.</summary>
        Public Sub ConstructEndPointsRadius(fromPt As IPoint, toPt As IPoint, isCCW As Boolean, radius As Double, isMinor As Boolean) Implements IConstructCircularArc.ConstructEndPointsRadius
            Dim cx As Double = toPt.X - fromPt.X, cy As Double = toPt.Y - fromPt.Y, c As Double = Math.Sqrt(cx * cx + cy * cy)
            Dim h As Double = Math.Sqrt(Math.Max(0, radius * radius - c * c / 4)) * If(isCCW = isMinor, 1, -1)
            Dim center As Point = Geo.Pt((fromPt.X + toPt.X) / 2 - cy / c * h, (fromPt.Y + toPt.Y) / 2 + cx / c * h)
            PutCoords(center, fromPt, toPt, If(isCCW, esriArcOrientation.esriArcCounterClockwise, esriArcOrientation.esriArcClockwise))
        End Sub

        Public Sub ConstructEndPointsTangent(fromPt As IPoint, toPt As IPoint, isCCW As Boolean, tangentDistance As Double) Implements IConstructCircularArc.ConstructEndPointsTangent
            Dim c As Double = Math.Sqrt((toPt.X - fromPt.X) ^ 2 + (toPt.Y - fromPt.Y) ^ 2)
            If tangentDistance <= c / 2 Then Throw New ArgumentException("The tangent distance must be more than half the chord.")
            Dim half As Double = Math.Acos(c / (2 * tangentDistance))
            ConstructEndPointsRadius(fromPt, toPt, isCCW, c / 2 / Math.Sin(half), True)
        End Sub

        Friend Overrides Function SegLength() As Double
            Return Radius * Math.Abs(m_central)
        End Function

        Friend Overrides Sub PointAt(t As Double, ByRef x As Double, ByRef y As Double)
            If t <= 0 Then x = m_from.X : y = m_from.Y : Return
            If t >= 1 Then x = m_to.X : y = m_to.Y : Return
            Dim a As Double = FromAngle + t * m_central
            x = m_center.X + Radius * Math.Cos(a)
            y = m_center.Y + Radius * Math.Sin(a)
        End Sub

        Friend Overrides Sub TangentAt(t As Double, ByRef dx As Double, ByRef dy As Double)
            Dim a As Double = FromAngle + Math.Max(0, Math.Min(1, t)) * m_central, s As Double = Math.Sign(m_central)
            dx = -Math.Sin(a) * s
            dy = Math.Cos(a) * s
        End Sub

        ''' <summary>How far round from the from point (in the arc's direction) the angle a lies, in [0, 2π).</summary>
        Private Function Sweep(a As Double) As Double
            Return Geo.Norm2Pi((a - FromAngle) * Math.Sign(m_central))
        End Function

        Friend Overrides Function NearestAt(px As Double, py As Double) As Double
            If m_central = 0 OrElse (px = m_center.X AndAlso py = m_center.Y) Then Return 0
            Dim d As Double = Sweep(Math.Atan2(py - m_center.Y, px - m_center.X))
            If d <= Math.Abs(m_central) Then Return d / Math.Abs(m_central)
            Return If((px - m_from.X) ^ 2 + (py - m_from.Y) ^ 2 <= (px - m_to.X) ^ 2 + (py - m_to.Y) ^ 2, 0, 1)
        End Function

        Friend Overrides Sub AddSegmentBounds(b As Bounds)
            b.Add(m_from.X, m_from.Y)
            b.Add(m_to.X, m_to.Y)
            For k As Integer = 0 To 3
                If m_central <> 0 AndAlso Sweep(k * Math.PI / 2) <= Math.Abs(m_central) Then b.Add(m_center.X + Radius * Math.Cos(k * Math.PI / 2), m_center.Y + Radius * Math.Sin(k * Math.PI / 2))
            Next
        End Sub

        ''' <summary>The chord's term plus (counter-clockwise) or minus (clockwise) twice the circular segment's area.</summary>
        Friend Overrides Function Area2() As Double
            Dim theta As Double = Math.Abs(m_central)
            Return m_from.X * m_to.Y - m_to.X * m_from.Y + Math.Sign(m_central) * Radius * Radius * (theta - Math.Sin(theta))
        End Function

        Friend Overrides Function Stops(maxLength As Double, maxAngle As Double) As List(Of Double)
            Dim n As Integer = CInt(Math.Ceiling(Math.Abs(m_central) / If(maxAngle > 0, maxAngle, Math.PI / 180)))
            If maxLength > 0 Then n = Math.Max(n, CInt(Math.Ceiling(SegLength() / maxLength)))
            n = Math.Max(n, 1)
            Return Enumerable.Range(1, n - 1).Select(Function(i) i / n).ToList()
        End Function

        Friend Overrides Function SplitAt(t As Double) As SegmentBase()
            Dim x As Double, y As Double
            PointAt(t, x, y)
            Dim o As esriArcOrientation = If(m_central > 0, esriArcOrientation.esriArcCounterClockwise, esriArcOrientation.esriArcClockwise)
            Dim a As New CircularArc(), b As New CircularArc()
            a.PutCoords(m_center, m_from, Geo.Pt(x, y), o)
            b.PutCoords(m_center, Geo.Pt(x, y), m_to, o)
            Return {a, b}
        End Function

        Friend Overrides Sub SetEnds(fromPt As IPoint, toPt As IPoint)
            PutCoords(m_center, fromPt, toPt, If(m_central > 0, esriArcOrientation.esriArcCounterClockwise, esriArcOrientation.esriArcClockwise))
        End Sub

        Public Overrides Sub ReverseOrientation()
            Dim p As Point = m_from
            m_from = m_to
            m_to = p
            m_central = -m_central
        End Sub

        Friend Overrides Sub Transform(t As XYTransform)
            m_from.Transform(t)
            m_to.Transform(t)
            m_center.Transform(t)
        End Sub

        Friend Overrides Sub CopyFrom(src As GeometryBase)
            Dim a As CircularArc = CType(src, CircularArc)
            m_from = Geo.CopyPoint(a.m_from)
            m_to = Geo.CopyPoint(a.m_to)
            m_center = Geo.CopyPoint(a.m_center)
            m_central = a.m_central
        End Sub
    End Class

    Public Class CircularArcClass
        Inherits CircularArc
    End Class

    ''' <summary>A path or ring: segments in order. Its vertices are the first from point and every to point; a single
    ''' vertex without a segment is kept apart until the second comes.</summary>
    Public MustInherit Class PathBase
        Inherits CurveBase
        Implements IPointCollection4, ISegmentCollection
        Friend m_segs As New List(Of SegmentBase)
        Friend m_lone As Point

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry1Dimension
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return m_segs.Count = 0 AndAlso m_lone Is Nothing
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_segs.Clear()
            m_lone = Nothing
        End Sub

        Friend Overrides Function SegmentList() As List(Of SegmentBase)
            Return m_segs
        End Function

        Friend Overrides Function FirstVertex() As Point
            Return If(m_segs.Count = 0, m_lone, m_segs(0).m_from)
        End Function

        Friend Overrides Function LastVertex() As Point
            Return If(m_segs.Count = 0, m_lone, m_segs(m_segs.Count - 1).m_to)
        End Function

        Friend Overrides Sub SetFirstVertex(p As IPoint)
            UpdatePoint(0, p)
        End Sub

        Friend Overrides Sub SetLastVertex(p As IPoint)
            UpdatePoint(PointCount - 1, p)
        End Sub

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            If m_segs.Count = 0 Then Return If(m_lone Is Nothing, New Point() {}, {m_lone})
            Return {m_segs(0).m_from}.Concat(m_segs.Select(Function(s) s.m_to))
        End Function

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return If(m_segs.Count = 0, If(m_lone Is Nothing, 0, 1), m_segs.Count + 1)
            End Get
        End Property

        Public ReadOnly Property Point(i As Integer) As IPoint Implements IPointCollection.Point
            Get
                Return Geo.CopyPoint(If(i = 0, FirstVertex(), m_segs(i - 1).m_to), m_sr)
            End Get
        End Property

        Public Sub AddPoint(inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            If Geo.Given(before) Then
                InsertVertex(CInt(before), inPoint)
            ElseIf Geo.Given(after) Then
                InsertVertex(CInt(after) + 1, inPoint)
            Else
                AppendVertex(inPoint)
            End If
        End Sub

        Friend Overridable Sub AppendVertex(p As IPoint)
            If m_segs.Count = 0 AndAlso m_lone Is Nothing Then
                m_lone = Geo.CopyPoint(p)
                Return
            End If
            Dim l As New Line()
            l.PutCoords(LastVertex(), p)
            m_segs.Add(l)
            m_lone = Nothing
        End Sub

        ''' <summary>Puts the vertex before vertex k: the segment reaching k becomes two lines through it.</summary>
        Private Sub InsertVertex(k As Integer, p As IPoint)
            If k >= PointCount Then AppendVertex(p) : Return
            Dim l As New Line()
            If k = 0 Then
                l.PutCoords(p, FirstVertex())
                m_segs.Insert(0, l)
                m_lone = Nothing
                Return
            End If
            Dim s As SegmentBase = m_segs(k - 1), l2 As New Line()
            l.PutCoords(s.m_from, p)
            l2.PutCoords(p, s.m_to)
            m_segs(k - 1) = l
            m_segs.Insert(k, l2)
        End Sub

        Public Sub AddPointCollection(newPoints As IPointCollection) Implements IPointCollection.AddPointCollection
            For i As Integer = 0 To newPoints.PointCount - 1
                AddPoint(newPoints.Point(i))
            Next
        End Sub

        Public Sub UpdatePoint(i As Integer, p As IPoint) Implements IPointCollection.UpdatePoint
            If m_segs.Count = 0 Then m_lone = Geo.CopyPoint(p) : Return
            If i < m_segs.Count Then m_segs(i).SetEnds(p, m_segs(i).m_to)
            If i > 0 Then m_segs(i - 1).SetEnds(m_segs(i - 1).m_from, p)
        End Sub

        Public ReadOnly Property SegmentCount As Integer Implements ISegmentCollection.SegmentCount
            Get
                Return m_segs.Count
            End Get
        End Property

        Public ReadOnly Property Segment(i As Integer) As ISegment Implements ISegmentCollection.Segment
            Get
                Return m_segs(i)
            End Get
        End Property

        Public Sub AddSegment(inSegment As ISegment, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements ISegmentCollection.AddSegment
            Dim index As Integer = m_segs.Count
            If Geo.Given(before) Then index = CInt(before) Else If Geo.Given(after) Then index = CInt(after) + 1
            m_segs.Insert(index, CType(inSegment, SegmentBase).CopySegment())
            m_lone = Nothing
        End Sub

        Public Sub AddSegmentCollection(newSegments As ISegmentCollection) Implements ISegmentCollection.AddSegmentCollection
            For i As Integer = 0 To newSegments.SegmentCount - 1
                AddSegment(newSegments.Segment(i))
            Next
        End Sub

        Public Sub InsertSegmentCollection(index As Integer, newSegments As ISegmentCollection) Implements ISegmentCollection.InsertSegmentCollection
            For i As Integer = 0 To newSegments.SegmentCount - 1
                m_segs.Insert(index + i, CType(newSegments.Segment(i), SegmentBase).CopySegment())
            Next
            If newSegments.SegmentCount > 0 Then m_lone = Nothing
        End Sub

        ''' <summary>closeGap joins the segments either side by moving the later one's from point.</summary>
        Public Sub RemoveSegments(index As Integer, count As Integer, closeGap As Boolean) Implements ISegmentCollection.RemoveSegments
            m_segs.RemoveRange(index, count)
            If closeGap AndAlso index > 0 AndAlso index < m_segs.Count Then m_segs(index).SetEnds(m_segs(index - 1).m_to, m_segs(index).m_to)
        End Sub

        Public Overrides Sub ReverseOrientation()
            m_segs.Reverse()
            For Each s As SegmentBase In m_segs
                s.ReverseOrientation()
            Next
        End Sub

        ''' <summary>Every arc, and every line longer than maxLength, becomes lines.</summary>
        Friend Sub DensifySegments(maxLength As Double, maxAngle As Double)
            Dim result As New List(Of SegmentBase)
            For Each s As SegmentBase In m_segs
                Dim fr As List(Of Double) = s.Stops(maxLength, maxAngle)
                If TypeOf s Is Line AndAlso fr.Count = 0 Then result.Add(s) : Continue For
                Dim prev As Point = s.m_from
                For Each t As Double In fr.Concat({1.0})
                    Dim x As Double, y As Double, l As New Line()
                    s.PointAt(t, x, y)
                    Dim p As Point = If(t = 1.0, s.m_to, Geo.Pt(x, y))
                    l.PutCoords(prev, p)
                    result.Add(l)
                    prev = p
                Next
            Next
            m_segs = result
        End Sub

        Friend Overrides Sub Transform(t As XYTransform)
            For Each s As SegmentBase In m_segs
                s.Transform(t)
            Next
            If m_lone IsNot Nothing Then m_lone.Transform(t)
        End Sub

        Friend Overrides Sub CopyFrom(src As GeometryBase)
            Dim p As PathBase = CType(src, PathBase)
            m_segs = p.m_segs.Select(Function(s) s.CopySegment()).ToList()
            m_lone = If(p.m_lone Is Nothing, Nothing, Geo.CopyPoint(p.m_lone))
        End Sub
    End Class

    Public Class Path
        Inherits PathBase
        Implements IPath

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPath
            End Get
        End Property
    End Class

    Public Class Ring
        Inherits PathBase
        Implements IRing, IArea

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryRing
            End Get
        End Property

        Public Sub Close() Implements IRing.Close
            If PointCount > 1 AndAlso Not IsClosed Then MyBase.AppendVertex(FirstVertex())
        End Sub

        ''' <summary>A point added to a closed ring goes before the closing vertex, so the ring stays closed.</summary>
        Friend Overrides Sub AppendVertex(p As IPoint)
            If m_segs.Count < 2 OrElse Not IsClosed Then MyBase.AppendVertex(p) : Return
            Dim last As SegmentBase = m_segs(m_segs.Count - 1)
            Dim a As New Line(), b As New Line()
            a.PutCoords(last.m_from, p)
            b.PutCoords(p, last.m_to)
            m_segs(m_segs.Count - 1) = a
            m_segs.Add(b)
        End Sub

        ''' <summary>Positive for a clockwise (exterior) ring.</summary>
        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Return -SignedArea2() / 2
            End Get
        End Property

        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Return Tagged(GeometryNts.FromNts(GeometryNts.RingPolygon(Me).Centroid))
            End Get
        End Property

        Public ReadOnly Property LabelPoint As IPoint Implements IArea.LabelPoint
            Get
                Return Tagged(GeometryNts.FromNts(GeometryNts.RingPolygon(Me).InteriorPoint))
            End Get
        End Property
    End Class

    ''' <summary>A polyline or polygon: its parts (paths or rings) in order.</summary>
    Public MustInherit Class PolycurveBase
        Inherits CurveBase
        Implements IPolycurve2, IPointCollection4, ISegmentCollection, IGeometryCollection
        Friend m_parts As New List(Of PathBase)

        Friend MustOverride Function NewPart() As PathBase
        ''' <summary>The part itself where g is a part of the right kind; otherwise new parts with copies of g's segments.</summary>
        Friend MustOverride Function PartsOf(g As IGeometry) As List(Of PathBase)

        Public Overrides Property SpatialReference As ISpatialReference
            Get
                Return m_sr
            End Get
            Set(value As ISpatialReference)
                m_sr = value
                For Each p As PathBase In m_parts
                    p.SpatialReference = value
                Next
            End Set
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return m_parts.All(Function(p) p.IsEmpty)
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_parts.Clear()
        End Sub

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return m_parts.Count > 0 AndAlso m_parts.All(Function(p) p.IsClosed)
            End Get
        End Property

        Friend Overrides Function SegmentList() As List(Of SegmentBase)
            Return m_parts.SelectMany(Function(p) p.m_segs).ToList()
        End Function

        Friend Overrides Function FirstVertex() As Point
            Return If(m_parts.Count = 0, Nothing, m_parts(0).FirstVertex())
        End Function

        Friend Overrides Function LastVertex() As Point
            Return If(m_parts.Count = 0, Nothing, m_parts(m_parts.Count - 1).LastVertex())
        End Function

        ''' <summary>On a shape without vertices, setting an end adds it (and setting the other end of a lone vertex adds that), as the host does.</summary>
        Friend Overrides Sub SetFirstVertex(p As IPoint)
            If PointCount = 0 Then AddPoint(p) : Return
            m_parts(0).UpdatePoint(0, p)
        End Sub

        Friend Overrides Sub SetLastVertex(p As IPoint)
            If PointCount < 2 Then AddPoint(p) : Return
            m_parts(m_parts.Count - 1).UpdatePoint(m_parts(m_parts.Count - 1).PointCount - 1, p)
        End Sub

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            Return m_parts.SelectMany(Function(p) p.Vertices())
        End Function

        Public Overrides Sub ReverseOrientation()
            For Each p As PathBase In m_parts
                p.ReverseOrientation()
            Next
        End Sub

        ''' <summary>The part holding item i of a count per part (vertices or segments), and i within it.</summary>
        Private Function Find(ByRef i As Integer, count As Func(Of PathBase, Integer)) As PathBase
            For Each p As PathBase In m_parts
                If i < count(p) Then Return p
                i -= count(p)
            Next
            Throw New ArgumentOutOfRangeException("index")
        End Function

        Private Function LastPart() As PathBase
            If m_parts.Count = 0 Then AddPart(NewPart())
            Return m_parts(m_parts.Count - 1)
        End Function

        Private Sub AddPart(p As PathBase, Optional index As Integer = -1)
            p.SpatialReference = m_sr
            m_parts.Insert(If(index < 0, m_parts.Count, index), p)
        End Sub

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return m_parts.Sum(Function(p) p.PointCount)
            End Get
        End Property

        Public ReadOnly Property Point(i As Integer) As IPoint Implements IPointCollection.Point
            Get
                Return Find(i, Function(p) p.PointCount).Point(i)
            End Get
        End Property

        Public Sub AddPoint(inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            If Geo.Given(before) OrElse Geo.Given(after) Then
                Dim i As Integer = If(Geo.Given(before), CInt(before), CInt(after))
                Dim part As PathBase = Find(i, Function(p) p.PointCount)
                If Geo.Given(before) Then part.AddPoint(inPoint, i) Else part.AddPoint(inPoint, , i)
            Else
                LastPart().AddPoint(inPoint)
            End If
        End Sub

        Public Sub AddPointCollection(newPoints As IPointCollection) Implements IPointCollection.AddPointCollection
            For i As Integer = 0 To newPoints.PointCount - 1
                AddPoint(newPoints.Point(i))
            Next
        End Sub

        Public Sub UpdatePoint(i As Integer, p As IPoint) Implements IPointCollection.UpdatePoint
            Find(i, Function(q) q.PointCount).UpdatePoint(i, p)
        End Sub

        Public ReadOnly Property SegmentCount As Integer Implements ISegmentCollection.SegmentCount
            Get
                Return m_parts.Sum(Function(p) p.SegmentCount)
            End Get
        End Property

        Public ReadOnly Property Segment(i As Integer) As ISegment Implements ISegmentCollection.Segment
            Get
                Return Find(i, Function(p) p.SegmentCount).Segment(i)
            End Get
        End Property

        ''' <summary>A segment that does not start where the last part ends (or follows a closed ring) starts a new part.</summary>
        Public Sub AddSegment(inSegment As ISegment, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements ISegmentCollection.AddSegment
            If Geo.Given(before) OrElse Geo.Given(after) Then
                Dim i As Integer = If(Geo.Given(before), CInt(before), CInt(after))
                Dim part As PathBase = Find(i, Function(p) p.SegmentCount)
                If Geo.Given(before) Then part.AddSegment(inSegment, i) Else part.AddSegment(inSegment, , i)
                Return
            End If
            Dim last As PathBase = LastPart()
            If last.SegmentCount > 0 AndAlso (Not Geo.Same(last.LastVertex(), inSegment.FromPoint) OrElse (TypeOf last Is Ring AndAlso last.IsClosed)) Then
                last = NewPart()
                AddPart(last)
            End If
            last.AddSegment(inSegment)
        End Sub

        Public Sub AddSegmentCollection(newSegments As ISegmentCollection) Implements ISegmentCollection.AddSegmentCollection
            For i As Integer = 0 To newSegments.SegmentCount - 1
                AddSegment(newSegments.Segment(i))
            Next
        End Sub

        Public Sub InsertSegmentCollection(index As Integer, newSegments As ISegmentCollection) Implements ISegmentCollection.InsertSegmentCollection
            If index >= SegmentCount Then
                LastPart().InsertSegmentCollection(LastPart().SegmentCount, newSegments)
            Else
                Find(index, Function(p) p.SegmentCount).InsertSegmentCollection(index, newSegments)
            End If
        End Sub

        Public Sub RemoveSegments(index As Integer, count As Integer, closeGap As Boolean) Implements ISegmentCollection.RemoveSegments
            For k As Integer = 1 To count
                Dim i As Integer = index
                Find(i, Function(p) p.SegmentCount).RemoveSegments(i, 1, closeGap)
            Next
            m_parts.RemoveAll(Function(p) p.IsEmpty)
        End Sub

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return m_parts.Count
            End Get
        End Property

        Public ReadOnly Property Geometry(i As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Return m_parts(i)
            End Get
        End Property

        Public Sub AddGeometry(inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            Dim index As Integer = m_parts.Count
            If Geo.Given(before) Then index = CInt(before) Else If Geo.Given(after) Then index = CInt(after) + 1
            For Each p As PathBase In PartsOf(inGeometry)
                AddPart(p, index)
                index += 1
            Next
        End Sub

        Public Sub AddGeometries(count As Integer, ByRef newGeometries As IGeometry) Implements IGeometryCollection.AddGeometries
            AddGeometry(newGeometries)
        End Sub

        Public Sub AddGeometryCollection(newGeometries As IGeometryCollection) Implements IGeometryCollection.AddGeometryCollection
            For i As Integer = 0 To newGeometries.GeometryCount - 1
                AddGeometry(newGeometries.Geometry(i))
            Next
        End Sub

        Public Sub GeometriesChanged() Implements IGeometryCollection.GeometriesChanged
        End Sub

        ''' <summary>New parts holding copies of the segments of g (a segment, path, ring, polyline or polygon).</summary>
        Friend Function CopiedParts(g As IGeometry) As List(Of PathBase)
            Dim result As New List(Of PathBase)
            Dim pc As PolycurveBase = TryCast(g, PolycurveBase)
            Dim sources As IEnumerable(Of CurveBase) = If(pc IsNot Nothing, pc.m_parts.Cast(Of CurveBase)(), {CType(g, CurveBase)})
            For Each c As CurveBase In sources
                Dim part As PathBase = NewPart()
                For Each s As SegmentBase In c.SegmentList()
                    part.AddSegment(s)
                Next
                result.Add(part)
            Next
            Return result
        End Function

        Public Sub Densify(maxSegmentLength As Double, maxDeviation As Double) Implements IPolycurve.Densify
            For Each p As PathBase In m_parts
                Dim r As Double = p.m_segs.OfType(Of CircularArc)().Select(Function(a) a.Radius).DefaultIfEmpty(0).Max()
                p.DensifySegments(maxSegmentLength, If(maxDeviation > 0 AndAlso maxDeviation < r, 2 * Math.Acos(1 - maxDeviation / r), 0))
            Next
        End Sub

        Public Sub DensifyByAngle(maxSegmentLength As Double, maxDeviationAngle As Double) Implements IPolycurve.DensifyByAngle
            For Each p As PathBase In m_parts
                p.DensifySegments(maxSegmentLength, maxDeviationAngle)
            Next
        End Sub

        Public Sub Generalize(maxAllowableOffset As Double) Implements IPolycurve.Generalize
            CopyFrom(CType(GeometryNts.FromNts(NetTopologySuite.Simplify.DouglasPeuckerSimplifier.Simplify(GeometryNts.ToNts(Me), maxAllowableOffset)), GeometryBase))
        End Sub

        ''' <summary>Adds a vertex at the point (projected onto the curve when projectOnto, else only if it lies on it);
        ''' createPart then also breaks the part there. The indexes are of the part and segment that start at the vertex.</summary>
        Public Sub SplitAtPoint(splitPoint As IPoint, projectOnto As Boolean, createPart As Boolean, ByRef SplitHappened As Boolean,
                                ByRef newPartIndex As Integer, ByRef newSegmentIndex As Integer) Implements IPolycurve.SplitAtPoint
            SplitHappened = False
            Dim best As Double = Double.PositiveInfinity, bp As Integer = -1, bs As Integer, bt As Double
            For pi As Integer = 0 To m_parts.Count - 1
                For si As Integer = 0 To m_parts(pi).m_segs.Count - 1
                    Dim s As SegmentBase = m_parts(pi).m_segs(si), t As Double = s.NearestAt(splitPoint.X, splitPoint.Y), x As Double, y As Double
                    s.PointAt(t, x, y)
                    Dim d As Double = (x - splitPoint.X) ^ 2 + (y - splitPoint.Y) ^ 2
                    If d < best Then best = d : bp = pi : bs = si : bt = t
                Next
            Next
            If bp < 0 OrElse (Not projectOnto AndAlso Math.Sqrt(best) > Geo.Tolerance * Math.Max(1, Math.Abs(splitPoint.X) + Math.Abs(splitPoint.Y))) Then Return
            Dim segs As List(Of SegmentBase) = m_parts(bp).m_segs
            Dim len As Double = segs(bs).SegLength()
            Dim v As Integer
            If bt * len <= Geo.Tolerance Then
                v = bs
            ElseIf (1 - bt) * len <= Geo.Tolerance Then
                v = bs + 1
            Else
                Dim pieces As SegmentBase() = segs(bs).SplitAt(bt)
                segs(bs) = pieces(0)
                segs.Insert(bs + 1, pieces(1))
                v = bs + 1
                SplitHappened = True
            End If
            newPartIndex = bp
            newSegmentIndex = v
            If createPart AndAlso v > 0 AndAlso v < segs.Count Then
                Dim tail As PathBase = NewPart()
                tail.m_segs = segs.Skip(v).ToList()
                segs.RemoveRange(v, segs.Count - v)
                AddPart(tail, bp + 1)
                newPartIndex = bp + 1
                newSegmentIndex = 0
                SplitHappened = True
            End If
        End Sub

        Friend Overrides Sub Transform(t As XYTransform)
            For Each p As PathBase In m_parts
                p.Transform(t)
            Next
        End Sub

        Friend Overrides Sub CopyFrom(src As GeometryBase)
            m_parts = CType(src, PolycurveBase).m_parts.Select(Function(p) CType(p.Clone(), PathBase)).ToList()
            SpatialReference = m_sr
        End Sub
    End Class

    Public Class Polyline
        Inherits PolycurveBase
        Implements IPolyline4, IConstructCurve

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolyline
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry1Dimension
            End Get
        End Property

        Friend Overrides Function NewPart() As PathBase
            Return New Path()
        End Function

        Friend Overrides Function PartsOf(g As IGeometry) As List(Of PathBase)
            If TypeOf g Is Path Then Return New List(Of PathBase) From {CType(g, Path)}
            Return CopiedParts(g)
        End Function

        ''' <summary>Drops zero-length segments and parts left empty.</summary>
        Public Overrides Sub Simplify()
            For Each p As PathBase In m_parts
                p.m_segs.RemoveAll(Function(s) s.SegLength() = 0)
            Next
            m_parts.RemoveAll(Function(p) p.m_segs.Count = 0)
            MyBase.Simplify()
        End Sub

        Public Sub ConstructOffset(inCurve As IPolycurve, offset As Double, Optional ByRef offsetHow As Object = Nothing, Optional ByRef bevelRatio As Object = Nothing) Implements IConstructCurve.ConstructOffset
            Dim how As Integer = If(Geo.Given(offsetHow), CInt(offsetHow), 1)
            Dim join As NetTopologySuite.Operation.Buffer.JoinStyle = NetTopologySuite.Operation.Buffer.JoinStyle.Mitre
            If (how And 4) <> 0 Then
                join = NetTopologySuite.Operation.Buffer.JoinStyle.Round
            ElseIf (how And 2) <> 0 Then
                join = NetTopologySuite.Operation.Buffer.JoinStyle.Bevel
            End If
            Dim limit As Double = If(Geo.Given(bevelRatio), CDbl(bevelRatio), 5.0)
            Dim r As NG.Geometry = NetTopologySuite.Operation.Buffer.OffsetCurve.GetCurve(GeometryNts.ToNts(inCurve), -offset, 8, join, limit)
            CopyFrom(CType(GeometryNts.FromNtsAs(r, esriGeometryDimension.esriGeometry1Dimension), GeometryBase))
            SpatialReference = inCurve.SpatialReference
        End Sub

        ''' <summary>The path must cross or touch the line at least twice; the stretch of the line between the first and
        ''' last of those places (in the path's order) is replaced by the path between them. One-part lines only.</summary>
        Public Function Reshape(reshapePath As IPath) As Boolean Implements IPolyline.Reshape
            If m_parts.Count <> 1 Then Return False
            Dim path As PathBase = CType(reshapePath, PathBase)
            Dim hits As New List(Of Double())
            For Each c As NG.Coordinate In GeometryNts.ToNts(Me).Intersection(GeometryNts.ToNts(reshapePath)).Coordinates
                Dim x As Double, y As Double, onPath As Double, onLine As Double, dx As Double, dy As Double
                path.Nearest(esriSegmentExtension.esriNoExtension, c.X, c.Y, x, y, onPath, dx, dy)
                Nearest(esriSegmentExtension.esriNoExtension, c.X, c.Y, x, y, onLine, dx, dy)
                hits.Add({onPath, onLine})
            Next
            If hits.Count < 2 Then Return False
            Dim a As Double() = hits.OrderBy(Function(h) h(0)).First(), b As Double() = hits.OrderBy(Function(h) h(0)).Last()
            If a(0) = b(0) OrElse a(1) = b(1) Then Return False
            Dim middle As List(Of SegmentBase) = Geo.Piece(path.m_segs, a(0), b(0))
            If a(1) > b(1) Then
                middle.Reverse()
                middle.ForEach(Sub(s) s.ReverseOrientation())
                Dim t As Double() = a : a = b : b = t
            End If
            Dim segs As List(Of SegmentBase) = m_parts(0).m_segs
            Dim total As Double = segs.Sum(Function(s) s.SegLength())
            m_parts(0).m_segs = Geo.Piece(segs, 0, a(1)).Concat(middle).Concat(Geo.Piece(segs, b(1), total)).ToList()
            Return True
        End Function
    End Class

    Public Class PolylineClass
        Inherits Polyline
    End Class

    Public Class Polygon
        Inherits PolycurveBase
        Implements IPolygon4, IArea

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolygon
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry2Dimension
            End Get
        End Property

        Friend Overrides Function NewPart() As PathBase
            Return New Ring()
        End Function

        Friend Overrides Function PartsOf(g As IGeometry) As List(Of PathBase)
            If TypeOf g Is Ring Then Return New List(Of PathBase) From {CType(g, Ring)}
            Return CopiedParts(g)
        End Function

        ''' <summary>Exterior rings (clockwise) add, holes (counter-clockwise) subtract; arcs are exact.</summary>
        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Return -SignedArea2() / 2
            End Get
        End Property

        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Return Tagged(GeometryNts.FromNts(GeometryNts.ToNts(Me).Centroid))
            End Get
        End Property

        Public ReadOnly Property LabelPoint As IPoint Implements IArea.LabelPoint
            Get
                Return Tagged(GeometryNts.FromNts(GeometryNts.ToNts(Me).InteriorPoint))
            End Get
        End Property

        ''' <summary>The rings as paths of a polyline, arcs kept.</summary>
        Public Overrides ReadOnly Property Boundary As IGeometry
            Get
                Dim pl As New Polyline()
                pl.AddGeometryCollection(Me)
                Return Tagged(pl)
            End Get
        End Property

        ''' <summary>Closes the rings; a valid polygon keeps its segments (arcs too) and gets exterior rings clockwise and
        ''' holes counter-clockwise; an invalid one is rebuilt by NetTopologySuite's fixer.</summary>
        Public Overrides Sub Simplify()
            m_parts.RemoveAll(Function(p) p.m_segs.Count = 0)
            For Each r As Ring In m_parts
                r.Close()
            Next
            Dim nts As NG.Geometry = GeometryNts.ToNts(Me)
            If nts.IsValid AndAlso Not nts.IsEmpty Then
                Dim depth As Integer() = GeometryNts.RingDepths(Me)
                For i As Integer = 0 To m_parts.Count - 1
                    If (m_parts(i).SignedArea2() > 0) = (depth(i) Mod 2 = 0) Then m_parts(i).ReverseOrientation()
                Next
            Else
                CopyFrom(CType(GeometryNts.FromNtsAs(NetTopologySuite.Geometries.Utilities.GeometryFixer.Fix(nts), esriGeometryDimension.esriGeometry2Dimension), GeometryBase))
            End If
            MyBase.Simplify()
        End Sub

        Public Sub SimplifyPreserveFromTo() Implements IPolygon.SimplifyPreserveFromTo
            Simplify()
        End Sub
    End Class
End Namespace
