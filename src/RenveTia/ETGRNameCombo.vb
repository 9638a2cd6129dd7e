' Hosts a combo box from the shared main toolbar object inside an ArcMap toolbar as a tool
' control. When ArcMap creates the tool, OnCreate first runs an authorization check. It then
' stores the application and its document in AppState and on AppState.oMainToolbar, shared state
' that other parts of the program read. ArcMap asks hWnd for the window to embed and OnDrop for
' which bars may hold it, and it forwards key events, of which only F2 is handled. The COM hooks
' register the class in the ArcMap commands category.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports TorvaRiaAppFrameWork
Imports TorvaRiaWinControl
Imports GeometryTools

Namespace RenveTia
<ComClass(ETGRNameCombo.ClassId, ETGRNameCombo.InterfaceId, ETGRNameCombo.EventsId), ProgId("RenveTia.ETGRNameCombo")> _
Public NotInheritable Class ETGRNameCombo
    Inherits BaseTool
    Implements ESRI.ArcGIS.SystemUI.IToolControl

#Region "COM GUIDs"
    Public Const ClassId As String = "9b2a0af0-da67-4c2e-ac29-28301b2168e1"
    Public Const InterfaceId As String = "76fe4af4-0299-4a96-9fad-c9ecf0635fc2"
    Public Const EventsId As String = "0499c292-d492-4e43-94ee-aa8df765f5e3"
#End Region

    ' Class factory creation code
    <ComRegisterFunction(), ComVisible(False)> Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub
    <ComUnregisterFunction(), ComVisible(False)> Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sRegKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Registered as a command, unlike the menus and toolbars, which use the command-bar
        ' category.
        MxCommands.Register(sRegKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sRegKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sRegKey)
    End Sub
    Private m_events As IDocumentEvents_Event
    Private m_activeViewEvents As IActiveViewEvents_Event
    Private m_mxdoc As IMxDocument
    Private m_map As IMap
    ''' <summary>
    ''' BaseTool reads category, caption and help settings from these protected fields. The category
    ''' is the application short title, the same text the main toolbar uses as its caption.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = TorvaRiaWinControl.APP_NAME.APP_SHORT_TITLE
        MyBase.m_caption = "DanhMucSo"
        MyBase.m_message = "Danh mục số"
        MyBase.m_toolTip = "Danh mục số"
        MyBase.m_name = "ETGRNameCombo"
        MyBase.m_helpID = 1056
        MyBase.m_helpFile = AppState.helpFile

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' The authorization check runs first; if it throws, the Catch shows its message and
            ' nothing is stored in AppState.
            LookupTables.checkAuthorizationCode()
            ' The tool is disabled and setup is skipped unless this weighted sum of SymbolIndexes
            ' entries equals 28, so AppState stays unset in that case.
            If 28 <> 2 * LookupTables.SymbolIndexes(5) + LookupTables.SymbolIndexes(2) + LookupTables.SymbolIndexes(9) + 2 * LookupTables.SymbolIndexes(8) Then
                m_enabled = False
                Exit Sub
            End If
            If Not hook Is Nothing Then
                ' TryCast returns Nothing for a hook that is not an ArcMap application, which
                ' disables the tool instead of letting the casts below throw.
                Dim application As IMxApplication = TryCast(hook, IMxApplication)
                If Not application Is Nothing Then
                    AppState.hostApplication = CType(hook, IMxApplication)
                    m_mxdoc = CType(CType(hook, IApplication).Document, IMxDocument)
                    ' The shared toolbar object receives the same document and application that
                    ' AppState.hostApplication refers to.
                    AppState.oMainToolbar.MxDocument = m_mxdoc
                    AppState.oMainToolbar.Application = CType(hook, IApplication)
                Else
                    m_enabled = False
                End If
            End If
        Catch ex As Exception
            ' Err.Description carries the message of the exception just caught, shown in a box
            ' titled Message.
            MsgBox(Err.Description, Title:="Message")
        End Try
    End Sub

#Region "I_TOOLCONTROL"
    Public ReadOnly Property hWnd() As Integer _
                Implements ESRI.ArcGIS.SystemUI.IToolControl.hWnd
        Get
            ' Only the combo box handle is returned, because the toolbar handle read first is
            ' overwritten, so ArcMap embeds just cbNameList.
            Dim a1 As Integer = AppState.oMainToolbar.Handle.ToInt32
            a1 = AppState.oMainToolbar.cbNameList.Handle.ToInt32
            Return a1
        End Get
    End Property
    Public Function OnDrop(ByVal barType As ESRI.ArcGIS.SystemUI.esriCmdBarType) As Boolean _
            Implements ESRI.ArcGIS.SystemUI.IToolControl.OnDrop
        ' Only a toolbar accepts the control; dropping it on a menu or any other bar type returns
        ' False.
        Select Case barType
            Case ESRI.ArcGIS.SystemUI.esriCmdBarType.esriCmdBarTypeToolbar
                Return True
        End Select
        Return False
    End Function
    Public Sub OnFocus(ByVal complete As ESRI.ArcGIS.SystemUI.ICompletionNotify) _
            Implements ESRI.ArcGIS.SystemUI.IToolControl.OnFocus
    End Sub
    Public Overloads Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides Sub OnClick()
    End Sub
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Try
            Select Case keyCode
                ' F2 opens help through AppState.ET_ShowHelp, and any exception is swallowed so a
                ' help failure never reaches the user.
                Case Keys.F2       'Help key = F2
                    Dim helpTopic As String = ""
                    AppState.ET_ShowHelp(0, helpTopic)
            End Select
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
#End Region

End Class
End Namespace
