' Stand-in for the host API (ESRI.ArcGIS.ArcMapUI): the map application and its document.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

Namespace ESRI.ArcGIS.ArcMapUI
    Public Interface IMxApplication
        ReadOnly Property Display As IAppDisplay
    End Interface

    Public Interface IMxDocument
        ReadOnly Property FocusMap As IMap
        ReadOnly Property ActiveView As IActiveView
        Property SearchTolerance As Double
        Property SearchTolerancePixels As Integer
    End Interface

    Public Interface IDocumentEvents_Event
        Event ActiveViewChanged As Action
    End Interface

    ''' <summary>The host application: one document with its map and command bars, the editor, the status bar and the current tool.</summary>
    Public Class MxApplication
        Implements IApplication, IMxApplication, AppRef
        Private ReadOnly m_document As MxDocument
        Private ReadOnly m_editor As ESRI.ArcGIS.Editor.Editor
        Private ReadOnly m_statusBar As New StatusBar()
        Private m_currentTool As ICommandItem

        Public Sub New()
            m_document = New MxDocument(Me)
            m_editor = New ESRI.ArcGIS.Editor.Editor(Me)
        End Sub

        Public ReadOnly Property Editor As ESRI.ArcGIS.Editor.Editor
            Get
                Return m_editor
            End Get
        End Property

        Public ReadOnly Property StatusBar As IStatusBar Implements IApplication.StatusBar
            Get
                Return m_statusBar
            End Get
        End Property

        Public ReadOnly Property Display As IAppDisplay Implements IMxApplication.Display
            Get
                Return CType(m_document.ActiveView.ScreenDisplay, IAppDisplay)
            End Get
        End Property

        ''' <summary>The editor is the one extension: found by its name or by its ProgId.</summary>
        Public Function FindExtensionByName(extensionName As String) As Object Implements IApplication.FindExtensionByName
            If String.Equals(extensionName, "ESRI Object Editor", StringComparison.OrdinalIgnoreCase) Then Return m_editor
            Return Nothing
        End Function

        Public Function FindExtensionByCLSID(extensionCLSID As UID) As Object Implements IApplication.FindExtensionByCLSID
            If String.Equals(CStr(extensionCLSID.Value), "esriEditor.Editor", StringComparison.OrdinalIgnoreCase) Then Return m_editor
            Return Nothing
        End Function

        Public ReadOnly Property Document As IDocument Implements IApplication.Document
            Get
                Return m_document
            End Get
        End Property

        ''' <summary>Setting it deactivates the tool that was current; it does not click the new one.</summary>
        Public Property CurrentTool As ICommandItem Implements IApplication.CurrentTool
            Get
                Return m_currentTool
            End Get
            Set(value As ICommandItem)
                If m_currentTool IsNot Nothing AndAlso m_currentTool IsNot value Then
                    Dim oldTool As ITool = TryCast(m_currentTool.Command, ITool)
                    If oldTool IsNot Nothing Then oldTool.Deactivate()
                End If
                m_currentTool = value
            End Set
        End Property

        Public ReadOnly Property hWnd As Integer Implements IApplication.hWnd
            Get
                Return 0
            End Get
        End Property
    End Class

    Public Class MxDocument
        Implements IDocument, IMxDocument, IDocumentEvents_Event
        Private ReadOnly m_commandBars As CommandBars
        Private ReadOnly m_map As New Map()

        Public Event ActiveViewChanged As Action Implements IDocumentEvents_Event.ActiveViewChanged

        Public Sub New(app As IApplication)
            m_commandBars = New CommandBars(app)
        End Sub

        Public ReadOnly Property FocusMap As IMap Implements IMxDocument.FocusMap
            Get
                Return m_map
            End Get
        End Property

        Public ReadOnly Property ActiveView As IActiveView Implements IMxDocument.ActiveView
            Get
                Return m_map
            End Get
        End Property

        ''' <summary>The search tolerance in map units: the pixel tolerance through the display transformation.</summary>
        Public Property SearchTolerance As Double Implements IMxDocument.SearchTolerance
            Get
                Return m_map.ScreenDisplay.DisplayTransformation.FromPoints(SearchTolerancePixels)
            End Get
            Set(value As Double)
                SearchTolerancePixels = CInt(Math.Round(m_map.ScreenDisplay.DisplayTransformation.ToPoints(value)))
            End Set
        End Property

        Public Property SearchTolerancePixels As Integer = 3 Implements IMxDocument.SearchTolerancePixels

        Public ReadOnly Property CommandBars As ICommandBars Implements IDocument.CommandBars
            Get
                Return m_commandBars
            End Get
        End Property
    End Class

    Public Interface ITableWindow
        Function FindViaFeatureLayer(layer As IFeatureLayer, onlySelected As Boolean) As ITableWindow
        Sub Refresh()
    End Interface

    ''' <summary>The attribute table windows: the stand-in opens none, so none is found.</summary>
    Public Class TableWindow
        Implements ITableWindow
        Public Function FindViaFeatureLayer(layer As IFeatureLayer, onlySelected As Boolean) As ITableWindow Implements ITableWindow.FindViaFeatureLayer
            Return Nothing
        End Function
        Public Sub Refresh() Implements ITableWindow.Refresh
        End Sub
    End Class
End Namespace
