' Modal single-value prompt: getModalResult places the form near the envelope's upper-left corner
' when one is given, shows it owned by the host application window, and after it closes returns
' the typed text, or "N/A" when a non-"Continuous" entry is not numeric.
Namespace GeometryTools
Friend Class InputDialog4
    Private m_bCancelled As Boolean
    Private m_sType As String
    Private m_bMinus As Boolean

    Public Function getModalResult(ByVal sTitle As String, ByVal sDefault As String, ByVal sType As String, ByVal bMinus As Boolean, ByVal pEnv As ESRI.ArcGIS.Geometry.IEnvelope) As String
        Dim lX As Integer
        Dim lY As Integer
        Dim lWidth As Integer = Width
        Dim lHeight As Integer = Height

        Dim oAt As New RenveTia.ETFormAtClick
        If Not pEnv Is Nothing Then
            If oAt.ET_GetFormLocationAtClick(pEnv.UpperLeft, lX, lY, lWidth, lHeight) Then
                Left = lX
                Top = lY
            End If
        End If

        Text = sTitle
        PromptLabel.Text = sTitle
        InputText.Text = sDefault
        m_sType = sType
        m_bMinus = bMinus

        'Set the application window as owner
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = AppState.hostApplication
        Dim hWnd As Int32 = pApp.hWnd
        ' Index −8 is the Win32 owner-window slot, which keeps the dialog above the host
        ' application.
        AppState.SetWindowLong(Me.Handle.ToInt32, -8, hWnd)

        ShowDialog()
        Dim entry As String
        ' Only "Continuous" returns text unchecked; for any other type "12.5" comes back as is,
        ' while "abc" or an empty box gives "N/A".
        Select Case m_sType
            Case Is = "Continuous"
                entry = InputText.Text
            Case Else
                If IsNumeric(InputText.Text) Then
                    entry = InputText.Text
                Else
                    entry = "N/A"
                End If
        End Select

        Close()
        Return entry

    End Function

End Class
End Namespace
