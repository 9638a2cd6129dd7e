Imports ESRI.ArcGIS.Geodatabase

Namespace GeometryTools
Partial Module VersionChanger
    ''' <summary>True when the workspace is versioned.</summary>
    Public Function ET_IsVersioned(ByVal pWorkspace As IFeatureWorkspace) As Boolean
        Return TypeOf pWorkspace Is IVersionedWorkspace
    End Function
End Module

''' <summary>Hidden message texts of the version changer (placeholders).</summary>
Friend Module ClsRes
    Friend ReadOnly et_strInvalidParams As String = Placeholder("ClsRes.et_strInvalidParams")
End Module
End Namespace
