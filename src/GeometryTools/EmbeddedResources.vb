Namespace GeometryTools
''' <summary>
''' The project's hidden strings. Each accessor gives a placeholder made from its own number, key or
''' name alone; the strings themselves are not part of these sources.
''' </summary>
Friend Module EmbeddedResources
    ''' <summary>The placeholder for a hidden string: its accessor's key in brackets.</summary>
    Friend Function Placeholder(ByVal key As String) As String
        Return "[" & key & "]"
    End Function

    Friend Function GetString(ByVal n As Integer) As String
        Return Placeholder(CStr(n))
    End Function

    ''' <summary>The same as GetString.</summary>
    Friend Function azf(ByVal n As Integer) As String
        Return GetString(n)
    End Function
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

Namespace NORTENIXCommonApp
''' <summary>Hidden identifiers of the bar and items the four Command.vb commands rearrange.</summary>
Friend Module dim_values
    Friend ReadOnly s_toolbarActiveRaster As String = GeometryTools.Placeholder("s_toolbarActiveRaster")
    Friend ReadOnly s_uid_3DAnalystControl As String = GeometryTools.Placeholder("s_uid_3DAnalystControl")
    Friend ReadOnly s_uid_commandPrjExt As String = GeometryTools.Placeholder("s_uid_commandPrjExt")
    Friend ReadOnly s_uid_commandPrjExtProp As String = GeometryTools.Placeholder("s_uid_commandPrjExtProp")
    Friend ReadOnly s_uid_comboAnimateProp As String = GeometryTools.Placeholder("s_uid_comboAnimateProp")
    Friend ReadOnly s_uid_comboPlayRate As String = GeometryTools.Placeholder("s_uid_comboPlayRate")
    Friend ReadOnly s_uid_unitControl_pre_and_after As String = GeometryTools.Placeholder("s_uid_unitControl_pre_and_after")
    Friend ReadOnly s_uid_unitControl_years As String = GeometryTools.Placeholder("s_uid_unitControl_years")
    Friend ReadOnly s_uid_comboPlayRefresh As String = GeometryTools.Placeholder("s_uid_comboPlayRefresh")
    Friend ReadOnly s_uid_unitControl_months As String = GeometryTools.Placeholder("s_uid_unitControl_months")
    Friend ReadOnly s_errorInLine As String = GeometryTools.Placeholder("s_errorInLine")
End Module
End Namespace

Namespace TorvaRiaWinControl
''' <summary>The product's short title, hidden like the other display strings.</summary>
Friend Module APP_NAME
    Friend ReadOnly APP_SHORT_TITLE As String = GeometryTools.Placeholder("APP_NAME.APP_SHORT_TITLE")
End Module
End Namespace

Namespace RenveTia
''' <summary>Hidden strings of the circle commands and of the topology builder.</summary>
Friend Module VelriVan
    Friend ReadOnly csVelriVan As String = GeometryTools.Placeholder("VelriVan.csVelriVan")
    Friend ReadOnly s_circle_cap1 As String = GeometryTools.Placeholder("VelriVan.s_circle_cap1")
    Friend ReadOnly s_circle_bar1 As String = GeometryTools.Placeholder("VelriVan.s_circle_bar1")
    Friend ReadOnly s_circle_name As String = GeometryTools.Placeholder("VelriVan.s_circle_name")
    Friend ReadOnly s_donut_cap1 As String = GeometryTools.Placeholder("VelriVan.s_donut_cap1")
    Friend ReadOnly s_donut_bar1 As String = GeometryTools.Placeholder("VelriVan.s_donut_bar1")
    Friend ReadOnly s_donut_name As String = GeometryTools.Placeholder("VelriVan.s_donut_name")
    Friend ReadOnly s_pie_cap1 As String = GeometryTools.Placeholder("VelriVan.s_pie_cap1")
    Friend ReadOnly s_pie_bar1 As String = GeometryTools.Placeholder("VelriVan.s_pie_bar1")
    Friend ReadOnly s_pie_name As String = GeometryTools.Placeholder("VelriVan.s_pie_name")
    Friend ReadOnly Editor_Toolbar As String = GeometryTools.Placeholder("VelriVan.Editor_Toolbar")
    Friend ReadOnly co_newfeature_err As String = GeometryTools.Placeholder("VelriVan.co_newfeature_err")

    ''' <summary>Hidden strings of the topology builder. pt_Separator joins a node's x and y; its placeholder's
    ''' bracket appears in no formatted number, so two nodes never share a key.</summary>
    Friend NotInheritable Class pub
        Friend Shared ReadOnly mn_Parser As String = GeometryTools.Placeholder("VelriVan.pub.mn_Parser")
        Friend Shared ReadOnly msg_percentParsed As String = GeometryTools.Placeholder("VelriVan.pub.msg_percentParsed")
        Friend Shared ReadOnly pt_Separator As String = GeometryTools.Placeholder("VelriVan.pub.pt_Separator")
        Friend Shared ReadOnly msg_TopologyError As String = GeometryTools.Placeholder("VelriVan.pub.msg_TopologyError")
        Friend Shared ReadOnly mn_deleteDangles As String = GeometryTools.Placeholder("VelriVan.pub.mn_deleteDangles")
        Friend Shared ReadOnly mn_createPolygons As String = GeometryTools.Placeholder("VelriVan.pub.mn_createPolygons")
        Friend Shared ReadOnly mn_encloseList As String = GeometryTools.Placeholder("VelriVan.pub.mn_encloseList")
        Friend Shared ReadOnly mn_reconstruct_each_ring As String = GeometryTools.Placeholder("VelriVan.pub.mn_reconstruct_each_ring")
        Friend Shared ReadOnly mn_findInnerRings As String = GeometryTools.Placeholder("VelriVan.pub.mn_findInnerRings")
    End Class
End Module

''' <summary>Hidden strings looked up by dotted key.</summary>
Friend Module LocalizedText
    Friend Function c1(ByVal key As String) As String
        Return GeometryTools.Placeholder(key)
    End Function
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
