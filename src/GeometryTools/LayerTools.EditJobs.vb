Imports ESRI.ArcGIS.Carto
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

    Friend Function featureClassHasZ(ByVal pFeatureClass As IFeatureClass) As Boolean
        Return ET_HasZ(pFeatureClass)
    End Function

    Friend Function featureClassHasM(ByVal pFeatureClass As IFeatureClass) As Boolean
        Return ET_HasM(pFeatureClass)
    End Function

    ''' <summary>The number of features whose envelope meets the geometry's envelope (the hidden query text is not read).</summary>
    Friend Function isFeatureBoundingBoxIn(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sHidden As String) As Integer
        Return pFeatureClass.FeatureCount(ET_EnvelopeFilter(pGeometry, pFeatureClass, pSR))
    End Function

    ''' <summary>A cursor over the same features as isFeatureBoundingBoxIn; its features can be kept, stored and deleted.</summary>
    Friend Function geoFeatureBoundingBoxIn(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sHidden As String, ByVal sMode As String) As IFeatureCursor
        Return pFeatureClass.Search(ET_EnvelopeFilter(pGeometry, pFeatureClass, pSR), False)
    End Function

    Private Function ET_EnvelopeFilter(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference) As ISpatialFilter
        Dim pFilter As ISpatialFilter = ET_SpatialFilter(pGeometry, pFeatureClass, pSR, "")
        pFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects
        Return pFilter
    End Function

    Friend Function getSelectedFeatureCursor(ByRef iCount As Integer, ByVal pLayer As IFeatureLayer, ByVal sMode As String) As IFeatureCursor
        Return ETGetSelectedFeatures(iCount, pLayer, sMode)
    End Function

    Friend Function getLayerByName(ByVal sName As String) As IFeatureLayer
        Return ET_GetLayer(sName)
    End Function

    ''' <summary>The class's workspace; sState tells whether an edit session is open on it.</summary>
    Friend Function getWorkspaceFromFClass(ByVal pFeatureClass As IFeatureClass, ByRef sState As String) As IWorkspace
        Dim pWorkspace As IWorkspace = CType(pFeatureClass, IDataset).Workspace
        sState = If(CType(pWorkspace, IWorkspaceEdit).IsBeingEdited(), "Editing", "NotEditing")
        Return pWorkspace
    End Function

    ''' <summary>True when the named layer of the focus map has selected features (the flags are not read).</summary>
    Friend Function IsFeatureSelected(ByVal sLayerName As String, Optional ByVal b1 As Boolean = False, Optional ByVal b2 As Boolean = False) As Boolean
        Dim pLayer As IFeatureLayer = ET_GetLayer(sLayerName)
        Return pLayer IsNot Nothing AndAlso CType(pLayer, IFeatureSelection).SelectionSet.Count > 0
    End Function

    ''' <summary>The name of the class's "Stream" field, "" when it has none.</summary>
    Friend Function CheckFieldName(ByVal pFeatureClass As IFeatureClass) As String
        Dim i As Integer = pFeatureClass.FindField("Stream")
        If i < 0 Then Return ""
        Return pFeatureClass.Fields.Field(i).Name
    End Function

    ''' <summary>The index of the class's numeric field of that name, added as a double field when missing.</summary>
    Friend Function ET_CheckCreateAreaField(ByVal pPolygon As IPolygon, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sFieldName As String) As Integer
        Dim i As Integer = pFeatureClass.FindField(sFieldName)
        If i >= 0 Then Return i
        Dim pField As IFieldEdit = New Field
        pField.Name_2 = sFieldName
        pField.Type_2 = esriFieldType.esriFieldTypeDouble
        pFeatureClass.AddField(pField)
        Return pFeatureClass.FindField(sFieldName)
    End Function
    Friend Function CheckModule(ByVal sKey As String) As Boolean
        Return ETCanEdit(sKey)
    End Function

    ''' <summary>The number of features the geometry (in pSR) intersects (the hidden query text is not read).</summary>
    Friend Function GetFeaturesCount(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sHidden As String) As Integer
        Return ET_GetFeatureCount(pGeometry, pFeatureClass, pSR, "")
    End Function

    ''' <summary>A cursor over the features the geometry intersects, shapes in pSR (the hidden texts are not read).</summary>
    Friend Function GetFeatureCursor(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sHidden As String, ByVal sMode As String) As IFeatureCursor
        Return ET_GetSearchCursor(pGeometry, pFeatureClass, pSR, "", sMode)
    End Function
End Module
End Namespace
