Namespace GeometryTools
Partial Module CogoTools
    ''' <summary>The length at iDecimals decimals followed by the unit text and the suffix.</summary>
    Public Function printLength(ByVal dLength As Double, ByVal sUnits As String, ByVal sSuffix As String, ByVal iDecimals As Integer) As String
        Return FormatNumber(dLength, iDecimals) & sUnits & sSuffix
    End Function

    ''' <summary>
    ''' Decimal degrees as degrees, minutes and seconds: whole degrees, the degree mark, whole minutes,
    ''' the minute mark, then the seconds at iDecimals decimals and a seconds mark. 36.8699 with the marks
    ''' ° and ' gives 36°52'11.64".
    ''' </summary>
    Public Function ET_ConvertDecimalDegreesToDMS(ByVal dDegrees As Double, ByVal sDegreeMark As String, ByVal sMinuteMark As String, ByVal iDecimals As Integer) As String
        Dim dSeconds As Double = Math.Round(Math.Abs(dDegrees) * 3600, iDecimals)
        Dim lDegrees As Long = CLng(Math.Floor(dSeconds / 3600))
        dSeconds -= lDegrees * 3600
        Dim lMinutes As Long = CLng(Math.Floor(dSeconds / 60))
        dSeconds = Math.Round(dSeconds - lMinutes * 60, iDecimals)
        Return If(dDegrees < 0, "-", "") & lDegrees & sDegreeMark & lMinutes & sMinuteMark & dSeconds & """"
    End Function

    Public Function ET_DisplayDMS(ByVal dDegrees As Double, ByVal sDegreeMark As String, ByVal sMinuteMark As String, ByVal iDecimals As Integer) As String
        Return ET_ConvertDecimalDegreesToDMS(dDegrees, sDegreeMark, sMinuteMark, iDecimals)
    End Function
End Module
End Namespace
