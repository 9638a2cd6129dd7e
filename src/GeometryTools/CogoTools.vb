' Coordinate-geometry helpers for polyline layers: ET_CogoInverse splits each feature from the
' caller's cursor into one new feature per segment through ET_CogoInvPlyCopyLine, then deletes the
' source. ET_AddCogoFields and ET_AddField prepare the attribute fields; the remaining functions
' derive arc figures, convert line angles, build a tangent arc and rebalance a traverse.
' ET_CogoInverse and ET_AddCogoFields share one guard: outside an edit session they refuse classes
' with 100 or more features. ET_AddField never replaces an existing field, so ET_AddCogoFields can
' run repeatedly and then confirms the result with FindField.
Imports System
Imports System.Windows.Forms
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI

Namespace GeometryTools
Module CogoTools
#Region "Functions"

    ' ET Cogo Functions .NET
    ' ******************************************************************************************************
    ' ET_CogoInverse                          Main Cogo Function
    ' ET_LineGetAngle2                        Returns true angle from Line Class
    ' ET_AddCogoFields
    ' ET_GetArcParameters
    ' ******************************************************************************************************

    Public Function ET_CogoInverse(ByVal pFLayer As IFeatureLayer, ByVal pFeatureCursor As IFeatureCursor, ByVal fCount As Long, _
                                ByVal pRefresh As IInvalidArea, ByVal pInSref As ISpatialReference, ByVal lLinPrec As Integer, _
                                ByVal lAngPrec As Integer, ByVal sDirType As String, ByVal sDirUnits As String) As Boolean
        Dim pFeat As IFeature
        Dim bRet As Boolean
        Dim pFeatureBuffer As IFeatureBuffer
        Dim pICursor As IFeatureCursor
        Dim pMAware As IMAware
        Dim pSegmentCollection As ISegmentCollection
        Dim pIpc As IPolycurve
        Dim pSeg As ISegment
        Dim iPolySegcol As Integer
        Dim pPartPl As ISegmentCollection
        Dim pZA2 As IZAware
        Dim lCF, i, tCount As Integer
        Dim pFeatureClass As IFeatureClass
        Dim bZAware, bMAware As Boolean

        Try
            pFeatureClass = pFLayer.FeatureClass

            ' The count covers the whole class, not the cursor, so outside an edit session a class
            ' of 100 features blocks the run even when one feature is selected; 99 passes, 100
            ' fails.
            tCount = pFeatureClass.FeatureCount(Nothing)
            If Not AccessValidator.ET_CheckEditing(AccessValidator.ET_GetEditor()) Then
                If tCount >= 100 Then
                    MsgBox(st53)
                    Return False
                End If
            End If

            ' The result starts True and is lowered only by a failed segment copy or an exception;
            ' one failure does not stop the remaining segments or features.
            ET_CogoInverse = True
            ' Each single-segment polyline gets Z and M awareness matching the class;
            ' ET_LayerHasVertices sets the M flag here.
            If LayerTools.ET_LayerHasZAware(pFeatureClass) = True Then bZAware = True Else bZAware = False
            If LayerTools.ET_LayerHasVertices(pFeatureClass) = True Then bMAware = True Else bMAware = False
            ' One buffered insert cursor and one reusable feature buffer serve every new feature
            ' and are handed to ET_CogoInvPlyCopyLine on each call.
            pICursor = pFeatureClass.Insert(True)
            pFeatureBuffer = pFeatureClass.CreateFeatureBuffer
            pFeat = pFeatureCursor.NextFeature
            i = 0
            lCF = 2
            Do Until pFeat Is Nothing
                If Not pFeat.Shape Is Nothing Then
                    ' Shapes of zero length are skipped entirely: they are neither split nor
                    ' deleted.
                    pIpc = pFeat.ShapeCopy
                    If pIpc.Length > 0 Then
                        ' The shape goes into the caller's invalid area so the display can be
                        ' redrawn over it.
                        pRefresh.Add(pIpc)
                        pSegmentCollection = pIpc
                        '  Loop through Segments
                        For iPolySegcol = 0 To pSegmentCollection.SegmentCount - 1
                            pSeg = pSegmentCollection.Segment(iPolySegcol)
                            ' Zero-length segments produce no feature; a three-segment polyline
                            ' whose middle segment has length 0 yields two new features.
                            If pSeg.Length > 0 Then
                                pPartPl = New ESRI.ArcGIS.Geometry.Polyline
                                lCF = 3
                                pPartPl.AddSegment(pSeg)
                                lCF = 4
                                If bZAware = True Then
                                    pZA2 = pPartPl
                                    pZA2.ZAware = True
                                End If
                                If bMAware = True Then
                                    pMAware = pPartPl
                                    pMAware.MAware = True
                                End If
                                ' ET_CogoInvPlyCopyLine receives the original segment, its
                                ' one-segment polyline and the source feature, together with the
                                ' direction type, units and both precisions.
                                bRet = ET_CogoInvPlyCopyLine(pICursor, pFeatureBuffer, pFeat, pPartPl, pSeg, _
                                    sDirType, sDirUnits, lLinPrec, lAngPrec)
                                If bRet = False Then ET_CogoInverse = False
                            End If
                        Next
                        ' The source feature is deleted once all its segments have been handed on,
                        ' whether or not each copy succeeded.
                        pFeat.Delete()
                    End If
                End If
                i = i + 1
                pFeat = pFeatureCursor.NextFeature
            Loop

            Exit Function

        Catch ex As System.Exception
            bRet = MsgBox(Err.Description & st54, vbOKOnly)
            Return False
        Finally
            ' The caller's feature cursor is released here too, so the caller must not use it
            ' after this call.
            ComHelper.ET_ReleaseObject(pFeatureCursor)
            ComHelper.ET_ReleaseObject(pICursor)
            ComHelper.ET_ReleaseObject(pFeatureBuffer)
        End Try
    End Function

    ''' <summary>
    ''' Fills the ByRef outputs for a circular-arc segment and returns True; any other segment type
    ''' returns False before touching the outputs, and an exception also returns False.
    ''' </summary>
    Public Function ET_GetArcParameters(ByVal pSegment As ISegment, _
                                        ByRef dDirection As Double, _
                                        ByRef dDistance As Double, _
                                        ByRef dDelta As Double, _
                                        ByRef dRadius As Double, _
                                        ByRef dTangent As Double, _
                                        ByRef dArcLength As Double, _
                                        ByRef sSide As String) As Boolean
        Dim pCircularArc As ICircularArc
        Dim PI As Double
        Dim pLine As ILine
        Dim pPointFrom, pPointTo As IPoint

        Try
            pCircularArc = TryCast(pSegment, ICircularArc)
            If pCircularArc Is Nothing Then Return False

            PI = 4 * Math.Atan(1)
            pLine = New Line
            pPointFrom = pSegment.FromPoint
            pPointTo = pSegment.ToPoint
            ' Direction and distance come from the chord between the arc's end points, not along
            ' the curve, so dDistance is shorter than dArcLength for any bent arc.
            pLine.PutCoords(pPointFrom, pPointTo)

            dDirection = ComHelper.ET_LineGetAngle(pLine)
            dDistance = pLine.Length

            pCircularArc = pSegment
            dDelta = pCircularArc.CentralAngle
            dRadius = pCircularArc.Radius
            ' The tangent uses the central angle still in radians, T = R·tan(Δ/2); R = 100 and Δ =
            ' 90° give 100·tan(45°) = 100. A half circle makes tan(Δ/2) unbounded, so exactly 180°
            ' sets the tangent to 0.
            Select Case Math.Abs((dDelta * 180) / PI)
                Case 180
                    dTangent = 0
                Case Else
                    dTangent = dRadius * Math.Tan(dDelta / 2)
            End Select
            ' Conversion to degrees comes only after the tangent is computed; moving it earlier
            ' would feed degrees to Math.Tan.
            dDelta = (dDelta * 180) / PI
            dArcLength = pCircularArc.Length
            ' Counterclockwise arcs report a left turn, all others a right turn.
            If pCircularArc.IsCounterClockwise = True Then
                sSide = "LeftTurn"
            Else
                sSide = "RightTurn"
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts ILine.Angle, counterclockwise from the positive x axis in radians, into degrees
    ''' clockwise from north: east (0°) gives 90, south-west (−135°) gives 225, and north (90°)
    ''' gives 360 rather than 0 because the else branch takes exactly 90.
    ''' </summary>
    Public Function ET_LineGetAngle2(ByVal pLine As ILine) As Double
        Dim dAngle As Double, PI As Double

        dAngle = pLine.Angle
        PI = 4 * Math.Atan(1)
        dAngle = dAngle * 180 / PI
        If dAngle < 90 Then
            dAngle = 90 - dAngle
        Else
            dAngle = 450 - dAngle
        End If

        ET_LineGetAngle2 = dAngle

    End Function

    ''' <summary>
    ''' Adds nine fields under the same edit-session guard as ET_CogoInverse, two of type st120 and
    ''' seven of type st119; lLinPrec sets the decimals of the 12-wide st119 fields and lAngPrec
    ''' those of the 8-wide one.
    ''' </summary>
    Public Function ET_AddCogoFields(ByVal pFLayer As IFeatureLayer, _
                                      Optional ByRef lLinPrec As Integer = 2, _
                                      Optional ByRef lAngPrec As Integer = 2) As Boolean

        Dim pFeatureClass As IFeatureClass
        Dim lCount As Integer

        Try
            pFeatureClass = pFLayer.FeatureClass

            lCount = pFeatureClass.FeatureCount(Nothing)
            If Not AccessValidator.ET_CheckEditing(AccessValidator.ET_GetEditor()) Then
                If lCount >= 100 Then
                    MsgBox(st53)
                    Return False
                End If
            End If

            Call ET_AddField(pFeatureClass, sf132, st120, 16, 0, "", 0)
            Call ET_AddField(pFeatureClass, sf210, st119, 12, lLinPrec, "", 0)
            Call ET_AddField(pFeatureClass, sf220, st119, 8, lAngPrec, "", 0)
            Call ET_AddField(pFeatureClass, sf230, st119, 12, lLinPrec, "", 0)
            Call ET_AddField(pFeatureClass, sf240, st119, 12, lLinPrec, "", 0)

            Call ET_AddField(pFeatureClass, sf280, st119, 12, lLinPrec, "", 0)
            Call ET_AddField(pFeatureClass, sf411, st120, 2, 0, "", 0)

            Call ET_AddField(pFeatureClass, sf412, st119, 12, lLinPrec, "", 0)
            Call ET_AddField(pFeatureClass, sf413, st119, 12, lLinPrec, "", 0)

            ' ET_AddField discards its own errors, so this FindField pass is the only place a
            ' failed addition is noticed; the first missing name shows one message and returns
            ' False.
            For Each sName As String In New String() {sf132, sf210, sf220, sf230, sf240, sf280, sf411, sf412, sf413}
                If pFeatureClass.FindField(sName) = -1 Then
                    MsgBox(st55)
                    Return False
                End If
            Next

            Return True

        Catch ex As Exception
            MsgBox(Err.Description & st55)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' fWidth becomes Precision, fDec is applied as Scale only for the double type, and dstr or
    ''' dnum becomes the default by type; an fType matching none of st119 to st122 leaves the type
    ''' unset. Any exception is discarded without notice.
    ''' </summary>
    Public Sub ET_AddField(ByVal pFeatureClass As IFeatureClass, _
                           ByVal fName As String, _
                           ByVal fType As String, _
                           ByVal fWidth As Integer, _
                           ByVal fDec As Integer, _
                           ByVal dstr As String, _
                           ByVal dnum As Integer)
        Dim pField As IField
        Dim pFields As IFields
        Dim pFieldEdit As IFieldEdit
        Try
            pFields = New Fields
            pFields = CType(pFields, ESRI.ArcGIS.Geodatabase.IFieldsEdit)
            pField = New Field
            pFieldEdit = CType(pField, ESRI.ArcGIS.Geodatabase.IFieldEdit)
            With pFieldEdit
                ' Returning before AddField makes repeated calls harmless: an existing field of
                ' that name is kept as it is, even if its type or width differ.
                If pFeatureClass.FindField(fName) <> -1 Then Exit Sub
                .Editable = True
                .Precision = fWidth
                .IsNullable = True
                .Name = fName
                Select Case fType
                    Case st120
                        .Type = esriFieldType.esriFieldTypeString
                        .DefaultValue = dstr
                    Case st119
                        .Type = esriFieldType.esriFieldTypeDouble
                        .Scale = fDec
                        .DefaultValue = dnum
                    Case st121
                        .Type = esriFieldType.esriFieldTypeInteger
                        .DefaultValue = dnum
                    Case st122
                        .Type = esriFieldType.esriFieldTypeSmallInteger
                        .DefaultValue = dnum
                End Select
            End With
            pFeatureClass.AddField(pField)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a circular arc of radius dR from pStart to pEnd, choosing between two constructions
    ''' that differ only in the third flag; any error shows a message and returns Nothing.
    ''' </summary>
    Public Function ETArc2PTangent(ByVal pStart As IPoint, ByVal pEnd As IPoint, ByVal dR As Double, ByVal pSS As ISegment) As ICircularArc
        Dim pConstructCircularArc As IConstructCircularArc
        Dim pCircularArc As ICircularArc
        Dim pSegmentCollection As ISegmentCollection
        Dim pPointOn As IPoint
        Dim pV1, pV2, pV3 As New RenveTia.etVertex
        Dim dAngle As Double

        Try
            ' Create the first Circular Arc
            pConstructCircularArc = New CircularArc
            pCircularArc = pConstructCircularArc
            pConstructCircularArc.ConstructEndPointsTangent(pStart, pEnd, True, dR)
            pSegmentCollection = New Polyline
            pSegmentCollection.AddSegment(CType(pConstructCircularArc, ESRI.ArcGIS.Geometry.ISegment))
            ' The point ET_PointAtPosition returns for 0.01 on the first arc is used to test which
            ' side the arc lies on.
            pPointOn = GeometryFunctions.ET_PointAtPosition(CType(pSegmentCollection, ESRI.ArcGIS.Geometry.IPolyline), 0.01, True)

            ' Is the Point On the Correct Side
            pV1.X = pStart.X : pV1.Y = pStart.Y
            pV2.X = pSS.FromPoint.X : pV2.Y = pSS.FromPoint.Y
            pV3.X = pPointOn.X : pV3.Y = pPointOn.Y
            ' The angle is formed by pStart, the from-point of pSS and that arc point, as
            ' GeometryFunctions.ET_Angle3Points computes it.
            dAngle = GeometryFunctions.ET_Angle3Points(pV1, pV2, pV3)

            ' Within 1 of 180 the first arc is kept, otherwise the arc with the opposite flag
            ' replaces it: 179.4 keeps the first, 170 switches. The second arc is returned without
            ' a further check.
            Select Case Math.Abs(180 - dAngle)
                Case Is > 1
                    ' Create the Other Circular Arc
                    pConstructCircularArc = New CircularArc
                    pCircularArc = pConstructCircularArc
                    pConstructCircularArc.ConstructEndPointsTangent(pStart, pEnd, False, dR)
            End Select

            ETArc2PTangent = pCircularArc
        Catch ex As Exception
            Dim i As Integer = MsgBox(Err.Description)
            ETArc2PTangent = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the polyline from its start point, keeping each segment's direction and rescaling
    ''' its length with two constants a and b found by least squares from the segments' x and y
    ''' components.
    ''' </summary>
    Public Function ET_CorrectCrandall(ByVal pPl As IPolyline) As IPolyline
        Dim pPointFrom, pPointTo As IPoint
        Dim pLine As ILine
        Dim pSeg As ISegment
        Dim pSegmentCollection As ISegmentCollection
        Dim pSegmentCollectionN As ISegmentCollection
        Dim iCount As Integer
        Dim Tot_Dist, Seg_Dist, Seg_X, Seg_Y, Denom As Double
        Dim Sum_ST_SQR, Sum_SQR_S, Sum_ST_S, Sum_D_S, Sum_D_T, Seg_Angle As Double
        Dim Tot_X_2, Tot_Y_2 As Double
        Dim a, b As Double
        Dim SegX_2, SegY_2 As Double
        Dim SegDist_2 As Double

        Try
            ' This is the existing Polyline
            pPointFrom = pPl.FromPoint
            Tot_X_2 = pPl.FromPoint.X
            Tot_Y_2 = pPl.FromPoint.Y
            pSegmentCollectionN = pPl

            ' *************** FIND a and b ***************************
            ' GET SEGMENTS from EXISTING LINE GEOMETRY

            Tot_Dist = 0
            Sum_ST_SQR = 0
            Sum_SQR_S = 0
            Sum_ST_S = 0
            Sum_D_S = 0
            Sum_D_T = 0

            ' Sums over all segments dx·dy, dy², dx², dy and dx, where dx and dy are to-point
            ' minus from-point. Each segment is cast to ILine, so a curved segment raises an
            ' exception and the function returns Nothing.
            For iCount = 0 To pSegmentCollectionN.SegmentCount - 1
                pSeg = CType(pSegmentCollectionN.Segment(iCount), ESRI.ArcGIS.Geometry.ISegment)
                Seg_Angle = ComHelper.ET_LineGetAngle(CType(pSeg, ESRI.ArcGIS.Geometry.ILine))
                Seg_Dist = pSeg.Length
                Tot_Dist = Tot_Dist + Seg_Dist


                Seg_Y = pSeg.ToPoint.Y - pSeg.FromPoint.Y
                Seg_X = pSeg.ToPoint.X - pSeg.FromPoint.X
                Sum_ST_SQR = Sum_ST_SQR + (Seg_Y * Seg_X)
                Sum_SQR_S = Sum_SQR_S + (Seg_Y * Seg_Y)
                Sum_ST_S = Sum_ST_S + (Seg_X * Seg_X)
                Sum_D_S = Sum_D_S + Seg_Y
                Sum_D_T = Sum_D_T + Seg_X
            Next

            ' Denom is Σdx²·Σdy² − (Σdx·dy)², zero when every segment is parallel to one line;
            ' segments (10,0) and (−9,0) give Σdy² = 0 and Σdx·dy = 0, so a = b = 0 and lengths
            ' stay unchanged. Otherwise a and b solve Σdx·dy·a + Σdx²·b = −Σdx and Σdy²·a +
            ' Σdx·dy·b = −Σdy.
            Denom = (Sum_ST_S * Sum_SQR_S) - (Sum_ST_SQR * Sum_ST_SQR)
            If Denom = 0 Then
                a = 0
                b = 0
            Else
                a = ((Sum_D_T * Sum_ST_SQR) - (Sum_D_S * Sum_ST_S)) / Denom
                b = ((Sum_D_S * Sum_ST_SQR) - (Sum_D_T * Sum_SQR_S)) / Denom
            End If

            ' ************** SCALE X UNITS - USING a (a = x unit scaling constant) ********
            ' ************* SCALE Y UNITS - USING b (b = y unit scaling constant) **********

            pSegmentCollection = New Polyline

            For iCount = 0 To pSegmentCollectionN.SegmentCount - 1
                pSeg = CType(pSegmentCollectionN.Segment(iCount), ESRI.ArcGIS.Geometry.ISegment)
                Seg_Angle = ComHelper.ET_LineGetAngle(CType(pSeg, ESRI.ArcGIS.Geometry.ILine))
                Seg_Dist = pSeg.Length
                Seg_Y = pSeg.ToPoint.Y - pSeg.FromPoint.Y
                Seg_X = pSeg.ToPoint.X - pSeg.FromPoint.X

                ' '******* SEGMENT LENGTHS ******************
                SegX_2 = Seg_Y * Seg_Dist * a
                SegY_2 = Seg_X * Seg_Dist * b
                SegDist_2 = Seg_Dist + (SegX_2 + SegY_2)
                ' Each new line starts where the previous one ended, beginning at the original
                ' from-point, so one segment's change shifts every later vertex.
                pLine = ET_LineFromBearing(Tot_X_2, Tot_Y_2, Seg_Angle, SegDist_2)
                pPointTo = pLine.ToPoint
                pSegmentCollection.AddSegment(CType(pLine, ESRI.ArcGIS.Geometry.ISegment))
                Tot_X_2 = pPointTo.X
                Tot_Y_2 = pPointTo.Y
            Next

            ET_CorrectCrandall = pSegmentCollection
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

End Module
End Namespace
