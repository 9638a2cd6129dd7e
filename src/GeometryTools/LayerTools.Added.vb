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
    ''' <summary>The licence of a tool (named by its caption): the registration check.</summary>
    Friend Function GeoToolsLic(ByVal sTool As String) As Boolean
        Return AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey())
    End Function

    ''' <summary>Whether a tool may run now: licensed, and the editor in an edit session (the arguments are not read).</summary>
    Friend Function SimpleExecute(ByVal sAction As String, ByVal b1 As Boolean, ByVal b2 As Boolean) As Boolean
        Return AccessValidator.IsRegistered(AccessValidator.GetRegistrationKey()) AndAlso AccessValidator.ET_CheckEditing(EditorAccess.GetEditor())
    End Function

    Friend Function ET_GetFeaturesCountInEnvelope(ByVal pEnvelope As IEnvelope, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sWhere As String) As Integer
        Return ET_GetFeatureCount(pEnvelope, pFeatureClass, pSR, sWhere)
    End Function

    Friend Function ET_GetFeaturesInEnvelopeCursor(ByVal pEnvelope As IEnvelope, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sWhere As String, ByVal sMode As String) As IFeatureCursor
        Return ET_GetSearchCursor(pEnvelope, pFeatureClass, pSR, sWhere, sMode)
    End Function

    ''' <summary>An update cursor over the features the geometry (in pSR) intersects (the hidden texts are not read).</summary>
    Friend Function ET_SelectByGeometry(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sHidden As String, ByVal sMode As String) As IFeatureCursor
        Return pFeatureClass.Update(ET_SpatialFilter(pGeometry, pFeatureClass, pSR, ""), False)
    End Function

    ''' <summary>The type of the class's workspace, by name.</summary>
    Friend Function ET_GetWorkspaceType(ByVal pFeatureClass As IFeatureClass) As String
        Return CType(pFeatureClass, IDataset).Workspace.Type.ToString()
    End Function
    Friend Function ETIdentLayer(ByVal sName As String) As IFeatureLayer
        Return ET_GetLayer(sName)
    End Function

    Friend Function ET_SelectLayer(ByVal sName As String) As IFeatureLayer
        Return ET_GetLayer(sName)
    End Function

    Friend Function GetFeatureLayerByName(ByVal sName As String) As IFeatureLayer
        Return ET_GetLayer(sName)
    End Function

    ''' <summary>True when the focus map has a visible layer of that name.</summary>
    Friend Function ET_IsLayerDisplayed(ByVal sName As String) As Boolean
        Dim pLayer As IFeatureLayer = ET_GetLayer(sName)
        Return pLayer IsNot Nothing AndAlso pLayer.Visible
    End Function

    ''' <summary>True when the layer's feature class has a field of that name.</summary>
    Friend Function ET_HasField(ByVal sField As String, ByVal pLayer As IFeatureLayer) As Boolean
        If pLayer Is Nothing OrElse pLayer.FeatureClass Is Nothing Then Return False
        Return pLayer.FeatureClass.FindField(sField) >= 0
    End Function

    Friend Function ET_IsFieldInFields(ByVal sField As String, ByVal pLayer As IFeatureLayer) As Boolean
        Return ET_HasField(sField, pLayer)
    End Function

    Friend Function non_PLayer(ByVal sField As String, ByVal pLayer As IFeatureLayer) As Boolean
        Return ET_HasField(sField, pLayer)
    End Function

    Friend Function ET_ParameterExists(ByVal sField As String, ByVal pLayer As IFeatureLayer) As Boolean
        Return ET_HasField(sField, pLayer)
    End Function

    Friend Function ET_validateUnitName(ByVal sField As String, ByVal pLayer As IFeatureLayer) As Boolean
        Return ET_HasField(sField, pLayer)
    End Function

    ''' <summary>Whether the class's shapes carry Z values: the identify tools' names for ET_HasZ and ET_HasM.</summary>
    Friend Function hasZ(ByVal pFeatureClass As IFeatureClass) As Boolean
        Return ET_HasZ(pFeatureClass)
    End Function

    Friend Function hasM(ByVal pFeatureClass As IFeatureClass) As Boolean
        Return ET_HasM(pFeatureClass)
    End Function

    Friend Function ET_GetEditFlag(ByVal pFeatureClass As IFeatureClass) As Boolean
        Return ET_HasZ(pFeatureClass)
    End Function

    Friend Function ETTrackgpt(ByVal pFeatureClass As IFeatureClass) As Boolean
        Return ET_HasZ(pFeatureClass)
    End Function

    ''' <summary>
    ''' A cursor over the features that intersect the geometry, their shapes in pSR. The two hidden
    ''' arguments (the shape field and the fields to fetch) are not read: the class's own shape field
    ''' is used and every field is fetched.
    ''' </summary>
    Friend Function getSearchCursor(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sShapeField As String, ByVal sSubFields As String) As IFeatureCursor
        Return ET_GetSearchCursor(pGeometry, pFeatureClass, pSR, "", "")
    End Function

    Friend Function ET_SearchFeatureCursor(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sShapeField As String, ByVal sSubFields As String) As IFeatureCursor
        Return getSearchCursor(pGeometry, pFeatureClass, pSR, sShapeField, sSubFields)
    End Function

    Friend Function ET_ReturnFeatureCursor(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sShapeField As String, ByVal sSubFields As String) As IFeatureCursor
        Return getSearchCursor(pGeometry, pFeatureClass, pSR, sShapeField, sSubFields)
    End Function

    Friend Function ET_GetFeatureCursorIntersect(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sShapeField As String, ByVal sSubFields As String) As IFeatureCursor
        Return getSearchCursor(pGeometry, pFeatureClass, pSR, sShapeField, sSubFields)
    End Function

    Friend Function ET_GetFeatureCursorfromEnvelope(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sShapeField As String, ByVal sSubFields As String) As IFeatureCursor
        Return getSearchCursor(pGeometry, pFeatureClass, pSR, sShapeField, sSubFields)
    End Function

    ''' <summary>The sum of the numeric field over the features that intersect the geometry; 0 when none does or the class lacks the field.</summary>
    Friend Function ET_GetFieldValuewithQI(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass, ByVal pSR As ISpatialReference, ByVal sField As String) As Integer
        Dim iField As Integer = pFeatureClass.FindField(sField)
        If iField < 0 Then Return 0
        Dim pCursor As IFeatureCursor = ET_GetSearchCursor(pGeometry, pFeatureClass, pSR, "", "")
        Dim lSum As Integer = 0
        Dim pFeature As IFeature = pCursor.NextFeature
        Do While Not pFeature Is Nothing
            If Not IsDBNull(pFeature.Value(iField)) Then lSum += CInt(pFeature.Value(iField))
            pFeature = pCursor.NextFeature
        Loop
        ComHelper.ET_ReleaseObject(pCursor)
        Return lSum
    End Function

    ''' <summary>True while an edit session runs with a current layer to edit (the nodes command's name for ETCanEdit).</summary>
    Friend Function ET_CheckEditing(ByVal sKey As String) As Boolean
        Return ETCanEdit(sKey)
    End Function

    ''' <summary>A setting stored for the application under that name, "False" where none is stored.</summary>
    Friend Function GetET94String(ByVal sName As String) As String
        Dim oValue As Object = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\RenveTia", sName, Nothing)
        If oValue Is Nothing Then Return "False"
        Return CStr(oValue)
    End Function
End Module
End Namespace
