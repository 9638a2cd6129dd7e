' Stand-in for the host API (ESRI.ArcGIS.Editor): the editor extension with its edit session, edit
' operations, current layer, selection, snapping and events.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Editor
    Public Enum esriEditState
        esriStateNotEditing = 0
        esriStateEditing = 1
        esriStateEditingUnfocused = 2
    End Enum

    Public Interface IEnumFeature
        Function [Next]() As IFeature
        Sub Reset()
    End Interface

    Public Interface IEditor
        ReadOnly Property EditState As esriEditState
        ReadOnly Property EditWorkspace As IWorkspace
        ReadOnly Property Map As IMap
        ReadOnly Property Display As IAppDisplay
        ReadOnly Property Parent As IApplication
        ReadOnly Property SelectionCount As Integer
        ReadOnly Property EditSelection As IEnumFeature
        Sub StartEditing(workspace As IWorkspace)
        Sub StopEditing(saveChanges As Boolean)
        Sub StartOperation()
        Sub StopOperation(menuText As String)
        Sub AbortOperation()
        Sub InvertAgent(location As IPoint, hDC As Integer)
    End Interface

    Public Interface IEditLayers
        ReadOnly Property CurrentLayer As IFeatureLayer
        Sub SetCurrentLayer(layer As IFeatureLayer, subtype As Integer)
    End Interface

    Public Interface ISnapEnvironment
        Property SnapTolerance As Double
        Function SnapPoint(point As IPoint) As Boolean
    End Interface

    Public Interface IEditorEvents_Event
        Event OnStartEditing As Action
        Event OnStopEditing As Action(Of Boolean)
        Event OnCurrentLayerChanged As Action
        Event OnSketchModified As Action
        Event OnCurrentTaskChanged As Action
        Event OnSelectionChanged As Action
    End Interface

    ''' <summary>The editor of one application: it edits the workspace of the map's feature layers.</summary>
    Public Class Editor
        Implements IEditor, IEditLayers, ISnapEnvironment, IEditorEvents_Event
        Private ReadOnly m_app As IApplication
        Private m_state As esriEditState = esriEditState.esriStateNotEditing
        Private m_workspace As Workspace
        Private m_currentLayer As IFeatureLayer

        Public Event OnStartEditing As Action Implements IEditorEvents_Event.OnStartEditing
        Public Event OnStopEditing As Action(Of Boolean) Implements IEditorEvents_Event.OnStopEditing
        Public Event OnCurrentLayerChanged As Action Implements IEditorEvents_Event.OnCurrentLayerChanged
        Public Event OnSketchModified As Action Implements IEditorEvents_Event.OnSketchModified
        Public Event OnCurrentTaskChanged As Action Implements IEditorEvents_Event.OnCurrentTaskChanged
        Public Event OnSelectionChanged As Action Implements IEditorEvents_Event.OnSelectionChanged

        Public Sub New(app As IApplication)
            m_app = app
        End Sub

        ''' <summary>The agent's last place, as InvertAgent drew it (Nothing when erased).</summary>
        Public Property AgentLocation As IPoint
        Public Property SnapTolerance As Double = 10 Implements ISnapEnvironment.SnapTolerance

        Public ReadOnly Property Parent As IApplication Implements IEditor.Parent
            Get
                Return m_app
            End Get
        End Property

        Public ReadOnly Property Map As IMap Implements IEditor.Map
            Get
                Return CType(m_app.Document, ArcMapUI.IMxDocument).FocusMap
            End Get
        End Property

        Public ReadOnly Property Display As IAppDisplay Implements IEditor.Display
            Get
                Return CType(CType(Map, IActiveView).ScreenDisplay, IAppDisplay)
            End Get
        End Property

        Public ReadOnly Property EditState As esriEditState Implements IEditor.EditState
            Get
                Return m_state
            End Get
        End Property

        Public ReadOnly Property EditWorkspace As IWorkspace Implements IEditor.EditWorkspace
            Get
                Return m_workspace
            End Get
        End Property

        Private Iterator Function EditableLayers() As IEnumerable(Of IFeatureLayer)
            If m_workspace Is Nothing Then Return
            For i As Integer = 0 To Map.LayerCount - 1
                Dim fl As IFeatureLayer = TryCast(Map.Layer(i), IFeatureLayer)
                If fl IsNot Nothing AndAlso fl.FeatureClass IsNot Nothing AndAlso CType(fl.FeatureClass, IDataset).Workspace Is m_workspace Then Yield fl
            Next
        End Function

        ''' <summary>Starts the session on the workspace; the first of its layers becomes the current layer.</summary>
        Public Sub StartEditing(workspace As IWorkspace) Implements IEditor.StartEditing
            If m_state <> esriEditState.esriStateNotEditing Then Throw New InvalidOperationException("An edit session is already running.")
            m_workspace = CType(workspace, Workspace)
            m_workspace.StartEditing(True)
            m_state = esriEditState.esriStateEditing
            m_currentLayer = EditableLayers().FirstOrDefault()
            RaiseEvent OnStartEditing()
            RaiseEvent OnCurrentLayerChanged()
        End Sub

        Public Sub StopEditing(saveChanges As Boolean) Implements IEditor.StopEditing
            If m_state = esriEditState.esriStateNotEditing Then Exit Sub
            m_workspace.StopEditing(saveChanges)
            m_state = esriEditState.esriStateNotEditing
            m_workspace = Nothing
            m_currentLayer = Nothing
            RaiseEvent OnStopEditing(saveChanges)
        End Sub

        Public Sub StartOperation() Implements IEditor.StartOperation
            If m_state = esriEditState.esriStateNotEditing Then Throw New InvalidOperationException("Not editing.")
            m_workspace.StartEditOperation()
        End Sub

        ''' <summary>Closes the operation; its text names it in the undo list.</summary>
        Public Sub StopOperation(menuText As String) Implements IEditor.StopOperation
            m_workspace.StopEditOperation()
            LastOperation = menuText
        End Sub

        Public Property LastOperation As String

        Public Sub AbortOperation() Implements IEditor.AbortOperation
            m_workspace.AbortEditOperation()
        End Sub

        ''' <summary>Draws the snap agent by XOR: drawing it again at the same place erases it.</summary>
        Public Sub InvertAgent(location As IPoint, hDC As Integer) Implements IEditor.InvertAgent
            ' Nothing is drawn and hDC is ignored in this stub, unlike the host, which XORs the
            ' agent onto that device context. Only AgentLocation records whether the agent would
            ' be showing.
            If AgentLocation IsNot Nothing AndAlso location IsNot Nothing AndAlso AgentLocation.X = location.X AndAlso AgentLocation.Y = location.Y Then
                AgentLocation = Nothing
            Else
                AgentLocation = location
            End If
        End Sub

        Public ReadOnly Property CurrentLayer As IFeatureLayer Implements IEditLayers.CurrentLayer
            Get
                Return m_currentLayer
            End Get
        End Property

        ''' <summary>
        ''' The subtype argument is ignored in this stub, unlike the host, which also makes it the
        ''' current subtype for new features. Only the layer is kept, and the event is raised.
        ''' </summary>
        Public Sub SetCurrentLayer(layer As IFeatureLayer, subtype As Integer) Implements IEditLayers.SetCurrentLayer
            m_currentLayer = layer
            RaiseEvent OnCurrentLayerChanged()
        End Sub

        ''' <summary>The selected features of the layers being edited.</summary>
        Public ReadOnly Property EditSelection As IEnumFeature Implements IEditor.EditSelection
            Get
                Dim list As New List(Of IFeature)
                For Each fl As IFeatureLayer In EditableLayers()
                    Dim ids As IEnumIDs = CType(fl, IFeatureSelection).SelectionSet.IDs
                    Dim oid As Integer = ids.Next()
                    While oid <> -1
                        list.Add(fl.FeatureClass.GetFeature(oid))
                        oid = ids.Next()
                    End While
                Next
                Return New EnumFeature(list)
            End Get
        End Property

        Public ReadOnly Property SelectionCount As Integer Implements IEditor.SelectionCount
            Get
                Return EditableLayers().Sum(Function(fl) CType(fl, IFeatureSelection).SelectionSet.Count)
            End Get
        End Property

        ''' <summary>Raises the events the host raises when the sketch, the task or the selection changes.</summary>
        Public Sub SketchModified()
            RaiseEvent OnSketchModified()
        End Sub
        Public Sub CurrentTaskChanged()
            RaiseEvent OnCurrentTaskChanged()
        End Sub
        Public Sub SelectionChanged()
            RaiseEvent OnSelectionChanged()
        End Sub

        ''' <summary>Moves the point onto the nearest vertex of the current layer within the tolerance (pixels); True when it snapped.</summary>
        Public Function SnapPoint(point As IPoint) As Boolean Implements ISnapEnvironment.SnapPoint
            ' Only the vertices of the current layer's features are tried in this stub, unlike the
            ' host, which snaps through its enabled snap agents in their order.
            If m_currentLayer Is Nothing OrElse point Is Nothing Then Return False
            Dim tolerance As Double = Display.DisplayTransformation.FromPoints(SnapTolerance)
            Dim best As NetTopologySuite.Geometries.Coordinate = Nothing
            Dim bestDistance As Double = tolerance
            Dim here As New NetTopologySuite.Geometries.Coordinate(point.X, point.Y)
            Dim cursor As IFeatureCursor = m_currentLayer.FeatureClass.Search(Nothing, False)
            Dim f As IFeature = cursor.NextFeature()
            While f IsNot Nothing
                If f.Shape IsNot Nothing AndAlso Not f.Shape.IsEmpty Then
                    For Each c As NetTopologySuite.Geometries.Coordinate In GeometryNts.ToNts(f.Shape).Coordinates
                        Dim d As Double = c.Distance(here)
                        If d <= bestDistance Then
                            bestDistance = d
                            best = c
                        End If
                    Next
                End If
                f = cursor.NextFeature()
            End While
            If best Is Nothing Then Return False
            point.PutCoords(best.X, best.Y)
            Return True
        End Function
    End Class

    Public Class EnumFeature
        Implements IEnumFeature
        Private ReadOnly m_items As List(Of IFeature)
        Private m_i As Integer
        Public Sub New(items As List(Of IFeature))
            m_items = items
        End Sub
        Public Function [Next]() As IFeature Implements IEnumFeature.Next
            If m_i >= m_items.Count Then Return Nothing
            m_i += 1
            Return m_items(m_i - 1)
        End Function
        Public Sub Reset() Implements IEnumFeature.Reset
            m_i = 0
        End Sub
    End Class
End Namespace
