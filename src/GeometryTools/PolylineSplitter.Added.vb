Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Friend Module PolylineSplitter
    ''' <summary>
    ''' Splits the feature's line at the positions (fractions along it) of the vertices, sorted, leaving out
    ''' those within dFuzzy of an end or of the position before. Each part goes through the insert cursor
    ''' with its attributes by the rules. True when parts were inserted; the caller then deletes the feature.
    ''' </summary>
    Friend Function ET_DoSplitPolylineLocal2(ByVal pInsertFeatureCursor As IFeatureCursor, ByVal pInsertFeatureBuffer As IFeatureBuffer, _
                                             ByVal pFeature As IFeature, ByVal rAr() As RenveTia.etVertex, _
                                             ByVal updateDic As Dictionary(Of String, AppState.attRulesX), ByVal pFClass As IFeatureClass, _
                                             ByVal dFuzzy As Double, ByVal bOver As Boolean) As Boolean
        Dim pPolyline As IPolyline = CType(pFeature.ShapeCopy, IPolyline)
        Dim dLength As Double = pPolyline.Length
        If dLength = 0 OrElse rAr Is Nothing Then Return False
        Dim dTol As Double = dFuzzy / dLength
        Dim positions As New List(Of Double)
        For Each pVertex As RenveTia.etVertex In rAr.Where(Function(v) v IsNot Nothing).OrderBy(Function(v) v.Pos)
            Dim dLast As Double = If(positions.Count = 0, 0.0, positions(positions.Count - 1))
            If pVertex.Pos - dLast > dTol AndAlso 1 - pVertex.Pos > dTol Then positions.Add(pVertex.Pos)
        Next
        If positions.Count = 0 Then Return False

        Dim curDic As New Dictionary(Of String, Integer)
        If updateDic Is Nothing Then updateDic = New Dictionary(Of String, AppState.attRulesX)
        For Each sKey As String In updateDic.Keys
            curDic.Add(sKey, 0)
        Next
        positions.Add(1.0)
        Dim dStart As Double = 0
        For Each dEnd As Double In positions
            Dim pPart As IPolyline = ET_GetSubLine(pPolyline, dStart * dLength, dEnd * dLength)
            If PolylineSplitter.ET_InsertSplitFeature(pInsertFeatureCursor, pInsertFeatureBuffer, New Double() {dStart, dEnd}, updateDic, curDic, pFeature, pPart, bOver) = -1 Then Return False
            dStart = dEnd
        Next
        Return True
    End Function

    ''' <summary>The stretch of the line between two distances along it, as a new line.</summary>
    Private Function ET_GetSubLine(ByVal pPolyline As IPolyline, ByVal dFrom As Double, ByVal dTo As Double) As IPolyline
        Dim pCopy As IPolyline = CType(CType(pPolyline, IClone).Clone(), IPolyline)
        Dim bSplit As Boolean, iPart As Integer, iSegment As Integer
        Dim pFrom As IPoint = New ESRI.ArcGIS.Geometry.Point
        Dim pTo As IPoint = New ESRI.ArcGIS.Geometry.Point
        pCopy.QueryPoint(esriSegmentExtension.esriNoExtension, dFrom, False, pFrom)
        pCopy.QueryPoint(esriSegmentExtension.esriNoExtension, dTo, False, pTo)
        pCopy.SplitAtPoint(pFrom, True, True, bSplit, iPart, iSegment)
        pCopy.SplitAtPoint(pTo, True, True, bSplit, iPart, iSegment)
        Dim pResult As IGeometryCollection = New Polyline
        Dim pParts As IGeometryCollection = CType(pCopy, IGeometryCollection)
        Dim dAlong As Double = 0
        For i As Integer = 0 To pParts.GeometryCount - 1
            Dim pPath As ICurve = CType(pParts.Geometry(i), ICurve)
            Dim dMid As Double = dAlong + pPath.Length / 2
            If dMid > dFrom AndAlso dMid < dTo Then pResult.AddGeometry(CType(CType(pPath, IClone).Clone(), IGeometry))
            dAlong += pPath.Length
        Next
        CType(pResult, IGeometry).SpatialReference = pPolyline.SpatialReference
        Return CType(pResult, IPolyline)
    End Function

    ''' <summary>Copies the source feature's value into the buffer's field, as it is.</summary>
    Friend Sub ET_SetNumFieldValue(ByVal pInsertFeatureBuffer As IFeatureBuffer, ByVal pOrigFeature As IFeature, ByVal iSource As Integer, ByVal iTarget As Integer)
        pInsertFeatureBuffer.Value(iTarget) = pOrigFeature.Value(iSource)
    End Sub
End Module
End Namespace
