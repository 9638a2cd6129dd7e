Namespace GeometryTools
''' <summary>Hidden category, names and edit-layer key of the offset tools (placeholders).</summary>
Friend Module ModuleConstants
    Friend ReadOnly ET_GEOTOOLS_CATE As String = Placeholder("ModuleConstants.ET_GEOTOOLS_CATE")
    Friend ReadOnly ET_NAME_OFFSET_MULTI As String = Placeholder("ModuleConstants.ET_NAME_OFFSET_MULTI")
    Friend ReadOnly ET_EDIT_LAYER_NAME As String = Placeholder("ModuleConstants.ET_EDIT_LAYER_NAME")
End Module
End Namespace
