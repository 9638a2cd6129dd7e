' Stand-in for the host API (ESRI.ArcGIS.Display): colours and symbols. Drawing is a renderer and is not
' rebuilt, so a symbol only keeps its settings.
Namespace ESRI.ArcGIS.Display
    Public Enum esriSimpleMarkerStyle
        esriSMSCircle = 0
        esriSMSSquare = 1
        esriSMSCross = 2
        esriSMSX = 3
        esriSMSDiamond = 4
    End Enum

    Public Enum esriSimpleLineStyle
        esriSLSSolid = 0
        esriSLSDash = 1
        esriSLSDot = 2
    End Enum

    Public Enum esriSimpleFillStyle
        esriSFSSolid = 0
        esriSFSNull = 1
        esriSFSHollow = 1
    End Enum

    Public Enum esriArrowMarkerStyle
        esriAMSPlain = 0
    End Enum

    Public Interface IColor
    End Interface

    Public Interface IRgbColor
        Inherits IColor
        Property Red As Integer
        Property Green As Integer
        Property Blue As Integer
    End Interface

    Public Class RgbColor
        Implements IRgbColor
        Public Property Red As Integer Implements IRgbColor.Red
        Public Property Green As Integer Implements IRgbColor.Green
        Public Property Blue As Integer Implements IRgbColor.Blue
    End Class

    Public Interface IMarkerSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Size As Double
        Property Angle As Double
    End Interface

    Public Interface ISimpleMarkerSymbol
        Inherits IMarkerSymbol
        Property Style As esriSimpleMarkerStyle
    End Interface

    Public Interface IArrowMarkerSymbol
        Inherits IMarkerSymbol
        Property Style As esriArrowMarkerStyle
    End Interface

    Public Interface ILineSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Width As Double
    End Interface

    Public Interface ISimpleLineSymbol
        Inherits ILineSymbol
        Property Style As esriSimpleLineStyle
    End Interface

    Public Interface IFillSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Outline As ILineSymbol
    End Interface

    Public Interface ISimpleFillSymbol
        Inherits IFillSymbol
        Property Style As esriSimpleFillStyle
    End Interface

    Public Class MarkerSymbolBase
        Implements IMarkerSymbol
        ''' <summary>
        ''' Color stays Nothing in this stub until it is set, whereas a new symbol in the host
        ''' already carries a default colour.
        ''' </summary>
        Public Property Color As IColor Implements IMarkerSymbol.Color
        Public Property Size As Double = 8 Implements IMarkerSymbol.Size
        Public Property Angle As Double Implements IMarkerSymbol.Angle
    End Class

    Public Class SimpleMarkerSymbol
        Inherits MarkerSymbolBase
        Implements ISimpleMarkerSymbol
        Public Property Style As esriSimpleMarkerStyle Implements ISimpleMarkerSymbol.Style
    End Class

    Public Class SimpleMarkerSymbolClass
        Inherits SimpleMarkerSymbol
    End Class

    Public Class ArrowMarkerSymbol
        Inherits MarkerSymbolBase
        Implements IArrowMarkerSymbol
        Public Property Style As esriArrowMarkerStyle Implements IArrowMarkerSymbol.Style
    End Class

    Public Class SimpleLineSymbol
        Implements ISimpleLineSymbol
        Public Property Color As IColor Implements ILineSymbol.Color
        Public Property Width As Double = 1 Implements ILineSymbol.Width
        Public Property Style As esriSimpleLineStyle Implements ISimpleLineSymbol.Style
    End Class

    Public Class SimpleFillSymbol
        Implements ISimpleFillSymbol
        Public Property Color As IColor Implements IFillSymbol.Color
        ''' <summary>
        ''' Outline stays Nothing in this stub until it is set, whereas a new fill symbol in the
        ''' host already carries a default outline line symbol.
        ''' </summary>
        Public Property Outline As ILineSymbol Implements IFillSymbol.Outline
        Public Property Style As esriSimpleFillStyle Implements ISimpleFillSymbol.Style
    End Class
End Namespace
