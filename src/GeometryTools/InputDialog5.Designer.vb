Namespace GeometryTools
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class InputDialog5
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
            If Disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(Disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Private Sub InitializeComponent()
            Me.FirstLabel = New System.Windows.Forms.Label
            Me.FirstInput = New System.Windows.Forms.TextBox
            Me.SecondLabel = New System.Windows.Forms.Label
            Me.SecondInput = New System.Windows.Forms.TextBox
            Me.ThirdLabel = New System.Windows.Forms.Label
            Me.ThirdInput = New System.Windows.Forms.TextBox
            Me.OptionGroup = New System.Windows.Forms.GroupBox
            Me.FirstOption = New System.Windows.Forms.RadioButton
            Me.SecondOption = New System.Windows.Forms.RadioButton
            Me.ThirdOption = New System.Windows.Forms.RadioButton
            Me.FourthOption = New System.Windows.Forms.RadioButton
            Me.FifthOption = New System.Windows.Forms.RadioButton
            Me.OkButton = New System.Windows.Forms.Button
            Me.FirstLabel.SetBounds(8, 8, 136, 20)
            Me.FirstInput.SetBounds(152, 8, 136, 20)
            Me.SecondLabel.SetBounds(8, 32, 136, 20)
            Me.SecondInput.SetBounds(152, 32, 136, 20)
            Me.ThirdLabel.SetBounds(8, 56, 136, 20)
            Me.ThirdInput.SetBounds(152, 56, 136, 20)
            Me.OptionGroup.SetBounds(8, 80, 280, 48)
            Me.FirstOption.SetBounds(8, 18, 48, 24)
            Me.SecondOption.SetBounds(62, 18, 48, 24)
            Me.ThirdOption.SetBounds(116, 18, 48, 24)
            Me.FourthOption.SetBounds(170, 18, 48, 24)
            Me.FifthOption.SetBounds(224, 18, 48, 24)
            Me.FirstOption.Text = "1"
            Me.SecondOption.Text = "2"
            Me.ThirdOption.Text = "3"
            Me.FourthOption.Text = "4"
            Me.FifthOption.Text = "5"
            Me.FirstOption.Checked = True
            Me.OptionGroup.Controls.AddRange(New System.Windows.Forms.Control() {Me.FirstOption, Me.SecondOption, Me.ThirdOption, Me.FourthOption, Me.FifthOption})
            Me.OkButton.SetBounds(208, 136, 80, 24)
            Me.OkButton.Text = "OK"
            Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.AcceptButton = Me.OkButton
            Me.ClientSize = New System.Drawing.Size(296, 168)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.FirstLabel, Me.FirstInput, Me.SecondLabel, Me.SecondInput, Me.ThirdLabel, Me.ThirdInput, Me.OptionGroup, Me.OkButton})
        End Sub

        Friend WithEvents FirstInput As System.Windows.Forms.TextBox
        Friend WithEvents OkButton As System.Windows.Forms.Button
        Friend WithEvents FirstLabel As System.Windows.Forms.Label
        Friend WithEvents SecondLabel As System.Windows.Forms.Label
        Friend WithEvents SecondInput As System.Windows.Forms.TextBox
        Friend WithEvents ThirdLabel As System.Windows.Forms.Label
        Friend WithEvents ThirdInput As System.Windows.Forms.TextBox
        Friend WithEvents OptionGroup As System.Windows.Forms.GroupBox
        Friend WithEvents ThirdOption As System.Windows.Forms.RadioButton
        Friend WithEvents FifthOption As System.Windows.Forms.RadioButton
        Friend WithEvents FourthOption As System.Windows.Forms.RadioButton
        Friend WithEvents SecondOption As System.Windows.Forms.RadioButton
        Friend WithEvents FirstOption As System.Windows.Forms.RadioButton
    End Class
End Namespace
