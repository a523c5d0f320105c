' A fixed-size dialog for picking one color, either as red, green and blue channels or as hue,
' saturation and lightness, with a hex text box, a color bar, black and white swatches and a
' drop-down of custom colors. Slider, swatch, color bar, hex box and custom color changes all go
' through ChangeColor, ChangeRgbColor or ChangeHslColor. Those pass through ChangeVisibleColor,
' which updates the preview, the hex box and the shared _SelectedColor field. They then reset the
' sliders, number boxes and gradient tracks of the visible mode. Slider handlers build the new
' color from _SelectedColor's other parts, so it must hold the last shown color. Callers set Color
' and CustomColors before showing the form; Load pushes Color into the controls, and OK or Cancel
' set DialogResult and close.
Imports Selrino.Builder.Controls
Imports System.Text
Imports System.Text.RegularExpressions

Public Class ColorDialog

    ''' <summary>
    ''' Layout sizes in pixels. The form is a fixed dialog sized once to the minimum width and
    ''' height, and _BottomTrayHeight is the strip left under the content panel for the two buttons.
    ''' </summary>
    Private Const _Padding As Integer = 12
    Private Const _LeftPadding As Integer = 24
    Private Const _ControlLeftPadding As Integer = 24
    Private Const _ButtonWidth As Integer = 76
    Private Const _ButtonHeight As Integer = 23
    Private Const _SpaceBetweenButtons As Integer = 6
    Private Const _BottomTrayHeight As Integer = 40
    Private Const _MinimumFormWidth As Integer = 320
    Private Const _MinimumFormHeight As Integer = 230
    Private Const _ColorBarHeight As Integer = 24
    Private Const _ColorPanelSize As Integer = 54
    Private Const _SmallColorBoxHeight As Integer = 11

    ''' <summary>
    ''' The system menu font, applied to the form and to the buttons, labels and text boxes built
    ''' here.
    ''' </summary>
    Private _Font As Font
    ''' <summary>
    ''' The one shared color state. It is black until the Color property sets it. The slider
    ''' handlers take the channels they do not change from it, so every change must store it through
    ''' ChangeVisibleColor.
    ''' </summary>
    Private _SelectedColor As Color
    ''' <summary>
    ''' May be Nothing; the custom colors drop-down then gets no items.
    ''' </summary>
    Private _CustomColors() As Color
    ''' <summary>
    ''' One-shot flag. HtmlValue_KeyUp sets it before ChangeColor so ChangeVisibleColor leaves the
    ''' text being typed as it is, and ChangeVisibleColor clears it on the first call that follows.
    ''' </summary>
    Private _BlockHtmlTextChange As Boolean

    Sub New()
        Me._Font = SystemInformation.MenuFont
        Me._SelectedColor = Color.Black

        'Initialize Form
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.Font = Me._Font
        Me.ShowInTaskbar = False
        Me.Text = "Select Color..."
        Me.ControlBox = False
        ' Setting Width and Height raises Resize before the buttons exist, which is why
        ' SetButtonPosition checks them for Nothing.
        Me.Width = _MinimumFormWidth
        Me.Height = _MinimumFormHeight

        'Initialize Buttons
        Me._Ok = New Button
        Me._Ok.Size = New Size(_ButtonWidth, _ButtonHeight)
        Me._Ok.Text = "&Ok"
        Me._Ok.Font = Me._Font
        AddHandler Me._Ok.Click, AddressOf Ok_Click
        Me.Controls.Add(Me._Ok)

        Me._Cancel = New Button
        Me._Cancel.Size = New Size(_ButtonWidth, _ButtonHeight)
        Me._Cancel.Text = "&Cancel"
        Me._Cancel.Font = Me._Font
        AddHandler Me._Cancel.Click, AddressOf Cancel_Click
        Me.Controls.Add(Me._Cancel)

        'Initialize content panel
        Me._Content = New Panel
        Me._Content.BackColor = SystemColors.Window
        Me._Content.Dock = DockStyle.Top
        Me._Content.Padding = New Padding(_Padding, 0, _Padding, 0)
        Me.Controls.Add(Me._Content)

        'Initialize toolbar
        Me._ToolBar = New ToolStrip
        Me._ToolBar.Dock = DockStyle.Top
        Me._ToolBarRgbButton = New ToolStripButton
        Me._ToolBarRgbButton.Text = " RGB "
        Me._ToolBarRgbButton.ToolTipText = "Show RGB (Red, Green, Blue) Mode"
        Me._ToolBarRgbButton.DisplayStyle = ToolStripItemDisplayStyle.Text
        ' RGB is the starting mode, matching _PanelRgb left visible and _PanelHsl hidden by their
        ' init methods.
        Me._ToolBarRgbButton.Checked = True
        AddHandler Me._ToolBarRgbButton.Click, AddressOf ToolbarRgbButton_Click

        ' Drives the HSL panel; the two toolbar click handlers keep its Checked state the opposite
        ' of the RGB button's.
        Me._ToolBarHsvButton = New ToolStripButton
        Me._ToolBarHsvButton.Text = " HSL "
        Me._ToolBarHsvButton.ToolTipText = "Show HSL (Hue, Saturation, Lightness) Mode"
        Me._ToolBarHsvButton.DisplayStyle = ToolStripItemDisplayStyle.Text
        Me._ToolBarHsvButton.Checked = False
        AddHandler Me._ToolBarHsvButton.Click, AddressOf ToolbarHsvButton_Click

        ' Kept as a local: its handler gets the button back through sender, so no field is needed.
        Dim ToolBarCustomColorsButton As New ToolStripDropDownButton
        ToolBarCustomColorsButton.Text = " View Custom Colors "
        ToolBarCustomColorsButton.ToolTipText = "View Custom Color List"
        ToolBarCustomColorsButton.DisplayStyle = ToolStripItemDisplayStyle.Text
        ' Hooked to DropDownOpening, so the list is rebuilt from the current CustomColors each
        ' time it is about to show.
        AddHandler ToolBarCustomColorsButton.DropDownOpening, AddressOf CustomColorsButton_Click

        Me._ToolBar.Items.Add(Me._ToolBarRgbButton)
        Me._ToolBar.Items.Add(Me._ToolBarHsvButton)
        Me._ToolBar.Items.Add(New ToolStripSeparator())
        Me._ToolBar.Items.Add(ToolBarCustomColorsButton)

        ' Leaves _BottomTrayHeight pixels under the toolbar and content for the buttons. The tool
        ' strip's height is read before the strip is added to the form.
        Me._Content.Height = Me.ClientSize.Height - _BottomTrayHeight - _ToolBar.Height
        ' Added after the content panel so that, with both docked to the top, the tool strip is
        ' laid out first and sits above the content.
        Me.Controls.Add(Me._ToolBar)

        'Init all colors
        Me.InitContent()

        'place buttons
        Me.SetButtonPosition()
    End Sub

    ''' <summary>
    ''' First step of each color change: it updates the preview and the hex text, then stores the
    ''' color. ChangeRgbColor reads the new channels back from _SelectedColor, so this call has to
    ''' come first.
    ''' </summary>
    Private Sub ChangeVisibleColor(ByVal SelectedColor As Color)
        Me._ColorPanel.BackColor = SelectedColor
        If Me._BlockHtmlTextChange = False Then
            Me._HtmlValue.Text = Me.ColorToHtml(SelectedColor)
        Else
            Me._BlockHtmlTextChange = False
        End If
        Me._SelectedColor = SelectedColor
    End Sub

    ''' <summary>
    ''' Routes a color chosen outside the sliders (load, mode switch, swatch, custom color, valid
    ''' hex) to the visible mode. BaseColor keeps the hue and saturation at full value and becomes
    ''' the bright end of the L track.
    ''' </summary>
    Private Sub ChangeColor(ByVal SelectedColor As Color)
        Dim rgb As New ColorConverter.RGB(SelectedColor.R, SelectedColor.G, SelectedColor.B)
        Dim hsv As ColorConverter.HSV = ColorConverter.RGBtoHSV(rgb)
        ' A dark red, for example, becomes its brightest red, which ChangeHslColor uses as the top
        ' end of the L track.
        hsv.Value = 255
        Dim BaseColor As Color = ColorConverter.HSVtoColor(hsv)

        ' Panel visibility is the mode switch; the toolbar handlers keep exactly one of the two
        ' panels visible.
        If Me._PanelHsl.Visible = True Then
            ' Passing SelectedColor as the brightness color makes the S track run from the color
            ' itself to its fully saturated form.
            Me.ChangeHslColor(SelectedColor, BaseColor, SelectedColor)
        Else
            Me.ChangeRgbColor(SelectedColor, True)
        End If
    End Sub

    ''' <summary>
    ''' Shows a color in RGB mode. SetSliders is False when a slider made the change, since its
    ''' thumb is already in place; other callers pass True so all three thumbs move to the new
    ''' channels.
    ''' </summary>
    Private Sub ChangeRgbColor(ByVal SelectedColor As Color, Optional ByVal SetSliders As Boolean = True)
        Me.ChangeVisibleColor(SelectedColor)

        If SetSliders Then
            ' Slider positions are fractions from 0 to 1: a channel of 51 becomes 0.2.
            Me._SliderR.SetValue(SelectedColor.R / 255)
            Me._SliderG.SetValue(SelectedColor.G / 255)
            Me._SliderB.SetValue(SelectedColor.B / 255)
        End If

        ' Reads _SelectedColor, which ChangeVisibleColor has just set to SelectedColor.
        Me._TextR.Text = _SelectedColor.R
        Me._TextG.Text = _SelectedColor.G
        Me._TextB.Text = _SelectedColor.B

        ' Each track shows one channel running from 0 to 255 with the other two held. For (200,
        ' 50, 10) the R track runs from (0, 50, 10) to (255, 50, 10).
        Dim StartColor As Color = Color.FromArgb(0, Me._SelectedColor.G, Me._SelectedColor.B)
        Dim EndColor As Color = Color.FromArgb(255, Me._SelectedColor.G, Me._SelectedColor.B)
        Me._TrackR.Reset(StartColor, EndColor)
        StartColor = Color.FromArgb(Me._SelectedColor.R, 0, Me._SelectedColor.B)
        EndColor = Color.FromArgb(Me._SelectedColor.R, 255, Me._SelectedColor.B)
        Me._TrackG.Reset(StartColor, EndColor)
        StartColor = Color.FromArgb(Me._SelectedColor.R, Me._SelectedColor.G, 0)
        EndColor = Color.FromArgb(Me._SelectedColor.R, Me._SelectedColor.G, 255)
        Me._TrackB.Reset(StartColor, EndColor)
    End Sub

    ''' <summary>
    ''' Shows a color in HSL mode. The sliders and boxes come from the color's HSV form; BaseColor
    ''' is the bright end of the L track and BrightnessColor the start of the S track.
    ''' </summary>
    Private Sub ChangeHslColor(ByVal SelectedColor As Color, ByVal BaseColor As Color, ByVal BrightnessColor As Color)
        Me.ChangeVisibleColor(SelectedColor)

        Dim rgb As New ColorConverter.RGB(SelectedColor.R, SelectedColor.G, SelectedColor.B)
        Dim hsv As ColorConverter.HSV = ColorConverter.RGBtoHSV(rgb)

        ' The converter's 0–255 values become slider fractions, which the boxes rescale to degrees
        ' and percent. A hue of 128 gives 0.502 and shows 181°; a saturation of 255 shows 100%.
        Me._SliderH.SetValue(hsv.Hue / 255)
        Me._SliderS.SetValue(hsv.Saturation / 255)
        Me._SliderL.SetValue(hsv.Value / 255)
        Me._TextH.Text = Convert.ToInt32(Me._SliderH.Value * 360!)
        Me._TextS.Text = Convert.ToInt32(Me._SliderS.Value * 100!)
        Me._TextL.Text = Convert.ToInt32(Me._SliderL.Value * 100!)

        ' The same hue and value at full saturation gives the far end of the S track.
        hsv.Saturation = 255
        Me._TrackS.Reset(BrightnessColor, ColorConverter.HSVtoColor(hsv))
        Me._TrackL.Reset(Color.Black, BaseColor)
    End Sub

    ''' <summary>
    ''' Builds both mode panels, then the color bar, the two swatches, the hex box and the preview.
    ''' Each later control is placed from an edge of one made before it, so the creation order
    ''' matters.
    ''' </summary>
    Private Sub InitContent()
        Me.InitRgbControls()
        Me.InitHslControls()

        Me._ColorBar = New NewColorBar
        Me._ColorBar.Size = New Size(255, _ColorBarHeight)
        ' y = 96 puts the bar just below both 80-pixel mode panels, which start at y = 12.
        Me._ColorBar.Location = New Point(_LeftPadding, 96)
        AddHandler Me._ColorBar.ColorSelected, AddressOf ColorBar_ColorSelected
        Me._Content.Controls.Add(Me._ColorBar)

        Me._WhiteColorPanel = New ColorPanel
        Me._WhiteColorPanel.BackColor = Color.White
        Me._WhiteColorPanel.Size = New Size(_SmallColorBoxHeight, _SmallColorBoxHeight)
        ' The bar spans x = 24 to 279, so this swatch starts one pixel later at 280, level with
        ' the bar's top.
        Me._WhiteColorPanel.Location = New Point(Me._ColorBar.Right + 1, Me._ColorBar.Top)
        Me._WhiteColorPanel.Cursor = Cursors.Hand
        AddHandler Me._WhiteColorPanel.Click, AddressOf SmallColorBox_Click
        Me._Content.Controls.Add(Me._WhiteColorPanel)

        Me._BlackColorPanel = New ColorPanel
        Me._BlackColorPanel.BackColor = Color.Black
        Me._BlackColorPanel.Size = New Size(_SmallColorBoxHeight, _SmallColorBoxHeight)
        ' Two 11-pixel swatches with a 2-pixel gap span 24 pixels, the height of the bar.
        Me._BlackColorPanel.Location = New Point(Me._WhiteColorPanel.Left, Me._WhiteColorPanel.Bottom + 2)
        Me._BlackColorPanel.Cursor = Cursors.Hand
        AddHandler Me._BlackColorPanel.Click, AddressOf SmallColorBox_Click
        Me._Content.Controls.Add(Me._BlackColorPanel)

        Me._HtmlValue = New TextBox
        Me._HtmlValue.Width = _ColorPanelSize
        Me._HtmlValue.MinimumSize = New Size(_ColorPanelSize, 0)
        ' Right-aligned with the white swatch and 6 pixels above the bar; Height here is the text
        ' box's font-based default.
        Me._HtmlValue.Location = New Point(Me._WhiteColorPanel.Right - Me._HtmlValue.Width, Me._ColorBar.Top - 6 - Me._HtmlValue.Height)
        Me._HtmlValue.Font = Me._Font
        ' Room for '#' plus six hex digits.
        Me._HtmlValue.MaxLength = 7
        AddHandler Me._HtmlValue.KeyUp, AddressOf HtmlValue_KeyUp
        AddHandler Me._HtmlValue.LostFocus, AddressOf HtmlValue_LostFocus
        AddHandler Me._HtmlValue.KeyDown, AddressOf HtmlValue_KeyDown


        Me._ColorPanel = New ColorPanel
        Me._ColorPanel.Size = New Size(_ColorPanelSize, _ColorPanelSize)
        ' The preview's right edge lines up with the black swatch's right edge.
        Me._ColorPanel.Location = New Point(Me._BlackColorPanel.Right - _ColorPanelSize, _Padding)
        Me._Content.Controls.Add(Me._ColorPanel)

        Me._Content.Controls.Add(Me._HtmlValue)
    End Sub

    ''' <summary>
    ''' Builds the HSL panel on the same grid as the RGB one. Each row has a track, a slider just
    ''' under it, a letter label, a number box at x = 136 and a unit label at x = 168, with rows 24
    ''' pixels apart.
    ''' </summary>
    Private Sub InitHslControls()
        Me._PanelHsl = New Panel
        ' Hidden at start because the dialog opens in RGB mode.
        Me._PanelHsl.Visible = False
        Me._PanelHsl.Size = New Size(190, 80)
        Me._PanelHsl.Location = New Point(_LeftPadding, _Padding)

        ' The hue row uses a ColorTrackBar, whose ends are never reset here; S and L use
        ' GradientTrackBar, which the handlers reset as the color changes.
        Me._TrackH = New ColorTrackBar
        Me._TrackH.Size = New Size(104, 8)
        Me._TrackH.Location = New Point(16, 0)
        Me._TrackS = New GradientTrackBar
        Me._TrackS.Size = New Size(104, 8)
        Me._TrackS.Location = New Point(16, 24)
        Me._TrackL = New GradientTrackBar
        Me._TrackL.Size = New Size(104, 8)
        Me._TrackL.Location = New Point(16, 48)
        Me._PanelHsl.Controls.Add(Me._TrackH)
        Me._PanelHsl.Controls.Add(Me._TrackS)
        Me._PanelHsl.Controls.Add(Me._TrackL)

        ' Each slider is 5 pixels wider than its track, starts 3 pixels to its left and sits 8
        ' pixels down, just under the 8-pixel track.
        Me._SliderH = New Slider
        Me._SliderH.Size = New Size(109, 9)
        Me._SliderH.Location = New Point(13, 8)
        AddHandler Me._SliderH.ValueChanged, AddressOf Me.SliderH_ValueChanged
        Me._SliderS = New Slider
        Me._SliderS.Size = New Size(109, 9)
        Me._SliderS.Location = New Point(13, 32)
        AddHandler Me._SliderS.ValueChanged, AddressOf Me.SliderS_ValueChanged
        Me._SliderL = New Slider
        Me._SliderL.Size = New Size(109, 9)
        Me._SliderL.Location = New Point(13, 56)
        AddHandler Me._SliderL.ValueChanged, AddressOf Me.SliderL_ValueChanged
        Me._PanelHsl.Controls.Add(Me._SliderH)
        Me._PanelHsl.Controls.Add(Me._SliderS)
        Me._PanelHsl.Controls.Add(Me._SliderL)

        Me._LabelH = New Label
        Me._LabelH.Font = Me._Font
        Me._LabelH.Text = "H"
        Me._LabelH.Size = New Size(10, 16)
        Me._LabelH.Location = New Point(0, 0)
        Me._LabelS = New Label
        Me._LabelS.Font = Me._Font
        Me._LabelS.Text = "S"
        Me._LabelS.Size = New Size(10, 16)
        Me._LabelS.Location = New Point(0, 24)
        Me._LabelL = New Label
        Me._LabelL.Font = Me._Font
        Me._LabelL.Text = "L"
        Me._LabelL.Size = New Size(10, 16)
        Me._LabelL.Location = New Point(0, 48)
        Me._PanelHsl.Controls.Add(Me._LabelH)
        Me._PanelHsl.Controls.Add(Me._LabelS)
        Me._PanelHsl.Controls.Add(Me._LabelL)

        Me._TextH = New TextBox
        Me._TextH.Font = Me._Font
        Me._TextH.Size = New Size(32, 18)
        Me._TextH.Location = New Point(136, 0)
        ' All six number boxes share NumberBox_KeyDown for key filtering; each has its own KeyUp
        ' handler that knows its range.
        AddHandler Me._TextH.KeyDown, AddressOf Me.NumberBox_KeyDown
        AddHandler Me._TextH.KeyUp, AddressOf Me.TextH_KeyUp
        Me._TextS = New TextBox
        Me._TextS.Font = Me._Font
        Me._TextS.Size = New Size(32, 18)
        Me._TextS.Location = New Point(136, 24)
        AddHandler Me._TextS.KeyDown, AddressOf Me.NumberBox_KeyDown
        AddHandler Me._TextS.KeyUp, AddressOf Me.TextS_KeyUp
        Me._TextL = New TextBox
        Me._TextL.Font = Me._Font
        Me._TextL.Size = New Size(32, 18)
        Me._TextL.Location = New Point(136, 48)
        AddHandler Me._TextL.KeyDown, AddressOf Me.NumberBox_KeyDown
        AddHandler Me._TextL.KeyUp, AddressOf Me.TextL_KeyUp
        Me._PanelHsl.Controls.Add(Me._TextH)
        Me._PanelHsl.Controls.Add(Me._TextS)
        Me._PanelHsl.Controls.Add(Me._TextL)

        Me._TextLabelH = New Label
        Me._TextLabelH.Font = Me._Font
        Me._TextLabelH.Size = New Size(16, 16)
        Me._TextLabelH.Location = New Point(168, 0)
        Me._TextLabelH.Text = " °"
        Me._TextLabelS = New Label
        Me._TextLabelS.Font = Me._Font
        Me._TextLabelS.Size = New Size(18, 18)
        Me._TextLabelS.Location = New Point(168, 24)
        Me._TextLabelS.Text = "%"
        Me._TextLabelL = New Label
        Me._TextLabelL.Font = Me._Font
        Me._TextLabelL.Size = New Size(18, 18)
        Me._TextLabelL.Location = New Point(168, 48)
        Me._TextLabelL.Text = "%"
        Me._PanelHsl.Controls.Add(Me._TextLabelH)
        Me._PanelHsl.Controls.Add(Me._TextLabelS)
        Me._PanelHsl.Controls.Add(Me._TextLabelL)

        Me._Content.Controls.Add(Me._PanelHsl)
    End Sub

    ''' <summary>
    ''' RGB panel, visible at start, with the same row layout as the HSL panel and a
    ''' GradientTrackBar on every row.
    ''' </summary>
    Private Sub InitRgbControls()
        Me._PanelRgb = New Panel
        Me._PanelRgb.Size = New Size(170, 80)
        Me._PanelRgb.Location = New Point(_LeftPadding, _Padding)

        Me._TrackR = New GradientTrackBar
        Me._TrackR.Size = New Size(104, 8)
        Me._TrackR.Location = New Point(16, 0)
        Me._TrackG = New GradientTrackBar
        Me._TrackG.Size = New Size(104, 8)
        Me._TrackG.Location = New Point(16, 24)
        Me._TrackB = New GradientTrackBar
        Me._TrackB.Size = New Size(104, 8)
        Me._TrackB.Location = New Point(16, 48)
        Me._PanelRgb.Controls.Add(Me._TrackR)
        Me._PanelRgb.Controls.Add(Me._TrackG)
        Me._PanelRgb.Controls.Add(Me._TrackB)

        Me._SliderR = New Slider
        Me._SliderR.Size = New Size(109, 9)
        Me._SliderR.Location = New Point(13, 8)
        AddHandler Me._SliderR.ValueChanged, AddressOf Me.SliderR_ValueChanged
        Me._SliderG = New Slider
        Me._SliderG.Size = New Size(109, 9)
        Me._SliderG.Location = New Point(13, 32)
        AddHandler Me._SliderG.ValueChanged, AddressOf Me.SliderG_ValueChanged
        Me._SliderB = New Slider
        Me._SliderB.Size = New Size(109, 9)
        Me._SliderB.Location = New Point(13, 56)
        AddHandler Me._SliderB.ValueChanged, AddressOf Me.SliderB_ValueChanged
        Me._PanelRgb.Controls.Add(Me._SliderR)
        Me._PanelRgb.Controls.Add(Me._SliderG)
        Me._PanelRgb.Controls.Add(Me._SliderB)

        Me._LabelR = New Label
        Me._LabelR.Font = Me._Font
        Me._LabelR.Text = "R"
        Me._LabelR.Size = New Size(10, 16)
        Me._LabelR.Location = New Point(0, 0)
        Me._LabelG = New Label
        Me._LabelG.Font = Me._Font
        Me._LabelG.Text = "G"
        Me._LabelG.Size = New Size(10, 16)
        Me._LabelG.Location = New Point(0, 24)
        Me._LabelB = New Label
        Me._LabelB.Font = Me._Font
        Me._LabelB.Text = "B"
        Me._LabelB.Size = New Size(10, 16)
        Me._LabelB.Location = New Point(0, 48)
        Me._PanelRgb.Controls.Add(Me._LabelR)
        Me._PanelRgb.Controls.Add(Me._LabelG)
        Me._PanelRgb.Controls.Add(Me._LabelB)

        Me._TextR = New TextBox
        Me._TextR.Font = Me._Font
        Me._TextR.Size = New Size(32, 18)
        Me._TextR.Location = New Point(136, 0)
        AddHandler Me._TextR.KeyDown, AddressOf Me.NumberBox_KeyDown
        AddHandler Me._TextR.KeyUp, AddressOf Me.TextR_KeyUp
        Me._TextG = New TextBox
        Me._TextG.Font = Me._Font
        Me._TextG.Size = New Size(32, 18)
        Me._TextG.Location = New Point(136, 24)
        AddHandler Me._TextG.KeyDown, AddressOf Me.NumberBox_KeyDown
        AddHandler Me._TextG.KeyUp, AddressOf Me.TextG_KeyUp
        Me._TextB = New TextBox
        Me._TextB.Font = Me._Font
        Me._TextB.Size = New Size(32, 18)
        Me._TextB.Location = New Point(136, 48)
        AddHandler Me._TextB.KeyDown, AddressOf Me.NumberBox_KeyDown
        AddHandler Me._TextB.KeyUp, AddressOf Me.TextB_KeyUp
        Me._PanelRgb.Controls.Add(Me._TextR)
        Me._PanelRgb.Controls.Add(Me._TextG)
        Me._PanelRgb.Controls.Add(Me._TextB)

        Me._Content.Controls.Add(Me._PanelRgb)
    End Sub

    ''' <summary>
    ''' Clamps the box to 0–360 first, so the parse below sees a whole number or empty text. Typing
    ''' 180 moves the hue slider to 0.5.
    ''' </summary>
    Private Sub TextH_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Me.NumberBox_KeyUp(sender, 0, 360)

        Dim Zahl As String = CType(sender, TextBox).Text

        If Not (Zahl.Equals(String.Empty)) Then
            Me._SliderH.Value = Convert.ToInt32(Zahl) / 360
        End If
    End Sub

    ''' <summary>
    ''' Same flow for saturation on a 0–100 scale: 25 gives 0.25.
    ''' </summary>
    Private Sub TextS_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Me.NumberBox_KeyUp(sender, 0, 100)

        Dim Zahl As String = CType(sender, TextBox).Text

        If Not (Zahl.Equals(String.Empty)) Then
            Me._SliderS.Value = Convert.ToInt32(Zahl) / 100
        End If
    End Sub

    ''' <summary>
    ''' Lightness uses the same 0–100 scale as saturation.
    ''' </summary>
    Private Sub TextL_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Me.NumberBox_KeyUp(sender, 0, 100)

        Dim Zahl As String = CType(sender, TextBox).Text
        If Not (Zahl.Equals(String.Empty)) Then
            Me._SliderL.Value = Convert.ToInt32(Zahl) / 100
        End If
    End Sub

    ''' <summary>
    ''' Channel boxes use 0–255: 51 gives 0.2.
    ''' </summary>
    Private Sub TextR_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Me.NumberBox_KeyUp(sender, 0, 255)

        Dim Zahl As String = CType(sender, TextBox).Text

        If Not (Zahl.Equals(String.Empty)) Then
            Me._SliderR.Value = Convert.ToInt32(Zahl) / 255
        End If
    End Sub

    Private Sub TextG_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Me.NumberBox_KeyUp(sender, 0, 255)

        Dim Zahl As String = CType(sender, TextBox).Text

        If Not (Zahl.Equals(String.Empty)) Then
            Me._SliderG.Value = Convert.ToInt32(Zahl) / 255
        End If
    End Sub

    Private Sub TextB_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Me.NumberBox_KeyUp(sender, 0, 255)

        Dim Zahl As String = CType(sender, TextBox).Text

        If Not (Zahl.Equals(String.Empty)) Then
            Me._SliderB.Value = Convert.ToInt32(Zahl) / 255
        End If
    End Sub

    ''' <summary>
    ''' Runs before the caller parses the text. Non-numeric text becomes MinValue and numbers
    ''' are clamped to [MinValue, MaxValue], e.g. "400" with max 360 becomes "360", and rounded
    ''' to whole numbers. Empty text is left alone so the user can keep typing.
    ''' </summary>
    Private Sub NumberBox_KeyUp(ByVal sender As TextBox, ByVal MinValue As Integer, ByVal MaxValue As Integer)
        If sender.Text.Equals(String.Empty) Then
            Exit Sub
        End If

        If Not IsNumeric(sender.Text) Then
            sender.Text = MinValue
        End If
        If CDbl(sender.Text) < MinValue Then
            sender.Text = MinValue
        End If
        If CDbl(sender.Text) > MaxValue Then
            sender.Text = MaxValue
        End If
        ' A pasted decimal such as "1.5" is rounded to a whole number, which the callers parse.
        If Not Integer.TryParse(sender.Text, Nothing) Then
            sender.Text = CInt(sender.Text)
        End If
    End Sub

    ''' <summary>
    ''' Filters keys for the number boxes by setting SuppressKeyPress. Navigation and delete keys
    ''' pass untouched. Other keys are judged by Chr(e.KeyCode), the character for the key code, not
    ''' the typed character. NumPad0 has its own branch because its code, 96, is not a digit
    ''' character and would fail the digit pattern.
    ''' </summary>
    Private Sub NumberBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Left Then
            'nothing
        ElseIf e.KeyCode = Keys.Right Then
            'nothing
        ElseIf e.KeyCode = Keys.Back Then
            'nothing
        ElseIf e.KeyCode = Keys.Delete Then
            'nothing
        ElseIf e.KeyCode = Keys.Control Then
            'nothing
        ElseIf e.KeyCode = Keys.ControlKey Then
            'nothing
        ElseIf e.KeyCode = Keys.NumPad0 Then
            'nothing
        ElseIf e.Modifiers = Keys.ShiftKey Or e.Modifiers = Keys.Shift Then
            ' With only Shift held no key is let through, so the shifted symbols on the digit row
            ' cannot be typed.
            e.SuppressKeyPress = True
        ElseIf e.Modifiers = Keys.ControlKey Or e.Modifiers = Keys.Control Then
            Dim CopyPaste As New Regex("^c?v?x?C?V?X?")
            If Not CopyPaste.IsMatch(Chr(e.KeyCode)) Then
                e.SuppressKeyPress = True
            End If
        Else
            ' Chr(e.KeyCode) maps the top-row digit keys (codes 48–57) to "0"–"9". Any key
            ' whose code is not a digit character fails this one-character match.
            Dim Number As New Regex("^[0-9]?[0-9]?[0-9]?$")
            If Not Number.IsMatch(Chr(e.KeyCode)) Then
                e.SuppressKeyPress = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Key filter for the hex box. Editing keys and the modifier keys themselves pass; otherwise
    ''' Chr(e.KeyCode) must be a hex digit. Letter keys report upper-case codes, so 'a' and 'A' both
    ''' arrive as 'A'.
    ''' </summary>
    Private Sub HtmlValue_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Left Then
            'nothing
        ElseIf e.KeyCode = Keys.Right Then
            'nothing
        ElseIf e.KeyCode = Keys.Back Then
            'nothing
        ElseIf e.KeyCode = Keys.Delete Then
            'nothing
        ElseIf e.KeyCode = Keys.Control Then
            'nothing
        ElseIf e.KeyCode = Keys.ControlKey Then
            'nothing
        ElseIf e.KeyCode = Keys.Shift Then
            'nothing
        ElseIf e.KeyCode = Keys.ShiftKey Then
            'nothing
        ElseIf e.KeyCode = Keys.NumPad0 Then
            'nothing
        ElseIf e.Modifiers = Keys.ControlKey Or e.Modifiers = Keys.Control Then
            Dim CopyPaste As New Regex("^c?v?x?C?V?X?")
            If Not CopyPaste.IsMatch(Chr(e.KeyCode)) Then
                e.SuppressKeyPress = True
            End If
        ElseIf e.Modifiers = Keys.ShiftKey Or e.Modifiers = Keys.Shift Then
            ' Shift+3 arrives as '3' and is refused, so '#' cannot be typed; the hex patterns
            ' treat it as optional.
            Dim ShiftLetter As New Regex("^[a-fA-F]+$")
            If Not ShiftLetter.IsMatch(Chr(e.KeyCode)) Then
                e.SuppressKeyPress = True
            End If
        Else
            Dim LetterNumber As New Regex("^[a-fA-F0-9]+$")
            If Not LetterNumber.IsMatch(Chr(e.KeyCode)) Then
                e.SuppressKeyPress = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the hex text as soon as it forms a color. The pattern takes two, four or six hex
    ''' digits with an optional '#'; three or five digits do not match.
    ''' </summary>
    Private Sub HtmlValue_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim HtmlColor As New Regex("^#?([0-9a-fA-F]{2})([0-9a-fA-F]{2})?([0-9a-fA-F]{2})?$")
        Dim AllowedCharacters As New Regex("^[a-zA-Z0-9]+$")

        If AllowedCharacters.IsMatch(Asc(CStr(e.KeyValue))) Then
            ' A match such as '#1A2B' goes to HtmlToColor, giving (26, 43, 0). The flag keeps
            ' ChangeColor from rewriting that text to '#1A2B00' while it is being typed.
            If HtmlColor.IsMatch(Me._HtmlValue.Text) Then
                Me._BlockHtmlTextChange = True
                Me.ChangeColor(HtmlToColor(Me._HtmlValue.Text))
            Else
                ' Partial text such as '#1A2' leaves the stored color alone and shows it in the
                ' preview again.
                Me._ColorPanel.BackColor = Me._SelectedColor
            End If
        End If
    End Sub

    Private Sub HtmlValue_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim HtmlColor As New Regex("^#?([0-9a-f]{2})([0-9a-f]{2})?([0-9a-f]{2})?$")

        ' Text such as '#1A2' is reset to the hex of _SelectedColor when focus leaves the box.
        If Not HtmlColor.IsMatch(Me._HtmlValue.Text) Then
            Me._HtmlValue.Text = Me.ColorToHtml(Me._SelectedColor)
        End If
    End Sub

    ''' <summary>
    ''' Fills the button's drop-down with one swatch per custom color each time it opens. With no
    ''' custom colors the list is empty and does not open; choosing a swatch selects its color.
    ''' </summary>
    Private Sub CustomColorsButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' sender is the drop-down button itself, since this handler is wired only to its
        ' DropDownOpening event.
        Dim Button As ToolStripDropDownButton = CType(sender, ToolStripDropDownButton)
        ' Cleared first so reopening does not add a second copy of the list.
        Button.DropDownItems.Clear()
        If Me._CustomColors Is Nothing Then Exit Sub

        For Each CustomColor As Color In Me._CustomColors
            ' A 16×16 bitmap filled with the color is the item image; the item text is the color's
            ' hex form.
            Dim Swatch As New Bitmap(16, 16)
            Using g As Graphics = Graphics.FromImage(Swatch)
                g.Clear(CustomColor)
            End Using
            Dim Item As ToolStripItem = Button.DropDownItems.Add(Me.ColorToHtml(CustomColor), Swatch)
            ' Choosing an item goes through ChangeColor, so it lands in whichever mode is visible.
            AddHandler Item.Click, Sub() Me.ChangeColor(CustomColor)
        Next
    End Sub

    ''' <summary>
    ''' Switches to HSL mode. Clicking the button that is already checked does nothing, so one mode
    ''' stays selected.
    ''' </summary>
    Private Sub ToolbarHsvButton_Click(ByVal Sender As Object, ByVal e As EventArgs)
        If Me._ToolBarHsvButton.Checked = True Then
            Exit Sub
        End If

        ' Flipping the RGB check and deriving the HSL one from it keeps the two opposite; each
        ' panel's visibility then follows its button.
        Me._ToolBarRgbButton.Checked = Not (Me._ToolBarRgbButton.Checked)
        Me._ToolBarHsvButton.Checked = Not (Me._ToolBarRgbButton.Checked)
        Me._PanelRgb.Visible = Me._ToolBarRgbButton.Checked
        Me._PanelHsl.Visible = Me._ToolBarHsvButton.Checked
        ' Hands the current color to the mode now shown.
        Me.ChangeColor(Me._SelectedColor)
    End Sub

    ''' <summary>
    ''' Same flow as ToolbarHsvButton_Click, switching to RGB mode.
    ''' </summary>
    Private Sub ToolbarRgbButton_Click(ByVal Sender As Object, ByVal e As EventArgs)
        If Me._ToolBarRgbButton.Checked = True Then
            Exit Sub
        End If
        Me._ToolBarRgbButton.Checked = Not (Me._ToolBarRgbButton.Checked)
        Me._ToolBarHsvButton.Checked = Not (Me._ToolBarRgbButton.Checked)
        Me._PanelRgb.Visible = Me._ToolBarRgbButton.Checked
        Me._PanelHsl.Visible = Me._ToolBarHsvButton.Checked
        ' Hands the current color to the mode now shown.
        Me.ChangeColor(Me._SelectedColor)
    End Sub

    ''' <summary>
    ''' Slider fraction to channel: CInt rounds half to even, so 0.5 gives 127.5 and then 128. The
    ''' other two channels come from _SelectedColor.
    ''' </summary>
    Private Sub SliderR_ValueChanged(ByVal Value As Single)
        Dim SelectedColor As Color = Color.FromArgb(CInt(Value * 255!), Me._SelectedColor.G, Me._SelectedColor.B)
        Me.ChangeRgbColor(SelectedColor, False)
    End Sub

    Private Sub SliderG_ValueChanged(ByVal Value As Single)
        Dim SelectedColor As Color = Color.FromArgb(Me._SelectedColor.R, CInt(Value * 255!), Me._SelectedColor.B)
        Me.ChangeRgbColor(SelectedColor, False)
    End Sub

    Private Sub SliderB_ValueChanged(ByVal Value As Single)
        Dim SelectedColor As Color = Color.FromArgb(Me._SelectedColor.R, Me._SelectedColor.G, CInt(Value * 255!))
        Me.ChangeRgbColor(SelectedColor, False)
    End Sub

    ''' <summary>
    ''' In HSL mode hue, saturation and value are all rebuilt from the slider positions, with
    ''' Value standing for the L slider. The moved slider's box shows its new degrees or percent.
    ''' </summary>
    Private Sub SliderH_ValueChanged(ByVal Value As Single)
        Dim rgb As New ColorConverter.RGB(Me._SelectedColor.R, Me._SelectedColor.G, Me._SelectedColor.B)
        Dim hsv As ColorConverter.HSV = ColorConverter.RGBtoHSV(rgb)

        ' Slider fractions go back to the converter's 0–255 scale; the hue box then shows degrees,
        ' e.g. 0.25 shows 90.
        hsv.Hue = CInt(Value * 255!)
        hsv.Saturation = CInt(Me._SliderS.Value * 255.0!)
        hsv.Value = CInt(Me._SliderL.Value * 255.0!)

        Me.ChangeVisibleColor(ColorConverter.HSVtoColor(hsv))
        Me._TextH.Text = Convert.ToInt32(Value * 360!)

        ' The L track's bright end is this hue and saturation at full value.
        hsv.Value = 255
        Me._TrackL.Reset(Color.Black, ColorConverter.HSVtoColor(hsv))
        ' The S track's end is this hue fully saturated at the current lightness; its start color
        ' is kept.
        hsv.Value = CInt(Me._SliderL.Value * 255!)
        hsv.Saturation = 255
        Me._TrackS.Reset(Me._TrackS.StartColor, ColorConverter.HSVtoColor(hsv))
    End Sub

    ''' <summary>
    ''' Rebuilds the color from the three sliders and refreshes the L track's bright end; the S
    ''' track is not touched.
    ''' </summary>
    Private Sub SliderS_ValueChanged(ByVal Value As Single)
        Dim rgb As New ColorConverter.RGB(Me._SelectedColor.R, Me._SelectedColor.G, Me._SelectedColor.B)
        Dim hsv As ColorConverter.HSV = ColorConverter.RGBtoHSV(rgb)

        hsv.Hue = CInt(Me._SliderH.Value * 255!)
        hsv.Saturation = CInt(Value * 255!)
        hsv.Value = CInt(Me._SliderL.Value * 255.0!)

        Me.ChangeVisibleColor(ColorConverter.HSVtoColor(hsv))
        Me._TextS.Text = Convert.ToInt32(Value * 100!)

        hsv.Value = 255
        Me._TrackL.Reset(Color.Black, ColorConverter.HSVtoColor(hsv))
    End Sub

    ''' <summary>
    ''' Rebuilds the color from the sliders, then gives both ends of the S track the new value. The
    ''' start keeps its own hue and saturation; the end is fully saturated.
    ''' </summary>
    Private Sub SliderL_ValueChanged(ByVal Value As Single)
        Dim rgb As New ColorConverter.RGB(Me._SelectedColor.R, Me._SelectedColor.G, Me._SelectedColor.B)
        Dim hsv As ColorConverter.HSV = ColorConverter.RGBtoHSV(rgb)

        hsv.Hue = CInt(Me._SliderH.Value * 255!)
        hsv.Saturation = CInt(Me._SliderS.Value * 255.0!)
        hsv.Value = CInt(Value * 255!)

        Me.ChangeVisibleColor(ColorConverter.HSVtoColor(hsv))
        Me._TextL.Text = Convert.ToInt32(Value * 100!)

        hsv.Saturation = 255
        ' Converts the S track's current start so that only its value changes and its hue and
        ' saturation stay.
        rgb = New ColorConverter.RGB(Me._TrackS.StartColor.R, Me._TrackS.StartColor.G, Me._TrackS.StartColor.B)
        Dim converted As ColorConverter.HSV = ColorConverter.RGBtoHSV(rgb)
        converted.Value = hsv.Value
        Me._TrackS.Reset(ColorConverter.HSVtoColor(converted), ColorConverter.HSVtoColor(hsv))
    End Sub

    ''' <summary>
    ''' Shared by the white and black swatches; the clicked panel's BackColor is the chosen color.
    ''' </summary>
    Private Sub SmallColorBox_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ChangeColor(CType(sender, ColorPanel).BackColor)
    End Sub

    ''' <summary>
    ''' Raised by the color bar with the picked color plus a base and a brightness color. Unlike in
    ''' ChangeColor, these two come from the bar and are not derived here.
    ''' </summary>
    Private Sub ColorBar_ColorSelected(ByVal ActualColor As System.Drawing.Color, ByVal BaseColor As System.Drawing.Color, ByVal BrightnessColor As System.Drawing.Color)
        If Me._PanelHsl.Visible = True Then
            Me.ChangeHslColor(ActualColor, BaseColor, BrightnessColor)
        Else
            Me.ChangeRgbColor(ActualColor, True)
        End If
    End Sub

    ''' <summary>
    ''' Pushes the Color property's value, black by default, into the controls once the form loads;
    ''' at that point the RGB panel is the visible one.
    ''' </summary>
    Private Sub ColorDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.ChangeColor(Me._SelectedColor)
    End Sub

    ''' <summary>
    ''' Draws a light line one pixel below the top of the bottom tray, separating the button area
    ''' from the content panel above.
    ''' </summary>
    Private Sub Form_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        Dim y As Integer = Me.ClientSize.Height - _BottomTrayHeight
        e.Graphics.DrawLine(SystemPens.ControlLightLight, 0, y + 1, Me.ClientSize.Width, y + 1)
    End Sub

    ''' <summary>
    ''' Keeps the buttons in the bottom-right corner whenever the client area changes.
    ''' </summary>
    Private Sub Form_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        Me.SetButtonPosition()
    End Sub

    Private Sub Ok_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Right-aligns Cancel inside _Padding margins and puts OK 6 pixels to its left. For a client
    ''' area 300 wide, Cancel starts at x = 300 − 12 − 76 = 212 and OK at 212 − 76 − 6 = 130.
    ''' </summary>
    Private Sub SetButtonPosition()
        If Me._Cancel Is Nothing OrElse Me._Ok Is Nothing Then
            Exit Sub
        End If

        Me._Cancel.Top = Me.ClientSize.Height - _Padding - Me._Cancel.Height
        Me._Cancel.Left = Me.ClientSize.Width - _Padding - Me._Cancel.Width
        Me._Ok.Top = Me._Cancel.Top
        Me._Ok.Left = Me._Cancel.Left - Me._Ok.Width - _SpaceBetweenButtons
    End Sub

    ''' <summary>
    ''' Read it after the dialog closes with OK to get the choice. The setter only stores the value
    ''' and the controls pick it up in ColorDialog_Load, so set it before showing the form.
    ''' </summary>
    Public Property Color() As Color
        Get
            Return Me._SelectedColor
        End Get
        Set(ByVal value As Color)
            Me._SelectedColor = value
        End Set
    End Property

    ''' <summary>
    ''' The colors listed by the View Custom Colors button.
    ''' </summary>
    Public Property CustomColors() As Color()
        Get
            Return Me._CustomColors
        End Get
        Set(ByVal value As Color())
            ' Read each time the drop-down opens, so a new array shows on the next opening.
            Me._CustomColors = value
        End Set
    End Property

    ''' <summary>
    ''' ColorTranslator.ToHtml returns a name for named colors, e.g. 'Black' for Color.Black. Those
    ''' names are rebuilt as '#' plus two hex digits per channel, giving '#000000'.
    ''' </summary>
    Private Function ColorToHtml(ByVal c As Color) As String
        Dim s As String = System.Drawing.ColorTranslator.ToHtml(c)

        If Not s.StartsWith("#") Then
            Dim t As New StringBuilder
            t.Append("#")
            t.Append(Me.ToHex(c.R))
            t.Append(Me.ToHex(c.G))
            t.Append(Me.ToHex(c.B))
            s = t.ToString()
        End If

        Return s
    End Function

    ''' <summary>
    ''' Accepts the two-, four- or six-digit forms matched in HtmlValue_KeyUp, with or without '#'.
    ''' Missing pairs stay 0: '#FF' gives (255, 0, 0) and '1A2B' gives (26, 43, 0).
    ''' </summary>
    Private Function HtmlToColor(ByVal HtmlColor As String) As Color
        If HtmlColor.Contains("#") Then
            HtmlColor = HtmlColor.Replace("#", String.Empty)
        End If

        Dim red As Integer
        Dim green As Integer
        Dim blue As Integer

        If HtmlColor.Length >= 2 Then
            red = Convert.ToInt32(HtmlColor.Substring(0, 2), 16)
        End If
        If HtmlColor.Length >= 4 Then
            green = Convert.ToInt32(HtmlColor.Substring(2, 2), 16)
        End If
        If HtmlColor.Length = 6 Then
            blue = Convert.ToInt32(HtmlColor.Substring(4, 2), 16)
        End If

        Dim c As Color = Color.FromArgb(red, green, blue)

        Return c
    End Function

    ''' <summary>
    ''' Hex adds no leading zero, so an odd-length result is padded: 5 becomes '05', while 255 stays
    ''' 'FF'.
    ''' </summary>
    Private Function ToHex(ByVal Number As Integer) As String
        Dim s As String = Hex(Number)

        If Len(s) Mod 2 = 1 Then
            s = "0" & s
        End If

        Return s
    End Function

End Class
