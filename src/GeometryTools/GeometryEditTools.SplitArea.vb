Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
''' <summary>
''' ET_InsertVertex while GeometryEditTools.vb, which holds its own body, is out of the build; that body
''' replaces this one when the file comes in.
''' </summary>
Partial Module GeometryEditTools
    ''' <summary>
    ''' Adds a vertex to the feature's shape at pPoint (with bSame the point itself, otherwise its projection
    ''' onto the shape) and writes the shape through the update cursor positioned on the feature.
    ''' pInsertPoint gets the new vertex when one is added. True unless an error occurs.
    ''' </summary>
    Public Function ET_InsertVertex(ByVal pFeatureCursor As IFeatureCursor, ByVal pFeature As IFeature, ByVal pPoint As IPoint, ByVal dSearchTol As Double, ByVal pRefresh As IInvalidArea, ByRef pInsertPoint As IPoint, ByVal bSame As Boolean) As Boolean
        Try
            Dim pCurve As IPolycurve = pFeature.ShapeCopy
            If pCurve.IsEmpty Then Return True
            pRefresh.Add(pCurve)
            Dim bSplit As Boolean, lPart As Integer, lSeg As Integer
            pCurve.SplitAtPoint(pPoint, Not bSame, False, bSplit, lPart, lSeg)
            If bSplit Then
                pInsertPoint = If(bSame, pPoint, CType(pCurve, ISegmentCollection).Segment(lSeg).FromPoint)
                pFeature.Shape = pCurve
                pFeatureCursor.UpdateFeature(pFeature)
            End If
            Return True
        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(14122))
            Return False
        End Try
    End Function
End Module
End Namespace
