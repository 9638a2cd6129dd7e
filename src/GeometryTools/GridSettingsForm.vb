Namespace GeometryTools
Partial Friend Class GridSettingsForm

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        AddHandler CloseButton.Click, AddressOf CloseButton_Click
        AddHandler OkButton.Click, AddressOf OkButton_Click
        AddHandler RowsTextBox.KeyPress, AddressOf CountTextBox_KeyPress
        AddHandler ColsTextBox.KeyPress, AddressOf CountTextBox_KeyPress
        AddHandler RowOffsetTextBox.KeyPress, AddressOf OffsetTextBox_KeyPress
        AddHandler ColOffsetTextBox.KeyPress, AddressOf OffsetTextBox_KeyPress
    End Sub

End Class
End Namespace
