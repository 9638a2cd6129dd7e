Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module LayerTools
    ''' <summary>The feature layer of the focus map with that name (the identify and vertices tools' names for ET_GetLayer).</summary>
    Friend Function getLayerByName(ByVal sName As String) As IFeatureLayer
        Return ET_GetLayer(sName)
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
