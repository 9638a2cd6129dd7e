' Shows a modal dialog with three labelled text inputs and five option buttons, then returns one
' delimited string built from its state. getModalResult fills the inputs, labels and title from
' its arguments, may move the form to a corner of the given envelope, and hands the host
' application's window handle to SetWindowLong for this form before ShowDialog. Once the dialog
' closes, it joins the three texts and the checked option's string with one separator resource,
' then closes the form.
Namespace GeometryTools
    Partial Class InputDialog5
        Private mFlag As Boolean
        Private mType1 As String
        Private mMinus1 As Boolean
        Private mType2 As String
        Private mMinus2 As Boolean
        Private mType3 As String
        Private mMinus3 As Boolean

        Public Sub New()
            InitializeComponent()
        End Sub

        'Jan 10, 2011
        Public Function getModalResult(ByVal sTitle As String, ByVal sDefault As String, ByVal sDefault2 As String, ByVal sDefault3 As String, ByVal sPar As String, ByVal sPar2 As String, ByVal sPar3 As String, ByVal sType As String, ByVal sType2 As String, ByVal sType3 As String, ByVal bMinus As Boolean, ByVal bMinus2 As Boolean, ByVal bMinus3 As Boolean, ByVal pEnv As ESRI.ArcGIS.Geometry.IEnvelope) As String
            Dim sLeft As Integer, [sTop] As Integer
            Dim sWidth As Integer
            sWidth = Me.Width
            Dim sHeight As Integer
            sHeight = Me.Height
            Dim cForm As New RenveTia.RensaVex

            ' With no envelope, or when setStartLocationAtCorner returns False, the form keeps its
            ' own Left and Top.
            If Not pEnv Is Nothing Then
                If cForm.setStartLocationAtCorner(pEnv.UpperLeft, sLeft, [sTop], sWidth, sHeight) Then
                    Me.Left = sLeft
                    Me.Top = [sTop]
                End If
            End If

            FirstInput.Text = sDefault
            SecondInput.Text = sDefault2
            ThirdInput.Text = sDefault3
            FirstLabel.Text = sPar
            SecondLabel.Text = sPar2
            ThirdLabel.Text = sPar3
            Me.Text = sTitle

            ' The type and minus flags for each input are only stored in fields here, and the
            ' returned string does not use them.
            mType1 = sType
            mMinus1 = bMinus

            mType2 = sType2
            mMinus2 = bMinus2

            mType3 = sType3
            mMinus3 = bMinus3

            Dim pid As ESRI.ArcGIS.Framework.IApplication
            pid = AppState.hostApplication

            Dim hWndArrow As Integer

            hWndArrow = pid.hWnd

            AppState.SetWindowLong(Handle.ToInt32, -8, hWndArrow)

            Dim bp As Windows.Forms.DialogResult, sdir As String
            bp = ShowDialog()
            ' The first checked option wins. With none checked, the first option's string is used,
            ' so the last field of the result is never left out.
            If FirstOption.Checked = True Then
                sdir = EmbeddedResources.GetString(34200)
            ElseIf SecondOption.Checked = True Then
                sdir = EmbeddedResources.GetString(34203)
            ElseIf ThirdOption.Checked = True Then
                sdir = EmbeddedResources.GetString(39854)
            ElseIf FourthOption.Checked = True Then
                sdir = EmbeddedResources.GetString(39866)
            ElseIf FifthOption.Checked = True Then
                sdir = EmbeddedResources.GetString(39848)
            Else
                sdir = EmbeddedResources.GetString(34200)
            End If

            ' The result is built whatever DialogResult ShowDialog returned, in the order first,
            ' second and third text, then the option string.
            getModalResult = FirstInput.Text & EmbeddedResources.GetString(11997) & SecondInput.Text & EmbeddedResources.GetString(11997) & ThirdInput.Text & EmbeddedResources.GetString(11997) & sdir
            Me.Close()
        End Function
    End Class
End Namespace
