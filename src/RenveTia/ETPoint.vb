Namespace RenveTia
''' <summary>A plain point of the curve computations (Bezier, B-spline).</summary>
Public Class ETPoint
    Public X As Double
    Public Y As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal dX As Double, ByVal dY As Double)
        X = dX
        Y = dY
    End Sub
End Class
End Namespace
