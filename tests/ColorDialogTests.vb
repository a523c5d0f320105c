Imports Selrino.Builder.Controls

''' <summary>
''' xUnit builds a new instance for each Fact, so every test gets its own dialog from the field
''' initializer. Colours set in one test do not carry into another.
''' </summary>
Public Class ColorDialogTests

    Private _Dialog As New ColorDialog

    ''' <summary>
    ''' AllControls lists each control before its children, so the texts come in control-tree order,
    ''' and the tests index into this array by position.
    ''' </summary>
    Private Shared Function Texts(ByVal Parent As Control) As String()
        Return AllControls(Parent).OfType(Of TextBox)().Select(Function(t) t.Text).ToArray()
    End Function

    ''' <summary>
    ''' The panel of the mode whose first label reads Label, "R" or "H".
    ''' </summary>
    Private Shared Function ModePanel(ByVal Form As Form, ByVal Label As String) As Control
        ' Throws if no label has exactly that text; the label's parent is taken to be the mode's
        ' panel.
        Return AllControls(Form).First(Function(c) TypeOf c Is Label AndAlso c.Text = Label).Parent
    End Function

    Private Shared Sub SwitchToHsl(ByVal Form As Form)
        ' Single throws unless there is exactly one ToolStrip among the form's own controls and
        ' one button whose text is " HSL ", spaces included.
        Form.Controls.OfType(Of ToolStrip)().Single().Items.OfType(Of ToolStripButton)().Single(Function(b) b.Text = " HSL ").PerformClick()
    End Sub

    <Fact>
    Public Sub ColorSetBeforeShowing_FillsTheHexAndRgbBoxes()
        _Dialog.Color = Color.FromArgb(51, 102, 204)
        ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form)
                                                   ' 51, 102 and 204 are hex 33, 66 and CC, so the hex
                                                   ' box must read "#3366CC".
                                                   Assert.Contains("#3366CC", Texts(Form))
                                                   ' The R panel must hold exactly three boxes, in red,
                                                   ' green, blue order.
                                                   Assert.Equal({"51", "102", "204"}, Texts(ModePanel(Form, "R")))
                                                   Form.Close()
                                               End Sub)
    End Sub

    <Fact>
    Public Sub SwitchingToHsl_ShowsTheCurrentColor()
        _Dialog.Color = Color.FromArgb(255, 0, 0)
        ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form)
                                                   SwitchToHsl(Form)
                                                   ' Red shows as 0, 100, 100 here, so the HSL panel
                                                   ' uses 0–100 for its last two channels, where
                                                   ' RGBtoHSV gives 0, 255, 255.
                                                   Assert.Equal({"0", "100", "100"}, Texts(ModePanel(Form, "H")))
                                                   Form.Close()
                                               End Sub)
    End Sub

    <Fact>
    Public Sub CustomColor_ChosenFromTheListIsTheColorAfterOk()
        _Dialog.CustomColors = {Color.FromArgb(0, 128, 128), Color.FromArgb(255, 215, 0)}
        Dim Result As DialogResult = ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form)
                                                                                 ' The form must have one ToolStrip with exactly one
                                                                                 ' drop-down button, the custom colour list.
                                                                                 Dim List As ToolStripDropDownButton = Form.Controls.OfType(Of ToolStrip)().Single().Items.OfType(Of ToolStripDropDownButton)().Single()
                                                                                 List.ShowDropDown()
                                                                                 ' There is one entry for each of the two custom
                                                                                 ' colours, so item 1 is (255, 215, 0).
                                                                                 Assert.Equal(2, List.DropDownItems.Count)
                                                                                 List.DropDownItems(1).PerformClick()
                                                                                 FindButton(Form, "&Ok").PerformClick()
                                                                             End Sub)

        Assert.Equal(DialogResult.OK, Result)
        ' ToArgb compares only the channel values, whereas Color equality would also compare how
        ' the colour was created.
        Assert.Equal(Color.FromArgb(255, 215, 0).ToArgb(), _Dialog.Color.ToArgb())
    End Sub

    <Fact>
    Public Sub HueSlider_KeepsSaturationAndValue()
        _Dialog.Color = Color.FromArgb(200, 100, 50)
        ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form)
                                                   SwitchToHsl(Form)
                                                   ' The slider at Top 8 is taken as the hue slider.
                                                   ' Setting Value, unlike SetValue, raises
                                                   ' ValueChanged so the dialog reacts; 0.6 of the hue
                                                   ' range is 216 degrees.
                                                   ModePanel(Form, "H").Controls.OfType(Of Slider)().Single(Function(s) s.Top = 8).Value = 0.6F
                                                   Assert.Equal("216", Texts(ModePanel(Form, "H"))(0))
                                                   FindButton(Form, "&Ok").PerformClick()
                                               End Sub)

        Dim hsv As ColorConverter.HSV = ColorConverter.RGBtoHSV(New ColorConverter.RGB(_Dialog.Color.R, _Dialog.Color.G, _Dialog.Color.B))
        ' 216 degrees on the converter's byte scale is 216 × 255 / 360 = 153.
        Assert.Equal(153, hsv.Hue)
        ' The start colour (200, 100, 50) has max 200 and min 50, giving saturation 255 × 150 /
        ' 200 ≈ 191 and value 200. The ranges allow ±2 for rounding through the dialog.
        Assert.InRange(hsv.Saturation, 189, 193)
        Assert.InRange(hsv.Value, 198, 202)
    End Sub

    <Fact>
    Public Sub HexBox_PartialEntryKeepsItsTextAndZeroesMissingChannels()
        ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form)
                                                   ' The hex box is the only text box with MaxLength 7,
                                                   ' room for "#" and six digits.
                                                   Dim Hex As TextBox = AllControls(Form).OfType(Of TextBox)().Single(Function(t) t.MaxLength = 7)
                                                   Hex.Text = "1A"
                                                   Raise(Hex, "OnKeyUp", New KeyEventArgs(Keys.A))
                                                   ' The partial entry is not rewritten while typing,
                                                   ' yet "1A" already sets red to 26 (hex 1A), with
                                                   ' green and blue at 0.
                                                   Assert.Equal("1A", Hex.Text)
                                                   FindButton(Form, "&Ok").PerformClick()
                                               End Sub)

        Assert.Equal(Color.FromArgb(26, 0, 0).ToArgb(), _Dialog.Color.ToArgb())
    End Sub

    <Fact>
    Public Sub NumberBox_ClampsToItsRange()
        ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form)
                                                   Dim Red As TextBox = ModePanel(Form, "R").Controls.OfType(Of TextBox)().First()
                                                   Red.Text = "1.5"
                                                   Raise(Red, "OnKeyUp", New KeyEventArgs(Keys.V))
                                                   ' "1.5" rounds to "2", and below, "300" clamps to
                                                   ' 255, the top of the channel range.
                                                   Assert.Equal("2", Red.Text)
                                                   Red.Text = "300"
                                                   Raise(Red, "OnKeyUp", New KeyEventArgs(Keys.D0))
                                                   Assert.Equal("255", Red.Text)
                                                   FindButton(Form, "&Ok").PerformClick()
                                               End Sub)

        Assert.Equal(255, _Dialog.Color.R)
    End Sub

    <Fact>
    Public Sub KeyFilters_TakeShiftAndCtrlKeysByTheirKeyCode()
        ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form)
                                                   Dim Hex As TextBox = AllControls(Form).OfType(Of TextBox)().Single(Function(t) t.MaxLength = 7)
                                                   Dim Red As TextBox = ModePanel(Form, "R").Controls.OfType(Of TextBox)().First()
                                                   ' KeyCode strips the modifier bits, so Shift+A has
                                                   ' KeyCode A and Shift+D3 has KeyCode D3.
                                                   Dim ShiftA As New KeyEventArgs(Keys.Shift Or Keys.A)
                                                   Dim ShiftD3 As New KeyEventArgs(Keys.Shift Or Keys.D3)
                                                   Dim CtrlV As New KeyEventArgs(Keys.Control Or Keys.V)
                                                   Raise(Hex, "OnKeyDown", ShiftA)
                                                   Raise(Hex, "OnKeyDown", ShiftD3)
                                                   Raise(Red, "OnKeyDown", CtrlV)
                                                   ' The hex box lets Shift+A through and suppresses
                                                   ' Shift+3; the red box lets Ctrl+V through.
                                                   Assert.False(ShiftA.SuppressKeyPress)
                                                   Assert.True(ShiftD3.SuppressKeyPress)
                                                   Assert.False(CtrlV.SuppressKeyPress)
                                                   ' Closing the form ends the modal loop; no result is
                                                   ' checked.
                                                   Form.Close()
                                               End Sub)
    End Sub

End Class
