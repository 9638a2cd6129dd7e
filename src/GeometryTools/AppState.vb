Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework

Namespace GeometryTools
''' <summary>
''' State shared by the commands and tools: the host application that OnCreate stores once the
''' licence check has passed, the help file and the main toolbar panel.
''' </summary>
Friend Module AppState
    ''' <summary>The host application; callers use it as IApplication and as IMxApplication.</summary>
    Friend hostApplication As Object
    Friend helpFile As String = IO.Path.ChangeExtension(GetType(AppState).Assembly.Location, ".chm")
    Friend oMainToolbar As New MainToolbar

    ''' <summary>An attribute rule of a layer's field; split names how the value is shared out when a feature is split.</summary>
    Public Class attRulesX
        Public split As String
    End Class

    ''' <summary>Opens the help file at a topic, where the help file is present.</summary>
    Friend Sub ET_ShowHelp(ByVal helpId As Integer, ByVal topic As String)
        If Not IO.File.Exists(helpFile) Then Exit Sub
        If topic = "" Then
            Help.ShowHelp(Nothing, helpFile, HelpNavigator.TopicId, CStr(helpId))
        Else
            Help.ShowHelp(Nothing, helpFile, topic)
        End If
    End Sub
End Module

''' <summary>The main toolbar panel whose name list ETGRNameCombo places on a host toolbar.</summary>
Friend Class MainToolbar
    Inherits UserControl
    Friend WithEvents cbNameList As New ComboBox
    Friend Property MxDocument As IMxDocument
    Friend Property Application As IApplication

    Public Sub New()
        cbNameList.DropDownStyle = ComboBoxStyle.DropDownList
        Controls.Add(cbNameList)
    End Sub
End Class
End Namespace
