Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module CogoTools
    ' Hidden messages, field-type selectors and COGO field names (placeholders).
    Friend ReadOnly st53 As String = Placeholder("CogoTools.st53")
    Friend ReadOnly st54 As String = Placeholder("CogoTools.st54")
    Friend ReadOnly st55 As String = Placeholder("CogoTools.st55")
    Friend ReadOnly st119 As String = Placeholder("CogoTools.st119")
    Friend ReadOnly st120 As String = Placeholder("CogoTools.st120")
    Friend ReadOnly st121 As String = Placeholder("CogoTools.st121")
    Friend ReadOnly st122 As String = Placeholder("CogoTools.st122")
    Friend ReadOnly sf132 As String = Placeholder("CogoTools.sf132")
    Friend ReadOnly sf210 As String = Placeholder("CogoTools.sf210")
    Friend ReadOnly sf220 As String = Placeholder("CogoTools.sf220")
    Friend ReadOnly sf230 As String = Placeholder("CogoTools.sf230")
    Friend ReadOnly sf240 As String = Placeholder("CogoTools.sf240")
    Friend ReadOnly sf280 As String = Placeholder("CogoTools.sf280")
    Friend ReadOnly sf411 As String = Placeholder("CogoTools.sf411")
    Friend ReadOnly sf412 As String = Placeholder("CogoTools.sf412")
    Friend ReadOnly sf413 As String = Placeholder("CogoTools.sf413")

    ''' <summary>A line of the given length from (x, y) in the bearing (degrees clockwise from north).</summary>
    Public Function ET_LineFromBearing(ByVal dX As Double, ByVal dY As Double, ByVal dBearing As Double, ByVal dDistance As Double) As ILine
        Dim dAngle As Double = dBearing * Math.PI / 180
        Dim pFrom As IPoint = New ESRI.ArcGIS.Geometry.Point
        Dim pTo As IPoint = New ESRI.ArcGIS.Geometry.Point
        pFrom.PutCoords(dX, dY)
        pTo.PutCoords(dX + dDistance * Math.Sin(dAngle), dY + dDistance * Math.Cos(dAngle))
        Dim pLine As ILine = New Line
        pLine.PutCoords(pFrom, pTo)
        Return pLine
    End Function

    ''' <summary>
    ''' Inserts a one-segment copy of the feature with its attributes, and fills the COGO fields: direction
    ''' of the chord (as a bearing) and distance, and for an arc its radius, central angle, arc length and side.
    ''' </summary>
    Public Function ET_CogoInvPlyCopyLine(ByVal pInsertCursor As IFeatureCursor, ByVal pBuffer As IFeatureBuffer, ByVal pSource As IFeature, _
                                          ByVal pPart As ISegmentCollection, ByVal pSegment As ISegment, ByVal sDirType As String, _
                                          ByVal sDirUnits As String, ByVal lLinPrec As Integer, ByVal lAngPrec As Integer) As Boolean
        Try
            For i As Integer = 0 To pSource.Fields.FieldCount - 1
                Dim pField As IField = pSource.Fields.Field(i)
                If pField.Editable AndAlso pField.Type <> esriFieldType.esriFieldTypeGeometry Then pBuffer.Value(i) = pSource.Value(i)
            Next
            pBuffer.Shape = pPart
            Dim pLine As ILine = New Line
            pLine.PutCoords(pSegment.FromPoint, pSegment.ToPoint)
            ET_SetCogoValue(pBuffer, sf132, sDirType)
            ET_SetCogoValue(pBuffer, sf210, Math.Round(pLine.Length, lLinPrec))
            ET_SetCogoValue(pBuffer, sf220, Math.Round(ComHelper.ET_LineGetAngle(pLine), lAngPrec))
            Dim pArc As ICircularArc = TryCast(pSegment, ICircularArc)
            If pArc IsNot Nothing Then
                ET_SetCogoValue(pBuffer, sf230, Math.Round(pArc.Radius, lLinPrec))
                ET_SetCogoValue(pBuffer, sf240, Math.Round(pArc.Length, lLinPrec))
                ET_SetCogoValue(pBuffer, sf280, Math.Round(pArc.CentralAngle * 180 / Math.PI, lAngPrec))
                ET_SetCogoValue(pBuffer, sf411, If(pArc.IsCounterClockwise, "L", "R"))
            End If
            pInsertCursor.InsertFeature(pBuffer)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub ET_SetCogoValue(ByVal pBuffer As IFeatureBuffer, ByVal sField As String, ByVal value As Object)
        Dim i As Integer = pBuffer.Fields.FindField(sField)
        If i >= 0 Then pBuffer.Value(i) = value
    End Sub
    ''' <summary>
    ''' A line of the given length from the previous segment's end, at the angle (degrees) turned clockwise
    ''' from the direction back along the previous segment: 90 turns left, 270 turns right.
    ''' </summary>
    Public Function ET_SegmentFromAngleDistance(ByVal pPrevious As ISegment, ByVal dAngle As Double, ByVal dDistance As Double) As ISegment
        Return ET_LineFromBearing(pPrevious.ToPoint.X, pPrevious.ToPoint.Y, ComHelper.ET_GetBearingFromLine(pPrevious) + 180 + dAngle, dDistance)
    End Function

    Public Function GetSegmentFromBearingAndDistance(ByVal dX As Double, ByVal dY As Double, ByVal dBearing As Double, ByVal dDistance As Double) As ISegment
        Return ET_LineFromBearing(dX, dY, dBearing, dDistance)
    End Function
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
