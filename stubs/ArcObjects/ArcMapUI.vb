' Stand-in for the host API (ESRI.ArcGIS.ArcMapUI): the map application and its document.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

Namespace ESRI.ArcGIS.ArcMapUI
    Public Interface IMxApplication
    End Interface

    Public Interface IMxDocument
    End Interface

    Public Interface IDocumentEvents_Event
    End Interface

    ''' <summary>The host application: one document, its command bars and the current tool.</summary>
    Public Class MxApplication
        Implements IApplication, IMxApplication
        Private ReadOnly m_document As MxDocument
        Private m_currentTool As ICommandItem

        Public Sub New()
            m_document = New MxDocument(Me)
        End Sub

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
        Implements IDocument, IMxDocument
        Private ReadOnly m_commandBars As CommandBars

        Public Sub New(app As IApplication)
            m_commandBars = New CommandBars(app)
        End Sub

        Public ReadOnly Property CommandBars As ICommandBars Implements IDocument.CommandBars
            Get
                Return m_commandBars
            End Get
        End Property
    End Class
End Namespace
