Imports ESRI.ArcGIS.Display

Namespace GeometryTools
Partial Module GraphicsDrawer
    ''' <summary>The red symbol graphics are drawn with: 9100 a marker, 9068 a hollow fill with a red outline, 9083 a line.</summary>
    Friend Function ET_CreateDrawSymbol(ByVal iKind As Integer) As ISymbol
        Select Case iKind
            Case 9100
                Return ET_CreateMarkerSymbol(255, 0, 0, 8)
            Case 9068
                Dim pFill As ISimpleFillSymbol = New SimpleFillSymbol
                pFill.Style = esriSimpleFillStyle.esriSFSHollow
                pFill.Outline = ET_CreateLineSymbol(255, 0, 0, 2)
                Return pFill
            Case Else
                Return ET_CreateLineSymbol(255, 0, 0, 2)
        End Select
    End Function

    Friend Function ET_CreateLineSymbol(ByVal iRed As Integer, ByVal iGreen As Integer, ByVal iBlue As Integer, ByVal dWidth As Double) As ISimpleLineSymbol
        Dim pSymbol As ISimpleLineSymbol = New SimpleLineSymbol
        pSymbol.Color = New RgbColor With {.Red = iRed, .Green = iGreen, .Blue = iBlue}
        pSymbol.Width = dWidth
        Return pSymbol
    End Function

    Friend Function ET_CreateMarkerSymbol(ByVal iRed As Integer, ByVal iGreen As Integer, ByVal iBlue As Integer, ByVal dSize As Double) As ISimpleMarkerSymbol
        Dim pSymbol As ISimpleMarkerSymbol = New SimpleMarkerSymbol
        pSymbol.Color = New RgbColor With {.Red = iRed, .Green = iGreen, .Blue = iBlue}
        pSymbol.Size = dSize
        Return pSymbol
    End Function
End Module
End Namespace
