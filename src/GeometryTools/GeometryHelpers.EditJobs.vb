Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module GeometryHelpers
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
End Module
End Namespace
