' Builds a modal options dialog at run time from a list of option descriptors. Callers add Option
' objects to Options and then call Show. ShowForm builds a fixed dialog with a painted title band,
' a scrolling content panel and an Ok/Apply/Cancel tray, and InitOptions stacks one control per
' option down the panel by advancing _OptionGroupBottom. Each control is stored in _Controls under
' a key made from the option's label and type name, and Save and Reset parse that key back to find
' the descriptor. Ok leads to Save, which copies control state into each Option's Value; Apply
' saves, raises ApplyClicked and then reverts; Cancel only reverts.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO

Public Class OptionDialog

#Region "Class Constants"

    ''' <summary>
    ''' Base spacing unit. Option controls are indented by twice this (24 px), while separators
    ''' start at the single unit (12 px), so separators stand out to the left of the options below
    ''' them.
    ''' </summary>
    Private Const _Padding As Integer = 12
    Private Const _ControlLeftPadding As Integer = _Padding * 2
    Private Const _ButtonWidth As Integer = 76
    Private Const _ButtonHeight As Integer = 23
    ''' <summary>
    ''' With no As clause, the constant takes its type, Integer, from the literal.
    ''' </summary>
    Private Const _SpaceBetweenButtons = 6
    ''' <summary>
    ''' Becomes the content panel's MaximumSize height. Once the panel reaches it, SetContentSize
    ''' stops growing the form and widens it instead to make room for the scroll bar.
    ''' </summary>
    Private Const _MaximumContentHeight As Integer = 600
    Private Const _MinimumFormWidth As Integer = 360
    Private Const _MinimumFormHeight As Integer = 300
    ''' <summary>
    ''' Height kept free below the content panel for the button tray. It is also reused as the
    ''' height of the font, color and command link buttons.
    ''' </summary>
    Private Const _BottomTrayHeight As Integer = 40
    Private Const _OptionLabelPadding As Integer = 2

#End Region

#Region "Class Variables"

    Private _Form As Form
    Private _TitlePanel As Panel
    Private _ContentPanel As Panel
    Private _Ok, _Cancel, _Apply As Button
    Private _DialogTitle As String
    Private _DialogShowApply As Boolean
    Private _ContentExpanded As Boolean
    ''' <summary>
    ''' Starts at _Padding and is raised to 30 by SetContentSize once the content panel hits its
    ''' maximum height. Only controls created after that point get the narrower width.
    ''' </summary>
    Private _ControlRightPadding As Integer = _Padding
    ''' <summary>
    ''' Running Y coordinate inside the content panel where the next option starts. Each Create
    ''' method adds the height it used, and SetContentSize compares the panel height against it.
    ''' </summary>
    Private _OptionGroupBottom As Integer
    ''' <summary>
    ''' Shared, so it is read once from SystemInformation.MenuFont and used by every dialog and
    ''' every control it creates.
    ''' </summary>
    Private Shared _Font As Font = SystemInformation.MenuFont
    ''' <summary>
    ''' Shared, so all instances see one result. Only Ok_Click and Cancel_Click assign it, and both
    ''' Show overloads read it after ShowDialog returns.
    ''' </summary>
    Private Shared _Result As DialogResult

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised by Apply_Click after Save and before Revert, so handlers can read the edited Values
    ''' from the Options list while they still hold them.
    ''' </summary>
    Public Event ApplyClicked()

#End Region

#Region "Methods"

    ''' <summary>
    ''' Puts each registered control back to its option's DefaultValue and enables Apply. No
    ''' Option.Value is changed. Radio group, font and color controls are left as they are.
    ''' </summary>
    Public Sub Reset()

        ' Keys are "Label_TypeName" and are split at the last underscore, as a label may hold one.
        ' For "Name_Text" the label is "Name" and the type is Text. Separators never have a
        ' control here.
        For Each Ctrl As KeyValuePair(Of String, Control) In _Controls

            Dim Opt As OptionDialog.Option
            Dim FoundOption As Integer
            Dim Type As String = Ctrl.Key
            Dim TypeIndex As Integer = Type.LastIndexOf("_")
            Type = Type.Substring(TypeIndex + 1, Type.Length - TypeIndex - 1)
            ' Parsing works because InitOptions built the key suffix with Enum.GetName on the same
            ' enum.
            Dim OptType As OptionType = CType([Enum].Parse(GetType(OptionType), Type), OptionType)

            ' Matching uses both label and type, so a text option and a checkbox may share a label
            ' and still map to different descriptors.
            FoundOption = FindOption(Ctrl.Key.Substring(0, TypeIndex), OptType)
            Opt = _Options(FoundOption)

            Select Case OptType

                Case OptionType.Text, OptionType.File, OptionType.Directory
                    CType(Ctrl.Value, TextBox).Text = Opt.DefaultValue

                Case OptionType.Select
                    Dim CB As ComboBox = CType(Ctrl.Value, ComboBox)
                    Dim Keypair As KeyValuePair(Of String, String)
                    ' The search compares each item's Value, because the combo box holds
                    ' KeyValuePairs rather than strings. Index stays -1 when nothing matches, and
                    ' that clears the selection.
                    Dim Index As Integer = -1
                    Dim i As Integer = 0

                    For Each Item As Object In CB.Items
                        Keypair = CType(Item, KeyValuePair(Of String, String))
                        If (Keypair.Value = Opt.DefaultValue) Then
                            Index = i
                            Exit For
                        End If
                        i = i + 1
                    Next
                    CB.SelectedIndex = Index

                Case OptionType.Checkbox
                    ' As in CreateCheckboxOption, an unparseable default leaves the box unchecked.
                    Boolean.TryParse(Opt.DefaultValue, CType(Ctrl.Value, CheckBox).Checked)

                Case OptionType.RadioGroup

                Case OptionType.Slider
                    ' CreateSliderOption has already clamped DefaultValue into the TrackBar's
                    ' range, so this conversion yields a value the control accepts.
                    CType(Ctrl.Value, TrackBar).Value = CType(Opt.DefaultValue, Integer)

                Case OptionType.Font

                Case OptionType.Color

            End Select

        Next

        ' Apply is enabled because the controls may now differ from the Values saved last.
        _Apply.Enabled = True

    End Sub

    ''' <summary>
    ''' Copies each registered control's current state into its option's Value, using the same key
    ''' parsing as Reset. Ok triggers this through Show once ShowDialog returns, and Apply_Click
    ''' calls it directly.
    ''' </summary>
    Private Sub Save()

        Dim Opt As OptionDialog.Option
        Dim FoundOption As Integer
        Dim Type As String
        Dim TypeIndex As Integer

        For Each Ctrl As KeyValuePair(Of String, Control) In _Controls

            Type = Ctrl.Key
            TypeIndex = Type.LastIndexOf("_")
            Type = Type.Substring(TypeIndex + 1, Type.Length - TypeIndex - 1)
            Dim OptType As OptionType = CType([Enum].Parse(GetType(OptionType), Type), OptionType)

            FoundOption = FindOption(Ctrl.Key.Substring(0, TypeIndex), OptType)
            Opt = _Options(FoundOption)

            Select Case OptType

                Case OptionType.Text, OptionType.File, OptionType.Directory
                    Opt.Value = CType(Ctrl.Value, TextBox).Text

                Case OptionType.Select
                    Dim CB As ComboBox = CType(Ctrl.Value, ComboBox)
                    ' This is the same object as Opt, cast to reach the Options dictionary.
                    Dim Sel As OptionSelect = _Options(FoundOption)
                    Dim Keypair As KeyValuePair(Of String, String)

                    ' A default that matches no item leaves nothing selected, and so no value.
                    If (CB.SelectedIndex = -1) Then
                        Opt.Value = Nothing
                        Exit Select
                    End If
                    Keypair = CType(CB.Items(CB.SelectedIndex), KeyValuePair(Of String, String))

                    ' Combo items are display-key/value pairs, so the stored string is the value
                    ' behind the chosen key. For example, an item ("Large", "L") saves "L".
                    Opt.Value = Sel.Options(Keypair.Key)

                Case OptionType.Checkbox
                    ' The Boolean is stored in the String property as "True" or "False".
                    Opt.Value = CType(Ctrl.Value, CheckBox).Checked

                Case OptionType.RadioGroup
                    ' CreateRadioOption checks the button whose Text equals the default, so Text is the
                    ' value.
                    For Each rb As Control In Ctrl.Value.Controls
                        If TypeOf rb Is RadioButton AndAlso CType(rb, RadioButton).Checked Then Opt.Value = rb.Text
                    Next

                Case OptionType.Slider
                    ' The Integer is stored as its string form, so a position of 5 saves "5".
                    Opt.Value = CType(Ctrl.Value, TrackBar).Value

                Case OptionType.Font
                    ' The OptionFont reference is needed because its Font-typed Value shadows the
                    ' base String Value, and only a reference of that type reaches it.
                    Dim OptFont As OptionFont = _Options(FoundOption)
                    Dim FontButton As FontCommandLink = CType(Ctrl.Value, FontCommandLink)

                    OptFont.Value = FontButton.SelectedFont

                Case OptionType.Color
                    Dim ColorButton As ColorCommandLink = CType(Ctrl.Value, ColorCommandLink)
                    ' Colors are kept as HTML strings, so that FromHtml in CreateColorOption can
                    ' read them back as defaults.
                    Opt.Value = ColorToHtml(ColorButton.Color)

            End Select

        Next

    End Sub

    ''' <summary>
    ''' Only Value changes here; controls keep what is on screen. Separators and command buttons
    ''' are left as they are.
    ''' </summary>
    Private Sub Revert()
        For i As Integer = 0 To _Options.Count - 1

            Dim Opt As OptionDialog.Option = _Options(i)

            Select Case Opt.Type

                Case OptionType.Text, OptionType.Checkbox, OptionType.RadioGroup, OptionType.Select, OptionType.Slider, OptionType.File, OptionType.Directory, OptionType.Color
                    Opt.Value = Opt.DefaultValue
                ' Fonts are handled apart because OptionFont's Font-typed DefaultValue and Value
                ' are only reached through an OptionFont reference.
                Case OptionType.Font
                    Dim OptFont As OptionFont = _Options(i)
                    OptFont.Value = OptFont.DefaultValue
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Linear search for the first option whose label and type both match. If nothing matches, the
    ''' function ends without a Return and yields Integer's default, 0.
    ''' </summary>
    Private Function FindOption(ByVal Label As String, ByVal [Type] As OptionType) As Integer

        For i As Integer = 0 To _Options.Count - 1
            Dim Opt As OptionDialog.Option = _Options(i)
            If (Opt.Label = Label And Opt.Type = [Type]) Then Return i
        Next

    End Function

    ''' <summary>
    ''' Formats a colour channel as hex, padded to an even number of digits. For example, 5 gives
    ''' "05", 0 gives "00" and 255 gives "FF".
    ''' </summary>
    Private Function ToHex(ByVal Number As Integer) As String
        Dim Hex As String = Microsoft.VisualBasic.Hex(Number)
        If (Len(Hex) Mod 2 = 1) Then
            Hex = "0" & Hex
        End If
        Return Hex
    End Function

    ''' <summary>
    ''' ColorTranslator.ToHtml returns a name for named and system colours, so those are rebuilt as
    ''' "#RRGGBB" from their components. For example, Color.Red becomes "#FF0000"; alpha is dropped.
    ''' </summary>
    Private Function ColorToHtml(ByVal c As Color) As String
        Dim Hex As String = System.Drawing.ColorTranslator.ToHtml(c)
        If Not Hex.StartsWith("#") Then
            Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder

            sb.Append("#")
            sb.Append(ToHex(c.R))
            sb.Append(ToHex(c.G))
            sb.Append(ToHex(c.B))

            Hex = sb.ToString
        End If
        Return Hex
    End Function

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Only the form object is made here. Its contents are built by InitForm each time ShowForm
    ''' runs.
    ''' </summary>
    Public Sub New()
        _Form = New NoCloseForm
    End Sub

#End Region

#Region "Display:Form"

    ''' <summary>
    ''' Builds the bare form, title band, content panel and buttons. ShowForm runs this before
    ''' InitOptions, which relies on _ContentPanel and the form's client width.
    ''' </summary>
    Private Sub InitForm()
        _Form.StartPosition = FormStartPosition.CenterScreen
        _Form.FormBorderStyle = FormBorderStyle.FixedDialog
        _Form.Font = _Font
        _Form.ShowInTaskbar = False
        _Form.Text = " "
        _Form.ControlBox = False
        _Form.Width = _MinimumFormWidth
        _Form.Height = _MinimumFormHeight

        AddHandler _Form.Paint, AddressOf Me.Form_Paint
        AddHandler _Form.Resize, AddressOf Me.Form_Resize

        _TitlePanel = New Panel
        _TitlePanel.BackColor = SystemColors.ActiveCaption
        _TitlePanel.Location = New Point(0, 0)
        ' The title panel is added after the content panel and both dock to the top. WinForms
        ' docks the last-added control first, so the title band ends up above the content panel.
        _TitlePanel.Dock = DockStyle.Top
        _TitlePanel.Height = 34
        _TitlePanel.Font = New Font(_Font.Name, 18, FontStyle.Regular, _Font.Unit)
        AddHandler _TitlePanel.Paint, AddressOf Me.TitlePanel_Paint

        _ContentPanel = New Panel
        _ContentPanel.BackColor = SystemColors.Window
        _ContentPanel.Dock = DockStyle.Top
        _ContentPanel.MaximumSize = New Size(0, _MaximumContentHeight)
        _ContentPanel.AutoScroll = True

        _Form.Controls.Add(_ContentPanel)
        ' The panel starts at whatever client height is left once the title band (34 px) and the
        ' tray (40 px) are taken off. SetContentSize grows it later as options are added.
        _ContentPanel.Height = _Form.ClientSize.Height - _TitlePanel.Height - _BottomTrayHeight

        _Form.Controls.Add(_TitlePanel)

        _Ok = New Button
        _Ok.Size = New Size(_ButtonWidth, _ButtonHeight)
        _Ok.Text = "&Ok"
        _Ok.Font = _Font
        AddHandler _Ok.Click, AddressOf Ok_Click
        _Form.Controls.Add(_Ok)

        _Apply = New Button
        _Apply.Size = New Size(_ButtonWidth, _ButtonHeight)
        _Apply.Text = "&Apply"
        _Apply.Font = _Font
        ' Apply starts disabled; the change handlers and Reset enable it.
        _Apply.Enabled = False
        AddHandler _Apply.Click, AddressOf Apply_Click
        _Form.Controls.Add(_Apply)

        _Cancel = New Button
        _Cancel.Size = New Size(_ButtonWidth, _ButtonHeight)
        _Cancel.Text = "&Cancel"
        _Cancel.Font = _Font
        AddHandler _Cancel.Click, AddressOf Cancel_Click
        _Form.Controls.Add(_Cancel)

        SetButtonPosition()
    End Sub

    Public Function Show() As DialogResult
        ' Save runs only after Ok. On Cancel, Revert has already put every Value back, and the
        ' edits go with the disposed form.
        ShowForm()
        If _Result = Windows.Forms.DialogResult.OK Then Save()
        _Form.Dispose()
        Return _Result
    End Function

    ''' <summary>
    ''' Makes a fresh dialog whose Options list starts empty, so InitOptions adds no option controls
    ''' and the Save that follows has nothing to copy.
    ''' </summary>
    Public Shared Function Show(ByVal DialogTitle As String, ByVal ApplyButton As Boolean) As DialogResult
        Dim Dialog As OptionDialog = New OptionDialog
        Dialog.Title = DialogTitle
        Dialog.ShowApply = ApplyButton
        Dialog.ShowForm()
        If _Result = Windows.Forms.DialogResult.OK Then Dialog.Save()
        Dialog._Form.Dispose()
        Return _Result
    End Function

    Private Sub ShowForm()
        ' Show disposes the form once it has saved, so a later Show builds the form and every
        ' option control again.
        If _Form.IsDisposed Then _Form = New NoCloseForm
        ' Clearing the keys is required, because InitOptions skips any key already present and
        ' would otherwise build no controls on the new form.
        _Controls.Clear()
        _OptionGroupBottom = 0
        InitForm()
        InitOptions()
        ' Blocks until Ok or Cancel closes the form.
        _Form.ShowDialog()
    End Sub

    ''' <summary>
    ''' Right-aligns Cancel in the tray and places Apply and Ok to its left. For example, with a
    ''' client width of 344, Cancel sits at 256, Apply at 174 and Ok at 92. Form_Resize calls this
    ''' again, so the buttons follow the width and height changes made by SetContentSize.
    ''' </summary>
    Private Sub SetButtonPosition()

        _Cancel.Top = _Form.ClientSize.Height - _Padding - _Cancel.Height
        _Cancel.Left = _Form.ClientSize.Width - _Padding - _Cancel.Width

        If (_DialogShowApply = True) Then

            _Apply.Top = _Cancel.Top
            _Apply.Left = _Cancel.Left - _Apply.Width - _SpaceBetweenButtons

            _Ok.Top = _Apply.Top
            _Ok.Left = _Apply.Left - _Ok.Width - _SpaceBetweenButtons

        Else

            _Ok.Top = _Cancel.Top
            _Ok.Left = _Cancel.Left - _Ok.Width - _SpaceBetweenButtons

        End If

    End Sub

#End Region

#Region "Display:Options"

    ''' <summary>
    ''' Option descriptors in display order. It is exposed through Options, and InitOptions walks it
    ''' from first to last.
    ''' </summary>
    Private _Options As ArrayList = New ArrayList
    ''' <summary>
    ''' Maps "Label_TypeName" to the control that Save and Reset read. For file and directory
    ''' options this is the TextBox, and for radio groups it is the panel holding the buttons.
    ''' </summary>
    Private _Controls As Dictionary(Of String, Control) = New Dictionary(Of String, Control)

    Private Sub InitOptions()

        For i As Integer = 0 To _Options.Count - 1

            Dim Opt As OptionDialog.Option = _Options(i)
            Dim Ctrl As Control
            ' For example, a text option labelled "Name" gets the key "Name_Text".
            Dim CtrlKey As String = Opt.Label & "_" & [Enum].GetName(GetType(OptionType), Opt.Type)

            ' A second option with the same label and type gets no control, so Save and Reset act
            ' only on the first one's control.
            If (_Controls.ContainsKey(CtrlKey)) Then Continue For

            ' Separators leave Ctrl as Nothing, so they never enter _Controls or get tips.
            Ctrl = Nothing

            Select Case Opt.Type

                Case OptionType.Text
                    Ctrl = CreateTextOption(CType(Opt, OptionText))

                Case OptionType.Select
                    Ctrl = CreateSelectOption(CType(Opt, OptionSelect))

                Case OptionType.Checkbox
                    Ctrl = CreateCheckboxOption(Opt)

                Case OptionType.RadioGroup
                    Ctrl = CreateRadioOption(CType(Opt, OptionRadioGroup))

                Case OptionType.Seperator
                    CreateSeperatorOption(Opt)

                Case OptionType.Slider
                    Ctrl = CreateSliderOption(CType(Opt, OptionSlider))

                Case OptionType.File
                    Ctrl = CreateFileOption(Opt)

                Case OptionType.Directory
                    Ctrl = CreateDirectoryOption(Opt)

                Case OptionType.Font
                    Ctrl = CreateFontOption(CType(Opt, OptionFont))

                Case OptionType.Color
                    Ctrl = CreateColorOption(Opt)

                Case OptionType.CommandButton
                    Ctrl = CreateCommandOption(CType(Opt, OptionCommandButton))

            End Select

            If (Ctrl IsNot Nothing) Then
                SetContentSize()
                If (Not Opt.Tip.Equals(String.Empty)) Then
                    ' WinForms shows the caption help button only when both MaximizeBox and
                    ' MinimizeBox are off. ControlBox must be on for any caption button to appear.
                    _Form.HelpButton = True
                    _Form.MaximizeBox = False
                    _Form.MinimizeBox = False
                    _Form.ControlBox = True
                    AddHandler Ctrl.HelpRequested, AddressOf HelpRequested
                    ' The tip text is kept in Tag, where HelpRequested reads it.
                    Ctrl.Tag = Opt.Tip
                End If

                ' The name matches the key, and HelpRequested uses it to check the control is
                ' registered.
                Ctrl.Name = CtrlKey
                _Controls.Add(CtrlKey, Ctrl)
            End If

        Next

        ' Adds bottom padding under the last option before the final resize.
        _OptionGroupBottom = _OptionGroupBottom + _Padding
        SetContentSize()

    End Sub

    ''' <summary>
    ''' Grows the panel to fit _OptionGroupBottom and grows the form by the same amount, until
    ''' MaximumSize caps the panel. For example, a 500 px panel asked for 700 is clamped to 600 and
    ''' the form grows by 100. The next call then widens the form by 18 px and raises the right
    ''' padding to 30, once only.
    ''' </summary>
    Private Sub SetContentSize()

        Dim ContentDelta As Integer

        If (_OptionGroupBottom > _ContentPanel.Height AndAlso _ContentPanel.Height < _ContentPanel.MaximumSize.Height) Then

            ContentDelta = _ContentPanel.Height
            _ContentPanel.Height = _OptionGroupBottom
            ' The delta uses the height after clamping, so the form grows only by what the panel
            ' actually gained.
            _Form.Height = _Form.Height + (_ContentPanel.Height - ContentDelta)

        ElseIf (_ContentPanel.Height = _ContentPanel.MaximumSize.Height AndAlso _ContentExpanded = False) Then

            _ControlRightPadding = _Padding * 2 + 6
            _Form.Width = _Form.Width + 18

            _ContentExpanded = True

        End If

    End Sub

    ''' <summary>
    ''' Adds a caption above an option, wrapped to the width available. A MaximumSize height of 0
    ''' means no height limit. The label's height plus 2 px is added to the running bottom.
    ''' </summary>
    Private Sub CreateOptionLabel(ByVal Text As String)

        _OptionGroupBottom = _OptionGroupBottom + _Padding
        Dim lbl As Label = New Label
        lbl.Font = _Font
        lbl.AutoSize = True
        lbl.BackColor = Color.Transparent
        lbl.Text = Text
        lbl.Location = New Point(_ControlLeftPadding, _OptionGroupBottom)
        lbl.MaximumSize = New Size(_Form.ClientSize.Width - _ControlRightPadding - _ControlLeftPadding, 0)
        _ContentPanel.Controls.Add(lbl)

        _OptionGroupBottom = _OptionGroupBottom + (lbl.Height + _OptionLabelPadding)
        SetContentSize()

    End Sub
    
    Private Function CreateTextOption(ByVal Opt As OptionDialog.OptionText) As Control

        CreateOptionLabel(Opt.Label)

        Dim tb As TextBox = New TextBox
        tb.Font = _Font
        tb.Text = Opt.DefaultValue
        tb.Multiline = Opt.MultiLine
        tb.UseSystemPasswordChar = Opt.Password
        tb.Width = _Form.ClientSize.Width - _ControlRightPadding - _ControlLeftPadding

        ' MaxLength 0 leaves the box full width with no limit. Otherwise the width fits that many
        ' "W" glyphs: for example, a 11 px "W" with MaxLength 5 gives 55 px, capped at the full
        ' width.
        If (Opt.MaximumLength > 0) Then
            tb.MaxLength = Opt.MaximumLength
            Using Gr As Graphics = tb.CreateGraphics
                ' A layout width of 0 measures without wrapping.
                Dim Size As SizeF = Gr.MeasureString("W", tb.Font, 0)
                tb.Width = CType(Math.Min(Size.Width * tb.MaxLength, tb.Width), Integer)
            End Using
        End If

        If (Opt.MultiLine) Then
            tb.Height = 140
        End If

        tb.Location = New Point(_ControlLeftPadding, _OptionGroupBottom)
        AddHandler tb.TextChanged, AddressOf Textbox_Changed

        _ContentPanel.Controls.Add(tb)

        ' No label padding is added after a text box; the next option's own _Padding provides the
        ' gap.
        _OptionGroupBottom = _OptionGroupBottom + tb.Height

        Return tb

    End Function

    ''' <summary>
    ''' The checkbox carries its own label text, so no CreateOptionLabel call is made.
    ''' </summary>
    Private Function CreateCheckboxOption(ByVal Opt As OptionDialog.Option) As Control

        _OptionGroupBottom = _OptionGroupBottom + _Padding
        Dim cb As CheckBox = New CheckBox
        cb.Font = _Font
        cb.Width = _Form.ClientSize.Width - _ControlRightPadding - _ControlLeftPadding
        cb.Text = Opt.Label
        cb.Location = New Point(_ControlLeftPadding, _OptionGroupBottom)
        ' VB passes the Checked property ByRef by copying it in and out. TryParse writes False on
        ' failure, so Checked ends up False.
        Boolean.TryParse(Opt.DefaultValue, cb.Checked)
        AddHandler cb.CheckedChanged, AddressOf Checkbox_Changed
        _ContentPanel.Controls.Add(cb)

        _OptionGroupBottom = _OptionGroupBottom + cb.Height

        Return cb

    End Function

    ''' <summary>
    ''' Puts a caption label and one RadioButton per dictionary value inside a panel. Buttons in the
    ''' same container exclude each other. The panel height is summed by hand: caption plus 12, then
    ''' each button plus 12.
    ''' </summary>
    Private Function CreateRadioOption(ByVal Opt As OptionDialog.OptionRadioGroup) As Control

        Dim Pnl As Panel = New Panel
        Pnl.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Pnl.MinimumSize = New Size(_Form.ClientSize.Width - _ControlRightPadding - _ControlLeftPadding, 0)
        Pnl.BackColor = SystemColors.Window
        Pnl.Location = New Point(_ControlLeftPadding, _OptionGroupBottom)
        _ContentPanel.Controls.Add(Pnl)

        Dim Label As Label = New Label
        ' Pnl.Width already reflects the MinimumSize set above, so the caption spans the full
        ' option width.
        Label.Width = Pnl.Width
        Label.Text = Opt.Label
        Label.Font = _Font
        Label.AutoSize = True
        Label.MinimumSize = New Size(Pnl.Width, 0)
        Label.BackColor = Color.Transparent
        Pnl.Controls.Add(Label)

        Dim Height As Integer = Label.Height + _Padding

        For Each Item As String In Opt.Options.Values

            Dim rb As RadioButton = New RadioButton
            rb.Text = Item
            rb.BackColor = Color.Transparent
            rb.Font = _Font
            rb.Top = Height
            rb.Left = _Padding

            ' If no value equals DefaultValue, no button starts checked, and Save then assigns
            ' nothing to Value.
            If (rb.Text = Opt.DefaultValue) Then
                rb.Checked = True
            End If

            Pnl.Controls.Add(rb)
            Height = Height + rb.Height + _Padding

        Next

        Pnl.Height = Height
        _OptionGroupBottom = _OptionGroupBottom + Pnl.Height

        Return Pnl

    End Function

    ''' <summary>
    ''' A DropDownList ComboBox whose items are the option's pairs, showing each Key. The item whose
    ''' Value equals DefaultValue is selected; if several match, the loop keeps the last one.
    ''' </summary>
    Private Function CreateSelectOption(ByVal Opt As OptionDialog.OptionSelect) As Control

        CreateOptionLabel(Opt.Label)

        Dim cb As ComboBox = New ComboBox
        cb.DropDownStyle = ComboBoxStyle.DropDownList
        cb.Font = _Font
        cb.Width = _Form.ClientSize.Width - _ControlRightPadding - _ControlLeftPadding
        cb.DisplayMember = "Key"
        cb.ValueMember = "Value"
        Dim SelectedIndex As Integer = -1

        For Each kvp As KeyValuePair(Of String, String) In Opt.Options
            cb.Items.Add(kvp)
            If (kvp.Value = Opt.DefaultValue) Then
                SelectedIndex = cb.Items.Count - 1
            End If
        Next

        cb.Text = Opt.DefaultValue
        ' SelectedIndex is set after Text, so the matching index is what finally decides the
        ' selection.
        cb.SelectedIndex = SelectedIndex
        cb.Location = New Point(_ControlLeftPadding, _OptionGroupBottom)
        AddHandler cb.SelectedIndexChanged, AddressOf Select_Changed
        _ContentPanel.Controls.Add(cb)

        _OptionGroupBottom = _OptionGroupBottom + cb.Height

        Return cb

    End Function
    
    Private Function CreateSliderOption(ByVal Opt As OptionDialog.OptionSlider) As Control

        CreateOptionLabel(Opt.Label)

        ' A reversed range falls back to 0..1. The default is then clamped into the range, and an
        ' empty or non-numeric one starts at the minimum, so the Value assignment below stays in
        ' range.
        If (Opt.MaxValue < Opt.MinValue) Then
            Opt.MaxValue = 1
            Opt.MinValue = 0
        End If

        ' OrElse stops the string-to-number comparison from running on a non-numeric default. With
        ' a range of 0..10, a default of "15" becomes "10" and "abc" becomes "0".
        If (Not IsNumeric(Opt.DefaultValue) OrElse Opt.DefaultValue < Opt.MinValue) Then Opt.DefaultValue = Opt.MinValue
        If (Opt.DefaultValue > Opt.MaxValue) Then Opt.DefaultValue = Opt.MaxValue

        Dim tb As TrackBar = New TrackBar
        tb.Maximum = Opt.MaxValue
        tb.Minimum = Opt.MinValue
        tb.Value = Opt.DefaultValue

        ' TickCount is used as the spacing between ticks, not as how many ticks there are.
        tb.TickFrequency = Opt.TickCount
        tb.Width = _Form.ClientSize.Width - _ControlRightPadding - _ControlLeftPadding
        tb.Location = New Point(_ControlLeftPadding, _OptionGroupBottom)
        AddHandler tb.ValueChanged, AddressOf Slider_Changed

        _ContentPanel.Controls.Add(tb)

        ' The end labels are children of the TrackBar and are pinned to its bottom corners, the
        ' maximum label on the right and the minimum label on the left.
        If (Not Opt.MaxLabel.Equals(String.Empty)) Then
            Dim Label As Label = New Label
            Label.Text = Opt.MaxLabel
            Label.AutoSize = True
            Label.BackColor = Color.Transparent
            Label.TextAlign = ContentAlignment.BottomCenter
            tb.Controls.Add(Label)
            Label.Left = tb.Width - Label.Width
            Label.Top = tb.Height - Label.Height
        End If

        If (Not Opt.MinLabel.Equals(String.Empty)) Then
            Dim Label As Label = New Label
            Label.Text = Opt.MinLabel
            Label.AutoSize = True
            Label.BackColor = Color.Transparent
            tb.Controls.Add(Label)
            Label.Left = 6
            Label.Top = tb.Height - Label.Height
        End If

        _OptionGroupBottom = _OptionGroupBottom + (tb.Height + _OptionLabelPadding)

        Return tb

    End Function

    ''' <summary>
    ''' Draws a section heading at the outer indent. Setting MinimumSize equal to MaximumSize fixes
    ''' the label's width, so Seperator_Paint can draw its line to the right edge. It returns no
    ''' control and takes no tip.
    ''' </summary>
    Private Sub CreateSeperatorOption(ByVal Opt As OptionDialog.Option)

        _OptionGroupBottom = _OptionGroupBottom + _Padding

        Dim Label As Label = New Label
        Label.Font = _Font
        Label.AutoSize = True
        Label.BackColor = Color.Transparent
        Label.Text = Opt.Label
        Label.Location = New Point(_Padding, _OptionGroupBottom)
        Label.MaximumSize = New Size(_Form.ClientSize.Width - (_ControlRightPadding + _Padding), 0)
        Label.MinimumSize = Label.MaximumSize
        AddHandler Label.Paint, AddressOf Seperator_Paint

        _ContentPanel.Controls.Add(Label)
        _OptionGroupBottom = _OptionGroupBottom + (Label.Height + _OptionLabelPadding)

    End Sub

    ''' <summary>
    ''' Adds a caption, a path TextBox and a "..." button whose Tag points back to the box. The box
    ''' is narrowed by the button's auto-sized width, and the button sits right-aligned on the same
    ''' row. The box is returned so Save and Reset handle it like a text option.
    ''' </summary>
    Private Function CreateFileOption(ByVal Opt As OptionDialog.Option)

        CreateOptionLabel(Opt.Label)

        Dim Box As TextBox = New TextBox
        Box.Font = _Font
        Box.Location = New Point(_ControlLeftPadding, _OptionGroupBottom)
        Box.Text = Opt.DefaultValue
        AddHandler Box.TextChanged, AddressOf Textbox_Changed
        Dim Btn As Button = New Button
        Btn.Font = _Font
        Btn.Text = "..."
        Btn.AutoSize = True
        Btn.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Btn.MinimumSize = New Size(0, _ButtonHeight)
        Btn.Tag = Box
        Btn.FlatStyle = FlatStyle.System
        AddHandler Btn.Click, AddressOf FileButton_Click
        
        _ContentPanel.Controls.Add(Box)
        _ContentPanel.Controls.Add(Btn)

        Box.Width = _Form.ClientSize.Width - _ControlRightPadding - _ControlLeftPadding - Btn.Width
        Btn.Location = New Point(_Form.ClientSize.Width - _ControlRightPadding - Btn.Width, Box.Top)

        _OptionGroupBottom = _OptionGroupBottom + (Box.Height + _OptionLabelPadding)

        Return Box

    End Function

    ''' <summary>
    ''' Same layout as CreateFileOption, but the button opens a folder browser.
    ''' </summary>
    Private Function CreateDirectoryOption(ByVal Opt As OptionDialog.Option)

        CreateOptionLabel(Opt.Label)

        Dim Box As TextBox = New TextBox
        Box.Font = _Font
        Box.Location = New Point(_ControlLeftPadding, _OptionGroupBottom)
        Box.Text = Opt.DefaultValue
        AddHandler Box.TextChanged, AddressOf Textbox_Changed
        Dim Btn As Button = New Button
        Btn.Font = _Font
        Btn.Text = "..."
        Btn.AutoSize = True
        Btn.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Btn.MinimumSize = New Size(0, _ButtonHeight)
        Btn.Tag = Box
        Btn.FlatStyle = FlatStyle.System
        AddHandler Btn.Click, AddressOf DirectoryButton_Click

        _ContentPanel.Controls.Add(Box)
        _ContentPanel.Controls.Add(Btn)

        Box.Width = _Form.ClientSize.Width - _ControlRightPadding - _ControlLeftPadding - Btn.Width
        Btn.Location = New Point(_Form.ClientSize.Width - _ControlRightPadding - Btn.Width, Box.Top)

        _OptionGroupBottom = _OptionGroupBottom + (Box.Height + _OptionLabelPadding)

        Return Box

    End Function

    ''' <summary>
    ''' The FontCommandLink starts on the option's Font-typed DefaultValue, and Save later reads its
    ''' SelectedFont.
    ''' </summary>
    Private Function CreateFontOption(ByVal Opt As OptionDialog.OptionFont)

        CreateOptionLabel(Opt.Label)

        Dim Btn As FontCommandLink = New FontCommandLink
        Btn.Width = _Form.ClientSize.Width - _ControlRightPadding - _ControlLeftPadding
        Btn.Height = _BottomTrayHeight

        Btn.Location = New Point(_ControlLeftPadding, _OptionGroupBottom)
        Btn.SelectedFont = Opt.DefaultValue
        AddHandler Btn.FontChanged, AddressOf FontButton_FontChanged
        _ContentPanel.Controls.Add(Btn)

        _OptionGroupBottom = _OptionGroupBottom + (Btn.Height + _OptionLabelPadding)

        Return Btn

    End Function

    ''' <summary>
    ''' The option label goes on the button itself, so no separate caption is made. The default is
    ''' read as an HTML colour string, the same form ColorToHtml writes.
    ''' </summary>
    Private Function CreateColorOption(ByVal Opt As OptionDialog.Option)

        _OptionGroupBottom = _OptionGroupBottom + _Padding
        Dim Btn As ColorCommandLink = New ColorCommandLink
        Btn.Width = _Form.ClientSize.Width - _ControlRightPadding - _ControlLeftPadding
        Btn.Height = _BottomTrayHeight

        Btn.Location = New Point(_ControlLeftPadding, _OptionGroupBottom)
        Btn.Text = Opt.Label
        Btn.Color = System.Drawing.ColorTranslator.FromHtml(Opt.DefaultValue)
        AddHandler Btn.ColorChanged, AddressOf ColorButton_ColorChanged
        _ContentPanel.Controls.Add(Btn)

        _OptionGroupBottom = _OptionGroupBottom + (Btn.Height + _OptionLabelPadding)

        Return Btn

    End Function

    ''' <summary>
    ''' The caller's ClickDelegate is attached directly. The key is registered, but Save and Reset
    ''' have no CommandButton case, so nothing is stored for it.
    ''' </summary>
    Private Function CreateCommandOption(ByVal Opt As OptionDialog.OptionCommandButton)

        _OptionGroupBottom = _OptionGroupBottom + _Padding
        Dim Btn As CommandLink = New CommandLink
        Btn.Width = _Form.ClientSize.Width - _ControlRightPadding - _ControlLeftPadding
        Btn.Height = _BottomTrayHeight

        Btn.Location = New Point(_ControlLeftPadding, _OptionGroupBottom)
        Btn.Text = Opt.Label
        AddHandler Btn.Click, Opt.ClickDelegate
        _ContentPanel.Controls.Add(Btn)

        _OptionGroupBottom = _OptionGroupBottom + (Btn.Height + _OptionLabelPadding)

        Return Btn

    End Function

#End Region

#Region "Event Handlers:Options"

    Private Sub FileButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim Btn As Button = CType(sender, Button)
        Dim Box As TextBox = CType(Btn.Tag, TextBox)
        Dim Dialog As OpenFileDialog = New OpenFileDialog

        ' Only an existing file can be picked.
        Dialog.CheckFileExists = True
        Dialog.CheckPathExists = True
        ' The dialog opens in the folder of the file in the box; DirectoryName turns a relative
        ' path into an absolute one, based on the current directory. An empty box leaves the
        ' dialog's own start folder.
        If (Box.Text <> String.Empty) Then Dialog.InitialDirectory = New FileInfo(Box.Text).DirectoryName
        Dialog.Multiselect = False
        Dialog.Title = "Select File..."
        Dialog.Filter = "All Files (*.*)|*.*"
        Dialog.ValidateNames = True

        If (Dialog.ShowDialog = Windows.Forms.DialogResult.OK) Then
            Box.Text = Dialog.FileName
        End If

    End Sub

    Private Sub DirectoryButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim Btn As Button = CType(sender, Button)
        Dim Box As TextBox = CType(Btn.Tag, TextBox)
        Dim Dialog As FolderBrowserDialog = New FolderBrowserDialog

        Dialog.ShowNewFolderButton = True
        ' FullName turns a relative path into an absolute one, based on the current directory.
        If (Box.Text <> String.Empty) Then Dialog.SelectedPath = New DirectoryInfo(Box.Text).FullName
        Dialog.Description = "Select Directory..."

        If (Dialog.ShowDialog = Windows.Forms.DialogResult.OK) Then
            Box.Text = Dialog.SelectedPath
        End If

    End Sub

    ''' <summary>
    ''' Draws a rule from just past the heading text to the label's right edge, at half the text
    ''' height. For example, text measuring 80×13 gives a line from x 82 to Width at y 6.5.
    ''' </summary>
    Private Sub Seperator_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim Label As Label = CType(sender, Label)
        Dim Size As SizeF = e.Graphics.MeasureString(Label.Text, Label.Font, 0)
        e.Graphics.DrawLine(SystemPens.ControlDark, Size.Width + _OptionLabelPadding, Size.Height / 2, Label.Width, Size.Height / 2)
    End Sub

    ''' <summary>
    ''' Shows an option's tip, taken from Tag, as a popup just under the control. Controls without a
    ''' registered key are ignored.
    ''' </summary>
    Private Sub HelpRequested(ByVal sender As Object, ByVal e As System.Windows.Forms.HelpEventArgs)
        If Not (_Controls.ContainsKey(CType(sender, Control).Name)) Then Return

        Dim Ctrl As Control = CType(sender, Control)
        ' The location is relative to the parent, so it is converted to screen coordinates through
        ' the parent, then moved down by the control's height.
        Dim Location As Point = Ctrl.Parent.PointToScreen(Ctrl.Location)
        Location = New Point(Location.X, Location.Y + Ctrl.Height)
        Help.ShowPopup(CType(sender, Control), Ctrl.Tag, Location)
    End Sub

#End Region

#Region "Event Handlers:Dialog"

    ''' <summary>
    ''' Nothing is saved here; Show calls Save once ShowDialog returns with OK.
    ''' </summary>
    Private Sub Ok_Click(ByVal sender As Object, ByVal e As EventArgs)
        _Result = Windows.Forms.DialogResult.OK
        _Form.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Revert runs before Close, so every Value is back at its default by the time Show returns
        ' Cancel.
        Revert()
        _Result = Windows.Forms.DialogResult.Cancel
        _Form.Close()
    End Sub

    ''' <summary>
    ''' The order matters: Save fills Values, ApplyClicked handlers read them, and Revert then sets
    ''' Values back to DefaultValue while the controls keep what is shown. Apply stays disabled
    ''' until the next change.
    ''' </summary>
    Private Sub Apply_Click(ByVal sender As Object, ByVal e As EventArgs)
        Save()
        RaiseEvent ApplyClicked()
        Revert()
        _Apply.Enabled = False
    End Sub

#End Region

#Region "Event Handlers:Form"

    Private Sub Form_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim Y As Integer = _Form.ClientSize.Height - _BottomTrayHeight
        ' Draws a light line one pixel below the top of the button tray.
        e.Graphics.DrawLine(SystemPens.ControlLightLight, 0, Y + 1, _Form.ClientSize.Width, Y + 1)
    End Sub

    Private Sub Form_Resize(ByVal sender As Object, ByVal e As EventArgs)
        SetButtonPosition()
    End Sub

#End Region

#Region "Event Handlers:Title Panel"

    ''' <summary>
    ''' Paints the title band in two halves. The bottom half runs from ActiveCaption to a colour 30
    ''' darker per channel, floored at 0; for example, (153, 180, 209) becomes (123, 150, 179). The
    ''' top half is a translucent overlay over the panel's ActiveCaption back colour.
    ''' </summary>
    Private Sub TitlePanel_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)

        Dim Pnl As Panel = CType(sender, Panel)
        Dim r, g, b As Integer
        Dim b1, b2 As LinearGradientBrush
        Dim TopColor, BottomColor, DarkerColor As Color

        r = SystemColors.ActiveCaption.R - 30
        g = SystemColors.ActiveCaption.G - 30
        b = SystemColors.ActiveCaption.B - 30
        If (r < 0) Then r = 0
        If (g < 0) Then g = 0
        If (b < 0) Then b = 0
        DarkerColor = Color.FromArgb(SystemColors.ActiveCaption.A, r, g, b)

        b1 = New LinearGradientBrush(New RectangleF(0, 0, Pnl.Width, Pnl.Height / 2), SystemColors.ActiveCaption, DarkerColor, LinearGradientMode.Vertical)
        ' The brush is defined over the top half only, but LinearGradientBrush tiles by default,
        ' so the gradient repeats exactly across the bottom half.
        e.Graphics.FillRectangle(b1, New RectangleF(0, Pnl.Height / 2, Pnl.Width, Pnl.Height / 2))

        TopColor = Color.FromArgb(60, SystemColors.GradientActiveCaption.R, SystemColors.GradientActiveCaption.G, SystemColors.GradientActiveCaption.B)
        BottomColor = Color.FromArgb(180, SystemColors.GradientActiveCaption.R, SystemColors.GradientActiveCaption.G, SystemColors.GradientActiveCaption.B)
        b2 = New LinearGradientBrush(New RectangleF(0, 0, Pnl.Width, Pnl.Height / 2), TopColor, BottomColor, LinearGradientMode.Vertical)
        e.Graphics.FillRectangle(b2, New RectangleF(0, 0, Pnl.Width, Pnl.Height / 2))

        e.Graphics.DrawString(_DialogTitle, Pnl.Font, SystemBrushes.ActiveCaption, 5, 5)
        ' The title is drawn twice, one pixel apart, to give a shadowed look.
        e.Graphics.DrawString(_DialogTitle, Pnl.Font, SystemBrushes.ActiveCaptionText, 4, 4)

        b1.Dispose()
        b1 = Nothing
        b2.Dispose()
        b2 = Nothing

    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Returns the live list. Adding options to it is how the dialog's content is defined, and it
    ''' must be done before Show, since InitOptions reads it then.
    ''' </summary>
    Public ReadOnly Property Options() As ArrayList
        Get
            Return _Options
        End Get
    End Property

    Public Property Title() As String
        Get
            Return _DialogTitle
        End Get
        Set(ByVal value As String)
            _DialogTitle = value
        End Set
    End Property

    ''' <summary>
    ''' Read by SetButtonPosition to decide whether Ok sits left of Apply or left of Cancel.
    ''' </summary>
    Public Property ShowApply() As Boolean
        Get
            Return _DialogShowApply
        End Get
        Set(ByVal value As Boolean)
            _DialogShowApply = value
        End Set
    End Property

#End Region

#Region "Property Change Event Handlers"

    Private Sub Checkbox_Changed(ByVal sender As Object, ByVal e As EventArgs)
        EnableApply()
    End Sub

    Private Sub Textbox_Changed(ByVal sender As Object, ByVal e As EventArgs)
        EnableApply()
    End Sub

    Private Sub Select_Changed(ByVal sender As Object, ByVal e As EventArgs)
        EnableApply()
    End Sub

    Private Sub Slider_Changed(ByVal sender As Object, ByVal e As EventArgs)
        EnableApply()
    End Sub

    ''' <summary>
    ''' The color and font buttons raise events with only a sender argument, so these handlers take
    ''' that single parameter.
    ''' </summary>
    Private Sub ColorButton_ColorChanged(ByVal sender As Object)
        EnableApply()
    End Sub

    Private Sub FontButton_FontChanged(ByVal sender As Object)
        EnableApply()
    End Sub

    ''' <summary>
    ''' Every change handler routes here, so Apply becomes clickable after any edit.
    ''' </summary>
    Private Sub EnableApply()
        _Apply.Enabled = True
    End Sub

#End Region

#Region "Internal Classes"

    ''' <summary>
    ''' Base descriptor for one option. Label and Type together identify it through the control key,
    ''' DefaultValue seeds its control, and Value receives the string result from Save or Revert.
    ''' </summary>
    Public Class [Option]
        Private _Label As String = String.Empty
        Private _Tip As String = String.Empty
        Private _DefaultValue As String = String.Empty
        ''' <summary>
        ''' This has no initializer, so it is Nothing until Save or Revert assigns it.
        ''' </summary>
        Private _Value As String
        Private _Type As OptionType
        Private _Validation As OptionValidationType

        Public Property [Type]() As OptionType
            Get
                Return _Type
            End Get
            Set(ByVal value As OptionType)
                _Type = value
            End Set
        End Property

        Public Property Label() As String
            Get
                Return _Label
            End Get
            Set(ByVal value As String)
                _Label = value
            End Set
        End Property

        Public Property Tip() As String
            Get
                Return _Tip
            End Get
            Set(ByVal value As String)
                _Tip = value
            End Set
        End Property

        Public Property DefaultValue() As String
            Get
                Return _DefaultValue
            End Get
            Set(ByVal value As String)
                _DefaultValue = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return _Value
            End Get
            Set(ByVal value As String)
                _Value = value
            End Set
        End Property

        Public Property ValidationType() As OptionValidationType
            Get
                Return _Validation
            End Get
            Set(ByVal value As OptionValidationType)
                _Validation = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A MaximumLength of 0 or less means no limit, and the box gets the full width.
    ''' </summary>
    Public Class OptionText
        Inherits [Option]

        Private _MaxLength As Integer
        Private _MultiLine As Boolean
        Private _Password As Boolean

        Public Property Password() As Boolean
            Get
                Return _Password
            End Get
            Set(ByVal value As Boolean)
                _Password = value
            End Set
        End Property

        Public Property MaximumLength() As Integer
            Get
                Return _MaxLength
            End Get
            Set(ByVal value As Integer)
                _MaxLength = value
            End Set
        End Property

        Public Property MultiLine() As Boolean
            Get
                Return _MultiLine
            End Get
            Set(ByVal value As Boolean)
                _MultiLine = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A MinValue above MaxValue makes CreateSliderOption fall back to 0..1. An empty MinLabel or
    ''' MaxLabel adds no end label.
    ''' </summary>
    Public Class OptionSlider
        Inherits [Option]

        Private _MinValue, _MaxValue, _TickCount As Integer
        Private _MinLabel As String = String.Empty
        Private _MaxLabel As String = String.Empty

        Public Property MinValue() As Integer
            Get
                Return _MinValue
            End Get
            Set(ByVal value As Integer)
                _MinValue = value
            End Set
        End Property

        Public Property MaxValue() As Integer
            Get
                Return _MaxValue
            End Get
            Set(ByVal value As Integer)
                _MaxValue = value
            End Set
        End Property

        Public Property TickCount() As Integer
            Get
                Return _TickCount
            End Get
            Set(ByVal value As Integer)
                _TickCount = value
            End Set
        End Property


        Public Property MinLabel() As String
            Get
                Return _MinLabel
            End Get
            Set(ByVal value As String)
                _MinLabel = value
            End Set
        End Property

        Public Property MaxLabel() As String
            Get
                Return _MaxLabel
            End Get
            Set(ByVal value As String)
                _MaxLabel = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Options maps display text to the stored value. The combo box shows the keys, and Save stores
    ''' the matching value.
    ''' </summary>
    Public Class OptionSelect
        Inherits [Option]
        Private _Options As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Public ReadOnly Property Options() As Dictionary(Of String, String)
            Get
                Return _Options
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Only the dictionary's values are used: each one is both a button's text and the value Save
    ''' stores.
    ''' </summary>
    Public Class OptionRadioGroup
        Inherits OptionSelect
    End Class

    ''' <summary>
    ''' DefaultValue and Value shadow the base String properties with Font-typed ones. Which pair is
    ''' reached depends on the type of the reference, so the dialog casts to OptionFont wherever it
    ''' needs them.
    ''' </summary>
    Public Class OptionFont
        Inherits [Option]
        Private _Font As Font
        Private _DefaultFont As Font
        Public Property DefaultValue() As Font
            Get
                Return _DefaultFont
            End Get
            Set(ByVal value As Font)
                _DefaultFont = value
            End Set
        End Property
        Public Property Value() As Font
            Get
                Return _Font
            End Get
            Set(ByVal value As Font)
                _Font = value
            End Set
        End Property
    End Class

    Public Class OptionCommandButton
        Inherits [Option]
        Private _ClickDelegate As EventHandler
        Public Property ClickDelegate() As EventHandler
            Get
                Return _ClickDelegate
            End Get
            Set(ByVal value As EventHandler)
                _ClickDelegate = value
            End Set
        End Property
    End Class

#End Region

#Region "Enums/Subclasses"

    ''' <summary>
    ''' Member names become the suffix of control keys through Enum.GetName and are read back with
    ''' Enum.Parse. A name containing an underscore would be split wrongly, because Reset and Save
    ''' cut the key at its last underscore.
    ''' </summary>
    Public Enum OptionType
        Text
        Checkbox
        RadioGroup
        [Select]
        Slider
        Seperator
        File
        Directory
        Font
        Color
        CommandButton
    End Enum

    Public Enum OptionValidationType
        None
        [String]
        Number
        RegularExpression
    End Enum

#End Region

End Class
