Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Display

Namespace GeometryTools
Partial Module GraphicsDrawer
    ''' <summary>The red symbol graphics are drawn with: 9100 a marker, 9068 a hollow fill with a red outline, 9083 a line.</summary>
    Friend Function ET_CreateDrawSymbol(ByVal iKind As Integer) As ISymbol
        ' Any code other than 9100 or 9068, including an unknown one, falls through to the red
        ' line symbol, so callers always get a symbol back and never Nothing.
        Select Case iKind
            Case 9100
                Return ET_CreateMarkerSymbol(255, 0, 0, 8)
            Case 9068
                ' The hollow style leaves the interior undrawn, so only the outline marks the
                ' polygon. The outline comes from ET_CreateLineSymbol, so it matches the plain
                ' line graphics in colour and width.
                Dim pFill As ISimpleFillSymbol = New SimpleFillSymbol
                pFill.Style = esriSimpleFillStyle.esriSFSHollow
                pFill.Outline = ET_CreateLineSymbol(255, 0, 0, 2)
                Return pFill
            Case Else
                Return ET_CreateLineSymbol(255, 0, 0, 2)
        End Select
    End Function

    ''' <summary>
    ''' Each call builds a new symbol with its own new RgbColor, so changing one returned symbol
    ''' leaves the others as they are. Each colour component is meant to be in the range 0 to 255.
    ''' </summary>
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
    ''' <summary>
    ''' The focus map of the host's ArcMap document. The CType casts throw InvalidCastException when
    ''' the host is not an IApplication or its document is not an IMxDocument.
    ''' </summary>
    Private Function ET_FocusMap() As IMap
        Return CType(CType(AppState.hostApplication, IApplication).Document, IMxDocument).FocusMap
    End Function

    ''' <summary>
    ''' Deletes the focus map's graphics named by any of the three names (the highlights the identify
    ''' tools add) and returns how many it deleted.
    ''' </summary>
    Public Function ET_DeleteGraphicsByName(ByVal sName As String, ByVal sName2 As String, ByVal sName3 As String) As Long
        ' The focus map itself serves as the graphics container that holds the elements.
        Dim pGraphicsContainer As IGraphicsContainer = ET_FocusMap()
        ' Matches are collected during the walk and deleted afterwards, so the container is not
        ' changed while Reset/Next is still walking it.
        Dim pFound As New List(Of IElement)
        pGraphicsContainer.Reset()
        Dim pElement As IElement = pGraphicsContainer.Next
        Do While Not pElement Is Nothing
            Dim sElName As String = CType(pElement, IElementProperties).Name
            ' The match is exact and case-sensitive. OrElse stops at the first name that matches,
            ' so an element is added only once even when it matches two names.
            If sElName = sName OrElse sElName = sName2 OrElse sElName = sName3 Then pFound.Add(pElement)
            pElement = pGraphicsContainer.Next
        Loop
        For Each pElement In pFound
            pGraphicsContainer.DeleteElement(pElement)
        Next
        ' This is the number deleted, 0 when nothing matched. Nothing is redrawn here, so callers
        ' follow with ET_RefreshView.
        Return pFound.Count
    End Function

    ''' <summary>
    ''' This function and the next two only forward to ET_DeleteGraphicsByName and return its count.
    ''' </summary>
    Public Function GetREGDWORD(ByVal sName As String, ByVal sName2 As String, ByVal sName3 As String) As Long
        Return ET_DeleteGraphicsByName(sName, sName2, sName3)
    End Function

    Public Function ET_FindSnglclkWin(ByVal sName As String, ByVal sName2 As String, ByVal sName3 As String) As Long
        Return ET_DeleteGraphicsByName(sName, sName2, sName3)
    End Function

    Public Function ET_GetMarkerId(ByVal sName As String, ByVal sName2 As String, ByVal sName3 As String) As Long
        Return ET_DeleteGraphicsByName(sName, sName2, sName3)
    End Function

    ''' <summary>Redraws the graphics of the focus map after graphics were deleted.</summary>
    Public Function ET_RefreshView() As Boolean
        ' Only the graphics draw phase is invalidated, and the Nothing envelope covers the whole
        ' visible view; layers are not redrawn.
        CType(ET_FocusMap(), IActiveView).PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)
        ' The result is always True, because a failure throws instead of returning False.
        Return True
    End Function

    ''' <summary>
    ''' This function and the next two only forward to ET_RefreshView.
    ''' </summary>
    Public Function ET_FlashPointGraphic() As Boolean
        Return ET_RefreshView()
    End Function

    Public Function ET_SnglClkOff() As Boolean
        Return ET_RefreshView()
    End Function

    Public Function ET_BlinkGeometry() As Boolean
        Return ET_RefreshView()
    End Function

    ''' <summary>Deletes the focus map's selected graphics and redraws them away; False when none is selected.</summary>
    Public Function ET_DeleteSelectGraphic() As Boolean
        Dim pSelect As IGraphicsContainerSelect = ET_FocusMap()
        Dim pSelected As New List(Of IElement)
        ' The selection is copied first, so the loop's count and indices stay fixed while elements
        ' are deleted.
        For i As Integer = 0 To pSelect.ElementSelectionCount - 1
            pSelected.Add(pSelect.SelectedElement(i))
        Next
        For Each pElement As IElement In pSelected
            CType(pSelect, IGraphicsContainer).DeleteElement(pElement)
        Next
        ' AndAlso skips the refresh when nothing was selected, giving False. With 3 selected
        ' elements, 3 are deleted, the view is redrawn and the result is True.
        Return pSelected.Count > 0 AndAlso ET_RefreshView()
    End Function
End Module
End Namespace
