Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module LayerTools
    ''' <summary>True while an edit session runs with a current layer to edit (the key is hidden and not read).</summary>
    Friend Function IsEditLayer(ByVal sKey As String) As Boolean
        Return ETCanEdit(sKey)
    End Function

    ''' <summary>The number of features of the class that the geometry (in pSR) intersects.</summary>
    Friend Function ET_SelectFeaturesByGeometry(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sWhere As String) As Integer
        Return ET_GetFeatureCount(pGeometry, pFeatureClass, pSR, sWhere)
    End Function

    ''' <summary>A cursor over the features the geometry intersects, handing out features that can be kept.</summary>
    Friend Function ET_GetFeatureCursor_Selected(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sWhere As String, ByVal sMode As String) As IFeatureCursor
        Return ET_GetSearchCursor(pGeometry, pFeatureClass, pSR, sWhere, sMode)
    End Function
End Module
End Namespace
