Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
''' <summary>
''' The part of LayerTools in the build while LayerTools.vb is not.
''' </summary>
Partial Module LayerTools

    ''' <summary>
    ''' The OID of the first feature of the class whose shape contains the point (given in the class's spatial
    ''' reference), or -1 when none does. The last argument, a hidden string, is not read.
    ''' </summary>
    Public Function GetPolygonGeometryPoint(ByVal pPoint As IPoint, ByVal pFeatureClass As IFeatureClass, ByVal pSpatialReference As ISpatialReference, ByVal sHidden As String) As Integer
        Dim pCursor As IFeatureCursor = pFeatureClass.Search(Nothing, False)
        Try
            Dim pFeature As IFeature = pCursor.NextFeature
            Do While Not pFeature Is Nothing
                Dim pRelOp As IRelationalOperator = pFeature.Shape
                If Not pRelOp Is Nothing AndAlso pRelOp.Contains(pPoint) Then Return pFeature.OID
                pFeature = pCursor.NextFeature
            Loop
            Return -1
        Finally
            ComHelper.ET_ReleaseObject(pCursor)
        End Try
    End Function
End Module
End Namespace
