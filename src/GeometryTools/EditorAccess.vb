Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework

Namespace GeometryTools
''' <summary>The host's editor extension, found through the application the commands stored.</summary>
Friend Module EditorAccess
    ''' <summary>
    ''' Finds the editor extension by its ProgID through the host application.
    ''' AppState.hostApplication must already hold an IApplication before the first call.
    ''' </summary>
    Friend Function ETGetEditor() As IEditor
        Dim pUID As New UID
        pUID.Value = "esriEditor.Editor"
        Return CType(CType(AppState.hostApplication, IApplication).FindExtensionByCLSID(pUID), IEditor)
    End Function

    ''' <summary>
    ''' The four wrappers below add nothing; each one returns the same lookup as ETGetEditor.
    ''' </summary>
    Friend Function ET_GetEditor() As IEditor
        Return ETGetEditor()
    End Function
    Friend Function GetEditor() As IEditor
        Return ETGetEditor()
    End Function
    Friend Function GetSetEditor() As IEditor
        Return ETGetEditor()
    End Function
    Friend Function getEditorInstance() As IEditor
        Return ETGetEditor()
    End Function
End Module
End Namespace
