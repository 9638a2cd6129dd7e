' Modal three-field prompt: getModalResult labels and pre-fills three inputs, places the form near
' the envelope's upper-left corner when one is given, shows it owned by the host application
' window, and returns the three texts joined by commas.
Namespace GeometryTools
Friend Class MultiInputDialog
    Private m_bCancelled As Boolean
    Private m_sType As String
    Private m_bMinus As Boolean
    Private m_sType2 As String
    Private m_bMinus2 As Boolean
    Private m_sType3 As String
    Private m_bMinus3 As Boolean


    Public Function getModalResult(ByVal sTitle As String, ByVal sDefault As String, _
                                   ByVal sDefault2 As String, ByVal sDefault3 As String, _
                                   ByVal sPar As String, ByVal sPar2 As String, ByVal sPar3 As String, _
                                   ByVal sType As String, ByVal sType2 As String, ByVal sType3 As String, _
                                   ByVal bMinus As Boolean, ByVal bMinus2 As Boolean, ByVal bMinus3 As Boolean, _
                                   ByVal pEnv As ESRI.ArcGIS.Geometry.IEnvelope) As String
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

        'populate the form with data
        FirstLabel.Text = sPar
        SecondLabel.Text = sPar2
        ThirdLabel.Text = sPar3
        FirstInput.Text = sDefault
        SecondInput.Text = sDefault2
        ThirdInput.Text = sDefault3
        Text = sTitle
        ' getModalResult stores the type and minus settings in the fields but does not read them
        ' itself.
        m_sType = sType
        m_sType2 = sType2
        m_sType3 = sType3
        m_bMinus = bMinus
        m_bMinus2 = bMinus2
        m_bMinus3 = bMinus3

        Dim pApp As ESRI.ArcGIS.Framework.IApplication = AppState.hostApplication
        Dim hWnd As Int32 = pApp.hWnd
        ' Index −8 is the Win32 owner-window slot, which keeps the dialog above the host
        ' application.
        AppState.SetWindowLong(Me.Handle.ToInt32, -8, hWnd)                                'Set as owner

        ' The dialog result is not examined here, so the same joined text is returned however the
        ' form closes.
        Dim dlgResult As DialogResult = ShowDialog()

        ' Callers split on commas: "1,2,3" gives three parts, but an input that itself contains a
        ' comma, such as "1,5", adds an extra part and shifts the rest.
        Dim entry As String = FirstInput.Text & "," & SecondInput.Text & "," & ThirdInput.Text

        Close()
        Return entry

    End Function
End Class
End Namespace
