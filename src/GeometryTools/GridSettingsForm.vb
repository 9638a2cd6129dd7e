Namespace GeometryTools
Partial Friend Class GridSettingsForm

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        ' Handlers are attached only after InitializeComponent, because the controls exist only
        ' once it has run.
        AddHandler CloseButton.Click, AddressOf CloseButton_Click
        AddHandler OkButton.Click, AddressOf OkButton_Click
        ' Both count boxes share one filter, and both offset boxes share the looser filter below.
        AddHandler RowsTextBox.KeyPress, AddressOf CountTextBox_KeyPress
        AddHandler ColsTextBox.KeyPress, AddressOf CountTextBox_KeyPress
        AddHandler RowOffsetTextBox.KeyPress, AddressOf OffsetTextBox_KeyPress
        AddHandler ColOffsetTextBox.KeyPress, AddressOf OffsetTextBox_KeyPress
    End Sub

    ''' <summary>Closes without accepting.</summary>
    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Setting DialogResult before Close lets a caller of ShowDialog tell Cancel apart from OK.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>Accepts the values and closes.</summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>Counts: digits only.</summary>
    Private Sub CountTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ' Control characters such as Backspace pass so editing still works; any other non-digit is
        ' dropped by marking the key handled.
        If Not (Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar)) Then e.Handled = True
    End Sub

    ''' <summary>Offsets: digits, a point and a minus sign.</summary>
    Private Sub OffsetTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ' Point and minus are accepted at any position, for example "-2.5".
        If Not (Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) OrElse e.KeyChar = "."c OrElse e.KeyChar = "-"c) Then e.Handled = True
    End Sub

End Class
End Namespace
