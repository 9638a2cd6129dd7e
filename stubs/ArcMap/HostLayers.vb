' Host example: the layers of the map, one per shapefile, and the map-to-pixel conversion for mouse actions.
Imports ESRI.ArcGIS.ArcMapUI

Namespace ArcMapHost
    Public Module HostLayers
        Public Sub AddShapefile(app As MxApplication, path As String)
        End Sub

        Public Sub ToPixels(app As MxApplication, x As Double, y As Double, ByRef px As Integer, ByRef py As Integer)
            px = CInt(x)
            py = CInt(y)
        End Sub
    End Module
End Namespace
