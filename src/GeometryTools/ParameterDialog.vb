' Shows a modal dialog that collects a sub-method and up to three parameter values for one of
' three method keys, and returns them as one comma-joined string. getModalResult lays out the
' controls for the key, fills the boxes, stores each box's type and sign flag in the fields, then
' blocks in ShowDialog. While the dialog is open, ET_FilterKey filters key presses for each box,
' and every text or selection change recomputes bAllOK through ET_CheckValues. OkButton_Click
' checks again and sets bDone before closing, and checkResult builds an answer only when bDone is
' set.
Namespace GeometryTools
Partial Friend Class ParameterDialog
    ''' <summary>
    ''' Result of the latest ET_CheckValues run; only OkButton_Click acts on it.
    ''' </summary>
    Dim bAllOK As Boolean
    ''' <summary>
    ''' Set only by OkButton_Click, so closing the window any other way makes checkResult return "".
    ''' </summary>
    Dim bDone As Boolean
    ''' <summary>
    ''' Rules for each box, copied in by getModalResult: sType and bMinus govern DefaultBox1, the 2
    ''' suffix DefaultBox2 and the 3 suffix DefaultBox3, both for key filtering and for validation.
    ''' </summary>
    Dim bMinus As Boolean
    Dim sType As String
    Dim bMinus2 As Boolean
    Dim sType2 As String
    Dim bMinus3 As Boolean
    Dim sType3 As String

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        ' Every box re-validates on TextChanged and filters on KeyPress; only boxes 1 and 3 show a
        ' type hint on focus.
        AddHandler MethodComboBox.SelectedIndexChanged, AddressOf MethodComboBox_SelectedIndexChanged
        AddHandler DefaultBox1.TextChanged, AddressOf DefaultBox1_TextChanged
        AddHandler DefaultBox1.LostFocus, AddressOf DefaultBox1_LostFocus
        AddHandler DefaultBox1.GotFocus, AddressOf DefaultBox1_GotFocus
        AddHandler DefaultBox1.KeyPress, AddressOf DefaultBox1_KeyPress
        AddHandler DefaultBox2.TextChanged, AddressOf DefaultBox2_TextChanged
        AddHandler DefaultBox2.KeyPress, AddressOf DefaultBox2_KeyPress
        AddHandler DefaultBox3.TextChanged, AddressOf DefaultBox3_TextChanged
        AddHandler DefaultBox3.LostFocus, AddressOf DefaultBox3_LostFocus
        AddHandler DefaultBox3.KeyPress, AddressOf DefaultBox3_KeyPress
        AddHandler DefaultBox3.GotFocus, AddressOf DefaultBox3_GotFocus
        AddHandler OkButton.Click, AddressOf OkButton_Click
    End Sub

    ''' <summary>
    ''' The three sMethod keys choose which controls appear and fill the combo with four or six
    ''' items; bLeft presets the side option.
    ''' </summary>
    Public Function getModalResult(ByVal sTitle As String, ByVal sDefault As String, ByVal sDefault2 As String, ByVal sPar As String, ByVal sPar2 As String, ByVal sType As String, ByVal sType2 As String, ByVal bMinus As Boolean, ByVal bMinus2 As Boolean, ByVal sMethod As String, ByVal sSubMethod As String, ByVal bLeft As Boolean, ByVal sDefault3 As String, ByVal sPar3 As String, ByVal sType3 As String, ByVal bMinus3 As Boolean) As String
        Dim iW As Double
        Dim iH As Double
        iW = Me.Width
        iH = Me.Height

        ' Cleared first so that items from an earlier call do not pile up.
        MethodComboBox.Items.Clear()
        Select Case sMethod
            Case EmbeddedResources.azf(5611)
                LeftOption.Visible = False
                RightOption.Visible = False
                ParamLabel3.Visible = False
                DefaultBox3.Visible = False
                Dim n As Integer
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(82852))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84216))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84245))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84256))
                If sPar = EmbeddedResources.azf(84113) Then
                    ParamSubLabel.Visible = True
                Else
                    ParamSubLabel.Visible = False
                End If
                TypeLabel.Visible = False
            Case EmbeddedResources.azf(15415)
                TypeLabel.Visible = True
                ParamSubLabel.Visible = False
                LeftOption.Visible = True
                RightOption.Visible = True
                ParamLabel3.Visible = True
                DefaultBox3.Visible = True
                Dim n As Integer
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84263))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84286))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84305))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84330))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84349))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84370))

            Case EmbeddedResources.azf(83286)
                TypeLabel.Visible = False
                ParamSubLabel.Visible = False
                LeftOption.Visible = True
                RightOption.Visible = True
                ParamLabel3.Visible = False
                DefaultBox3.Visible = False
                Dim n As Integer
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84263))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84286))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84305))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84330))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84349))
                n = MethodComboBox.Items.Add(EmbeddedResources.azf(84370))
            ' No layout exists for other keys, so the form closes without being shown and the
            ' caller gets the same "" as a cancel.
            Case Else : Close() : Return ""

        End Select
        ' Exactly one side option ends up checked; checkResult reports LeftOption.Checked, so
        ' False there means right.
        If Not bLeft Then
            Me.RightOption.Checked = True
            Me.LeftOption.Checked = False
        Else
            Me.LeftOption.Checked = True
            Me.RightOption.Checked = False
        End If

        Me.MethodComboBox.Text = sSubMethod
        Me.Text = sTitle
        ' Each assignment raises TextChanged before the type fields below are stored, so bAllOK
        ' computed now may rest on earlier field values.
        DefaultBox1.Text = sDefault
        DefaultBox2.Text = sDefault2
        DefaultBox3.Text = sDefault3
        ParamLabel1.Text = sPar
        ParamLabel2.Text = sPar2
        ParamLabel3.Text = sPar3
        ' Me. is needed because the parameters shadow the fields of the same names; without it the
        ' fields, and so the filters and checks, would keep their old rules.
        Me.sType = sType
        Me.sType2 = sType2
        Me.sType3 = sType3
        Me.bMinus = bMinus
        Me.bMinus2 = bMinus2
        Me.bMinus3 = bMinus3
        Dim lRetval As Long
        lRetval = AppHost.SetWindowLong(Me.Handle.ToInt32, -8, AppHost.il.Handle.ToInt32)
        Me.Top = AppHost.il.Top
        Me.Left = AppHost.il.Left
        ' Blocks until OK sets DialogResult or the window is closed; the controls keep their
        ' values afterwards, and checkResult reads them.
        Me.ShowDialog()
        getModalResult = checkResult(sMethod)
        Me.Close()
    End Function

    ''' <summary>
    ''' The answer after OK: the method and the values of the boxes the method shows, then the side
    ''' (True for left) where it shows one, joined by commas; "" when the dialog was not closed by OK.
    ''' </summary>
    Private Function checkResult(ByVal sMethod As String) As String
        If Not bDone Then Return ""
        Select Case sMethod
            Case EmbeddedResources.azf(5611)
                ' Example: sub-method M with boxes 3 and 4 gives "M,3,4".
                Return MethodComboBox.Text & "," & DefaultBox1.Text & "," & DefaultBox2.Text
            Case EmbeddedResources.azf(15415)
                ' Example: M, 3, 4, 5 with the left option checked gives "M,3,4,5,True".
                Return MethodComboBox.Text & "," & DefaultBox1.Text & "," & DefaultBox2.Text & "," & DefaultBox3.Text & "," & CStr(LeftOption.Checked)
            Case EmbeddedResources.azf(83286)
                Return MethodComboBox.Text & "," & DefaultBox1.Text & "," & DefaultBox2.Text & "," & CStr(LeftOption.Checked)
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>True when the text fits its type: any text for "Continuous", else a number (negative only with bNeg).</summary>
    Private Function ET_BoxOK(ByVal sText As String, ByVal sBoxType As String, ByVal bNeg As Boolean) As Boolean
        ' Continuous skips the numeric check, even for empty text.
        If sBoxType = "Continuous" Then Return True
        If Not IsNumeric(sText) Then Return False
        ' Example: "-2.5" is numeric, but with bNeg False it fails because -2.5 < 0; with bNeg
        ' True it passes. Zero passes either way.
        Return bNeg OrElse CDbl(sText) >= 0
    End Function

    ''' <summary>bAllOK: a method is chosen and every box in use holds a value of its type (the third one only while shown).</summary>
    Private Sub ET_CheckValues()
        ' An empty combo text fails however valid the boxes are, and AndAlso stops at the first
        ' failing box.
        bAllOK = MethodComboBox.Text <> "" AndAlso ET_BoxOK(DefaultBox1.Text, sType, bMinus) AndAlso ET_BoxOK(DefaultBox2.Text, sType2, bMinus2)
        ' A hidden DefaultBox3 is ignored, as it is in the first key's layout.
        If bAllOK AndAlso DefaultBox3.Visible Then bAllOK = ET_BoxOK(DefaultBox3.Text, sType3, bMinus3)
    End Sub

    ''' <summary>Lets through what a box of its type can hold: digits, a point and, with bNeg, a minus sign; anything for "Continuous".</summary>
    Private Sub ET_FilterKey(ByVal e As KeyPressEventArgs, ByVal sBoxType As String, ByVal bNeg As Boolean)
        ' Control characters such as Backspace pass so that editing still works.
        If sBoxType = "Continuous" OrElse Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) Then Exit Sub
        ' Keys are judged one at a time, so text such as "1-2" can still be typed; ET_BoxOK
        ' rejects it afterwards.
        If e.KeyChar = "."c OrElse (bNeg AndAlso e.KeyChar = "-"c) Then Exit Sub
        ' Handled = True drops the character before it reaches the box.
        e.Handled = True
    End Sub

    Private Sub MethodComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Choosing a sub-method can turn bAllOK true, since an empty combo text fails the check.
        ET_CheckValues()
    End Sub

    Private Sub DefaultBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        ET_CheckValues()
    End Sub

    Private Sub DefaultBox2_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        ET_CheckValues()
    End Sub

    Private Sub DefaultBox3_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        ET_CheckValues()
    End Sub

    Private Sub DefaultBox1_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ET_FilterKey(e, sType, bMinus)
    End Sub

    Private Sub DefaultBox2_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ET_FilterKey(e, sType2, bMinus2)
    End Sub

    Private Sub DefaultBox3_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ET_FilterKey(e, sType3, bMinus3)
    End Sub

    ''' <summary>The hint of a box while it has the focus is its type, where one is given.</summary>
    Private Sub DefaultBox1_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        ' The tip appears just below the box, at its left edge.
        If sType <> "" Then HintToolTip.Show(sType, DefaultBox1, 0, DefaultBox1.Height)
    End Sub

    Private Sub DefaultBox1_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        HintToolTip.Hide(DefaultBox1)
    End Sub

    Private Sub DefaultBox3_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        If sType3 <> "" Then HintToolTip.Show(sType3, DefaultBox3, 0, DefaultBox3.Height)
    End Sub

    Private Sub DefaultBox3_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        HintToolTip.Hide(DefaultBox3)
    End Sub

    ''' <summary>Closes the dialog with the answer when the values are valid; otherwise it stays open.</summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Recomputed so the decision rests on the current texts and the stored types, not on a
        ' bAllOK left over from while getModalResult was filling the boxes.
        ET_CheckValues()
        If Not bAllOK Then Exit Sub
        bDone = True
        ' Setting DialogResult on a modal form closes it, and control returns to getModalResult
        ' after ShowDialog.
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
