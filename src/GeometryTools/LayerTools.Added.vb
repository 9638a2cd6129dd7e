Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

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
