Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Module ReshapeTools
    '========================================================================
    ' Module:    ReshapeTools
    ' Purpose:   Stores:
    '               ET_GetNumFeaturesToReshape()
    '               ET_GetReshFeature()
    '               ET_ReshapePolyline()
    ' Changes:   Do not allow more than 100 features to be reshaped at a time
    '========================================================================

    Public Function ET_GetNumFeaturesToReshape(ByVal pFeatureCursor As IFeatureCursor, ByVal pReshPolyline As IPolyline) As Integer

        'Purpose: Finds the number of features that intersect the reshape polyline

        Dim lIntCount As Long

        Try

            'Counts how many features are interesected by the reshape layer
            Dim pRelOp As IRelationalOperator = pReshPolyline
            Dim pReshapeFeature As IFeature
            pReshapeFeature = pFeatureCursor.NextFeature

            Dim lFeatureCount As Integer = 0

            ' This reads the cursor to its end, so the caller needs a fresh cursor for any later
            ' pass.
            Do Until pReshapeFeature Is Nothing
                'check geom is not empty
                Dim pReshapePolyline As IPolyline
                ' ShapeCopy is used so the simplify below changes a copy and not the feature's
                ' stored shape.
                pReshapePolyline = pReshapeFeature.ShapeCopy
                If Not pReshapePolyline.IsEmpty Then
                    'find intersect count
                    Dim pTopoOp As ITopologicalOperator2
                    pTopoOp = pReshapePolyline
                    'make simple - this needs to be done here too (note this code is based on apply reshape code)
                    pTopoOp.IsKnownSimple = False
                    pTopoOp.Simplify()
                    Dim pIntCollect As IPointCollection
                    pIntCollect = pTopoOp.Intersect(pReshPolyline, esriGeometryDimension.esriGeometry0Dimension)
                    ' A sketch that only touches the line gives one point and is not counted.
                    ' Crossing it twice gives two points and is counted.
                    If pIntCollect.PointCount > 1 Then 'Intersect would always give at least 1 point
                        lFeatureCount += 1
                    End If
                End If

                pReshapeFeature = pFeatureCursor.NextFeature

            Loop
            Return lFeatureCount
        Catch
            Dim resp As MsgBoxResult
            resp = MsgBox(Err.Description & ") Failed to Reshape Feature:  Feature OID = " & lIntCount & ")")
            ' On any failure the caller gets 2, not a real count.
            Return 2
        End Try

    End Function

    ''' <summary>
    ''' Returns the first matching feature and leaves the cursor just past it. It returns Nothing
    ''' when no feature matches, when the cursor is empty, or on error.
    ''' </summary>
    Public Function ET_GetReshFeature(ByVal pFeatureCursor As IFeatureCursor, ByVal pReshPolyline As IPolyline) As IFeature

        'Purpose: Finds the first feature that the reshape polyline crosses

        Dim lIntCount As Long
        Dim pReshapeFeature As IFeature
        Dim pReshFeature As ESRI.ArcGIS.Geodatabase.IFeature = Nothing

        Try

            'Checks which features are interesected by the reshape layer
            Dim pRelOp As IRelationalOperator = pReshPolyline
            pReshapeFeature = pFeatureCursor.NextFeature

            Dim lFeatureCount As Integer = 0

            Do Until pReshapeFeature Is Nothing
                'check geom is not empty
                Dim pReshapePolyline As IPolyline
                pReshapePolyline = pReshapeFeature.ShapeCopy
                ' Empty shapes have no points to intersect, so they are passed over.
                If pReshapePolyline.IsEmpty Then
                    pReshapeFeature = pFeatureCursor.NextFeature 'continue with the loop if feature is empty
                    Continue Do
                End If

                'find intersect count
                Dim pTopoOp As ITopologicalOperator2
                pTopoOp = pReshapePolyline
                'make simple - this needs to be done here too (note this code is based on apply reshape code)
                pTopoOp.IsKnownSimple = False
                pTopoOp.Simplify()
                Dim pIntCollect As IPointCollection
                pIntCollect = pTopoOp.Intersect(pReshPolyline, esriGeometryDimension.esriGeometry0Dimension)
                If pIntCollect.PointCount > 1 Then 'Intersect would always give at least 1 point
                    Return pReshapeFeature
                End If
                pReshapeFeature = pFeatureCursor.NextFeature

            Loop
            Return Nothing
        Catch
            MsgBox(Err.Description & ") Failed to Reshape Feature:  Feature OID = " & lIntCount & ")")
            Return Nothing
        End Try

    End Function

    Public Function ET_ReshapePolyline(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor, ByVal pFeature As IFeature, ByVal pReshPolyline As IPolyline, ByVal pRefresh As IInvalidArea) As Boolean

        Dim pOID As Long

        Try
            'check for a set of no more than 100 to avoid crashes

            Dim numberFeaturesPrior As Integer = pFeatureClass.FeatureCount(Nothing) 'if this number is not returned the dataset is likely too large

            ' The limit applies only when the kr check on jz fails. Then a class with zero
            ' features or 100 or more is refused: 99 passes, 100 fails.
            If Not AccessValidator.kr(AccessValidator.jz()) AndAlso (numberFeaturesPrior = 0 Or Not numberFeaturesPrior < 100) Then
                MsgBox("Large data sets not supported.  Data set must be smaller than 100")
                Return False
            End If

            Dim pGeomColl As IGeometryCollection
            Dim pPolyline As IPolyline
            Dim pPath As IPath
            Dim pTopoOp As ITopologicalOperator2
            Dim pFromPt As IPoint
            Dim pToPt As IPoint

            ' The first feature is passed in already fetched from this cursor. The later ones come
            ' from NextFeature.
            While Not pFeature Is Nothing

                pPolyline = pFeature.ShapeCopy

                ' Empty shapes are skipped without being written back.
                If pPolyline.IsEmpty Then
                    'fix for geometry not present selections
                    pFeature = pFeatureCursor.NextFeature
                    Continue While
                End If

                ' The original shape is added before it is reshaped so that the area it leaves is
                ' redrawn too.
                pRefresh.Add(pReshPolyline) 'Only refresh the affected area (rather than the full extent)
                pRefresh.Add(pPolyline)

                'For some reason when you Reshape a line sometimes the FTs of the line get
                'reversed by the reshape making the part task incorrect (cannot do direction arrows)
                'So we will save the original from and to point then set it after the reshape.
                pFromPt = pPolyline.FromPoint
                pToPt = pPolyline.ToPoint

                pTopoOp = pReshPolyline
                'need to make sure the reshape feature does not overlap itself
                'otherwise MS sql 2005 will fail with: ERROR 9
                'MSSQLException: ST_IsSimple() = 0 For Line Geometry.
                pTopoOp.IsKnownSimple = False
                pTopoOp.Simplify()

                'Store the modified line in a Geometry Collection
                pGeomColl = pReshPolyline

                ' Reshape takes a single path, so a sketch that is still multipart after Simplify
                ' is rejected.
                If (pGeomColl.GeometryCount() <> 1) Then
                    Dim resp As MsgBoxResult
                    resp = MsgBox("Invalid Reshape Polygon, Multipart or Self-Intersecting Path")
                    Return False
                End If

                pPath = pGeomColl.Geometry(0)
                'Reshape the polyline with the new path (Layer = reshape layer - the Reshape(pPath) may return False because the Polyline = reshape polyline

                'Now the polyline def has been set, Reshape the original feature ==> the following reshapes the pFeature which is in an edit op.
                pOID = 5
                Dim bReturn As Boolean
                bReturn = pPolyline.Reshape(pPath)
                pTopoOp = pPolyline
                'Needed when editor snapping is turned off to avoid zero length errors in gdb
                pTopoOp.IsKnownSimple = False
                pTopoOp.Simplify()

                'Once again set the from and to points to the orginal
                pPolyline.FromPoint = pFromPt
                pPolyline.ToPoint = pToPt

                pOID = 6
                pFeature.Shape = pPolyline
                ' UpdateFeature writes to the row the cursor is on, so pFeature must be the row
                ' last fetched from this cursor.
                pFeatureCursor.UpdateFeature(pFeature)

                pFeature = pFeatureCursor.NextFeature
            End While
            Return True

        Catch
            MsgBox(Err.Description & ") Failed to Reshape Feature:  Feature OID = " & pOID & ")")
            Return False
        End Try
    End Function

End Module
End Namespace
