' Splits polyline features of a layer into pieces and writes the pieces back through an insert
' cursor, either at one location picked by a mode string or wherever a split polyline crosses or
' overlaps them. ET_SplitInPoint2 works on the first feature of a cursor, while
' ET_SplitWithPolyline2 works on all of them. The latter gets hit positions from
' ET_GetFeaturesToSplit2, sorts them by feature ID and hands each feature's group to
' ET_DoSplitPolylineLocal2. ET_InsertSplitFeature fills one piece's attributes from per-field
' split rules and carries running range values between pieces in a shared dictionary. After a
' successful split the original feature is deleted, and the insert cursor and buffer are released
' in Finally blocks.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Friend Module PolylineSplitter

    ''' <summary>
    ''' Splits the first feature from pFeatureCursor at the location or locations chosen by sOption.
    ''' Returns True whenever the split step ran without an exception, even when
    ''' ET_DoSplitPolylineLocal2 reports failure. A spatial reference mismatch, a multipart line or
    ''' an unusable split length returns False. pPoint is read only by the two nearest-point modes,
    ''' and pMapSRef, pEnv1 and pApp are not read here.
    ''' </summary>
    Public Function ET_SplitInPoint2(ByVal pFLayer As IFeatureLayer, _
                                   ByVal pFeatureCursor As IFeatureCursor, _
                                   ByVal pPoint As IPoint, _
                                   ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, _
                                   ByVal sOption As String, _
                                   ByVal dFuzzy As Double, _
                                   ByVal pSRef As ISpatialReference, _
                                   ByVal pMapSRef As ISpatialReference, _
                                   ByVal pEnv1 As IEnvelope, _
                                   ByVal pApp As IApplication, _
                                   ByVal bOver As Boolean, _
                        Optional ByVal dSplitLength As Double = 0.0) As Boolean
        ' Default result, so every Exit Function below returns False.
        ET_SplitInPoint2 = False


        Dim pFeature As IFeature
        Dim pInsertFeatureCursor As IFeatureCursor = Nothing
        Dim pInsertFeatureBuffer As IFeatureBuffer = Nothing
        Dim pFClass As IFeatureClass

        Dim pSplitPoint As IPoint
        Dim pMultipoint As ESRI.ArcGIS.Geometry.IPointCollection
        Dim pProx As IProximityOperator
        Dim pSplitGeometryColl As IGeometryCollection

        Dim rAr As RenveTia.etVertex()

        Dim pPolyline As ESRI.ArcGIS.Geometry.IPolyline
        Dim dPolylineLength As Double
        Dim bRes As Boolean
        Dim bEnv1 As Boolean
        Dim pSpatRef As ISpatialReference
        Dim bReturn As MsgBoxResult

        Dim pAttDic As Generic.Dictionary(Of String, AppState.attRulesX)

        Dim pPointCollection As ESRI.ArcGIS.Geometry.IPointCollection
        Dim pGeometryCollection As ESRI.ArcGIS.Geometry.IGeometryCollection

        Try

            pFClass = pFLayer.FeatureClass
            Dim iFCount As Integer
            ' The feature count matters only when AccessValidator.IsRegistered returns False:
            ' under 100 features the rules still come from ET_GetAttDic, otherwise from
            ' ET_GetDefaultAttDic.
            iFCount = pFClass.FeatureCount(Nothing)


            If AccessValidator.IsRegistered(AccessValidator.GetLicenseInfo()) Then

                pAttDic = AttributeCopier.ET_GetAttDic(pFLayer.Name)

            Else

                If iFCount < 100 Then
                    pAttDic = AttributeCopier.ET_GetAttDic(pFLayer.Name)
                Else
                    pAttDic = AttributeCopier.ET_GetDefaultAttDic(pFLayer.Name)
                End If

            End If


            '''''''
            'Polyline auswählen
            '''''''


            pFeature = pFeatureCursor.NextFeature
            ' An empty cursor leaves pFeature as Nothing, so this line throws and the Catch block
            ' returns False.
            pPolyline = pFeature.Shape
            pSpatRef = pPolyline.SpatialReference

            ' The returned bRes is not tested. The check below uses bEnv1, which starts False and
            ' changes only if this call sets it, so otherwise a message is shown and the method
            ' ends with False.
            bRes = ComHelper.frs_CompareSpatialReframes(pSRef, pSpatRef, bEnv1)

            If bEnv1 = True Then
            Else
                bReturn = MsgBox(EmbeddedResources.GetString(22386), , Nothing)
                Exit Function
            End If

            ' The line is added to the redraw area before the validity checks, so it stays in
            ' pRefresh even when a check below exits.
            pRefresh.Add(pPolyline)

            pPointCollection = pPolyline
            pGeometryCollection = pPolyline

            ' Only single-part lines are split; a polyline with two or more paths shows a message
            ' and returns False.
            If pGeometryCollection.GeometryCount <= 1 Then
            Else
                bReturn = MsgBox(EmbeddedResources.GetString(18794), , Nothing)
                Exit Function
            End If

            ' One slot holds the single split location that most modes produce; the start/end mode
            ' replaces the whole array.
            ReDim rAr(0)


            Select Case sOption


                ' Nearest-point mode: the split location is the point on the line closest to
                ' pPoint, without extending end segments, and Pos comes from
                ' ETQueryPointandDistance.
                Case EmbeddedResources.GetString(9100)
                    rAr(0) = New RenveTia.etVertex(0, 0, 0, 0)


                    pProx = pPolyline
                    pSplitPoint = pProx.ReturnNearestPoint(pPoint, esriSegmentExtension.esriNoExtension)
                    rAr(0).X = pSplitPoint.X
                    rAr(0).Y = pSplitPoint.Y
                    rAr(0).Pos = GeometryHelpers.ETQueryPointandDistance(pPolyline, pSplitPoint, esriSegmentExtension.esriNoExtension, True, EmbeddedResources.GetString(17509))

                Case EmbeddedResources.GetString(24292)

                    rAr(0) = New RenveTia.etVertex(0, 0, 0, 0)

                    ' Copying every vertex of the line into a multipoint makes ReturnNearestPoint
                    ' pick the closest existing vertex instead of a point inside a segment.
                    pMultipoint = New Multipoint
                    pMultipoint.AddPointCollection(pPointCollection)
                    pProx = pMultipoint
                    pSplitPoint = pProx.ReturnNearestPoint(pPoint, esriSegmentExtension.esriNoExtension)
                    rAr(0).X = pSplitPoint.X
                    rAr(0).Y = pSplitPoint.Y
                    rAr(0).Pos = GeometryHelpers.ETQueryPointandDistance(pPolyline, pSplitPoint, esriSegmentExtension.esriNoExtension, True, EmbeddedResources.GetString(17509))

                Case EmbeddedResources.GetString(24305)

                    rAr(0) = New RenveTia.etVertex(0, 0, 0, 0)

                    pSplitPoint = New ESRI.ArcGIS.Geometry.Point
                    ' QueryPoint with asRatio True and 0.5 gives the point halfway along the
                    ' length, so Pos is set to the ratio 0.5 directly instead of being measured.
                    pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pSplitPoint)
                    rAr(0).X = pSplitPoint.X
                    rAr(0).Y = pSplitPoint.Y
                    rAr(0).Pos = 0.5


                Case EmbeddedResources.GetString(24318)

                    ' Start/end mode takes its whole vertex array from ET_GetStartEndPoints, so
                    ' the number of split locations is whatever that helper returns.
                    rAr = GeometryHelpers.ET_GetStartEndPoints(pPolyline, False)


                Case EmbeddedResources.GetString(15503)
                    rAr(0) = New RenveTia.etVertex(0, 0, 0, 0)

                    ' Fixed-length mode turns dSplitLength into a ratio of the total length: 50 on
                    ' a 200-unit line gives 0.25, and QueryPoint returns the point a quarter of
                    ' the way along.
                    dPolylineLength = pPolyline.Length
                    Select Case dPolylineLength
                        ' A zero-length line would make the ratio a division by zero, so it is
                        ' rejected with a message first.
                        Case Is = 0
                            bReturn = MsgBox(EmbeddedResources.GetString(24341), , Nothing)
                            Return False

                        Case Else
                            ' A ratio above 1 means the requested length is longer than the line,
                            ' which shows a message and returns False. A length equal to the line
                            ' gives ratio 1, the end point.
                            If dSplitLength / dPolylineLength <= 1 Then
                            Else
                                bReturn = MsgBox(EmbeddedResources.GetString(18360), , Nothing)
                                Exit Function
                            End If

                            pSplitPoint = New ESRI.ArcGIS.Geometry.Point
                            pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, dSplitLength / dPolylineLength, True, pSplitPoint)
                            rAr(0).X = pSplitPoint.X
                            rAr(0).Y = pSplitPoint.Y
                            rAr(0).Pos = GeometryHelpers.ETQueryPointandDistance(pPolyline, pSplitPoint, esriSegmentExtension.esriNoExtension, True, EmbeddedResources.GetString(17509))
                    End Select


            End Select

            pSplitGeometryColl = New GeometryBag


            ''''''
            'Cursor starten
            ''''''

            pInsertFeatureCursor = pFClass.Insert(True)
            ' The insert cursor is opened with buffering on. Both the cursor and the buffer are
            ' released in Finally whatever the outcome.
            pInsertFeatureBuffer = pFClass.CreateFeatureBuffer

            ' The original feature is deleted only after ET_DoSplitPolylineLocal2 reports success,
            ' so a failed split leaves the source line in place here.
            bRes = ET_DoSplitPolylineLocal2(pInsertFeatureCursor, pInsertFeatureBuffer, pFeature, rAr, pAttDic, pFClass, dFuzzy, bOver)

            If bRes = True Then
                pFeature.Delete()

            End If
            ' Reached whenever no exception occurred, whatever bRes was.
            ET_SplitInPoint2 = True

        Catch ex As Exception
            ' Any exception, including one from an empty cursor or a helper, shows Err.Description
            ' with a suffix text and returns False.
            MsgBox(Err.Description & EmbeddedResources.GetString(24384))
            Return False
        Finally

            ' Runs on every path, including the early exits, where the cursor and buffer are still
            ' Nothing.
            Call ComHelper.ET_ReleaseObject(CType(pInsertFeatureCursor, Object))
            Call ComHelper.ET_ReleaseObject(CType(pInsertFeatureBuffer, Object))

        End Try

    End Function

    ''' <summary>
    ''' Writes one split piece. It sets the buffer's shape to pPolyline, fills each field listed in
    ''' updateDic from pOrigFeature by that field's split rule, inserts the buffer, and returns the
    ''' InsertFeature result, or -1 after an exception. curDic holds the running range start per
    ''' field, so the range values of successive pieces depend on earlier calls that used the same
    ''' dictionary.
    ''' </summary>
    Public Function ET_InsertSplitFeature(ByVal pInsertFeatureCursor As IFeatureCursor, _
                                    ByVal pInsertFeatureBuffer As IFeatureBuffer, _
                                    ByVal rAr() As Double, _
                                    ByVal updateDic As Generic.Dictionary(Of String, AppState.attRulesX), _
                                    ByRef curDic As Generic.Dictionary(Of String, Integer), _
                                    ByVal pOrigFeature As IFeature, _
                                    ByVal pPolyline As IPolyline, _
                                    ByVal bOver As Boolean) As Integer
        Try

            Dim count As Integer

            Dim pos1 As Integer
            Dim pos2 As Integer
            Dim distance As Double
            Dim ProT As String
            Dim ProTField As String
            Dim val As String
            Dim orProT As String
            Dim pos3 As Integer

            Dim pre As Double
            Dim gaPos As Integer
            Dim pos5 As Integer
            Dim oID As Integer
            Dim iID As Integer

            Dim pPolyLength As Double
            Dim pLength As Double
            Dim pRelation As Double

            Dim cPolyline As IPolyline
            cPolyline = pOrigFeature.Shape

            pLength = pPolyline.Length
            pPolyLength = cPolyline.Length
            ' pRelation is the piece's share of the original length: a 30-unit piece of a 120-unit
            ' line gives 0.25. It scales proportional values and range widths below.
            pRelation = pLength / pPolyLength

            pre = rAr(0)
            ' lPos equal to 1 marks the last piece. Its range end field then takes the original
            ' end value iID instead of a computed one, so rounding leaves no gap at the end.
            Dim lPos As Double = rAr(1)
            ' The buffer is reused across calls, so only the shape and the fields handled below
            ' are overwritten here; every other field keeps its earlier contents.
            pInsertFeatureBuffer.Shape = pPolyline


            For Each ProTField In updateDic.Keys
                pos1 = pInsertFeatureBuffer.Fields.FindField(ProTField)
                pos5 = pOrigFeature.Fields.FindField(ProTField)

                ' Fields missing from either the target buffer or the source feature are skipped.
                If pos1 = -1 Or pos5 = -1 Then Continue For

                With pInsertFeatureBuffer.Fields.Field(pos1)

                    ' Only editable target fields are written; non-editable ones are left as they
                    ' are.
                    Select Case .Editable

                        Case Is = True
                            val = updateDic(ProTField).split

                            Select Case val

                                ' The rule string picks one treatment: clear the field to an empty
                                ' string, hand it to ET_SetNumFieldValue, scale it by length
                                ' share, or treat it as the start of a numbered range whose end
                                ' field is named by pair.
                                Case EmbeddedResources.GetString(24476)
                                    pInsertFeatureBuffer.Value(pos1) = ""

                                Case EmbeddedResources.GetString(24487)
                                    Call ET_SetNumFieldValue(pInsertFeatureBuffer, pOrigFeature, pos5, pos1)
                                Case EmbeddedResources.GetString(14070)
                                    If IsNumeric(pOrigFeature.Value(pos5)) Then
                                        ' Proportional rule: a value of 400 on a piece with
                                        ' pRelation 0.25 becomes 100. Non-numeric values fall back
                                        ' to ET_SetNumFieldValue.
                                        pInsertFeatureBuffer.Value(pos1) = CDbl(pOrigFeature.Value(pos5)) * pRelation
                                    Else
                                        Call ET_SetNumFieldValue(pInsertFeatureBuffer, pOrigFeature, pos5, pos1)
                                    End If
                                Case Else

                                    orProT = val
                                    ProT = updateDic(ProTField).pair

                                    ' FindField returns -1 for a missing pair field, and Is <= 0
                                    ' catches that case as well as a pair field at index 0. Either
                                    ' sends only the start field to ET_SetNumFieldValue.
                                    Select Case pOrigFeature.Fields.FindField(ProT)

                                        Case Is <= 0
                                            Call ET_SetNumFieldValue(pInsertFeatureBuffer, pOrigFeature, pos5, pos1)
                                        Case Else

                                            pos3 = pInsertFeatureBuffer.Fields.FindField(ProT)
                                            pos2 = pOrigFeature.Fields.FindField(ProT)


                                            ' Range handling needs both ends to be numeric;
                                            ' otherwise the start and end fields both go through
                                            ' ET_SetNumFieldValue.
                                            If IsNumeric(pOrigFeature.Value(pos5)) And IsNumeric(pOrigFeature.Value(pos2)) Then
                                                oID = CInt(pOrigFeature.Value(pos5))
                                                iID = CInt(pOrigFeature.Value(pos2))

                                                ' Zero in curDic means no piece of this range was
                                                ' written yet, so the run starts at the original
                                                ' start value. A field missing from curDic throws,
                                                ' and the method returns -1.
                                                If curDic(ProTField) = 0 Then
                                                    curDic(ProTField) = oID
                                                End If


                                                ' distance is the width of the original range: start
                                                ' 1 and end 101 give 100.
                                                distance = Math.Abs(iID - oID)

                                                ' Ascending range (start below end) counts upward
                                                ' from curDic. Equal start and end values take the
                                                ' descending branch with distance 0.
                                                If oID < iID Then
                                                    Select Case orProT
                                                        Case EmbeddedResources.GetString(23856)
                                                            ' gaPos is the piece's share of the range, rounded
                                                            ' down to an even number under one rule string and
                                                            ' to a whole number otherwise. Distance 100 with
                                                            ' pRelation 0.25 gives 25, or 24 under the even rule
                                                            ' because 25 Mod 2 is 1.
                                                            gaPos = (CInt(distance * pRelation - (distance * pRelation) Mod 2))
                                                        Case Else
                                                            gaPos = (CInt(distance * pRelation - (distance * pRelation) Mod 1))
                                                    End Select


                                                    ' The piece covers curDic to curDic + gaPos, for
                                                    ' example 1 to 26, unless it is the last piece,
                                                    ' which ends at iID.
                                                    pInsertFeatureBuffer.Value(pos1) = curDic(ProTField)
                                                    If lPos = 1 Then
                                                        pInsertFeatureBuffer.Value(pos3) = iID
                                                    Else
                                                        pInsertFeatureBuffer.Value(pos3) = curDic(ProTField) + gaPos
                                                    End If

                                                    ' With bOver the next piece starts on this piece's
                                                    ' end value (26 in the example). Otherwise it starts
                                                    ' one past that end (27), or two past it under the
                                                    ' even rule, and is clamped so it never passes iID.
                                                    If bOver = True Then
                                                        curDic(ProTField) = curDic(ProTField) + gaPos
                                                    Else
                                                        Select Case orProT

                                                            Case EmbeddedResources.GetString(23856)
                                                                If curDic(ProTField) + gaPos + 2 > iID Then
                                                                    curDic(ProTField) = iID
                                                                Else
                                                                    curDic(ProTField) = curDic(ProTField) + gaPos + 2
                                                                End If

                                                            Case Else
                                                                If curDic(ProTField) + gaPos + 1 > iID Then
                                                                    curDic(ProTField) = iID
                                                                Else
                                                                    curDic(ProTField) = curDic(ProTField) + gaPos + 1
                                                                End If
                                                        End Select
                                                    End If
                                                Else
                                                    ' The descending range mirrors the branch above:
                                                    ' gaPos is computed the same way, the end field is
                                                    ' curDic - gaPos, and the running value steps
                                                    ' downward, clamped so it never drops below iID.
                                                    Select Case orProT
                                                        Case EmbeddedResources.GetString(23856)
                                                            gaPos = (CInt(distance * pRelation - (distance * pRelation) Mod 2))
                                                        Case Else
                                                            gaPos = (CInt(distance * pRelation - (distance * pRelation) Mod 1))
                                                    End Select


                                                    pInsertFeatureBuffer.Value(pos1) = curDic(ProTField)
                                                    If lPos = 1 Then
                                                        pInsertFeatureBuffer.Value(pos3) = iID
                                                    Else
                                                        pInsertFeatureBuffer.Value(pos3) = curDic(ProTField) - gaPos
                                                    End If

                                                    If bOver = True Then
                                                        curDic(ProTField) = curDic(ProTField) - gaPos
                                                    Else
                                                        Select Case orProT

                                                            Case EmbeddedResources.GetString(23856)
                                                                If curDic(ProTField) - gaPos - 2 < iID Then
                                                                    curDic(ProTField) = iID
                                                                Else
                                                                    curDic(ProTField) = curDic(ProTField) - gaPos - 2
                                                                End If

                                                            Case Else
                                                                If curDic(ProTField) - gaPos - 1 < iID Then
                                                                    curDic(ProTField) = iID
                                                                Else
                                                                    curDic(ProTField) = curDic(ProTField) - gaPos - 1
                                                                End If
                                                        End Select
                                                    End If
                                                End If

                                            Else
                                                Call ET_SetNumFieldValue(pInsertFeatureBuffer, pOrigFeature, pos5, pos1)
                                                Call ET_SetNumFieldValue(pInsertFeatureBuffer, pOrigFeature, pos2, pos3)
                                            End If
                                    End Select

                            End Select

                    End Select

                End With
            Next

            ' InsertFeature returns the new row's object ID, which becomes this function's result.
            count = pInsertFeatureCursor.InsertFeature(pInsertFeatureBuffer)

            Return count

        Catch ex As Exception
            ' Any error shows a message and returns -1 instead of an object ID.
            MsgBox(Err.Description & EmbeddedResources.GetString(24496))
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Splits every polyline from pFeatureCursor wherever pSplitPolyline crosses or overlaps it. It
    ''' collects the features by object ID, gets hit positions from ET_GetFeaturesToSplit2, sorts
    ''' them by feature ID, and splits each feature's group in one call to ET_DoSplitPolylineLocal2,
    ''' deleting the original on success. Returns False when nothing is hit or an exception occurs,
    ''' and True otherwise; fCount only drives the progress bar.
    ''' </summary>
    Public Function ET_SplitWithPolyline2(ByVal pFLayer As IFeatureLayer, _
                           ByVal pFeatureCursor As IFeatureCursor, _
                           ByVal pSplitPolyline As IPolyline, _
                           ByVal fCount As Integer, _
                           ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, _
                           ByVal dFuzzy As Double, _
                           ByVal bOver As Boolean) As Boolean

        Dim i As Integer
        Dim pInsertFeatureCursor As IFeatureCursor = Nothing
        Dim pInsertFeatureBuffer As IFeatureBuffer = Nothing
        Dim pFClass As IFeatureClass
        Dim pFeature As IFeature
        Dim pOrigPolyline As IPolyline
        Dim lFeatureId As Integer
        Dim ArCnt As Integer
        Dim bReturn As Boolean
        Dim orG As Double
        Dim pFDic As System.Collections.Generic.Dictionary(Of Integer, IFeature)
        Dim aFID As Integer()
        Dim pApp As IApplication
        Dim pStatusBar As IStatusBar
        Dim pStepPro As IStepProgressor
        Dim lMult As Integer
        Dim pResultVertex() As RenveTia.etVertex
        Dim rAr() As RenveTia.etVertex
        Dim lLast As Integer
        Dim sError As Integer
        Dim iRes As Integer
        Dim pAttDic As Generic.Dictionary(Of String, AppState.attRulesX)
        Dim lfe As Integer
        Dim lfx As Long
        Dim lPos As Integer

        ET_SplitWithPolyline2 = False

        Try

            ' All features use the rules from ET_GetAttDic here; no registration check or
            ' feature-count limit applies.
            pAttDic = AttributeCopier.ET_GetAttDic(pFLayer.Name)


            ''''''
            'Datenquelleninfos holen
            ''''''
            pFClass = pFLayer.FeatureClass
            ' The feature class tolerance is turned into a precision value that is passed on to
            ' ET_GetFeaturesToSplit2.
            orG = ComHelper.GetTolerance(pFClass)
            iRes = ComHelper.GetPrecision(orG)

            pApp = AppState.hostApplication
            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar

            ' lMult is an Integer, so fCount / 100 is rounded: 250 features give a step of 2, and
            ' 50 or fewer give 0.
            lMult = fCount / 100
            pStepPro.MinRange = 1
            pStepPro.MaxRange = fCount + 1
            pStepPro.StepValue = (lMult)


            ''''''
            'FeatureDic füllen
            ''''''

            pFDic = New Generic.Dictionary(Of Integer, IFeature)

            ' sError records the current stage and appears in the error message: 11 while reading
            ' features, 20 while finding and sorting hits, 22 while splitting.
            sError = 11

            ArCnt = 0
            lPos = 0
            pFeature = pFeatureCursor.NextFeature

            Do While Not pFeature Is Nothing

                ' Features with no shape or an empty shape are left out of pFDic, so they are
                ' never split. The others are added to the redraw area and keyed by OID.
                If pFeature.Shape Is Nothing Then
                Else
                    pOrigPolyline = pFeature.ShapeCopy
                    If Not pOrigPolyline.IsEmpty Then
                        pRefresh.Add(pOrigPolyline)
                        lFeatureId = pFeature.OID

                        ' A repeated OID would make Add throw, which is reported as stage 11.
                        Call pFDic.Add(lFeatureId, pFeature)
                    End If
                End If

                ' The progress bar is updated only while lPos is below fCount, so extra rows
                ' beyond fCount are still read but without further updates.
                If fCount > lPos Then
                    pStepPro.Position = lPos
                    pStepPro.Message = EmbeddedResources.GetString(22744) + Str(lPos)
                    pStepPro.Step()
                    pStepPro.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                lPos = lPos + 1

            Loop

            sError = 20

            pStepPro.Hide()

            '''''''
            'Features rausschneiden
            '''''''

            pResultVertex = ET_GetFeaturesToSplit2(pFDic, pSplitPolyline, iRes)


            ' An empty result (no crossings or overlaps) returns False before any insert cursor is
            ' opened. A Nothing result from the helper's error path makes UBound throw, which is
            ' reported as stage 20.
            If UBound(pResultVertex) < 0 Then
                Return False
            End If


            '''''''
            'Sortieren
            '''''''


            lLast = UBound(pResultVertex)

            ' Array.Sort with aFID as keys reorders pResultVertex by feature ID, so each feature's
            ' hits sit next to each other for the grouping loop. A single hit needs no sort.
            If lLast > 0 Then


                ReDim aFID(lLast)

                For i = 0 To lLast
                    If pResultVertex(i) Is Nothing Then
                        Continue For
                    Else
                        aFID(i) = pResultVertex(i).FID
                    End If
                Next

                Array.Sort(aFID, pResultVertex)
            End If


            pInsertFeatureCursor = pFClass.Insert(True)
            pInsertFeatureBuffer = pFClass.CreateFeatureBuffer
            sError = 22

            ''''''
            'Needed Recs zählen
            ''''''

            ArCnt = 0
            lLast = UBound(pResultVertex)
            ' rAr starts with room for every hit and is trimmed to the group size before each
            ' split.
            ReDim rAr(lLast)
            lPos = 0

            For i = 0 To UBound(pResultVertex)

                ' Grouping loop: lfe is the feature ID of the current group and lPos is its size.
                ' Hits with FIDs 3, 3, 7 form a group of two for feature 3, which is split when
                ' the 7 arrives. A group of one then follows for feature 7, which is split after
                ' the loop.
                Select Case i
                    Case Is = 0

                        lfe = pResultVertex(i).FID
                        rAr(lPos) = New RenveTia.etVertex(0, 0, 0, 0)
                        rAr(lPos).X = pResultVertex(i).X
                        rAr(lPos).Y = pResultVertex(i).Y
                        rAr(lPos).Pos = pResultVertex(i).Pos
                        rAr(lPos).FID = pResultVertex(i).FID
                        lPos = lPos + 1

                    Case Else

                        lfx = pResultVertex(i).FID

                        Select Case lfx
                            Case Is = lfe
                                rAr(lPos) = New RenveTia.etVertex(0, 0, 0, 0)
                                rAr(lPos).X = pResultVertex(i).X
                                rAr(lPos).Y = pResultVertex(i).Y
                                rAr(lPos).Pos = pResultVertex(i).Pos
                                rAr(lPos).FID = pResultVertex(i).FID
                                lPos = lPos + 1

                            Case Else

                                ' The group is trimmed to exactly lPos entries, so
                                ' ET_DoSplitPolylineLocal2 receives no empty slots.
                                ReDim Preserve rAr(0 To lPos - 1)
                                pFeature = pFDic(lfe)
                                bReturn = ET_DoSplitPolylineLocal2(pInsertFeatureCursor, pInsertFeatureBuffer, pFeature, rAr, pAttDic, pFClass, dFuzzy, bOver)

                                If bReturn = True Then
                                    pFeature.Delete()
                                End If
                                ' lLast becomes the upper bound needed for the hits not yet used:
                                ' three hits with a first group of two give lLast 2 - 2 = 0, one
                                ' slot.
                                lLast = lLast - lPos
                                ReDim rAr(0 To lLast)
                                lfe = pResultVertex(i).FID
                                lPos = 0


                                rAr(lPos) = New RenveTia.etVertex(0, 0, 0, 0)
                                rAr(lPos).X = pResultVertex(i).X
                                rAr(lPos).Y = pResultVertex(i).Y
                                rAr(lPos).Pos = pResultVertex(i).Pos
                                rAr(lPos).FID = pResultVertex(i).FID
                                lPos = lPos + 1

                        End Select
                End Select

            Next

            ' The last group is never closed inside the loop, so it is trimmed and split here.
            ReDim Preserve rAr(0 To lPos - 1)



            pFeature = pFDic(lfe)
            bReturn = ET_DoSplitPolylineLocal2(pInsertFeatureCursor, pInsertFeatureBuffer, pFeature, rAr, pAttDic, pFClass, dFuzzy, bOver)

            If bReturn = True Then
                pFeature.Delete()

            End If

            ET_SplitWithPolyline2 = True

        Catch ex As Exception
            ' The message includes sError so the failing stage can be identified.
            MsgBox(Err.Description & EmbeddedResources.GetString(21041) & sError & EmbeddedResources.GetString(23439))
            Return False
        Finally

            ' Released on every path, including the early return when nothing was hit.
            Call ComHelper.ET_ReleaseObject(CType(pInsertFeatureCursor, Object))
            Call ComHelper.ET_ReleaseObject(CType(pInsertFeatureBuffer, Object))

        End Try

    End Function


    ''' <summary>
    ''' Intersects pSplitPolyline with every feature in fDic and returns one etVertex per split
    ''' location, in dictionary order, each holding X, Y, the position along that feature and its
    ''' FID. Crossing points are used where any exist. A feature with none but with overlapping
    ''' stretches contributes the start and end point of each overlap instead. Returns an empty
    ''' array when nothing intersects and Nothing after an exception; iPrec is not read.
    ''' </summary>
    Public Function ET_GetFeaturesToSplit2(ByVal fDic As Generic.Dictionary(Of Integer, IFeature), _
                    ByVal pSplitPolyline As IPolyline, _
                    ByVal iPrec As Integer) As RenveTia.etVertex()

        Dim orMax As Integer
        Dim lMult As Integer
        Dim pGeometryBag As ESRI.ArcGIS.Geometry.IGeometryCollection
        Dim pStepPro As IStepProgressor
        Dim pStatusBar As IStatusBar
        Dim pApp As IApplication
        Dim pTopoOperator1 As ESRI.ArcGIS.Geometry.ITopologicalOperator
        Dim pFeature As IFeature
        Dim pPolyline As ESRI.ArcGIS.Geometry.IPolyline
        Dim pPath As ESRI.ArcGIS.Geometry.IPath
        Dim pPoint As IPoint
        Dim rAr As RenveTia.etVertex()
        Dim lFid As Integer
        Dim iRs As Integer
        Dim lCounter As Integer
        Dim lNums As Long
        Dim j As Integer
        Dim x As Integer

        ''''''
        'Progress einschalten
        ''''''

        Try

            orMax = fDic.Count

            pApp = AppState.hostApplication
            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar

            ' Same Integer rounding as in the caller: 150 features give a progress step of 2.
            lMult = orMax / 100
            pStepPro.MinRange = 1
            pStepPro.MaxRange = orMax + 1
            pStepPro.StepValue = (lMult)



            pTopoOperator1 = pSplitPolyline

            ' Starting capacity of orMax*orMax*5+1 entries, grown where one feature's hits need more,
            ' trimmed to the used count at the end; 10 features start with 501 slots.
            ReDim rAr(0 To ((orMax * orMax * 5)))

            ''''''
            'Shnittgeoms erstellen
            ''''''

            lNums = 1


            For Each lFid In fDic.Keys

                pGeometryBag = New GeometryBag

                pFeature = fDic(lFid)

                pPolyline = pFeature.ShapeCopy

                ' The 0-dimension intersection yields the points where the split line crosses or
                ' touches this feature.
                pGeometryBag = pTopoOperator1.Intersect(pPolyline, esriGeometryDimension.esriGeometry0Dimension)
                ' Before writing, the array is grown to hold twice the bag's count past iRs. That
                ' covers one vertex per point here, and the 1-dimension branch repeats the check
                ' for its two vertices per path.
                If iRs + 2 * pGeometryBag.GeometryCount > UBound(rAr) Then ReDim Preserve rAr(iRs + 2 * pGeometryBag.GeometryCount)

                ' lNums marks progress and is added to the error message: 2 after intersecting, 3
                ' while reading points, 4 after them.
                lNums = 2


                If pGeometryBag.GeometryCount > 0 Then
                    lNums = 3

                    For j = 0 To pGeometryBag.GeometryCount - 1

                        pPoint = pGeometryBag.Geometry(j)

                        rAr(iRs) = New RenveTia.etVertex(0, 0, 0, 0)
                        rAr(iRs).X = pPoint.X
                        rAr(iRs).Y = pPoint.Y
                        ' Pos is measured along the feature's own line, not along the split line.
                        rAr(iRs).Pos = GeometryHelpers.ETQueryPointandDistance(pPolyline, pPoint, esriSegmentExtension.esriNoExtension, True, EmbeddedResources.GetString(17509))
                        rAr(iRs).FID = lFid
                        iRs = iRs + 1

                    Next

                    lNums = 4

                Else

                    ' The 1-dimension intersection is tried only when there are no crossing
                    ' points. Each shared stretch adds two split locations, at its start and at
                    ' its end.
                    pGeometryBag = pTopoOperator1.Intersect(pPolyline, esriGeometryDimension.esriGeometry1Dimension)
                    If iRs + 2 * pGeometryBag.GeometryCount > UBound(rAr) Then ReDim Preserve rAr(iRs + 2 * pGeometryBag.GeometryCount)

                    If pGeometryBag.GeometryCount > 0 Then

                        For x = 0 To pGeometryBag.GeometryCount - 1

                            pPath = pGeometryBag.Geometry(x)
                            pPoint = New ESRI.ArcGIS.Geometry.Point

                            ' A new Point is created before each QueryFromPoint and QueryToPoint
                            ' call, because those calls fill the object passed in.
                            pPath.QueryFromPoint(pPoint)
                            rAr(iRs) = New RenveTia.etVertex(0, 0, 0, 0)
                            rAr(iRs).X = pPoint.X
                            rAr(iRs).Y = pPoint.Y

                            rAr(iRs).Pos = GeometryHelpers.ETQueryPointandDistance(pPolyline, pPoint, esriSegmentExtension.esriNoExtension, True, EmbeddedResources.GetString(17509))
                            rAr(iRs).FID = lFid
                            iRs = iRs + 1

                            pPoint = New ESRI.ArcGIS.Geometry.Point
                            pPath.QueryToPoint(pPoint)
                            rAr(iRs) = New RenveTia.etVertex(0, 0, 0, 0)
                            rAr(iRs).X = pPoint.X
                            rAr(iRs).Y = pPoint.Y
                            rAr(iRs).Pos = GeometryHelpers.ETQueryPointandDistance(pPolyline, pPoint, esriSegmentExtension.esriNoExtension, True, EmbeddedResources.GetString(17509))
                            rAr(iRs).FID = lFid
                            iRs = iRs + 1

                        Next

                    End If

                End If

                If orMax > lCounter Then

                    pStepPro.Position = lCounter
                    pStepPro.Message = EmbeddedResources.GetString(23558) + Str(lCounter)
                    pStepPro.Step()
                    pStepPro.Show()

                End If
            Next

            ' Trims the array to the iRs vertices written. With no hits iRs is 0, and the bounds 0
            ' To -1 give an empty array.
            ReDim Preserve rAr(0 To iRs - 1)
            pStepPro.Hide()
            Return rAr

        Catch ex As Exception
            ' After the message, which includes the stage marker lNums, Nothing is returned
            ' instead of an array.
            MsgBox(Err.Description & EmbeddedResources.GetString(24541) & lNums)
            rAr = Nothing
            Return rAr
        End Try

    End Function

End Module
End Namespace
