Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module GeometryHelpers
    ''' <summary>The distance along the line to its point nearest pPoint (the segment tool's name for ET_GetSegmentPartFromPoint).</summary>
    Public Function ET_DistanceToStartFromLine1(ByVal pPolyline As IPolyline, ByVal pPoint As IPoint, ByVal eExtension As esriSegmentExtension, ByVal bAsRatio As Boolean, ByVal sCaller As String) As Double
        Return ET_GetSegmentPartFromPoint(pPolyline, pPoint, eExtension, bAsRatio, sCaller)
    End Function

    ''' <summary>A circle polygon (one ring of one full circular arc) of the radius around the point; Nothing for a radius not above 0.</summary>
    Public Function ET_ConstructPolygonFromPoint(ByVal pCenter As IPoint, ByVal dRadius As Double) As IPolygon
        If pCenter Is Nothing OrElse Not dRadius > 0 Then Return Nothing
        Dim pArc As IConstructCircularArc = New CircularArc
        pArc.ConstructCircle(pCenter, dRadius, False)
        Dim pRing As ISegmentCollection = New Ring
        pRing.AddSegment(CType(pArc, ISegment))
        Dim pPolygon As IGeometryCollection = New Polygon
        pPolygon.AddGeometry(CType(pRing, IGeometry))
        CType(pPolygon, IGeometry).SpatialReference = pCenter.SpatialReference
        Return CType(pPolygon, IPolygon)
    End Function

    ''' <summary>The equal-area circle of a polygon: the circle around its centroid with the polygon's area. Nothing for a shape without area.</summary>
    Public Function ET_EACircle(ByVal pGeometry As IGeometry) As IPolygon
        Dim pArea As IArea = TryCast(pGeometry, IArea)
        If pArea Is Nothing Then Return Nothing
        Dim pCenter As IPoint = pArea.Centroid
        pCenter.SpatialReference = pGeometry.SpatialReference
        Return ET_ConstructPolygonFromPoint(pCenter, Math.Sqrt(Math.Abs(pArea.Area) / Math.PI))
    End Function

    ''' <summary>The smallest circle around the points, as a circle polygon, and its radius; Nothing when it has no size.</summary>
    Public Function ET_BoundingCircle(ByVal pPoints As IPointCollection, ByRef dRadius As Double) As IPolygon
        Dim n As Integer = pPoints.PointCount
        If n = 0 Then Return Nothing
        Dim x(n - 1), y(n - 1) As Double
        For i As Integer = 0 To n - 1
            x(i) = pPoints.Point(i).X : y(i) = pPoints.Point(i).Y
        Next
        Dim cx As Double = x(0), cy As Double = y(0), r As Double = 0
        Dim Outside = Function(k As Integer) Math.Sqrt((x(k) - cx) ^ 2 + (y(k) - cy) ^ 2) > r * (1 + 0.000000000001)
        For i As Integer = 1 To n - 1
            If Not Outside(i) Then Continue For
            cx = x(i) : cy = y(i) : r = 0
            For j As Integer = 0 To i - 1
                If Not Outside(j) Then Continue For
                cx = (x(i) + x(j)) / 2 : cy = (y(i) + y(j)) / 2
                r = Math.Sqrt((x(i) - x(j)) ^ 2 + (y(i) - y(j)) ^ 2) / 2
                For k As Integer = 0 To j - 1
                    If Not Outside(k) Then Continue For
                    ' The circle through the three points (they are not in a line, or k would be inside).
                    Dim d As Double = 2 * (x(i) * (y(j) - y(k)) + x(j) * (y(k) - y(i)) + x(k) * (y(i) - y(j)))
                    If d = 0 Then Continue For
                    Dim si As Double = x(i) ^ 2 + y(i) ^ 2, sj As Double = x(j) ^ 2 + y(j) ^ 2, sk As Double = x(k) ^ 2 + y(k) ^ 2
                    cx = (si * (y(j) - y(k)) + sj * (y(k) - y(i)) + sk * (y(i) - y(j))) / d
                    cy = (si * (x(k) - x(j)) + sj * (x(i) - x(k)) + sk * (x(j) - x(i))) / d
                    r = Math.Sqrt((x(i) - cx) ^ 2 + (y(i) - cy) ^ 2)
                Next
            Next
        Next
        dRadius = r
        Dim pCenter As IPoint = New ESRI.ArcGIS.Geometry.Point
        pCenter.PutCoords(cx, cy)
        pCenter.SpatialReference = CType(pPoints, IGeometry).SpatialReference
        Return ET_ConstructPolygonFromPoint(pCenter, r)
    End Function

    ''' <summary>The convex hull of the points as a polygon; Nothing when they lie in a line.</summary>
    Public Function ET_ConvexFromGeometry(ByVal pPoints As IPointCollection) As IPolygon
        Dim pHull As IGeometry = CType(pPoints, ITopologicalOperator).ConvexHull()
        Return TryCast(pHull, IPolygon)
    End Function

    ''' <summary>The rectangle of the envelope as a polygon (without area for an envelope of one point).</summary>
    Public Function ET_GetPolyFromEnvelope(ByVal pEnvelope As IEnvelope) As IPolygon
        Dim pPoints As IPointCollection = New Polygon
        pPoints.AddPoint(pEnvelope.LowerLeft)
        pPoints.AddPoint(pEnvelope.UpperLeft)
        pPoints.AddPoint(pEnvelope.UpperRight)
        pPoints.AddPoint(pEnvelope.LowerRight)
        pPoints.AddPoint(pEnvelope.LowerLeft)
        CType(pPoints, IGeometry).SpatialReference = pEnvelope.SpatialReference
        Return CType(pPoints, IPolygon)
    End Function

    ''' <summary>
    ''' The smallest-area rectangle around the curve, in any direction (one side lies along an edge of
    ''' its convex hull), with its longer side as dLen and its shorter as dHeight. Nothing when the curve
    ''' has no extent. sMode, a hidden choice, is not read.
    ''' </summary>
    Public Function ET_BoundingRectangle(ByVal pCurve As IPolycurve, ByVal sMode As String, ByRef dLen As Double, ByRef dHeight As Double) As IPolygon
        Dim pHull As IPointCollection = TryCast(CType(pCurve, ITopologicalOperator).ConvexHull(), IPointCollection)
        If pHull Is Nothing OrElse pHull.PointCount < 2 Then pHull = pCurve
        Dim dBest As Double = Double.MaxValue
        Dim pCorners(3) As Double, dBestAngle As Double
        Dim dMinU, dMaxU, dMinV, dMaxV As Double
        For i As Integer = 0 To pHull.PointCount - 2
            Dim pA As IPoint = pHull.Point(i), pB As IPoint = pHull.Point(i + 1)
            If pA.X = pB.X AndAlso pA.Y = pB.Y Then Continue For
            Dim dAngle As Double = Math.Atan2(pB.Y - pA.Y, pB.X - pA.X)
            Dim c As Double = Math.Cos(dAngle), s As Double = Math.Sin(dAngle)
            dMinU = Double.MaxValue : dMaxU = Double.MinValue : dMinV = Double.MaxValue : dMaxV = Double.MinValue
            For j As Integer = 0 To pHull.PointCount - 1
                Dim pP As IPoint = pHull.Point(j)
                Dim u As Double = pP.X * c + pP.Y * s, v As Double = -pP.X * s + pP.Y * c
                dMinU = Math.Min(dMinU, u) : dMaxU = Math.Max(dMaxU, u) : dMinV = Math.Min(dMinV, v) : dMaxV = Math.Max(dMaxV, v)
            Next
            If (dMaxU - dMinU) * (dMaxV - dMinV) < dBest Then
                dBest = (dMaxU - dMinU) * (dMaxV - dMinV)
                dBestAngle = dAngle
                pCorners = {dMinU, dMaxU, dMinV, dMaxV}
            End If
        Next
        If dBest = Double.MaxValue Then Return Nothing
        dLen = Math.Max(pCorners(1) - pCorners(0), pCorners(3) - pCorners(2))
        dHeight = Math.Min(pCorners(1) - pCorners(0), pCorners(3) - pCorners(2))
        Dim cb As Double = Math.Cos(dBestAngle), sb As Double = Math.Sin(dBestAngle)
        Dim pRect As IPointCollection = New Polygon
        For Each uv As Double() In {New Double() {pCorners(0), pCorners(2)}, New Double() {pCorners(0), pCorners(3)}, New Double() {pCorners(1), pCorners(3)}, New Double() {pCorners(1), pCorners(2)}, New Double() {pCorners(0), pCorners(2)}}
            Dim pP As IPoint = New ESRI.ArcGIS.Geometry.Point
            pP.PutCoords(uv(0) * cb - uv(1) * sb, uv(0) * sb + uv(1) * cb)
            pRect.AddPoint(pP)
        Next
        CType(pRect, IGeometry).SpatialReference = pCurve.SpatialReference
        Return CType(pRect, IPolygon)
    End Function

    ''' <summary>The polygon's smallest rectangle and its sides (the polygon tool's name for ET_BoundingRectangle).</summary>
    Public Function cGTCur(ByVal pPolygon As IPolygon, ByVal sMode As String, ByRef dLen As Double, ByRef dHeight As Double) As IPolygon
        Return ET_BoundingRectangle(pPolygon, sMode, dLen, dHeight)
    End Function
End Module
End Namespace
