''' <summary>
''' Starts one of the library's dialogs, chosen by the first argument: options, config or color.
''' </summary>
Module Program

    ''' <summary>
    ''' WithEvents lets the Handles clauses below follow whichever dialog is assigned here. The
    ''' lambdas in ShowOptions and CreatePage also read these fields only when they run, so they act
    ''' on the dialog that is current at that moment.
    ''' </summary>
    Private WithEvents _Options As OptionDialog
    Private WithEvents _Config As ConfigDialog

    Sub Main(ByVal Args() As String)
        ' Runs before any dialog or control is created, because visual styles apply only to
        ' controls made after this call.
        Application.EnableVisualStyles()
        ' With no arguments, String.Empty falls through to Case Else and the usage line. Extra
        ' arguments are ignored, and the match is case-sensitive, so "Options" also prints usage.
        Select Case If(Args.Length > 0, Args(0), String.Empty)
            Case "options" : ShowOptions()
            Case "config" : ShowConfig()
            Case "color" : ShowColor()
            Case Else : Console.WriteLine("usage: Example.exe options|config|color")
        End Select
    End Sub

    Private Sub ShowOptions()
        ' Assigning a new dialog to the WithEvents field moves Options_ApplyClicked onto it.
        _Options = New OptionDialog
        _Options.Title = "Example Options"
        _Options.ShowApply = True

        Dim Name As New OptionDialog.OptionText
        ' Each option sets Type to its kind as well as being created from its subclass. Plain
        ' Option serves for the checkbox, separator, file, directory and colour entries.
        Name.Type = OptionDialog.OptionType.Text : Name.Label = "Name" : Name.DefaultValue = "Selrino"
        Name.Tip = "The name shown in the title bar."
        _Options.Options.Add(Name)

        Dim Password As New OptionDialog.OptionText
        Password.Type = OptionDialog.OptionType.Text : Password.Label = "Password" : Password.DefaultValue = "secret"
        Password.Password = True
        _Options.Options.Add(Password)

        Dim Notes As New OptionDialog.OptionText
        Notes.Type = OptionDialog.OptionType.Text : Notes.Label = "Notes" : Notes.DefaultValue = "Line one"
        Notes.MultiLine = True
        _Options.Options.Add(Notes)

        Dim Code As New OptionDialog.OptionText
        Code.Type = OptionDialog.OptionType.Text : Code.Label = "Code" : Code.DefaultValue = "AB12"
        Code.MaximumLength = 8
        _Options.Options.Add(Code)

        Dim Enabled As New OptionDialog.Option
        Enabled.Type = OptionDialog.OptionType.Checkbox : Enabled.Label = "Enabled" : Enabled.DefaultValue = "True"
        _Options.Options.Add(Enabled)

        Dim Size As New OptionDialog.OptionRadioGroup
        Size.Type = OptionDialog.OptionType.RadioGroup : Size.Label = "Size" : Size.DefaultValue = "Medium"
        Size.Options.Add("0", "Small") : Size.Options.Add("1", "Medium") : Size.Options.Add("2", "Large")
        _Options.Options.Add(Size)

        Dim Theme As New OptionDialog.OptionSelect
        Theme.Type = OptionDialog.OptionType.Select : Theme.Label = "Theme" : Theme.DefaultValue = "dark"
        Theme.Options.Add("Light", "light") : Theme.Options.Add("Dark", "dark")
        _Options.Options.Add(Theme)

        Dim Volume As New OptionDialog.OptionSlider
        Volume.Type = OptionDialog.OptionType.Slider : Volume.Label = "Volume" : Volume.DefaultValue = "50"
        ' The slider runs from 0 to 100 with TickCount 10, so the default "50" sits in the middle.
        Volume.MinValue = 0 : Volume.MaxValue = 100 : Volume.TickCount = 10
        Volume.MinLabel = "Quiet" : Volume.MaxLabel = "Loud"
        _Options.Options.Add(Volume)

        Dim Paths As New OptionDialog.Option
        ' Only a Label is set, so this entry has no DefaultValue, yet PrintOptions still prints a
        ' line for it.
        Paths.Type = OptionDialog.OptionType.Seperator : Paths.Label = "Paths"
        _Options.Options.Add(Paths)

        Dim LogFile As New OptionDialog.Option
        LogFile.Type = OptionDialog.OptionType.File : LogFile.Label = "Log file"
        ' This is the running assembly's own path, so the default names a file that exists; the
        ' folder below defaults to the temp path.
        LogFile.DefaultValue = Reflection.Assembly.GetExecutingAssembly().Location
        _Options.Options.Add(LogFile)

        Dim Folder As New OptionDialog.Option
        Folder.Type = OptionDialog.OptionType.Directory : Folder.Label = "Folder"
        Folder.DefaultValue = IO.Path.GetTempPath()
        _Options.Options.Add(Folder)

        Dim TextFont As New OptionDialog.OptionFont
        TextFont.Type = OptionDialog.OptionType.Font : TextFont.Label = "Font"
        ' Unlike the other defaults, this one is a Font object rather than a string.
        TextFont.DefaultValue = New Font(FontFamily.GenericSansSerif, 10)
        _Options.Options.Add(TextFont)

        Dim Colour As New OptionDialog.Option
        Colour.Type = OptionDialog.OptionType.Color : Colour.Label = "Colour" : Colour.DefaultValue = "#3366CC"
        _Options.Options.Add(Colour)

        Dim ResetButton As New OptionDialog.OptionCommandButton
        ResetButton.Type = OptionDialog.OptionType.CommandButton : ResetButton.Label = "Reset to defaults"
        ' The lambda reaches the dialog through _Options when clicked, so the button resets the
        ' dialog it belongs to.
        ResetButton.ClickDelegate = Sub(sender As Object, e As EventArgs) _Options.Reset()
        _Options.Options.Add(ResetButton)

        ' Show blocks until the dialog closes. Its result is printed first and the option values
        ' after, so they show the state the dialog closed with.
        Console.WriteLine("Result: " & _Options.Show().ToString())
        PrintOptions()
    End Sub

    ''' <summary>
    ''' Unlike the listing after Show, this one runs while the dialog is still open, each time
    ''' ApplyClicked is raised.
    ''' </summary>
    Private Sub Options_ApplyClicked() Handles _Options.ApplyClicked
        Console.WriteLine("ApplyClicked")
        PrintOptions()
    End Sub

    Private Sub PrintOptions()
        For Each Opt As OptionDialog.Option In _Options.Options
            ' OptionFont keeps its font in a shadowing Value that only its own type reaches.
            Dim Value As Object = Opt.Value
            If TypeOf Opt Is OptionDialog.OptionFont Then Value = CType(Opt, OptionDialog.OptionFont).Value
            ' A Nothing value prints "(nothing)" instead of failing in ToString.
            Console.WriteLine("  " & Opt.Label & " = " & If(Value Is Nothing, "(nothing)", Value.ToString()))
        Next
    End Sub

    Private Sub ShowColor()
        ' The qualified name picks the library's dialog over System.Windows.Forms.ColorDialog.
        Dim Dialog As New Selrino.Builder.ColorDialog
        ' (200, 100, 50) is the same colour that HueSlider_KeepsSaturationAndValue starts from.
        Dialog.Color = Color.FromArgb(200, 100, 50)
        Dialog.CustomColors = New Color() {Color.FromArgb(0, 128, 128), Color.FromArgb(255, 215, 0)}

        Console.WriteLine("Result: " & Dialog.ShowDialog().ToString())
        ' The colour is printed after any result, OK or not.
        Console.WriteLine("  Color = " & Dialog.Color.ToString())
    End Sub

    Private Sub ShowConfig()
        _Config = New ConfigDialog
        _Config.Text = "Example Settings"
        _Config.ShowApply = True
        ' With CenterPage, the tests expect a page smaller than the page area to be centred in it
        ' rather than resized.
        _Config.ResizeAction = ConfigDialog.PageResizeAction.CenterPage

        ' A 16 by 16 icon with a filled circle 1 px in from each edge. Using disposes only the
        ' Graphics; the bitmap stays alive for the page.
        Dim Icon As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(Icon)
            g.FillEllipse(Brushes.SteelBlue, 1, 1, 14, 14)
        End Using
        _Config.AddPage(New ConfigDialog.ConfigPage("General", Icon, CreatePage("User name")))
        ' The second page has no icon.
        _Config.AddPage(New ConfigDialog.ConfigPage("Advanced", Nothing, CreatePage("Server")))
        ' Clicking "About" raises TrayLabelClick with "about", which Config_TrayLabelClick prints.
        _Config.AddTrayLabel("About", "about")

        Console.WriteLine("Result: " & _Config.ShowDialog().ToString())
    End Sub

    ''' <summary>
    ''' Every page is a 300 by 120 panel with a caption and a text box. Any edit of the box calls
    ''' EnableApply, which the tests pair with Apply raising ApplyClicked.
    ''' </summary>
    Private Function CreatePage(ByVal Caption As String) As Panel
        Dim Page As New Panel
        Page.Size = New Size(300, 120)
        Dim Label As New Label
        Label.Text = Caption
        Label.Location = New Point(12, 12)
        Page.Controls.Add(Label)
        Dim Box As New TextBox
        Box.Location = New Point(12, 40)
        Box.Width = 260
        AddHandler Box.TextChanged, Sub(sender As Object, e As EventArgs) _Config.EnableApply()
        Page.Controls.Add(Box)
        Return Page
    End Function

    Private Sub Config_TrayLabelClick(ByVal ID As String) Handles _Config.TrayLabelClick
        Console.WriteLine("TrayLabelClick " & ID)
    End Sub

    Private Sub Config_ApplyClicked() Handles _Config.ApplyClicked
        Console.WriteLine("ApplyClicked")
    End Sub

End Module
