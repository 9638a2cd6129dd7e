Namespace GeometryTools
Partial Module AppState
    ''' <summary>A corner of a ring being squared: its squared angle, whether it changed, the running sum of the
    ''' changes, and the length and bearing of the segment after it.</summary>
    Friend Structure etAngle
        Friend ang As Double
        Friend dist As Double
        Friend ch As Integer
        Friend acum As Double
        Friend dir As Double
    End Structure
End Module
End Namespace
