Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
''' <summary>
''' Geometry helpers shared by the edit functions.
''' </summary>
Friend Module GeometryHelpers

    ''' <summary>
    ''' The centroid of an area geometry, or with bInside a point surely inside it (its label point).
    ''' </summary>
    Public Function ET_GetGeometryCentroid(ByVal pGeometry As IGeometry, ByVal bInside As Boolean) As IPoint
        Dim pArea As IArea = pGeometry
        If bInside Then Return pArea.LabelPoint
        Return pArea.Centroid
    End Function

    ''' <summary>How far along the line its point nearest to pPoint lies: a fraction with bAsRatio. sCaller only names the caller.</summary>
    Public Function ET_GetSegmentPartFromPoint(ByVal pPolyline As ICurve, ByVal pPoint As IPoint, ByVal eExtension As esriSegmentExtension, ByVal bAsRatio As Boolean, ByVal sCaller As String) As Double
        Dim pOut As IPoint = New ESRI.ArcGIS.Geometry.Point
        Dim dAlong, dFrom As Double
        Dim bRight As Boolean
        pPolyline.QueryPointAndDistance(eExtension, pPoint, bAsRatio, pOut, dAlong, dFrom, bRight)
        Return dAlong
    End Function

    Public Function ETQueryPointandDistance(ByVal pPolyline As IPolyline, ByVal pPoint As IPoint, ByVal eExtension As esriSegmentExtension, ByVal bAsRatio As Boolean, ByVal sCaller As String) As Double
        Return ET_GetSegmentPartFromPoint(pPolyline, pPoint, eExtension, bAsRatio, sCaller)
    End Function

    ''' <summary>The start and end points of the line as vertices at positions 0 and 1.</summary>
    Public Function ET_GetStartEndPoints(ByVal pPolyline As IPolyline, ByVal bWithZ As Boolean) As RenveTia.etVertex()
        Dim pStart As IPoint = pPolyline.FromPoint, pEnd As IPoint = pPolyline.ToPoint
        Return New RenveTia.etVertex() {New RenveTia.etVertex(pStart.X, pStart.Y, If(bWithZ, pStart.Z, 0), 0) With {.Pos = 0}, _
                                        New RenveTia.etVertex(pEnd.X, pEnd.Y, If(bWithZ, pEnd.Z, 0), 0) With {.Pos = 1}}
    End Function

    ''' <summary>Each part of a polyline or polygon as a geometry of its own kind.</summary>
    Public Function ET_GetGeometryParts(ByVal pGeometry As IGeometry) As IGeometryCollection
        Dim pParts As IGeometryCollection = New GeometryBag
        Dim pSource As IGeometryCollection = pGeometry
        For i As Integer = 0 To pSource.GeometryCount - 1
            Dim pPart As IGeometryCollection
            If pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Then pPart = New Polygon Else pPart = New Polyline
            pPart.AddGeometry(CType(CType(pSource.Geometry(i), IClone).Clone(), IGeometry))
            CType(pPart, IGeometry).SpatialReference = pGeometry.SpatialReference
            pParts.AddGeometry(pPart)
        Next
        Return pParts
    End Function

    ''' <summary>Copies of the paths of a polyline.</summary>
    Public Function ET_GetPolylineParts(ByVal pCurve As IPolycurve2) As IGeometryCollection
        Dim pParts As IGeometryCollection = New GeometryBag
        Dim pSource As IGeometryCollection = pCurve
        For i As Integer = 0 To pSource.GeometryCount - 1
            pParts.AddGeometry(CType(CType(pSource.Geometry(i), IClone).Clone(), IGeometry))
        Next
        Return pParts
    End Function

    ''' <summary>Copies of the rings of a polygon.</summary>
    Public Function ET_GetPolygonParts(ByVal pCurve As IPolycurve2) As IGeometryCollection
        Return ET_GetPolylineParts(pCurve)
    End Function

    ''' <summary>The polygon through the points, made simple; Nothing when they enclose no area.</summary>
    Public Function ET_CreatePolygon(ByVal pPoints As IPointCollection) As IPolygon
        Dim dArea As Double
        Return ET_CreatePolygonFromPoints(pPoints, dArea)
    End Function

    ''' <summary>The polygon through the points and its area; Nothing when they enclose no area.</summary>
    Public Function ET_CreatePolygonFromPoints(ByVal pPoints As IPointCollection, ByRef dArea As Double) As IPolygon
        If pPoints Is Nothing OrElse pPoints.PointCount < 3 Then Return Nothing
        Dim pPolygon As IPointCollection = New Polygon
        For i As Integer = 0 To pPoints.PointCount - 1
            pPolygon.AddPoint(pPoints.Point(i))
        Next
        CType(pPolygon, ITopologicalOperator).Simplify()
        dArea = CType(pPolygon, IArea).Area
        If CType(pPolygon, IGeometry).IsEmpty OrElse dArea = 0 Then Return Nothing
        Return CType(pPolygon, IPolygon)
    End Function

    Public Function ET_PointDNM_Ratio(ByVal pPolyline As ICurve, ByVal pPoint As IPoint, ByVal eExtension As esriSegmentExtension, ByVal bAsRatio As Boolean, ByVal sCaller As String) As Double
        Return ET_GetSegmentPartFromPoint(pPolyline, pPoint, eExtension, bAsRatio, sCaller)
    End Function
    ''' <summary>A circle of the radius around the point, as a one-ring polygon with a true arc; Nothing for a radius of 0 or less.</summary>
    Public Function ET_ConstructPolygonFromPoint(ByVal pCenter As IPoint, ByVal dRadius As Double) As IPolygon
        If pCenter Is Nothing OrElse dRadius <= 0 Then Return Nothing
        Dim pArc As IConstructCircularArc = New CircularArc
        pArc.ConstructCircle(pCenter, dRadius, False)
        Dim pPolygon As ISegmentCollection = New Polygon
        pPolygon.AddSegment(CType(pArc, ISegment))
        CType(pPolygon, IGeometry).SpatialReference = pCenter.SpatialReference
        Return CType(pPolygon, IPolygon)
    End Function

    ''' <summary>The shapes of the cursor's lines, in a bag (the layer is not read).</summary>
    Public Function combineGeometriesCentreLine(ByVal pLayer As IFeatureLayer, ByVal pCursor As IFeatureCursor) As IGeometryCollection
        Dim pBag As IGeometryCollection = New GeometryBag
        Dim pFeature As IFeature = pCursor.NextFeature()
        Do While pFeature IsNot Nothing
            If pFeature.Shape IsNot Nothing AndAlso Not pFeature.Shape.IsEmpty Then pBag.AddGeometry(pFeature.ShapeCopy)
            pFeature = pCursor.NextFeature()
        Loop
        Return pBag
    End Function
    ''' <summary>
    ''' An area given in one unit, in another. Units are named as typed: hectares, square kilometres, acres,
    ''' mu, square feet; any other name, "" included, counts as square metres (a projected layer's unit).
    ''' </summary>
    Public Function ET_ConvertUnits(ByVal dValue As Double, ByVal sUnitIn As String, ByVal sUnitOut As String) As Double
        Return dValue * ET_SquareMetres(sUnitIn) / ET_SquareMetres(sUnitOut)
    End Function

    Private Function ET_SquareMetres(ByVal sUnit As String) As Double
        Select Case LCase(Trim(sUnit)).Replace(" ", "")
            Case "ha", "hectare", "hectares", "公顷" : Return 10000
            Case "km2", "squarekilometers", "squarekilometres", "平方公里", "平方千米" : Return 1000000
            Case "ac", "acre", "acres" : Return 4046.8564224
            Case "mu", "亩" : Return 10000 / 15
            Case "ft2", "squarefeet" : Return 0.09290304
            Case Else : Return 1
        End Select
    End Function

    ''' <summary>A point surely inside the polygon (the flag is not read).</summary>
    Public Function ET_GetInsidePoint(ByVal pPolygon As IPolygon, ByVal b As Boolean) As IPoint
        Return ET_GetGeometryCentroid(pPolygon, True)
    End Function

    Public Function ET_DistanceAlongCurve(ByVal pPolyline As IPolyline, ByVal pPoint As IPoint, ByVal eExtension As esriSegmentExtension, ByVal bAsRatio As Boolean, ByVal sCaller As String) As Double
        Return ET_GetSegmentPartFromPoint(pPolyline, pPoint, eExtension, bAsRatio, sCaller)
    End Function

    ''' <summary>A closed ring through the points in their order.</summary>
    Public Function ET_PolygonsFromPointCollection(ByVal pPoints As IPointCollection) As IRing
        Dim pRing As IPointCollection = New Ring
        pRing.AddPointCollection(pPoints)
        CType(pRing, IRing).Close()
        Return CType(pRing, IRing)
    End Function
    ''' <summary>The distance along the line to its point nearest pPoint (the segment tool's name for ET_GetSegmentPartFromPoint).</summary>
    Public Function ET_DistanceToStartFromLine1(ByVal pPolyline As IPolyline, ByVal pPoint As IPoint, ByVal eExtension As esriSegmentExtension, ByVal bAsRatio As Boolean, ByVal sCaller As String) As Double
        Return ET_GetSegmentPartFromPoint(pPolyline, pPoint, eExtension, bAsRatio, sCaller)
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
