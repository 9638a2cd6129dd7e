' Stand-in for the host API (ESRI.ArcGIS.Display, ESRI.ArcGIS.esriSystem): display feedbacks, the anchor point and
' the set that groups feedbacks. Nothing is drawn: each keeps the geometry it builds, and Stop hands it back.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.esriSystem
    Public Interface ISet
        Sub Add(unk As Object)
    End Interface
End Namespace

Namespace ESRI.ArcGIS.Display
    Public Interface IDisplayFeedback
        Property Display As IScreenDisplay
        Sub MoveTo(point As IPoint)
        Sub Refresh(hDC As Integer)
    End Interface

    Public Interface INewLineFeedback
        Inherits IDisplayFeedback
        Sub Start(point As IPoint)
        Function [Stop]() As IPolyline
    End Interface

    Public Interface INewCircleFeedback
        Inherits IDisplayFeedback
        Sub Start(centerPoint As IPoint)
        Function [Stop]() As ICircularArc
    End Interface

    Public Interface IMoveGeometryFeedback
        Inherits IDisplayFeedback
        Sub AddGeometry(geometry As IGeometry)
        Sub ClearGeometry()
        Sub Start(point As IPoint)
    End Interface

    Public Interface IAnchorPoint
        Property Symbol As ISymbol
        Sub MoveTo(point As IPoint, display As IDisplay)
        Function HitTest(point As IPoint, tolerance As Double) As Boolean
        Sub Draw(display As IDisplay)
    End Interface

    ''' <summary>The rubber line from the start point through the places it was moved to, ending at the last.</summary>
    Public Class NewLineFeedback
        Implements INewLineFeedback
        Private m_start As IPoint
        Private m_current As IPoint

        Public Property Display As IScreenDisplay Implements IDisplayFeedback.Display

        Public Sub Start(point As IPoint) Implements INewLineFeedback.Start
            m_start = CType(CType(point, IClone).Clone(), IPoint)
            m_current = m_start
        End Sub

        Public Sub MoveTo(point As IPoint) Implements IDisplayFeedback.MoveTo
            If m_start IsNot Nothing Then m_current = CType(CType(point, IClone).Clone(), IPoint)
        End Sub

        Public Sub Refresh(hDC As Integer) Implements IDisplayFeedback.Refresh
        End Sub

        ''' <summary>The two-point line from the start to the free end; Nothing when never started.</summary>
        Public Function [Stop]() As IPolyline Implements INewLineFeedback.Stop
            If m_start Is Nothing Then Return Nothing
            Dim line As New Polyline()
            line.AddPoint(m_start)
            line.AddPoint(m_current)
            line.SpatialReference = m_start.SpatialReference
            m_start = Nothing
            Return line
        End Function
    End Class

    ''' <summary>The circle around the start point through the place it was last moved to.</summary>
    Public Class NewCircleFeedback
        Implements INewCircleFeedback
        Private m_center As IPoint
        Private m_current As IPoint

        Public Property Display As IScreenDisplay Implements IDisplayFeedback.Display

        Public Sub Start(centerPoint As IPoint) Implements INewCircleFeedback.Start
            m_center = CType(CType(centerPoint, IClone).Clone(), IPoint)
            m_current = m_center
        End Sub

        Public Sub MoveTo(point As IPoint) Implements IDisplayFeedback.MoveTo
            If m_center IsNot Nothing Then m_current = CType(CType(point, IClone).Clone(), IPoint)
        End Sub

        Public Sub Refresh(hDC As Integer) Implements IDisplayFeedback.Refresh
        End Sub

        ''' <summary>The full circle, counter-clockwise; Nothing when never started.</summary>
        Public Function [Stop]() As ICircularArc Implements INewCircleFeedback.Stop
            If m_center Is Nothing Then Return Nothing
            Dim arc As New CircularArc()
            Dim radius As Double = Math.Sqrt((m_current.X - m_center.X) ^ 2 + (m_current.Y - m_center.Y) ^ 2)
            CType(arc, IConstructCircularArc).ConstructCircle(m_center, radius, True)
            m_center = Nothing
            Return arc
        End Function
    End Class

    ''' <summary>Geometries carried along: after Start(anchor), MoveTo(p) shifts each by p minus the anchor.</summary>
    Public Class MoveGeometryFeedback
        Implements IMoveGeometryFeedback
        Private ReadOnly m_geometries As New List(Of IGeometry)
        Private m_last As IPoint

        Public Property Display As IScreenDisplay Implements IDisplayFeedback.Display

        Public Sub AddGeometry(geometry As IGeometry) Implements IMoveGeometryFeedback.AddGeometry
            m_geometries.Add(CType(CType(geometry, IClone).Clone(), IGeometry))
        End Sub

        Public Sub ClearGeometry() Implements IMoveGeometryFeedback.ClearGeometry
            m_geometries.Clear()
        End Sub

        Public Sub Start(point As IPoint) Implements IMoveGeometryFeedback.Start
            m_last = CType(CType(point, IClone).Clone(), IPoint)
        End Sub

        Public Sub MoveTo(point As IPoint) Implements IDisplayFeedback.MoveTo
            If m_last Is Nothing Then Exit Sub
            For Each g As IGeometry In m_geometries
                CType(g, ITransform2D).Move(point.X - m_last.X, point.Y - m_last.Y)
            Next
            m_last = CType(CType(point, IClone).Clone(), IPoint)
        End Sub

        Public Sub Refresh(hDC As Integer) Implements IDisplayFeedback.Refresh
        End Sub
    End Class

    ''' <summary>A group of feedbacks: its display and its moves go to each member.</summary>
    Public Class GroupFeedback
        Implements IDisplayFeedback, ISet
        Private ReadOnly m_members As New List(Of IDisplayFeedback)
        Private m_display As IScreenDisplay

        Public Sub Add(unk As Object) Implements ISet.Add
            m_members.Add(CType(unk, IDisplayFeedback))
        End Sub

        Public Property Display As IScreenDisplay Implements IDisplayFeedback.Display
            Get
                Return m_display
            End Get
            Set(value As IScreenDisplay)
                m_display = value
                m_members.ForEach(Sub(f) f.Display = value)
            End Set
        End Property

        Public Sub MoveTo(point As IPoint) Implements IDisplayFeedback.MoveTo
            m_members.ForEach(Sub(f) f.MoveTo(point))
        End Sub

        Public Sub Refresh(hDC As Integer) Implements IDisplayFeedback.Refresh
            m_members.ForEach(Sub(f) f.Refresh(hDC))
        End Sub
    End Class

    ''' <summary>A marker at a place: it keeps the place and hits within the tolerance of it.</summary>
    Public Class AnchorPoint
        Implements IAnchorPoint
        Private m_point As IPoint

        Public Property Symbol As ISymbol Implements IAnchorPoint.Symbol

        Public Sub MoveTo(point As IPoint, display As IDisplay) Implements IAnchorPoint.MoveTo
            ' The display argument is ignored, so the marker is not redrawn at its new place as
            ' the host's anchor point is. Only the stored place moves, and HitTest then measures
            ' from it.
            m_point = CType(CType(point, IClone).Clone(), IPoint)
        End Sub

        Public Function HitTest(point As IPoint, tolerance As Double) As Boolean Implements IAnchorPoint.HitTest
            If m_point Is Nothing OrElse point Is Nothing Then Return False
            Return Math.Sqrt((point.X - m_point.X) ^ 2 + (point.Y - m_point.Y) ^ 2) <= tolerance
        End Function

        Public Sub Draw(display As IDisplay) Implements IAnchorPoint.Draw
        End Sub
    End Class
End Namespace
