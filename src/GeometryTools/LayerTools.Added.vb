Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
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

    ''' <summary>The feature layer of the focus map with that name; Nothing when there is none.</summary>
    Friend Function ET_GetLayer(ByVal sName As String) As IFeatureLayer
        Dim pMap As IMap = CType(CType(AppState.hostApplication, IApplication).Document, IMxDocument).FocusMap
        For i As Integer = 0 To pMap.LayerCount - 1
            Dim pLayer As IFeatureLayer = TryCast(pMap.Layer(i), IFeatureLayer)
            If pLayer IsNot Nothing AndAlso String.Equals(pLayer.Name, sName, StringComparison.OrdinalIgnoreCase) Then Return pLayer
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A cursor over the features that intersect the geometry (given in pSR, as the shapes come out); the
    ''' features it hands out are separate objects, so they can be kept.
    ''' </summary>
    Friend Function ET_GetSearchCursor(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sWhere As String, ByVal sMode As String) As IFeatureCursor
        Return pFeatureClass.Search(ET_SpatialFilter(pGeometry, pFeatureClass, pSR, sWhere), False)
    End Function

    Friend Function ET_CreateSpatialFilteredCursor(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sWhere As String, ByVal sMode As String) As IFeatureCursor
        Return ET_GetSearchCursor(pGeometry, pFeatureClass, pSR, If(sWhere = "NONE", "", sWhere), sMode)
    End Function

    ''' <summary>The number of features that intersect the geometry.</summary>
    Friend Function ET_GetFeatureCount(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sWhere As String) As Integer
        Return pFeatureClass.FeatureCount(ET_SpatialFilter(pGeometry, pFeatureClass, pSR, sWhere))
    End Function

    Private Function ET_SpatialFilter(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sWhere As String) As ISpatialFilter
        Dim pFilter As ISpatialFilter = New SpatialFilter
        If pSR IsNot Nothing AndAlso pGeometry.SpatialReference Is Nothing Then pGeometry.SpatialReference = pSR
        pFilter.Geometry = pGeometry
        pFilter.GeometryField = pFeatureClass.ShapeFieldName
        pFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
        pFilter.WhereClause = sWhere
        If pSR IsNot Nothing Then pFilter.OutputSpatialReference(pFeatureClass.ShapeFieldName) = pSR
        Return pFilter
    End Function

    ''' <summary>Whether the class's shapes carry Z values.</summary>
    Friend Function ET_HasZ(ByVal pFeatureClass As IFeatureClass) As Boolean
        Dim i As Integer = pFeatureClass.FindField(pFeatureClass.ShapeFieldName)
        Return pFeatureClass.Fields.Field(i).GeometryDef.HasZ
    End Function

    ''' <summary>Whether the class's shapes carry M values.</summary>
    Friend Function ET_HasM(ByVal pFeatureClass As IFeatureClass) As Boolean
        Dim i As Integer = pFeatureClass.FindField(pFeatureClass.ShapeFieldName)
        Return pFeatureClass.Fields.Field(i).GeometryDef.HasM
    End Function

    Friend Function ET_IsZAware(ByVal pFeatureClass As IFeatureClass) As Boolean
        Return ET_HasZ(pFeatureClass)
    End Function

    Friend Function ET_IsMAware(ByVal pFeatureClass As IFeatureClass) As Boolean
        Return ET_HasM(pFeatureClass)
    End Function

    ''' <summary>The class's workspace, and its path as the name.</summary>
    Friend Function GetWorkSpace(ByVal pFeatureClass As IFeatureClass, ByRef sName As String) As IWorkspace
        Dim pWorkspace As IWorkspace = CType(pFeatureClass, IDataset).Workspace
        sName = pWorkspace.PathName
        Return pWorkspace
    End Function

    Friend Function ET_LayerHasZAware(ByVal pFeatureClass As IFeatureClass) As Boolean
        Return ET_HasZ(pFeatureClass)
    End Function

    Friend Function ET_LayerHasVertices(ByVal pFeatureClass As IFeatureClass) As Boolean
        Return ET_HasM(pFeatureClass)
    End Function
End Module
End Namespace
