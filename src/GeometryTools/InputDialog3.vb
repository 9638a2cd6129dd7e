' Shows the dialog modally and returns the typed text as a Double. The form is first moved to the
' map envelope's upper-left corner when a location can be found, then given the host application's
' window as its owner. The title is used both as the caption and as the prompt.
Option Explicit On
Option Strict On

Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports RenveTia

Namespace GeometryTools
Partial Friend Class InputDialog3

    Private m_bAccepted As Boolean
    Private m_sType As String
    Private m_bMinus As Boolean

    Public Overloads Function getModalResult(ByVal sTitle As String, ByVal sDefault As String, ByVal sType As String, ByVal bMinus As Boolean, ByVal pEnv As IEnvelope) As Double
        'INPUT: Title of Box, Default Value
        'OUTPUT: Double Result or 0 if failed/cancelled
        Dim iWidth As Integer
        Dim iHeight As Integer
        iWidth = Me.Width
        iHeight = Me.Height
        Dim bRev As Boolean
        Dim iX, iY As Integer
        Dim accF As ETFormAtClick
        accF = New ETFormAtClick
        ' The form moves only when ETF_RetrieveFormAtClickLoc succeeds; otherwise it keeps its
        ' default position.
        If pEnv Is Nothing = False Then
            Dim pPT As IPoint
            pPT = pEnv.UpperLeft
            bRev = accF.ETF_RetrieveFormAtClickLoc(pPT, iX, iY, iWidth, iHeight)
            If bRev = True Then
                Me.Left = iX
                Me.Top = iY
            End If
        End If
        Me.Text = sTitle
        Me.PromptLabel.Text = sTitle
        Me.InputText.Text = sDefault
        Me.m_sType = sType
        Me.m_bMinus = bMinus
        Dim pApp As IApplication
        Dim ipApplicationInt As Integer
        pApp = CType(AppState.hostApplication, IApplication)
        ipApplicationInt = pApp.hWnd
        AppState.SetWindowLong(Me.Handle.ToInt32, -8, ipApplicationInt) ' use Windows API to change parent to ArcMap app
        Me.ShowDialog()
        Dim dReturn As Double
        ' Text is read after ShowDialog returns. For example, "2.5" gives 2.5, while "abc" or
        ' empty text gives 0, the same as a typed 0.
        If IsNumeric(InputText.Text) = True Then
            dReturn = CDbl(InputText.Text)
        Else
            dReturn = 0
        End If
        Me.Close()
        Return dReturn
    End Function
End Class
End Namespace
