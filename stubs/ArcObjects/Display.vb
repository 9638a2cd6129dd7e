' Stand-in for the host API (ESRI.ArcGIS.Display): the screen display with its transformation between
' pixels and map units. Drawing is a renderer and is not rebuilt: draw calls keep what they were handed.
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display
    Public Enum esriScreenCache
        esriAllScreenCaches = -2
        esriNoScreenCache = -1
    End Enum

    Public Structure tagRECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    Public Interface IDisplayTransformation
        Property VisibleBounds As IEnvelope
        ReadOnly Property Bounds As IEnvelope
        Property DeviceFrame As tagRECT
        Function ToMapPoint(x As Integer, y As Integer) As IPoint
        Sub FromMapPoint(mapPoint As IPoint, ByRef x As Integer, ByRef y As Integer)
        Function FromPoints(points As Double) As Double
        Function ToPoints(distance As Double) As Double
        Property SpatialReference As ISpatialReference
    End Interface

    ''' <summary>Pixels of an 800 by 600 frame (y down) onto the visible bounds (y up), one scale on both axes.</summary>
    Public Class DisplayTransformation
        Implements IDisplayTransformation
        Private m_bounds As IEnvelope
        Private m_frame As tagRECT = New tagRECT With {.right = 800, .bottom = 600}

        Public Sub New()
            Dim env As New Envelope()
            env.PutCoords(0, 0, 800, 600)
            m_bounds = env
        End Sub

        Public Property SpatialReference As ISpatialReference Implements IDisplayTransformation.SpatialReference

        ''' <summary>Setting it fits the envelope into the frame, centred, at one scale for both axes.</summary>
        Public Property VisibleBounds As IEnvelope Implements IDisplayTransformation.VisibleBounds
            Get
                Dim env As New Envelope()
                Dim s As Double = Scale()
                Dim cx As Double = (m_bounds.XMin + m_bounds.XMax) / 2, cy As Double = (m_bounds.YMin + m_bounds.YMax) / 2
                Dim w As Double = (m_frame.right - m_frame.left) * s, h As Double = (m_frame.bottom - m_frame.top) * s
                env.PutCoords(cx - w / 2, cy - h / 2, cx + w / 2, cy + h / 2)
                env.SpatialReference = SpatialReference
                Return env
            End Get
            Set(value As IEnvelope)
                Dim env As New Envelope()
                env.PutCoords(value.XMin, value.YMin, Math.Max(value.XMax, value.XMin + 0.000001), Math.Max(value.YMax, value.YMin + 0.000001))
                m_bounds = env
            End Set
        End Property

        Public ReadOnly Property Bounds As IEnvelope Implements IDisplayTransformation.Bounds
            Get
                Return VisibleBounds
            End Get
        End Property

        Public Property DeviceFrame As tagRECT Implements IDisplayTransformation.DeviceFrame
            Get
                Return m_frame
            End Get
            Set(value As tagRECT)
                m_frame = value
            End Set
        End Property

        ''' <summary>Map units per pixel.</summary>
        Private Function Scale() As Double
            Return Math.Max(m_bounds.Width / (m_frame.right - m_frame.left), m_bounds.Height / (m_frame.bottom - m_frame.top))
        End Function

        Public Function ToMapPoint(x As Integer, y As Integer) As IPoint Implements IDisplayTransformation.ToMapPoint
            Dim vb As IEnvelope = VisibleBounds
            Dim s As Double = Scale()
            Dim p As New Point()
            p.PutCoords(vb.XMin + (x - m_frame.left) * s, vb.YMax - (y - m_frame.top) * s)
            p.SpatialReference = SpatialReference
            Return p
        End Function

        Public Sub FromMapPoint(mapPoint As IPoint, ByRef x As Integer, ByRef y As Integer) Implements IDisplayTransformation.FromMapPoint
            Dim vb As IEnvelope = VisibleBounds
            Dim s As Double = Scale()
            x = CInt(Math.Round(m_frame.left + (mapPoint.X - vb.XMin) / s))
            y = CInt(Math.Round(m_frame.top + (vb.YMax - mapPoint.Y) / s))
        End Sub

        ''' <summary>The map distance of a number of pixels.</summary>
        Public Function FromPoints(points As Double) As Double Implements IDisplayTransformation.FromPoints
            ' A point counts as one pixel here, while ArcObjects takes typographic points of 1/72
            ' inch and scales them by the display resolution. Example: bounds 1600 by 1200 on the
            ' 800 by 600 frame give 2 map units per pixel, so 3 gives 6.
            Return points * Scale()
        End Function

        Public Function ToPoints(distance As Double) As Double Implements IDisplayTransformation.ToPoints
            ' The inverse, also in pixels: with 2 map units per pixel, 7 map units give 3.5, which
            ' SearchTolerance rounds to 4.
            Return distance / Scale()
        End Function
    End Class

    Public Interface ISymbol
    End Interface

    Public Interface IDisplay
        ReadOnly Property DisplayTransformation As IDisplayTransformation
        ReadOnly Property hDC As Integer
        Sub StartDrawing(hDC As Integer, cacheID As Short)
        Sub FinishDrawing()
        Sub SetSymbol(symbol As ISymbol)
        Sub DrawPoint(geometry As IGeometry)
        Sub DrawPolyline(geometry As IGeometry)
        Sub DrawPolygon(geometry As IGeometry)
    End Interface

    Public Interface IScreenDisplay
        Inherits IDisplay
        ReadOnly Property hWnd As Integer
        Sub Invalidate(rect As IEnvelope, [erase] As Boolean, cacheIndex As Short)
        Sub UpdateWindow()
    End Interface

    Public Interface IAppDisplay
        Inherits IScreenDisplay
        Property ActiveCache As Short
        Sub DrawMultipoint(geometry As IGeometry)
    End Interface

    ''' <summary>The screen: a transformation and a no-op renderer that keeps what it was asked to draw.</summary>
    Public Class ScreenDisplay
        Implements IAppDisplay
        Private ReadOnly m_transformation As New DisplayTransformation()
        Private ReadOnly m_drawn As New List(Of IGeometry)

        ''' <summary>The geometries drawn since the display was made, in order.</summary>
        Public ReadOnly Property Drawn As List(Of IGeometry)
            Get
                Return m_drawn
            End Get
        End Property

        Public Property Symbol As ISymbol
        Public Property IsDrawing As Boolean

        Public ReadOnly Property DisplayTransformation As IDisplayTransformation Implements IDisplay.DisplayTransformation
            Get
                Return m_transformation
            End Get
        End Property
        Public ReadOnly Property hDC As Integer Implements IDisplay.hDC
            Get
                Return 0
            End Get
        End Property
        Public ReadOnly Property hWnd As Integer Implements IScreenDisplay.hWnd
            Get
                Return 0
            End Get
        End Property
        Public Sub StartDrawing(hDC As Integer, cacheID As Short) Implements IDisplay.StartDrawing
            IsDrawing = True
        End Sub
        Public Sub FinishDrawing() Implements IDisplay.FinishDrawing
            IsDrawing = False
        End Sub
        Public Sub SetSymbol(symbol As ISymbol) Implements IDisplay.SetSymbol
            Me.Symbol = symbol
        End Sub
        Public Sub DrawPoint(geometry As IGeometry) Implements IDisplay.DrawPoint
            ' ArcObjects needs draw calls between StartDrawing and FinishDrawing; here nothing is
            ' drawn, and the geometry is kept whether or not IsDrawing is set.
            m_drawn.Add(geometry)
        End Sub
        Public Sub DrawPolyline(geometry As IGeometry) Implements IDisplay.DrawPolyline
            m_drawn.Add(geometry)
        End Sub
        Public Sub DrawPolygon(geometry As IGeometry) Implements IDisplay.DrawPolygon
            m_drawn.Add(geometry)
        End Sub
        Public Sub DrawMultipoint(geometry As IGeometry) Implements IAppDisplay.DrawMultipoint
            m_drawn.Add(geometry)
        End Sub
        Public Property ActiveCache As Short Implements IAppDisplay.ActiveCache
        ''' <summary>
        ''' Invalidate and UpdateWindow do nothing, so no area is marked for redraw and no repaint
        ''' follows, unlike ArcMap.
        ''' </summary>
        Public Sub Invalidate(rect As IEnvelope, [erase] As Boolean, cacheIndex As Short) Implements IScreenDisplay.Invalidate
        End Sub
        Public Sub UpdateWindow() Implements IScreenDisplay.UpdateWindow
        End Sub
    End Class
End Namespace
