Namespace GeometryTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class SplitAreaForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.RadioButton3 = New System.Windows.Forms.RadioButton
        Me.RadioButton4 = New System.Windows.Forms.RadioButton
        Me.firstPartOption = New System.Windows.Forms.CheckBox
        Me.txtArea = New System.Windows.Forms.TextBox
        Me.maxValue = New System.Windows.Forms.TextBox
        Me.minValue = New System.Windows.Forms.TextBox
        Me.neigang = New System.Windows.Forms.TextBox
        Me.facevalue = New System.Windows.Forms.TextBox
        Me.RadioButton1.SetBounds(8, 8, 64, 24)
        Me.RadioButton2.SetBounds(80, 8, 64, 24)
        Me.RadioButton3.SetBounds(152, 8, 64, 24)
        Me.RadioButton4.SetBounds(224, 8, 64, 24)
        Me.RadioButton1.Text = "1"
        Me.RadioButton2.Text = "2"
        Me.RadioButton3.Text = "3"
        Me.RadioButton4.Text = "4"
        Me.RadioButton1.Checked = True
        Me.firstPartOption.SetBounds(8, 36, 280, 24)
        Me.txtArea.SetBounds(8, 64, 280, 20)
        Me.maxValue.SetBounds(8, 88, 136, 20)
        Me.minValue.SetBounds(152, 88, 136, 20)
        Me.neigang.SetBounds(8, 112, 136, 20)
        Me.facevalue.SetBounds(152, 112, 136, 20)
        Me.ClientSize = New System.Drawing.Size(296, 140)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.RadioButton1, Me.RadioButton2, Me.RadioButton3, Me.RadioButton4, Me.firstPartOption, Me.txtArea, Me.maxValue, Me.minValue, Me.neigang, Me.facevalue})
    End Sub

    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents firstPartOption As System.Windows.Forms.CheckBox
    Friend WithEvents txtArea As System.Windows.Forms.TextBox
    Friend WithEvents maxValue As System.Windows.Forms.TextBox
    Friend WithEvents minValue As System.Windows.Forms.TextBox
    Friend WithEvents neigang As System.Windows.Forms.TextBox
    Friend WithEvents facevalue As System.Windows.Forms.TextBox
End Class
End Namespace
