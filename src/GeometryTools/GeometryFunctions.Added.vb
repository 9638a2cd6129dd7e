Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
''' <summary>
''' The part of GeometryFunctions in the build while GeometryFunctions.vb is not: the arc test GeometryConverter
''' calls, and ET_PgCompString, which TopologyTools calls, moved here unchanged from that file.
''' </summary>
Partial Module GeometryFunctions

    ''' <summary>
    ''' True when the geometry has a circular arc among its segments; a geometry without segments has none.
    ''' </summary>
    Public Function m_bET_IsGeometryCircularArc(ByVal pGeometry As IGeometry) As Boolean
        Dim pSegColl As ISegmentCollection = TryCast(pGeometry, ISegmentCollection)
        If pSegColl Is Nothing Then Return False
        For i As Integer = 0 To pSegColl.SegmentCount - 1
            If TypeOf pSegColl.Segment(i) Is ICircularArc Then Return True
        Next
        Return False
    End Function

    'Name: GetPolygonCompString_Examples
    'Description: Functions to extract information about a Polygon to compare polygons (i.e. when you split a polygon and want to add the pieces up, or as a filename)
    'Example 1: ET_PgCompString
    'returns a string with the centroid, area and length of a polygon

    Public Function ET_PgCompString(pPolygon As IPolygon) As String

        Dim pPointT As IPoint
        Dim pArea As IArea
        Dim dL As Double
        Dim dA As Double
        Dim s1 As String
        Dim s2 As String
        Dim str As String
        Dim s3 As String

        Try
            pArea = pPolygon
            pPointT = pArea.Centroid

            s1 = FormatNumber(pArea.Area, 10)
            s2 = FormatNumber(pPolygon.Length, 10)

            ' Fields are centroid X, Y, area and perimeter at 10 decimals, joined by ";".
            ' FormatNumber follows regional settings, so strings compare only when made under the
            ' same ones.
            str = FormatNumber(pPointT.X, 10) & ";" & FormatNumber(pPointT.Y, 10) & ";" & s1 & ";" & s2

            ET_PgCompString = str
        Catch
            ET_PgCompString = ""
        End Try

    End Function

End Module
End Namespace
