Namespace RenveTia
''' <summary>A vertex with its position along a feature (a fraction, 0 to 1) and the feature's OID.</summary>
Public Class etVertex
    Public X As Double
    Public Y As Double
    Public Z As Double
    Public M As Double
    Public Pos As Double
    Public FID As Integer

    Public Sub New()
    End Sub

    Public Sub New(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal dM As Double)
        X = dX
        Y = dY
        Z = dZ
        M = dM
    End Sub
End Class
End Namespace
