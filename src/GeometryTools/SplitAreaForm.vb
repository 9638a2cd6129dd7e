Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
''' <summary>
''' The split-by-area tool's non-modal dialog: the side to sweep from (RadioButton1-4), the area or
''' percentage asked (maxValue) with its tolerance (minValue), whether maxValue is an area of the first
''' part (firstPartOption), the clicked polygon's area (txtArea) and the area units the asked values are
''' given in and turned into (neigang, facevalue); the tool hands it its display, document and clicked point.
''' </summary>
Partial Friend Class SplitAreaForm
    Public m_display As IAppDisplay
    Public m_Document As IMxDocument
    Public mousePoint As IPoint
End Class
End Namespace
