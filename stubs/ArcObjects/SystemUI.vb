' Stand-in for the host API (ESRI.ArcGIS.SystemUI and ESRI.ArcGIS.esriSystem): only the members the plug-in calls.
Namespace ESRI.ArcGIS.SystemUI
    Public Enum esriCmdBarType
        esriCmdBarTypeToolbar = 0
        esriCmdBarTypeMenu = 1
        esriCmdBarTypeShortcutMenu = 2
    End Enum

    Public Interface ICommand
        ReadOnly Property Caption As String
        ReadOnly Property Name As String
        ReadOnly Property Enabled As Boolean
        ReadOnly Property Checked As Boolean
        Sub OnCreate(hook As Object)
        Sub OnClick()
    End Interface

    Public Interface ITool
        Sub OnMouseDown(button As Integer, shift As Integer, x As Integer, y As Integer)
        Sub OnMouseMove(button As Integer, shift As Integer, x As Integer, y As Integer)
        Sub OnMouseUp(button As Integer, shift As Integer, x As Integer, y As Integer)
        Sub OnDblClick()
        Sub OnKeyDown(keyCode As Integer, shift As Integer)
        Sub OnKeyUp(keyCode As Integer, shift As Integer)
        Function Deactivate() As Boolean
    End Interface

    Public Interface ICompletionNotify
        Sub SetComplete()
    End Interface

    Public Interface IToolControl
        ReadOnly Property hWnd As Integer
        Function OnDrop(barType As esriCmdBarType) As Boolean
        Sub OnFocus(complete As ICompletionNotify)
    End Interface
End Namespace

Namespace ESRI.ArcGIS.esriSystem
    ''' <summary>A command's identifier: a ProgId or a braced CLSID.</summary>
    Public Class UID
        ''' <summary>
        ''' Any value is kept as given in this stub, with no check that it names a registered ProgId
        ''' or CLSID.
        ''' </summary>
        Public Property Value As Object
    End Class

    Public Class UIDClass
        Inherits UID
    End Class
End Namespace
