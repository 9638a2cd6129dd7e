Namespace ValvaNor
''' <summary>
''' Hidden message texts by number, in the numbering of EmbeddedResources.GetString, and the hidden
''' separator of the coordinate keys.
''' </summary>
Friend Module MsgsApp
    Friend ReadOnly nty As String = GeometryTools.Placeholder("MsgsApp.nty")

    Friend Function ntx(ByVal n As Integer) As String
        Return GeometryTools.EmbeddedResources.GetString(n)
    End Function
End Module
End Namespace
