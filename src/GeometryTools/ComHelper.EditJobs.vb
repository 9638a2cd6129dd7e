Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module ComHelper
    ''' <summary>True while the editor runs an edit session.</summary>
    Friend Function CheckEditor(ByVal pEditor As IEditor) As Boolean
        Return AccessValidator.ET_CheckEditing(pEditor)
    End Function

    Friend Function ET_IsEditing(ByVal pEditor As IEditor) As Boolean
        Return AccessValidator.ET_CheckEditing(pEditor)
    End Function

    ''' <summary>A one-part polyline through the points in their order, in their spatial reference.</summary>
    Friend Function GetRoutePolyLineFromMultiPoint(ByVal pPoints As IPointCollection) As IPolyline
        Dim pPolyline As IPointCollection = New Polyline
        For i As Integer = 0 To pPoints.PointCount - 1
            pPolyline.AddPoint(pPoints.Point(i))
        Next
        CType(pPolyline, IGeometry).SpatialReference = CType(pPoints, IGeometry).SpatialReference
        Return CType(pPolyline, IPolyline)
    End Function

    ''' <summary>The class's XY tolerance, the distance within which its edits treat places as one.</summary>
    Friend Function getSearchTolerance(ByVal pFeatureClass As IFeatureClass) As Double
        Return ET_XyTolerance(pFeatureClass)
    End Function

    ''' <summary>True when the line encloses no area as it is (it is not closed), so it needs a buffer to become one.</summary>
    Friend Function geoToBeBuffered(ByVal pPolyline As IPolyline) As Boolean
        Return Not pPolyline.IsClosed
    End Function

    ''' <summary>A priority for display: -2 (stored as it is, no priority) shows as "NA".</summary>
    Friend Function ET_FormatNAString(ByVal sValue As String) As String
        If IsNumeric(sValue) AndAlso CInt(sValue) = -2 Then Return "NA"
        Return sValue
    End Function

    ''' <summary>The reverse of ET_FormatNAString: "NA" gives -2.</summary>
    Friend Function ET_CheckNAString(ByVal sValue As String) As String
        If UCase(Trim(sValue)) = "NA" Then Return "-2"
        Return sValue
    End Function
End Module
End Namespace
