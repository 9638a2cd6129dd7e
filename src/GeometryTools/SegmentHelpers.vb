Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem

Namespace GeometryTools
''' <summary>
''' Measures of segments and of the shapes they make, for the identify tools: sides and corners of
''' polygons, slopes of segments, the segment nearest a point.
''' </summary>
Friend Module SegmentHelpers
    ''' <summary>The length of the polygon's longest segment.</summary>
    Public Function ClGetLongestSide(ByVal pPolygon As IPolygon) As Double
        Dim pSegments As ISegmentCollection = pPolygon
        Dim dMax As Double = 0
        For i As Integer = 0 To pSegments.SegmentCount - 1
            dMax = Math.Max(dMax, pSegments.Segment(i).Length)
        Next
        Return dMax
    End Function

    ''' <summary>The length of the polygon's shortest segment; 0 for a polygon without segments.</summary>
    Public Function ClGetShortestSide(ByVal pPolygon As IPolygon) As Double
        Dim pSegments As ISegmentCollection = pPolygon
        If pSegments.SegmentCount = 0 Then Return 0
        Dim dMin As Double = Double.MaxValue
        For i As Integer = 0 To pSegments.SegmentCount - 1
            dMin = Math.Min(dMin, pSegments.Segment(i).Length)
        Next
        Return dMin
    End Function

    ''' <summary>
    ''' The interior angles of the polygon's corners, in whole degrees: the smallest as iMin, the
    ''' largest as iMax. True when the polygon is correct: every ring closes and has at least three corners.
    ''' </summary>
    Public Function ClIsCorrect(ByVal pPolygon As IPolygon, ByRef iMin As Integer, ByRef iMax As Integer) As Boolean
        Dim pRings As IGeometryCollection = pPolygon
        Dim dMin As Double = Double.MaxValue, dMax As Double = Double.MinValue
        Dim bCorrect As Boolean = pRings.GeometryCount > 0
        For r As Integer = 0 To pRings.GeometryCount - 1
            Dim pRing As IPointCollection = pRings.Geometry(r)
            Dim n As Integer = pRing.PointCount - 1
            If n < 3 OrElse Not CType(pRing, ICurve).IsClosed Then bCorrect = False : Continue For
            Dim dSigned As Double = 0
            For i As Integer = 0 To n - 1
                dSigned += pRing.Point(i).X * pRing.Point(i + 1).Y - pRing.Point(i + 1).X * pRing.Point(i).Y
            Next
            For i As Integer = 0 To n - 1
                Dim pPrev As IPoint = pRing.Point((i + n - 1) Mod n), pAt As IPoint = pRing.Point(i), pNext As IPoint = pRing.Point(i + 1)
                Dim dx1 As Double = pAt.X - pPrev.X, dy1 As Double = pAt.Y - pPrev.Y
                Dim dx2 As Double = pNext.X - pAt.X, dy2 As Double = pNext.Y - pAt.Y
                Dim dTurn As Double = Math.Atan2(dx1 * dy2 - dy1 * dx2, dx1 * dx2 + dy1 * dy2) * 180 / Math.PI
                Dim dInterior As Double = If(dSigned > 0, 180 - dTurn, 180 + dTurn)
                dMin = Math.Min(dMin, dInterior) : dMax = Math.Max(dMax, dInterior)
            Next
        Next
        If dMin <= dMax Then iMin = CInt(Math.Round(dMin)) : iMax = CInt(Math.Round(dMax))
        Return bCorrect
    End Function

    ''' <summary>True for a polygon of one ring with four sides meeting at right angles.</summary>
    Public Function IsRectangle(ByVal pPolygon As IPolygon) As Boolean
        Dim pRings As IGeometryCollection = pPolygon
        If pRings.GeometryCount <> 1 OrElse CType(pPolygon, ISegmentCollection).SegmentCount <> 4 Then Return False
        Dim iMin, iMax As Integer
        Return ClIsCorrect(pPolygon, iMin, iMax) AndAlso iMin = 90 AndAlso iMax = 90
    End Function

    ''' <summary>The polar moment of inertia of the polygon's area about its centroid (holes taken out).</summary>
    Public Function ClMoIner(ByVal pPolygon As IPolygon) As Double
        Dim pRings As IGeometryCollection = pPolygon
        Dim dA, dSx, dSy, dIx, dIy As Double
        For r As Integer = 0 To pRings.GeometryCount - 1
            Dim pRing As IPointCollection = pRings.Geometry(r)
            For i As Integer = 0 To pRing.PointCount - 2
                Dim x0 As Double = pRing.Point(i).X, y0 As Double = pRing.Point(i).Y
                Dim x1 As Double = pRing.Point(i + 1).X, y1 As Double = pRing.Point(i + 1).Y
                Dim c As Double = x0 * y1 - x1 * y0
                dA += c / 2
                dSx += (x0 + x1) * c / 6
                dSy += (y0 + y1) * c / 6
                dIx += (y0 * y0 + y0 * y1 + y1 * y1) * c / 12
                dIy += (x0 * x0 + x0 * x1 + x1 * x1) * c / 12
            Next
        Next
        If dA = 0 Then Return 0
        Return Math.Abs(dIx + dIy - (dSx * dSx + dSy * dSy) / dA)
    End Function

    ''' <summary>
    ''' The slope of a one-segment line as an angle in degrees (positive rising from its start to its end),
    ''' its length over the ground (with the rise) and its rise in Z. False when the line has no length.
    ''' </summary>
    Public Function ClGetSegmentProperties(ByVal pPolyline As IPolyline, ByRef dSlope As Double, ByRef dLength3D As Double, ByRef dRise As Double) As Boolean
        Dim dLength As Double = pPolyline.Length
        If Not dLength > 0 Then Return False
        dRise = pPolyline.ToPoint.Z - pPolyline.FromPoint.Z
        dSlope = Math.Atan2(dRise, dLength) * 180 / Math.PI
        dLength3D = Math.Sqrt(dLength * dLength + dRise * dRise)
        Return True
    End Function

    Public Function ETDirectionChecker(ByVal pPolyline As IPolyline, ByRef dSlope As Double, ByRef dLength3D As Double, ByRef dRise As Double) As Boolean
        Return ClGetSegmentProperties(pPolyline, dSlope, dLength3D, dRise)
    End Function

    ''' <summary>True when the line is a single path.</summary>
    Public Function ET_IsPolylinePath(ByVal pPolyline As IPolyline) As Boolean
        Return CType(pPolyline, IGeometryCollection).GeometryCount = 1
    End Function

    ''' <summary>How many segments the line is made of.</summary>
    Public Function ET_GetPolylinePackMode(ByVal pPolyline As IPolyline) As Integer
        Return CType(pPolyline, ISegmentCollection).SegmentCount
    End Function

    ''' <summary>How many of the line's segments are curves (not straight lines).</summary>
    Public Function ET_GetPolylineFittingMode(ByVal pPolyline As IPolyline) As Integer
        Return ET_CurveCount(pPolyline)
    End Function

    Private Function ET_CurveCount(ByVal pSegments As ISegmentCollection) As Integer
        Dim iCurves As Integer = 0
        For i As Integer = 0 To pSegments.SegmentCount - 1
            If Not TypeOf pSegments.Segment(i) Is ILine Then iCurves += 1
        Next
        Return iCurves
    End Function

    ''' <summary>True when the curve has a segment that is not a straight line, so densifying it turns curves into vertices.</summary>
    Public Function ET_Polycurve_IsSimple(ByVal pCurve As IPolycurve2) As Boolean
        Return ET_CurveCount(pCurve) > 0
    End Function

    ''' <summary>The segment of the line nearest the point, with its index among the line's segments; Nothing for a line without segments.</summary>
    Public Function ET_ClosestSegmentOnPolyline(ByVal pPolyline As IPolyline, ByVal pPoint As IPoint, ByRef iIndex As Integer) As ISegment
        Dim pSegments As ISegmentCollection = pPolyline
        Dim pNearest As ISegment = Nothing
        Dim dNearest As Double = Double.MaxValue
        For i As Integer = 0 To pSegments.SegmentCount - 1
            Dim pOne As ISegmentCollection = New Polyline
            pOne.AddSegment(CType(CType(pSegments.Segment(i), IClone).Clone(), ISegment))
            Dim dDistance As Double = CType(pOne, IProximityOperator).ReturnDistance(pPoint)
            If dDistance < dNearest Then
                dNearest = dDistance
                pNearest = pSegments.Segment(i)
                iIndex = i
            End If
        Next
        Return pNearest
    End Function
End Module
End Namespace
