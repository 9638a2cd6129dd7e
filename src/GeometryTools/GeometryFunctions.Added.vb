Imports RenveTia
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module GeometryFunctions

    ''' <summary>
    ''' True when the geometry has a circular arc among its segments; a geometry without segments has none.
    ''' </summary>
    Public Function m_bET_IsGeometryCircularArc(ByVal pGeometry As IGeometry) As Boolean
        Dim pSegColl As ISegmentCollection = TryCast(pGeometry, ISegmentCollection)
        If pSegColl Is Nothing Then Return False
        For i As Integer = 0 To pSegColl.SegmentCount - 1
            If TypeOf pSegColl.Segment(i) Is ICircularArc Then Return True
        Next
        Return False
    End Function


    ''' <summary>A copy of a closed line without its closing vertex, so that its ends no longer meet.</summary>
    Public Function ET_OpenCurve(ByVal pCurve As IPolycurve2) As IPolycurve2
        Dim pPoints As IPointCollection = New Polyline
        Dim pSource As IPointCollection = pCurve
        For i As Integer = 0 To pSource.PointCount - 2
            pPoints.AddPoint(pSource.Point(i))
        Next
        CType(pPoints, IGeometry).SpatialReference = pCurve.SpatialReference
        Return CType(pPoints, IPolycurve2)
    End Function

    ''' <summary>True when the point's Z (bZ) or M is a number.</summary>
    Public Function ET_HasValidZM(ByVal pPoint As IPoint, ByVal bZ As Boolean) As Boolean
        Return Not Double.IsNaN(If(bZ, pPoint.Z, pPoint.M))
    End Function

    Private Function ET_SamePoint(ByVal p1 As IPoint, ByVal p2 As IPoint) As Boolean
        Return Math.Abs(p1.X - p2.X) < 0.000001 AndAlso Math.Abs(p1.Y - p2.Y) < 0.000001
    End Function

    ''' <summary>Turns the lines in place so that the first ends where the second starts; False when they share no end.</summary>
    Public Function ET_OrientPolylines(ByVal pPolyline1 As IPolyline, ByVal pPolyline2 As IPolyline) As Boolean
        If ET_SamePoint(pPolyline1.ToPoint, pPolyline2.FromPoint) Then Return True
        If ET_SamePoint(pPolyline1.ToPoint, pPolyline2.ToPoint) Then
            pPolyline2.ReverseOrientation()
        ElseIf ET_SamePoint(pPolyline1.FromPoint, pPolyline2.FromPoint) Then
            pPolyline1.ReverseOrientation()
        ElseIf ET_SamePoint(pPolyline1.FromPoint, pPolyline2.ToPoint) Then
            pPolyline1.ReverseOrientation()
            pPolyline2.ReverseOrientation()
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>One line: the first, then the second from its second vertex on.</summary>
    Public Function ET_MergePolylines(ByVal pPolyline1 As IPolyline, ByVal pPolyline2 As IPolyline) As IPolyline
        Dim pPoints As IPointCollection = New Polyline
        pPoints.AddPointCollection(pPolyline1)
        Dim pSecond As IPointCollection = pPolyline2
        For i As Integer = If(ET_SamePoint(pPolyline1.ToPoint, pPolyline2.FromPoint), 1, 0) To pSecond.PointCount - 1
            pPoints.AddPoint(pSecond.Point(i))
        Next
        CType(pPoints, IGeometry).SpatialReference = pPolyline1.SpatialReference
        Return CType(pPoints, IPolyline)
    End Function

    ''' <summary>A vertex of the closed line where an end of another feature of the class lies; Nothing when none does.</summary>
    Public Function ET_FindRingSplitPoint(ByVal pRing As IPolyline, ByVal pFeatureClass As IFeatureClass, ByVal lOID As Integer) As IPoint
        Dim pVertices As IPointCollection = pRing
        Dim pCursor As IFeatureCursor = LayerTools.ET_GetSearchCursor(pRing, pFeatureClass, pRing.SpatialReference, "", "")
        Dim pFeature As IFeature = pCursor.NextFeature()
        Do While pFeature IsNot Nothing
            Dim pOther As IPolyline = TryCast(pFeature.Shape, IPolyline)
            If pFeature.OID <> lOID AndAlso pOther IsNot Nothing Then
                For i As Integer = 0 To pVertices.PointCount - 1
                    If ET_SamePoint(pVertices.Point(i), pOther.FromPoint) OrElse ET_SamePoint(pVertices.Point(i), pOther.ToPoint) Then Return pVertices.Point(i)
                Next
            End If
            pFeature = pCursor.NextFeature()
        Loop
        Return Nothing
    End Function

    ''' <summary>The closed line restarted at its vertex at pPoint; Nothing when no vertex is there.</summary>
    Public Function ET_ReorderRing(ByVal pRing As IPolyline, ByVal pPoint As IPoint) As IPolyline
        Dim pSource As IPointCollection = pRing
        Dim iCount As Integer = pSource.PointCount - 1
        For iStart As Integer = 0 To iCount - 1
            If ET_SamePoint(pSource.Point(iStart), pPoint) Then
                Dim pPoints As IPointCollection = New Polyline
                For i As Integer = 0 To iCount
                    pPoints.AddPoint(pSource.Point((iStart + i) Mod iCount))
                Next
                CType(pPoints, IGeometry).SpatialReference = pRing.SpatialReference
                Return CType(pPoints, IPolyline)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>A copy of the polygon whose rings start at a vertex inserted in the middle of their first segment, so no corner is a ring's end.</summary>
    Public Function ET_ReorderSegInsertVertex(ByVal pCurve As IPolycurve2) As IPolygon
        Dim pResult As IGeometryCollection = New Polygon
        Dim pRings As IGeometryCollection = pCurve
        For r As Integer = 0 To pRings.GeometryCount - 1
            Dim pSource As IPointCollection = pRings.Geometry(r)
            Dim iCount As Integer = pSource.PointCount - 1
            Dim pRing As IPointCollection = New Ring
            Dim pMid As IPoint = New ESRI.ArcGIS.Geometry.Point
            pMid.PutCoords((pSource.Point(0).X + pSource.Point(1).X) / 2, (pSource.Point(0).Y + pSource.Point(1).Y) / 2)
            pRing.AddPoint(pMid)
            For i As Integer = 1 To iCount
                pRing.AddPoint(pSource.Point(i))
            Next
            pRing.AddPoint(pSource.Point(0))
            pRing.AddPoint(pMid)
            pResult.AddGeometry(pRing)
        Next
        CType(pResult, IGeometry).SpatialReference = pCurve.SpatialReference
        Return CType(pResult, IPolygon)
    End Function

    ''' <summary>True when the point's M is no usable measure: not a number, or negative.</summary>
    Public Function ET_IsNegative_M(ByVal pPoint As IPoint, ByVal bZeroToo As Boolean) As Boolean
        Return Double.IsNaN(pPoint.M) OrElse pPoint.M < 0 OrElse (bZeroToo AndAlso pPoint.M = 0)
    End Function

    ''' <summary>
    ''' The weights of the n + 1 control points at parameter dT of a clamped uniform B-spline of order
    ''' degF (knots 0 … n - degF + 2), by the Cox-de Boor recursion.
    ''' </summary>
    Public Function ET_B_SplineArray(ByVal n As Integer, ByVal dT As Double, ByVal degF As Integer) As Double()
        Dim iKnots As Integer = n + degF
        Dim knots(iKnots) As Double
        For j As Integer = 0 To iKnots
            knots(j) = Math.Min(Math.Max(j - degF + 1, 0), n - degF + 2)
        Next
        Dim N1(iKnots - 1) As Double
        For j As Integer = 0 To iKnots - 1
            If (dT >= knots(j) AndAlso dT < knots(j + 1)) OrElse (dT = knots(iKnots) AndAlso j = n AndAlso knots(j) < knots(j + 1)) Then N1(j) = 1
        Next
        For k As Integer = 2 To degF
            Dim Nk(iKnots - k) As Double
            For j As Integer = 0 To iKnots - k
                Dim dA As Double = If(knots(j + k - 1) = knots(j), 0, (dT - knots(j)) / (knots(j + k - 1) - knots(j)) * N1(j))
                Dim dB As Double = If(knots(j + k) = knots(j + 1), 0, (knots(j + k) - dT) / (knots(j + k) - knots(j + 1)) * N1(j + 1))
                Nk(j) = dA + dB
            Next
            N1 = Nk
        Next
        ReDim Preserve N1(n)
        Return N1
    End Function

    ''' <summary>
    ''' The second-derivative terms of a spline under tension vz through the np points, at nodes spaced
    ''' evenly over 0 to 1, with zero at both ends (ET_T_Spline evaluates the curve from them).
    ''' </summary>
    Public Function ET_ComputeDk(ByVal Pi() As ETPoint, ByVal np As Integer, ByVal vz As Double) As ETPoint()
        Dim n As Integer = np - 1
        Dim Dk(n) As ETPoint
        For i As Integer = 0 To n
            Dk(i) = New ETPoint(0, 0)
        Next
        If n < 2 Then Return Dk
        Dim dH As Double = 1 / n
        Dim dAlpha As Double = 1 / dH - vz / Math.Sinh(vz * dH)
        Dim dBeta As Double = vz * Math.Cosh(vz * dH) / Math.Sinh(vz * dH) - 1 / dH
        Dim a(n - 1), b(n - 1), c(n - 1) As Double
        Dim ff(n - 1) As ETPoint
        Dim s(n - 1) As ETPoint
        For i As Integer = 1 To n - 1
            a(i) = dAlpha
            b(i) = 2 * dBeta
            c(i) = dAlpha
            ff(i) = New ETPoint(vz * vz * (Pi(i + 1).X - 2 * Pi(i).X + Pi(i - 1).X) / dH, vz * vz * (Pi(i + 1).Y - 2 * Pi(i).Y + Pi(i - 1).Y) / dH)
        Next
        ET_TriDiag(a, b, c, ff, s, n - 1)
        For i As Integer = 1 To n - 1
            If s(i) IsNot Nothing Then Dk(i) = s(i)
        Next
        Return Dk
    End Function
    ''' <summary>The centre of the envelope; Nothing for a missing or empty one.</summary>
    Public Function GetCenterPoint(ByVal pEnvelope As IEnvelope) As IPoint
        If pEnvelope Is Nothing OrElse pEnvelope.IsEmpty Then Return Nothing
        Return GeometryHelpers.ET_GetGeometryCentroid(pEnvelope, False)
    End Function
    ''' <summary>False when X or Y (with bZ also Z) is not a finite number.</summary>
    Public Function ET_CheckPointIsFinite(ByVal pPoint As IPoint, ByVal bZ As Boolean) As Boolean
        If Double.IsNaN(pPoint.X) OrElse Double.IsInfinity(pPoint.X) OrElse Double.IsNaN(pPoint.Y) OrElse Double.IsInfinity(pPoint.Y) Then Return False
        Return Not bZ OrElse Not (Double.IsNaN(pPoint.Z) OrElse Double.IsInfinity(pPoint.Z))
    End Function

End Module
End Namespace
