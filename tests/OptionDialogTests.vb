Imports Selrino.Builder

Public Class OptionDialogTests

    ''' <summary>
    ''' WithEvents lets Dialog_ApplyClicked subscribe through its Handles clause, so the handler
    ''' follows whatever dialog this field holds.
    ''' </summary>
    Private WithEvents _Dialog As OptionDialog
    ''' <summary>
    ''' Holds the Name value read at the moment ApplyClicked fires, and stays Nothing if the event
    ''' is never raised.
    ''' </summary>
    Private _Applied As String

    ''' <summary>
    ''' A text with a tip, a password text, a checkbox, a radio group, a select, a slider and a
    ''' colour, built as the example builds them.
    ''' </summary>
    Public Sub New()
        _Dialog = New OptionDialog
        _Dialog.Title = "Test"
        _Dialog.ShowApply = True
        Add(New OptionDialog.OptionText, OptionDialog.OptionType.Text, "Name", "Selrino").Tip = "tip"
        ' The cast is needed because Add returns the base Option type, and Password is set on
        ' OptionText.
        CType(Add(New OptionDialog.OptionText, OptionDialog.OptionType.Text, "Password", "secret"), OptionDialog.OptionText).Password = True
        Add(New OptionDialog.Option, OptionDialog.OptionType.Checkbox, "Enabled", "True")
        Dim Size As OptionDialog.OptionRadioGroup = Add(New OptionDialog.OptionRadioGroup, OptionDialog.OptionType.RadioGroup, "Size", "Medium")
        ' The second argument is the text the radio button shows, and the Size value is read back
        ' from it: the default "Medium" picks the second entry, and Edit's click on "Large" yields
        ' "Large".
        Size.Options.Add("0", "Small") : Size.Options.Add("1", "Medium") : Size.Options.Add("2", "Large")
        Dim Theme As OptionDialog.OptionSelect = Add(New OptionDialog.OptionSelect, OptionDialog.OptionType.Select, "Theme", "dark")
        ' For a select, the default "dark" matches the second argument of the "Dark" entry, so
        ' index 1 is chosen, as the Reset test asserts, while index 0 reads back as "light".
        Theme.Options.Add("Light", "light") : Theme.Options.Add("Dark", "dark")
        Dim Volume As OptionDialog.OptionSlider = Add(New OptionDialog.OptionSlider, OptionDialog.OptionType.Slider, "Volume", "50")
        ' Raising MaxValue to 100 lets the default 50 and Edit's 80 fit the track range.
        Volume.MaxValue = 100
        Add(New OptionDialog.Option, OptionDialog.OptionType.Color, "Colour", "Red")
    End Sub

    ''' <summary>
    ''' Sets type, label and default, then appends to the dialog's Options in call order. It returns
    ''' the same instance so callers can set subtype members afterwards.
    ''' </summary>
    Private Function Add(ByVal Opt As OptionDialog.Option, ByVal Type As OptionDialog.OptionType, ByVal Label As String, ByVal DefaultValue As String) As OptionDialog.Option
        Opt.Type = Type : Opt.Label = Label : Opt.DefaultValue = DefaultValue
        _Dialog.Options.Add(Opt)
        Return Opt
    End Function

    Private Function ValueOf(ByVal Label As String) As String
        ' Single throws when no option or more than one option has the label, so each label must
        ' be unique within the dialog.
        Return _Dialog.Options.Cast(Of OptionDialog.Option)().Single(Function(o) o.Label = Label).Value
    End Function

    ''' <summary>
    ''' Controls are found by the name label + "_" + type. Five options are moved off their
    ''' defaults, while Password and Colour are left as built.
    ''' </summary>
    Private Sub Edit(ByVal Form As Form)
        Find(Of TextBox)(Form, "Name_Text").Text = "Edited"
        Find(Of CheckBox)(Form, "Enabled_Checkbox").Checked = False
        ' The radio group is a Panel of RadioButtons whose Text is the entry's display text.
        Find(Of Panel)(Form, "Size_RadioGroup").Controls.OfType(Of RadioButton)().Single(Function(r) r.Text = "Large").Checked = True
        Find(Of ComboBox)(Form, "Theme_Select").SelectedIndex = 0
        Find(Of TrackBar)(Form, "Volume_Slider").Value = 80
    End Sub

    Private Sub Dialog_ApplyClicked() Handles _Dialog.ApplyClicked
        ' Reading Value inside the handler shows whether the edits have already been copied into
        ' the options when the event fires.
        _Applied = ValueOf("Name")
    End Sub

    <Fact>
    Public Sub Ok_HandsBackWhatWasEdited()
        ' These three options are never touched by Edit, so after Ok they show what an untouched
        ' option reads back as.
        Add(New OptionDialog.OptionText, OptionDialog.OptionType.Text, "Log_Level", "info")
        Dim Shape As OptionDialog.OptionRadioGroup = Add(New OptionDialog.OptionRadioGroup, OptionDialog.OptionType.RadioGroup, "Shape", "Round")
        Shape.Options.Add("round", "Round") : Shape.Options.Add("square", "Square")
        Dim Unmatched As OptionDialog.OptionSelect = Add(New OptionDialog.OptionSelect, OptionDialog.OptionType.Select, "Unmatched", "none")
        Unmatched.Options.Add("One", "1")
        ' ShowWith returns the DialogResult from _Dialog.Show, and the callback drives the open
        ' form, whose Ok click closes it.
        Dim Result As DialogResult = ShowWith(AddressOf _Dialog.Show, Sub(Form)
                                                                          Edit(Form)
                                                                          FindButton(Form, "&Ok").PerformClick()
                                                                      End Sub)

        Assert.Equal(DialogResult.OK, Result)
        Assert.Equal({"Edited", "False", "Large", "light", "80"}, {ValueOf("Name"), ValueOf("Enabled"), ValueOf("Size"), ValueOf("Theme"), ValueOf("Volume")})
        ' "none" matches no value of Unmatched's only entry "1", so that option reads back as
        ' Nothing even after Ok.
        Assert.Equal({"info", "Round", Nothing}, {ValueOf("Log_Level"), ValueOf("Shape"), ValueOf("Unmatched")})
    End Sub

    <Fact>
    Public Sub Cancel_LeavesEveryValueAtItsDefault()
        Dim Result As DialogResult = ShowWith(AddressOf _Dialog.Show, Sub(Form)
                                                                          Edit(Form)
                                                                          FindButton(Form, "&Cancel").PerformClick()
                                                                      End Sub)

        Assert.Equal(DialogResult.Cancel, Result)
        ' The same edits as in the Ok test are discarded: every value still equals the default set
        ' in the constructor.
        Assert.Equal({"Selrino", "True", "Medium", "dark", "50"}, {ValueOf("Name"), ValueOf("Enabled"), ValueOf("Size"), ValueOf("Theme"), ValueOf("Volume")})
    End Sub

    <Fact>
    Public Sub Apply_RaisesApplyClickedWhileTheValuesHoldTheEdits()
        ShowWith(AddressOf _Dialog.Show, Sub(Form)
                                             Edit(Form)
                                             FindButton(Form, "&Apply").PerformClick()
                                             ' Apply disables itself once the values are applied;
                                             ' Reset re-enables it.
                                             Assert.False(FindButton(Form, "&Apply").Enabled)
                                             ' Cancelling after Apply leaves _Applied as it was
                                             ' captured, so the assertion below checks the value
                                             ' present during the event.
                                             FindButton(Form, "&Cancel").PerformClick()
                                         End Sub)

        Assert.Equal("Edited", _Applied)
    End Sub

    <Fact>
    Public Sub Reset_PutsTheControlsBackAndEnablesApply()
        ' Empty defaults: the checkbox is expected unchecked and the slider at 0 after Reset.
        Add(New OptionDialog.Option, OptionDialog.OptionType.Checkbox, "Blank", String.Empty)
        Add(New OptionDialog.OptionSlider, OptionDialog.OptionType.Slider, "Unset", String.Empty)
        ShowWith(AddressOf _Dialog.Show, Sub(Form)
                                             Edit(Form)
                                             FindButton(Form, "&Apply").PerformClick()
                                             ' Reset is called while the form is still open, so it
                                             ' must push defaults back into the live controls, not
                                             ' only into the values.
                                             _Dialog.Reset()
                                             Assert.Equal("Selrino", Find(Of TextBox)(Form, "Name_Text").Text)
                                             Assert.True(Find(Of CheckBox)(Form, "Enabled_Checkbox").Checked)
                                             ' Index 1 is the "Dark" entry, whose value equals the
                                             ' default "dark".
                                             Assert.Equal(1, Find(Of ComboBox)(Form, "Theme_Select").SelectedIndex)
                                             Assert.Equal(50, Find(Of TrackBar)(Form, "Volume_Slider").Value)
                                             Assert.False(Find(Of CheckBox)(Form, "Blank_Checkbox").Checked)
                                             Assert.Equal(0, Find(Of TrackBar)(Form, "Unset_Slider").Value)
                                             Assert.True(FindButton(Form, "&Apply").Enabled)
                                             FindButton(Form, "&Cancel").PerformClick()
                                         End Sub)
    End Sub

    <Fact>
    Public Sub Show_ASecondTimeBuildsTheOptionsAgain()
        ShowWith(AddressOf _Dialog.Show, Sub(Form) FindButton(Form, "&Cancel").PerformClick())
        ShowWith(AddressOf _Dialog.Show, Sub(Form)
                                             ' The content panel is the only Panel with AutoScroll
                                             ' set. Searching it with searchAllChildren False and
                                             ' expecting a single Name_Text shows that the second
                                             ' Show does not keep the first show's controls next
                                             ' to the new ones.
                                             Dim Content As Panel = Form.Controls.OfType(Of Panel)().Single(Function(p) p.AutoScroll)
                                             Assert.Single(Content.Controls.Find("Name_Text", False))
                                             FindButton(Form, "&Cancel").PerformClick()
                                         End Sub)
    End Sub

    ''' <summary>
    ''' Clicks the browse button of a file and a directory option whose boxes are empty; a timer
    ''' closes each file or folder dialog that opens.
    ''' </summary>
    <Fact>
    Public Sub BrowseButtons_OpenTheirDialogWithAnEmptyBox()
        ' Both boxes are empty, so each browse button must open its picker with no starting path.
        Add(New OptionDialog.Option, OptionDialog.OptionType.File, "Log file", String.Empty)
        Add(New OptionDialog.Option, OptionDialog.OptionType.Directory, "Folder", String.Empty)
        Dim Opened As Integer
        ShowWith(AddressOf _Dialog.Show, Sub(Form)
                                             ' Browse buttons are the Buttons whose text is "...",
                                             ' gathered over every nested control. ToList takes
                                             ' the list once before any is clicked.
                                             For Each Browse As Button In AllControls(Form).OfType(Of Button)().Where(Function(b) b.Text = "...").ToList()
                                                 ' The click opens a modal picker, so it runs inside
                                                 ' a nested ShowWith whose callback counts the picker
                                                 ' and closes it. That lets PerformClick return.
                                                 ShowWith(Of Object)(Function()
                                                                         Browse.PerformClick()
                                                                         Return Nothing
                                                                     End Function, Sub(Picker)
                                                                                       Opened += 1
                                                                                       Picker.Close()
                                                                                   End Sub)
                                             Next
                                             FindButton(Form, "&Cancel").PerformClick()
                                         End Sub)

        ' One picker each for the file option and the directory option.
        Assert.Equal(2, Opened)
    End Sub

    <Fact>
    Public Sub PasswordOption_IsMasked()
        ShowWith(AddressOf _Dialog.Show, Sub(Form)
                                             Assert.True(Find(Of TextBox)(Form, "Password_Text").UseSystemPasswordChar)
                                             Assert.False(Find(Of TextBox)(Form, "Name_Text").UseSystemPasswordChar)
                                             FindButton(Form, "&Cancel").PerformClick()
                                         End Sub)
    End Sub

    <Fact>
    Public Sub ColorOption_ValueIsHtml()
        ' Nothing is edited, so the value is what Ok writes back for the untouched colour default.
        ShowWith(AddressOf _Dialog.Show, Sub(Form) FindButton(Form, "&Ok").PerformClick())

        ' The named default "Red" comes back as the hex HTML form.
        Assert.Equal("#FF0000", ValueOf("Colour"))
    End Sub

    <Fact>
    Public Sub Slider_ReversedRangeFallsBackToZeroToOneAndClampsTheDefault()
        ' MinValue 10 is above the slider's maximum, a reversed range. The control then uses 0 to
        ' 1, and the default 5 is clamped down to the maximum 1.
        Dim Reversed As OptionDialog.OptionSlider = Add(New OptionDialog.OptionSlider, OptionDialog.OptionType.Slider, "Reversed", "5")
        Reversed.MinValue = 10
        ShowWith(AddressOf _Dialog.Show, Sub(Form)
                                             Dim Track As TrackBar = Find(Of TrackBar)(Form, "Reversed_Slider")
                                             Assert.Equal({0, 1, 1}, {Track.Minimum, Track.Maximum, Track.Value})
                                             FindButton(Form, "&Cancel").PerformClick()
                                         End Sub)
    End Sub

End Class
