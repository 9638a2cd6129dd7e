Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase

Namespace GeometryTools
Partial Module LayerTools
    ''' <summary>True while an edit session runs with a current layer to edit.</summary>
    Friend Function ETCanEdit(ByVal sKey As String) As Boolean
        Dim pEditor As IEditor = EditorAccess.ETGetEditor()
        If pEditor Is Nothing OrElse pEditor.EditState <> esriEditState.esriStateEditing Then Return False
        Dim pLayer As IFeatureLayer = CType(pEditor, IEditLayers).CurrentLayer
        Return pLayer IsNot Nothing AndAlso pLayer.FeatureClass IsNot Nothing
    End Function

    ''' <summary>An update cursor over the layer's selected features and their count; Nothing without a selection.</summary>
    Friend Function ETGetSelectedFeatures(ByRef iCount As Integer, ByVal pLayer As IFeatureLayer, ByVal sMode As String) As IFeatureCursor
        Dim pSelection As ISelectionSet = CType(pLayer, IFeatureSelection).SelectionSet
        iCount = If(pSelection Is Nothing, 0, pSelection.Count)
        If iCount = 0 Then Return Nothing
        Dim pCursor As ICursor = Nothing
        pSelection.Search(Nothing, False, pCursor)
        Return CType(pCursor, IFeatureCursor)
    End Function
End Module
End Namespace
