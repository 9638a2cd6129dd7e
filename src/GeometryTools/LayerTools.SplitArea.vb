Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module LayerTools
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
End Module
End Namespace
