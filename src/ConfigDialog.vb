' Builds a settings dialog with a navigation strip on the left, a page area beside it and a bottom
' tray holding Ok, Apply and Cancel. Callers register pages with AddPage and tray entries with
' AddTrayLabel before the form loads. On Load, InitNavigation makes a clickable label for each
' page, stacked down from the top, and one for each tray entry, stacked up from the bottom, then
' shows the first page. Clicking a page label swaps pages through ShowPage, while tray labels and
' Apply report back to the caller through events. Closing returns the result chosen by Ok or
' Cancel.
Option Strict On

Public Class ConfigDialog : Inherits Form

#Region " Declarations "


#Region " Public Members "

  ''' <summary>
  ''' Defines how to handle the page when it's being resized but the size hasn't been set.
  ''' </summary>
  Public Enum PageResizeAction
    ''' <summary>
    ''' SetPagePosition applies these only when the current page's size differs from the page area.
    ''' NoAction pins the page to the top-left corner. CenterPage centres it, giving negative
    ''' offsets when the page is larger than the area. Resize stretches it to the area less four
    ''' pixels.
    ''' </summary>
    NoAction = 0
    CenterPage = 1
    Resize = 2
  End Enum

  ''' <summary>
  ''' Defines the interior of each page of configuration options.
  ''' </summary>
  Public Class ConfigPage
    ''' <summary>
    ''' NavigationLabel is both the text shown in the navigation strip and the key in _Pages, so it
    ''' must be unique per dialog. AddPage reads Page directly, so Page must be set before the page
    ''' is added.
    ''' </summary>
    Public Page As Panel
    Public NavigationLabel As String = String.Empty
    Public NavigationIcon As Bitmap

    ''' <summary>
    ''' Leaves Page as Nothing, so the caller has to assign it before calling AddPage.
    ''' </summary>
    Public Sub New()
      ' Empty constructor
    End Sub

    Public Sub New(ByVal NavigationLabel As String, ByVal NavigationIcon As Bitmap, ByVal Page As Panel)
      Me.NavigationIcon = NavigationIcon
      Me.NavigationLabel = NavigationLabel
      Me.Page = Page
    End Sub
  End Class

#End Region

#Region " Private Members "

  ''' <summary>
  ''' Because this is a Structure, reading it from _TrayLabels gives a copy, which is why
  ''' InitNavigation writes the entry back by index after attaching its control.
  ''' </summary>
  Private Structure TrayLabel
    Dim Control As BufferedLabel
    Dim Label As String
    Dim ID As String
  End Structure

  ''' <summary>
  ''' Pixel sizes. For example, Cancel sits 12 pixels in from the right and bottom edges, inside a
  ''' 40-pixel tray.
  ''' </summary>
  Private Const _BottomTrayHeight As Integer = 40
  Private Const _MinimumFormWidth As Integer = 620
  Private Const _MinimumFormHeight As Integer = 420
  Private Const _NavPanelWidth As Integer = 200
  Private Const _Padding As Integer = 12
  Private Const _ButtonWidth As Integer = 76
  Private Const _ButtonHeight As Integer = 23
  Private Const _SpaceBetweenButtons As Integer = 6
  Private Const _NavLabelLeftPadding As Integer = 32
  Private Const _NavLabelRightPadding As Integer = 12
  Private Const _NavLabelTopPadding As Integer = 6
  Private Const _NavLabelBottomPadding As Integer = 6

  ' yeah sorry, this app isn't customizable by a user.
  Private Shared _Font As Font = SystemInformation.MenuFont

  ''' <summary>
  ''' Low-alpha white overlays lighten the strip behind a label. The selected label gets alpha 20
  ''' and a hovered one gets alpha 5.
  ''' </summary>
  Private ReadOnly _NavLabelCurrentBackgroundColor As Color = Color.FromArgb(20, 255, 255, 255)
  Private ReadOnly _NavLabelOverBackgroundColor As Color = Color.FromArgb(5, 255, 255, 255)

  ''' <summary>
  ''' Starts as Cancel, so closing by any route other than Ok reports Cancel.
  ''' </summary>
  Private _Result As DialogResult = DialogResult.Cancel
  Private _PageResizeAction As PageResizeAction = PageResizeAction.NoAction

  Private _NavPanel As Panel
  Public _PagePanel As Panel
  Private _Ok As Button
  Private _Cancel As Button
  Private _Apply As Button
  Private _CurrentPage As Panel
  ''' <summary>
  ''' NavigationLabel_Click dereferences this without a check, so it relies on InitNavigation having
  ''' highlighted the first page label.
  ''' </summary>
  Private _CurrentNavLabel As Label
  Private _DialogShowApply As Boolean
  Private _NavigationBackground As Bitmap
  ''' <summary>
  ''' Navigation labels are created in this dictionary's enumeration order. Each label's Text is
  ''' later used to look up its page here.
  ''' </summary>
  Private _Pages As New Dictionary(Of String, ConfigPage)
  Private _TrayLabels As New List(Of TrayLabel)

#End Region

#End Region

#Region " New "

  Public Sub New()
    DoubleBuffered = True

    InitForm()
  End Sub

#End Region

#Region " Methods "

#Region " Private "

  ''' <summary>
  ''' _PagePanel is added before _NavPanel. WinForms docks controls in reverse order of addition, so
  ''' the navigation panel claims the full left height first and the page panel docks at the top of
  ''' the remaining width.
  ''' </summary>
  Private Sub InitForm()
    ' center the screen
    StartPosition = FormStartPosition.CenterScreen

    ' set the font
    Font = _Font

    ' set up the size
    MinimumSize = New Size(_MinimumFormWidth, _MinimumFormHeight)
    Size = MinimumSize

    ' The size is set before these handlers attach, so the resize layout never runs against panels
    ' and buttons that don't exist yet.
    AddHandler Paint, AddressOf Form_Paint
    AddHandler Resize, AddressOf Form_Resize

    ' set up the page panel
    _PagePanel = New BufferedPanel
    _PagePanel.BackColor = SystemColors.Window
    _PagePanel.Dock = DockStyle.Top
    _PagePanel.AutoScroll = False
    ' Leaves the bottom 40 pixels for the button tray; Form_Resize recomputes this.
    _PagePanel.Height = ClientSize.Height - _BottomTrayHeight
    Me.Controls.Add(_PagePanel)

    ' set up the navigation panel
    _NavPanel = New BufferedPanel
    _NavPanel.Dock = DockStyle.Left
    _NavPanel.Width = _NavPanelWidth
    _NavPanel.BackColor = SystemColors.ActiveCaption
    AddHandler _NavPanel.Paint, AddressOf NavPanel_Paint
    Me.Controls.Add(_NavPanel)

    _Ok = New Button
    _Ok.Size = New Size(_ButtonWidth, _ButtonHeight)
    _Ok.Text = "&Ok"
    _Ok.Font = _Font
    AddHandler _Ok.Click, AddressOf Ok_Click
    Me.Controls.Add(_Ok)

    _Apply = New Button
    _Apply.Size = New Size(_ButtonWidth, _ButtonHeight)
    _Apply.Text = "&Apply"
    _Apply.Font = _Font
    ' Stays disabled until the caller calls EnableApply, and Apply_Click disables it again.
    _Apply.Enabled = False
    AddHandler _Apply.Click, AddressOf Apply_Click
    Me.Controls.Add(_Apply)

    _Cancel = New Button
    _Cancel.Size = New Size(_ButtonWidth, _ButtonHeight)
    _Cancel.Text = "&Cancel"
    _Cancel.Font = _Font
    AddHandler _Cancel.Click, AddressOf Cancel_Click
    Me.Controls.Add(_Cancel)

    SetButtonPosition()
  End Sub

  ''' <summary>
  ''' Lays buttons out right to left from Cancel. With a 600 by 380 client area, Cancel sits at left
  ''' 512 and top 345, Apply at 430 and Ok at 348. When ShowApply is off, Ok moves to 430 and Apply
  ''' keeps its old position.
  ''' </summary>
  Private Sub SetButtonPosition()
    _Cancel.Top = Me.ClientSize.Height - _Padding - _Cancel.Height
    _Cancel.Left = Me.ClientSize.Width - _Padding - _Cancel.Width

    If _DialogShowApply Then
      _Apply.Top = _Cancel.Top
      _Apply.Left = _Cancel.Left - _Apply.Width - _SpaceBetweenButtons
      _Ok.Top = _Apply.Top
      _Ok.Left = _Apply.Left - _Ok.Width - _SpaceBetweenButtons
    Else
      _Ok.Top = _Cancel.Top
      _Ok.Left = _Cancel.Left - _Ok.Width - _SpaceBetweenButtons
    End If
  End Sub

  ''' <summary>
  ''' The condition is true whenever either dimension differs. For CenterPage, a 300 by 200 page in
  ''' a 400 by 340 area lands at top 70, left 50.
  ''' </summary>
  Private Sub SetPagePosition()
    If _CurrentPage Is Nothing Then Exit Sub
    If _PagePanel.Height > _CurrentPage.Height Or _PagePanel.Width > _CurrentPage.Width Or _PagePanel.Height < _CurrentPage.Height Or _PagePanel.Width < _CurrentPage.Width Then
      Select Case _PageResizeAction
        Case PageResizeAction.CenterPage
          _CurrentPage.Top = CInt((_PagePanel.Height - _CurrentPage.Height) / 2)
          _CurrentPage.Left = CInt((_PagePanel.Width - _CurrentPage.Width) / 2)
        Case PageResizeAction.Resize
          _CurrentPage.Location = New Point(0, 0)
          _CurrentPage.Size = New Size(_PagePanel.Width - 4, _PagePanel.Height - 4)
        Case PageResizeAction.NoAction
          _CurrentPage.Location = New Point(0, 0)
      End Select
    Else
      _CurrentPage.Location = New Point(0, 0)
    End If
  End Sub

  ''' <summary>
  ''' Tag holds the tray entry's ID, set in InitNavigation, so the event tells the caller which
  ''' entry was clicked.
  ''' </summary>
  Private Sub TrayLabel_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim Label As Label = DirectCast(sender, Label)

    RaiseEvent TrayLabelClick(CStr(Label.Tag))
  End Sub

#Region " Navigation Panel "

  ''' <summary>
  ''' These hover handlers are shared with tray labels. The selected label is skipped so hovering
  ''' doesn't erase its highlight.
  ''' </summary>
  Private Sub NavigationLabel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
    If sender Is _CurrentNavLabel Then Exit Sub

    Dim Label As Label = DirectCast(sender, Label)

    Label.BackColor = _NavLabelOverBackgroundColor
  End Sub

  Private Sub NavigationLabel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
    If sender Is _CurrentNavLabel Then Exit Sub

    Dim Label As Label = DirectCast(sender, Label)

    Label.BackColor = Color.Transparent
  End Sub

  ''' <summary>
  ''' Clears the old selection's highlight and restores its hand cursor. The new label then gets the
  ''' default cursor to show it is already selected. The label's text is the key ShowPage uses.
  ''' </summary>
  Private Sub NavigationLabel_Click(ByVal sender As Object, ByVal e As EventArgs)
    _CurrentNavLabel.BackColor = Color.Transparent
    _CurrentNavLabel.Cursor = Cursors.Hand

    Dim Label As Label = DirectCast(sender, Label)

    Label.BackColor = _NavLabelCurrentBackgroundColor
    Label.Cursor = Cursors.Default

    _CurrentNavLabel = Label

    ShowPage(Label.Text)
  End Sub

  ''' <summary>
  ''' Runs after the label's own painting and draws the page's icon into the 32-pixel left padding.
  ''' Labels for pages without an icon are left as they are.
  ''' </summary>
  Private Sub NavigationLabel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
    Dim Label As Label = DirectCast(sender, Label)
    Dim Page As ConfigPage = _Pages(Label.Text)

    If Page Is Nothing Then Exit Sub

    If Page.NavigationIcon Is Nothing Then Exit Sub

    Dim Top As Integer = _NavLabelTopPadding
    Dim Left As Integer = 8

    ' The 16 by 16 icon sits at (8, 6), level with the text's top padding and inside the
    ' 32-pixel left padding.
    e.Graphics.DrawImage(Page.NavigationIcon, Left, Top, 16, 16)
  End Sub

#End Region

  ''' <summary>
  ''' Copying _Result here makes ShowDialog return OK only after Ok was clicked. The background
  ''' bitmap is disposed here, so the dialog owns any bitmap given to NavigationBackground.
  ''' </summary>
  Private Sub ConfigDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    DialogResult = _Result
    If _NavigationBackground IsNot Nothing Then
      _NavigationBackground.Dispose()
      _NavigationBackground = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Navigation is built at Load, so every AddPage and AddTrayLabel call has to come before the
  ''' dialog is shown.
  ''' </summary>
  Private Sub ConfigDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    Size = MinimumSize

    InitNavigation()
  End Sub

  ''' <summary>
  ''' Draws a light separator one pixel below the top of the button tray. The navigation panel
  ''' covers its left part.
  ''' </summary>
  Private Sub Form_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
    e.Graphics.DrawLine(SystemPens.ControlLightLight, 0, ClientSize.Height - _BottomTrayHeight + 1, ClientSize.Width, ClientSize.Height - _BottomTrayHeight + 1)
  End Sub

  ''' <summary>
  ''' Order matters: the page panel's height must be updated before SetPagePosition measures against
  ''' it. The tray labels are then restacked from the bottom, and only the tray strip right of the
  ''' navigation panel is invalidated so the separator redraws at its new height.
  ''' </summary>
  Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
    SetButtonPosition()

    _PagePanel.Height = ClientSize.Height - _BottomTrayHeight

    SetPagePosition()

    ' Each tray label's bottom edge is placed at Top, and Top then moves up by its height. With a
    ' 381-pixel panel and 30-pixel labels, the last entry spans 339 to 369 and the one before it
    ' 309 to 339.
    Dim Top As Integer = _NavPanel.Height - _Padding
    Dim i As Integer
    Dim TrayLabel As TrayLabel

    For i = _TrayLabels.Count - 1 To 0 Step -1
      TrayLabel = _TrayLabels(i)
      ' Entries have no control until InitNavigation has run, so a resize before Load skips them.
      If TrayLabel.Control Is Nothing Then Continue For

      TrayLabel.Control.Top = Top - TrayLabel.Control.Height
      Top -= TrayLabel.Control.Height
    Next

    Dim ClearTop As Integer = ClientSize.Height - _BottomTrayHeight
    Dim InvalidRectangle As New Rectangle(_NavPanel.Width, ClearTop, ClientSize.Width - _NavPanel.Width, ClientSize.Height - ClearTop)

    Me.Invalidate(InvalidRectangle)
  End Sub

  ''' <summary>
  ''' A caller-supplied bitmap is drawn at its own size from the top-left and replaces the gradient
  ''' entirely.
  ''' </summary>
  Private Sub NavPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
    If _NavigationBackground IsNot Nothing Then
      e.Graphics.DrawImage(_NavigationBackground, 0, 0, _NavigationBackground.Width, _NavigationBackground.Height)

      Exit Sub
    End If

    Dim Red As Integer = SystemColors.ActiveCaption.R - 30
    Dim Green As Integer = SystemColors.ActiveCaption.G - 30
    Dim Blue As Integer = SystemColors.ActiveCaption.B - 30
    Dim Alpha As Integer = SystemColors.ActiveCaption.A

    ' Clamping keeps the darker shade valid. For example, a caption red of 10 gives -20, which
    ' becomes 0.
    If Red < 0 Then Red = 0
    If Green < 0 Then Green = 0
    If Blue < 0 Then Blue = 0

    Dim Color1 As Color = Color.FromArgb(Alpha, Red, Green, Blue)
    ' The gradient starts from the darker caption shade and spans twice the panel width, but only
    ' the left half is filled, so the right edge stops midway to GradientActiveCaption. For a
    ' 200-wide panel the gradient runs over 400 pixels.
    Dim Rect1 As RectangleF = New RectangleF(0.0F, 0.0F, _NavPanel.Width * 2, _NavPanel.Height)
    Dim LinearBrush As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(Rect1, Color1, SystemColors.GradientActiveCaption, Drawing2D.LinearGradientMode.Horizontal)
    Dim FillRect As RectangleF = New RectangleF(0.0F, 0.0F, _NavPanel.Width, _NavPanel.Height)

    e.Graphics.FillRectangle(LinearBrush, FillRect)
    LinearBrush.Dispose()
    LinearBrush = Nothing
  End Sub

  Private Sub Ok_Click(ByVal sender As Object, ByVal e As EventArgs)
    _Result = DialogResult.OK
    Me.Close()
  End Sub

  Private Sub Cancel_Click(ByVal sender As Object, ByVal e As EventArgs)
    _Result = DialogResult.Cancel
    Me.Close()
  End Sub

  ''' <summary>
  ''' The caller saves settings in its ApplyClicked handler. The button is then disabled until
  ''' EnableApply is called again.
  ''' </summary>
  Private Sub Apply_Click(ByVal sender As Object, ByVal e As EventArgs)
    RaiseEvent ApplyClicked()
    _Apply.Enabled = False
  End Sub

#End Region

#Region " Public "

  ''' <summary>
  ''' The minimum and maximum widths both equal the panel width, and a height of zero leaves height
  ''' unbounded. Auto-sized labels therefore span the full strip and wrap onto extra lines instead
  ''' of growing wider. Their font is two points larger than the menu font.
  ''' </summary>
  Private Sub InitNavigation()
    Dim Top As Integer = _Padding
    Dim Label As BufferedLabel

    For Each KVP As KeyValuePair(Of String, ConfigPage) In _Pages
      Label = New BufferedLabel
      Label.BackColor = Color.Transparent
      Label.ForeColor = SystemColors.ActiveCaptionText
      Label.Text = KVP.Key
      Label.AutoSize = True
      Label.Left = 0
      Label.Top = Top
      Label.Font = New Font(_Font.FontFamily, _Font.Size + 2, _Font.Style, _Font.Unit)
      Label.MinimumSize = New Size(_NavPanel.Width, 0)
      Label.MaximumSize = New Size(_NavPanel.Width, 0)
      Label.Padding = New Padding(_NavLabelLeftPadding, _NavLabelTopPadding, _NavLabelRightPadding, _NavLabelBottomPadding)
      Label.Cursor = Cursors.Hand
      AddHandler Label.Click, AddressOf NavigationLabel_Click
      AddHandler Label.Paint, AddressOf NavigationLabel_Paint
      AddHandler Label.MouseEnter, AddressOf NavigationLabel_MouseEnter
      AddHandler Label.MouseLeave, AddressOf NavigationLabel_MouseLeave
      _NavPanel.Controls.Add(Label)

      If _CurrentNavLabel Is Nothing Then
        _CurrentNavLabel = Label
        _CurrentNavLabel.BackColor = _NavLabelCurrentBackgroundColor
        _CurrentNavLabel.Cursor = Cursors.Default
      End If

      ' Advancing by the label's measured height keeps wrapped, taller labels from overlapping the
      ' next one.
      Top += Label.Height

      ' Every page starts hidden; ShowPage below reveals one.
      _Pages(KVP.Key).Page.Visible = False
    Next

    ' Picks the first entry in enumeration order, matching the label highlighted in the loop
    ' above.
    If _Pages.Count > 0 Then
      Dim Enumerator As Dictionary(Of String, ConfigPage).Enumerator = _Pages.GetEnumerator
      If Enumerator.Current.Value Is Nothing Then
        Enumerator.MoveNext()
      End If

      Me.ShowPage(Enumerator.Current.Key)
    End If

    ' reset this for the tray stuff
    Top = _NavPanel.Height - _Padding

    Dim i As Integer

    ' Builds tray labels from last to first, stacking upward from the bottom as Form_Resize does,
    ' so they read top to bottom in the order they were added.
    For i = _TrayLabels.Count - 1 To 0 Step -1
      Dim TrayLabel As TrayLabel = _TrayLabels(i)
      Dim TrayControl As New BufferedLabel

      TrayControl.BackColor = Color.Transparent
      TrayControl.ForeColor = SystemColors.ActiveCaptionText
      TrayControl.Text = TrayLabel.Label
      TrayControl.Tag = TrayLabel.ID
      TrayControl.AutoSize = True
      TrayControl.Left = 0
      TrayControl.Font = New Font(_Font.FontFamily, _Font.Size + 2, _Font.Style, _Font.Unit)
      TrayControl.MinimumSize = New Size(_NavPanel.Width, 0)
      TrayControl.MaximumSize = New Size(_NavPanel.Width, 0)
      TrayControl.Padding = New Padding(_NavLabelLeftPadding, _NavLabelTopPadding, _NavLabelRightPadding, _NavLabelBottomPadding)
      TrayControl.Cursor = Cursors.Hand
      TrayControl.Name = String.Concat(TrayLabel.Label, "_", TrayLabel.ID)
      AddHandler TrayControl.Click, AddressOf TrayLabel_Click
      AddHandler TrayControl.MouseEnter, AddressOf NavigationLabel_MouseEnter
      AddHandler TrayControl.MouseLeave, AddressOf NavigationLabel_MouseLeave
      _NavPanel.Controls.Add(TrayControl)

      TrayControl.Top = Top - TrayControl.Height
      Top -= TrayControl.Height

      TrayLabel.Control = TrayControl

      ' Writes the updated copy back so Form_Resize can find the control.
      _TrayLabels(i) = TrayLabel
    Next
  End Sub

  ''' <summary>
  ''' The page is hosted in the page panel right away, but its navigation label appears only at
  ''' Load. A duplicate NavigationLabel makes Dictionary.Add throw before the panel is added.
  ''' </summary>
  Public Sub AddPage(ByVal Page As ConfigPage)
    Page.Page.Visible = False
    Page.Page.BackColor = SystemColors.Window
    Page.Page.AutoScroll = False
    _Pages.Add(Page.NavigationLabel, Page)
    _PagePanel.Controls.Add(Page.Page)
  End Sub

  ''' <summary>
  ''' Only the text and ID are stored; the visible control is created in InitNavigation.
  ''' </summary>
  Public Sub AddTrayLabel(ByVal Label As String, ByVal ID As String)
    Dim TrayLabel As New TrayLabel
    TrayLabel.ID = ID
    TrayLabel.Label = Label
    _TrayLabels.Add(TrayLabel)
  End Sub

  ''' <summary>
  ''' Lets the caller's page code enable Apply when a setting changes; clicking Apply disables it
  ''' again.
  ''' </summary>
  Public Sub EnableApply()
    _Apply.Enabled = True
  End Sub

  ''' <summary>
  ''' Hides the old page first, then sets the new page's position before making it visible.
  ''' </summary>
  Private Sub ShowPage(ByVal NavigationLabel As String)
    If _CurrentPage IsNot Nothing Then _CurrentPage.Visible = False

    Dim Page As ConfigPage = _Pages(NavigationLabel)

    If Page Is Nothing Then Exit Sub

    _CurrentPage = Page.Page
    SetPagePosition()

    _CurrentPage.Visible = True
  End Sub

#End Region

#Region " Properties "

  ''' <summary>
  ''' Setting this re-lays out the buttons immediately, so it can be changed before or after the
  ''' form is shown.
  ''' </summary>
  Public Property ShowApply() As Boolean
    Get
      Return _DialogShowApply
    End Get
    Set(ByVal value As Boolean)
      _DialogShowApply = value
      SetButtonPosition()
    End Set
  End Property

  Public Property NavigationBackground() As Bitmap
    Get
      Return _NavigationBackground
    End Get
    Set(ByVal value As Bitmap)
      _NavigationBackground = value
    End Set
  End Property

  ''' <summary>
  ''' Takes effect on the next page switch or resize, when SetPagePosition runs.
  ''' </summary>
  Public Property ResizeAction() As PageResizeAction
    Get
      Return _PageResizeAction
    End Get
    Set(ByVal value As PageResizeAction)
      _PageResizeAction = value
    End Set
  End Property

#End Region

#End Region

#Region "Events"

  Public Event ApplyClicked()
  ''' <summary>
  ''' Carries the ID passed to AddTrayLabel for the clicked entry.
  ''' </summary>
  Public Event TrayLabelClick(ByVal ID As String)

#End Region

End Class

''' <summary>
''' These control styles make the label paint in one double-buffered pass and repaint fully on
''' resize. This limits flicker from transparent labels drawn over the gradient.
''' </summary>
Public Class BufferedLabel : Inherits Label

#Region " New "

  Public Sub New()
    MyBase.New()

    Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
    Me.SetStyle(ControlStyles.ResizeRedraw, True)
  End Sub

#End Region

End Class

''' <summary>
''' ResizeRedraw repaints the whole panel on resize rather than only the newly exposed area. This
''' matters because the navigation gradient is sized from the panel's full height.
''' </summary>
Public Class BufferedPanel : Inherits Panel

#Region " New "

  Public Sub New()
    MyBase.New()

    Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
    Me.SetStyle(ControlStyles.ResizeRedraw, True)
  End Sub

#End Region

End Class
