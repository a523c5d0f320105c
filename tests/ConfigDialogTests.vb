Imports Selrino.Builder

''' <summary>
''' Each test gets a fresh dialog from the constructor, with ShowApply on, CenterPage resizing, a
''' 300 by 120 page, a 200 by 100 page without an icon, and the About tray label.
''' </summary>
Public Class ConfigDialogTests

    Private WithEvents _Dialog As ConfigDialog
    Private _First As New Panel With {.Size = New Size(300, 120)}
    Private _Second As New Panel With {.Size = New Size(200, 100)}
    ''' <summary>
    ''' Holds each ApplyClicked and TrayLabelClick in the order raised, so asserting the whole list
    ''' also checks that nothing else was raised.
    ''' </summary>
    Private _Raised As New List(Of String)

    Public Sub New()
        _Dialog = New ConfigDialog
        _Dialog.ShowApply = True
        _Dialog.ResizeAction = ConfigDialog.PageResizeAction.CenterPage
        _Dialog.AddPage(New ConfigDialog.ConfigPage("General", New Bitmap(16, 16), _First))
        _Dialog.AddPage(New ConfigDialog.ConfigPage("Advanced", Nothing, _Second))
        _Dialog.AddTrayLabel("About", "about")
    End Sub

    Private Sub Dialog_ApplyClicked() Handles _Dialog.ApplyClicked
        _Raised.Add("apply")
    End Sub

    Private Sub Dialog_TrayLabelClick(ByVal ID As String) Handles _Dialog.TrayLabelClick
        _Raised.Add(ID)
    End Sub

    ''' <summary>
    ''' Raises Click on a label of the navigation panel, as a mouse click on it would.
    ''' </summary>
    Private Sub ClickLabel(ByVal Form As Form, ByVal Text As String)
        ' Searches the whole control tree and clicks the first label, in tree order, with exactly
        ' that text.
        Raise(AllControls(Form).First(Function(c) TypeOf c Is Label AndAlso c.Text = Text), "OnClick", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub NavigationLabel_ShowsItsPage()
        Dim Shown As New List(Of Boolean)
        ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form)
                                                   Shown.AddRange({_First.Visible, _Second.Visible})
                                                   ClickLabel(Form, "Advanced")
                                                   Shown.AddRange({_First.Visible, _Second.Visible})
                                                   Form.Close()
                                               End Sub)

        ' The first page is visible and the second hidden on opening; clicking Advanced swaps
        ' them.
        Assert.Equal({True, False, False, True}, Shown)
        ' The page control is placed inside the dialog's page panel, not directly onto the form.
        Assert.Same(_Dialog._PagePanel, _Second.Parent)
    End Sub

    <Fact>
    Public Sub TrayLabel_RaisesTrayLabelClickWithItsID()
        ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form)
                                                   ClickLabel(Form, "About")
                                                   Form.Close()
                                               End Sub)

        Assert.Equal({"about"}, _Raised)
    End Sub

    <Fact>
    Public Sub ShowApply_PutsApplyBetweenOkAndCancel()
        ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form)
                                                   Dim Ok As Button = FindButton(Form, "&Ok")
                                                   Dim Apply As Button = FindButton(Form, "&Apply")
                                                   ' Apply's left edge must lie between Ok's right edge
                                                   ' and Cancel's left edge minus Apply's width, so
                                                   ' Apply fits between them without overlapping
                                                   ' either.
                                                   Assert.InRange(Apply.Left, Ok.Right, FindButton(Form, "&Cancel").Left - Apply.Width)
                                                   Assert.Equal(Ok.Top, Apply.Top)
                                                   Form.Close()
                                               End Sub)
    End Sub

    <Fact>
    Public Sub EnableApply_ThenApplyRaisesApplyClickedAndDisablesIt()
        ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form)
                                                   Dim Apply As Button = FindButton(Form, "&Apply")
                                                   ' Apply is enabled first, and the test expects the
                                                   ' click to raise ApplyClicked once and leave the
                                                   ' button disabled.
                                                   _Dialog.EnableApply()
                                                   Apply.PerformClick()
                                                   Assert.False(Apply.Enabled)
                                                   Form.Close()
                                               End Sub)

        Assert.Equal({"apply"}, _Raised)
    End Sub

    <Fact>
    Public Sub Ok_GivesOKAndClosingOtherwiseCancel()
        Assert.Equal(DialogResult.OK, ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form) FindButton(Form, "&Ok").PerformClick()))
        ' A dialog with no pages, closed through Form.Close, reports Cancel.
        Assert.Equal(DialogResult.Cancel, ShowWith(AddressOf New ConfigDialog().ShowDialog, Sub(Form) Form.Close()))
    End Sub

    <Fact>
    Public Sub CenterPage_CentresASmallerPage()
        ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form)
                                                   Dim Panel As Panel = _Dialog._PagePanel
                                                   ' Twice the offset must equal the spare width within
                                                   ' 1 to allow for integer rounding. For example, in a
                                                   ' 401 px wide panel a 300 px page sits at 50, and
                                                   ' 100 is within 100 to 102.
                                                   Assert.InRange(_First.Left * 2, Panel.Width - _First.Width - 1, Panel.Width - _First.Width + 1)
                                                   Assert.InRange(_First.Top * 2, Panel.Height - _First.Height - 1, Panel.Height - _First.Height + 1)
                                                   Form.Close()
                                               End Sub)
    End Sub

    <Fact>
    Public Sub ResizeAction_FitsThePageInsideThePanel()
        ' Set before showing, so the page is fitted when the dialog lays out its pages.
        _Dialog.ResizeAction = ConfigDialog.PageResizeAction.Resize
        ShowWith(AddressOf _Dialog.ShowDialog, Sub(Form)
                                                   Dim Panel As Panel = _Dialog._PagePanel
                                                   ' The page fills the panel less 4 px in each
                                                   ' direction and is placed at the panel's origin.
                                                   Assert.Equal(New Size(Panel.Width - 4, Panel.Height - 4), _First.Size)
                                                   Assert.Equal(Point.Empty, _First.Location)
                                                   Form.Close()
                                               End Sub)
    End Sub

End Class
