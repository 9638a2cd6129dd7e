' Stand-in for the host API (ESRI.ArcGIS.Framework, Display and Geometry): the application's coclass
' interface, the rubber-band rectangle and the geometry enumerator the graphics jobs name.
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Framework
    ''' <summary>The application object as its coclass interface names it.</summary>
    Public Interface AppRef
        Inherits IApplication
    End Interface
End Namespace

Namespace ESRI.ArcGIS.Display
    Public Interface IRubberBand
        Function TrackNew(screenDisplay As IScreenDisplay, symbol As ISymbol) As IGeometry
    End Interface

    ''' <summary>
    ''' The rectangle the user drags. The host's own mouse loop is not rebuilt: TrackNew hands back the
    ''' rectangle set in NextDrag (map units), once, or Nothing when none was dragged.
    ''' </summary>
    Public Class RubberEnvelope
        Implements IRubberBand
        Public Shared Property NextDrag As IEnvelope

        Public Function TrackNew(screenDisplay As IScreenDisplay, symbol As ISymbol) As IGeometry Implements IRubberBand.TrackNew
            Dim env As IEnvelope = NextDrag
            NextDrag = Nothing
            If env Is Nothing Then Return Nothing
            Dim result As New Envelope()
            result.PutCoords(env.XMin, env.YMin, env.XMax, env.YMax)
            result.SpatialReference = screenDisplay.DisplayTransformation.SpatialReference
            Return result
        End Function
    End Class
End Namespace

Namespace ESRI.ArcGIS.Geometry
    Public Interface IEnumGeometry
    End Interface
End Namespace
