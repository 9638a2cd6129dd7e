' A plain holder pairing a name and a Double position with an ESRI IPoint, each exposed through a
' read/write property with no checks.
Namespace RenveTia
    Public Class ButPoint
        Protected _name As String
        Protected _point As ESRI.ArcGIS.Geometry.IPoint
        Protected _pos As Double
        '6/12/2009
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The parameterless constructor leaves name and point as Nothing and pos as 0. This one
        ''' sets all three as given, without validating the point.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal point As ESRI.ArcGIS.Geometry.IPoint, ByVal pos As Double)
            _name = name
            _point = point
            _pos = pos
        End Sub
        Public Property name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property

        Public Property point() As ESRI.ArcGIS.Geometry.IPoint
            Get
                Return _point
            End Get
            Set(ByVal Value As ESRI.ArcGIS.Geometry.IPoint)
                _point = Value
            End Set
        End Property

        Public Property pos() As Double
            Get
                Return _pos
            End Get
            Set(ByVal Value As Double)
                _pos = Value
            End Set
        End Property
    End Class
End Namespace
