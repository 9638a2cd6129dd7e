Namespace GeometryTools
''' <summary>The other names the identify, drawing and circle tools give the hidden-string lookup, and their hidden constants.</summary>
Partial Module EmbeddedResources
    Friend Function GetText(ByVal n As Integer) As String
        Return GetString(n)
    End Function

    Friend Function ET_LocalizeMessage(ByVal n As Integer) As String
        Return GetString(n)
    End Function

    Friend Function ET_ErrorMsgs(ByVal n As Integer) As String
        Return GetString(n)
    End Function

    Friend Function MSGs(ByVal n As Integer) As String
        Return GetString(n)
    End Function

    ''' <summary>The nearest-point tool's default layer name for its prompt.</summary>
    Friend ReadOnly divider As String = Placeholder("divider")
    ''' <summary>The vertices and circle tools' category, empty caption, empty layer name and help topic.</summary>
    Friend ReadOnly gc_category As String = Placeholder("gc_category")
    Friend ReadOnly gcl_Empty As String = Placeholder("gcl_Empty")
    Friend ReadOnly gc_Empty As String = Placeholder("gc_Empty")
    Friend ReadOnly gc_NORTENIX_help As String = Placeholder("gc_NORTENIX_help")
End Module
End Namespace

Namespace ET
''' <summary>Hidden strings of the second vertices command, looked up by key.</summary>
Friend NotInheritable Class LanguageStrings
    Friend Const category As String = "category"
    Friend Const draw_graphic_plus_caption As String = "draw_graphic_plus_caption"
    Friend Const ghdrawvert As String = "ghdrawvert"
    Friend Const select_vertices_layer As String = "select_vertices_layer"
    Friend Const frmgeojoin_inputFC As String = "frmgeojoin_inputFC"
    Friend Const create_vertices_layer As String = "create_vertices_layer"

    Friend Shared Function GetString(ByVal key As String) As String
        Return GeometryTools.Placeholder("LanguageStrings." & key)
    End Function
End Class
End Namespace
