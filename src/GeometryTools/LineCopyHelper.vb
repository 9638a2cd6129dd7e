Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Friend Module LineCopyHelper
    ''' <summary>Stores a closed line in the polygon layer as the polygon it encloses, one ring per path.</summary>
    Friend Function ET_AddPolyline(ByVal pFLayer As IFeatureLayer, ByVal pPolyline As IPolyline, ByVal pRefresh As IInvalidArea) As Boolean
        Dim pPaths As IGeometryCollection = CType(pPolyline, IGeometryCollection)
        Dim pRings As IGeometryCollection = New Polygon
        For i As Integer = 0 To pPaths.GeometryCount - 1
            Dim pRing As IPointCollection = New Ring
            pRing.AddPointCollection(CType(pPaths.Geometry(i), IPointCollection))
            pRings.AddGeometry(CType(pRing, IGeometry))
        Next
        Dim pPolygon As ITopologicalOperator2 = CType(pRings, ITopologicalOperator2)
        CType(pPolygon, IGeometry).SpatialReference = pPolyline.SpatialReference
        pPolygon.IsKnownSimple = False
        pPolygon.Simplify()
        If CType(pPolygon, IGeometry).IsEmpty Then Return False
        Dim pFeature As IFeature = pFLayer.FeatureClass.CreateFeature()
        pFeature.Shape = CType(pPolygon, IGeometry)
        pFeature.Store()
        pRefresh.Add(pPolygon)
        Return True
    End Function
    ''' <summary>
    ''' Cuts the polygon along the line into the part left of the line's direction (pLeft) and the part right
    ''' of it (pRight). False, with both left as they were, when the line does not cut the polygon in two.
    ''' </summary>
    Friend Function ET_GetSplitPolyFromPoly2(ByVal pCutter As IPolyline, ByVal pPolygon As IPolygon, ByRef pLeft As IPolygon, ByRef pRight As IPolygon) As Boolean
        Dim pLeftGeometry As IGeometry = Nothing, pRightGeometry As IGeometry = Nothing
        Try
            CType(pPolygon, ITopologicalOperator).Cut(pCutter, pLeftGeometry, pRightGeometry)
        Catch ex As Exception
            Return False
        End Try
        If pLeftGeometry Is Nothing OrElse pLeftGeometry.IsEmpty OrElse pRightGeometry Is Nothing OrElse pRightGeometry.IsEmpty Then Return False
        pLeft = pLeftGeometry
        pRight = pRightGeometry
        Return True
    End Function

    ''' <summary>
    ''' Adds to pPoints the places where the line crosses the polygon's outline, and the ends of the stretches
    ''' where it runs along it, leaving out those within dTol of a point already there. True when there is one.
    ''' </summary>
    Friend Function ET_GetIntersectPoints(ByVal pPolygon As IPolygon, ByVal pPolyline As IPolyline, ByVal pPoints As IPointCollection, ByVal dTol As Double) As Boolean
        Dim pOutline As ITopologicalOperator = CType(pPolygon, ITopologicalOperator).Boundary
        Dim pCrossings As IPointCollection = pOutline.Intersect(pPolyline, esriGeometryDimension.esriGeometry0Dimension)
        Dim pAlong As IGeometryCollection = pOutline.Intersect(pPolyline, esriGeometryDimension.esriGeometry1Dimension)
        Dim pFound As New List(Of IPoint)
        For i As Integer = 0 To pCrossings.PointCount - 1
            pFound.Add(pCrossings.Point(i))
        Next
        For i As Integer = 0 To pAlong.GeometryCount - 1
            pFound.Add(CType(pAlong.Geometry(i), ICurve).FromPoint)
            pFound.Add(CType(pAlong.Geometry(i), ICurve).ToPoint)
        Next
        For Each pPoint As IPoint In pFound
            Dim bNew As Boolean = True
            For j As Integer = 0 To pPoints.PointCount - 1
                If CType(pPoints.Point(j), IProximityOperator).ReturnDistance(pPoint) < dTol Then bNew = False
            Next
            If bNew Then pPoints.AddPoint(pPoint)
        Next
        Return pFound.Count > 0
    End Function
    ''' <summary>
    ''' Stores the polygon that the line's paths enclose (each path closed into a ring) as a new feature
    ''' of the layer, and adds it to the area to redraw. False when the paths enclose no area.
    ''' </summary>
    Public Function ET_PolylineAsPolygon(ByVal pFLayer As IFeatureLayer, ByVal pPolyline As IPolyline, ByVal pRefresh As IInvalidArea) As Boolean
        Dim pPaths As IGeometryCollection = pPolyline
        Dim pPolygon As IGeometryCollection = New Polygon
        For i As Integer = 0 To pPaths.GeometryCount - 1
            Dim pRing As IPointCollection = New Ring
            pRing.AddPointCollection(CType(pPaths.Geometry(i), IPointCollection))
            CType(pRing, IRing).Close()
            pPolygon.AddGeometry(CType(pRing, IGeometry))
        Next
        CType(pPolygon, IGeometry).SpatialReference = pPolyline.SpatialReference
        CType(pPolygon, ITopologicalOperator).Simplify()
        If CType(pPolygon, IGeometry).IsEmpty Then Return False
        Dim pFeature As IFeature = pFLayer.FeatureClass.CreateFeature()
        pFeature.Shape = CType(pPolygon, IGeometry)
        pFeature.Store()
        pRefresh.Add(CType(pPolygon, IGeometry))
        Return True
    End Function
End Module
End Namespace
