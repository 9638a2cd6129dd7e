Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
''' <summary>
''' Asks for one value: the prompt says what is asked and the instruction how to answer; the user
''' types it, or, where the caller asks for a layer (b3), picks one of the map's layers.
''' </summary>
Partial Friend Class InputDialog2

    ''' <summary>
    ''' Shows the dialog at the envelope's upper-left corner and returns the typed or chosen value,
    ''' "" when cancelled. b3 offers the focus map's layer names; b1 and b2 are set by no caller and
    ''' change nothing.
    ''' </summary>
    Public Function getModalResult(ByVal sTitle As String, ByVal sPrompt As String, ByVal sDefault As String, ByVal pEnv As IEnvelope, ByVal sInstruction As String, Optional ByVal b1 As Boolean = False, Optional ByVal b2 As Boolean = False, Optional ByVal b3 As Boolean = False) As String
        Me.Text = sTitle
        Me.PromptLabel.Text = sPrompt
        Me.InstructionLabel.Text = sInstruction
        Me.InputCombo.Items.Clear()
        If b3 Then ET_AddLayerNames()
        Me.InputCombo.Text = sDefault
        If Not pEnv Is Nothing Then
            Dim pPt As IPoint = New ESRI.ArcGIS.Geometry.Point
            pPt.PutCoords(pEnv.XMin, pEnv.YMax)
            Dim iX, iY As Integer
            If New RenveTia.ETFormAtClick().ETF_RetrieveFormAtClickLoc(pPt, iX, iY, Me.Width, Me.Height) Then
                Me.Left = iX
                Me.Top = iY
            End If
        End If
        If Me.ShowDialog() <> DialogResult.OK Then Return ""
        Return Me.InputCombo.Text
    End Function

    ''' <summary>Offers the names of the focus map's layers.</summary>
    Private Sub ET_AddLayerNames()
        Dim pApp As IApplication = TryCast(AppState.hostApplication, IApplication)
        If pApp Is Nothing Then Exit Sub
        Dim pMxDoc As IMxDocument = TryCast(pApp.Document, IMxDocument)
        If pMxDoc Is Nothing Then Exit Sub
        Dim i As Integer
        For i = 0 To pMxDoc.FocusMap.LayerCount - 1
            Me.InputCombo.Items.Add(pMxDoc.FocusMap.Layer(i).Name)
        Next
    End Sub
End Class
End Namespace
