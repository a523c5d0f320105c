''' <summary>
''' Lays a Label over a CommandLinkBase panel, which draws the hover, pressed and outline states.
''' The label's mouse events go to the base handlers and its clicks to OnClick, so the pair acts as
''' one control. Each base mouse handler sets a flag and calls Invalidate, and Me_Paint redraws from
''' the flags.
''' </summary>
Public Class CommandLink
    Inherits CommandLinkBase

    Private _Label As Label

    Public Sub New()
        '_Hyperlink shit
        _Label = New Label
        _Label.Font = _Font
        _Label.Width = 40
        _Label.Height = 34
        _Label.TextAlign = ContentAlignment.MiddleLeft
        _Label.Location = New Point(48, 4)
        _Label.BackColor = Color.Transparent
        AddHandler _Label.MouseDown, AddressOf CommandLink_MouseDown
        AddHandler _Label.MouseUp, AddressOf CommandLink_MouseUp
        AddHandler _Label.MouseEnter, AddressOf CommandLink_MouseEnter
        AddHandler _Label.MouseLeave, AddressOf CommandLink_MouseLeave
        ' Forwarding the label's click to OnClick raises the panel's Click event, so subscribers
        ' see a click on the text as a click on the control.
        AddHandler _Label.Click, AddressOf CommandLink_Click
        Controls.Add(_Label)
    End Sub

    Private Sub CommandLink_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.OnClick(e)
    End Sub

    ''' <summary>
    ''' Keeps the label from x 48 to Width - 10 and 4 pixels from the top and bottom; with Width 300
    ''' and Height 42 it is 242 by 34.
    ''' </summary>
    Private Sub CommandLink_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        _Label.Width = Width - 10 - 48
        _Label.Height = Height - 8
    End Sub

    Public Property Text() As String
        Get
            Return _Label.Text
        End Get
        Set(ByVal value As String)
            _Label.Text = value
        End Set
    End Property
End Class

Public Class CommandLinkBase
    Inherits Panel

    'declare our variables
    Protected _Default As Boolean
    Protected _MouseOver As Boolean
    Protected _MouseDown As Boolean
    Protected _Activated As Boolean
    Protected _Font As Font

    Public Sub New()
        _Font = System.Windows.Forms.SystemInformation.MenuFont
        Font = _Font
        AutoSize = True
        DoubleBuffered = True
    End Sub

    Protected Sub Me_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim outlinePen As Pen = Nothing

        Dim myRect As Rectangle = ClientRectangle
        myRect.Inflate(-1, -1)

        ' When hovered, a vertical gradient fills the body and a ButtonShadow outline is drawn,
        ' and pressing swaps the gradient to ButtonFace on top. When not hovered, an
        ' InactiveCaption outline appears only if _Activated or _Default is set; otherwise nothing
        ' is drawn.
        If _MouseOver Then
            ' Create a pen to draw with:
            outlinePen = SystemPens.ButtonShadow.Clone()

            ' Create the background brush:
            Dim background As Drawing2D.LinearGradientBrush

            Dim fillRect As Rectangle = ClientRectangle
            fillRect.Width -= 3
            fillRect.Height -= 3
            ' For a 200 by 42 client area the fill is (2, 2, 197, 39), which stays inside the
            ' outline.
            fillRect.Offset(2, 2)

            If _MouseDown Then
                background = New Drawing2D.LinearGradientBrush(fillRect, SystemColors.ButtonFace, SystemColors.ButtonHighlight, Drawing2D.LinearGradientMode.Vertical)
            Else
                background = New Drawing2D.LinearGradientBrush(fillRect, SystemColors.ButtonHighlight, SystemColors.ButtonFace, Drawing2D.LinearGradientMode.Vertical)
            End If


            ' Fill the background first, before drawing the border
            e.Graphics.FillRectangle(background, fillRect)
            background.Dispose()
            background = Nothing
        ElseIf _Activated Or _Default Then
            ' Create a pen to draw with:
            outlinePen = SystemPens.InactiveCaption.Clone()
        End If

        ' Draw the outline using lines, to force a sharp corner at top left:
        If outlinePen IsNot Nothing Then
            outlinePen.LineJoin = Drawing2D.LineJoin.Round
            ' Eight lines trace an octagon with 2-pixel diagonal corners around myRect; for a 200
            ' by 42 client area myRect is (1, 1, 198, 40), so the top edge runs from x 3 to 197 on
            ' y 1 and the right edge sits on x 199.
            e.Graphics.DrawLine(outlinePen, myRect.X + 2, myRect.Y, myRect.X + myRect.Width - 2, myRect.Y)
            e.Graphics.DrawLine(outlinePen, myRect.X + myRect.Width - 2, myRect.Y, myRect.X + myRect.Width, myRect.Y + 2)
            e.Graphics.DrawLine(outlinePen, myRect.X + myRect.Width, myRect.Y + 2, myRect.X + myRect.Width, myRect.Y + myRect.Height - 2)
            e.Graphics.DrawLine(outlinePen, myRect.X + myRect.Width, myRect.Y + myRect.Height - 2, myRect.X + myRect.Width - 2, myRect.Y + myRect.Height)
            e.Graphics.DrawLine(outlinePen, myRect.X + myRect.Width - 2, myRect.Y + myRect.Height, myRect.X + 2, myRect.Y + myRect.Height)
            e.Graphics.DrawLine(outlinePen, myRect.X + 2, myRect.Y + myRect.Height, myRect.X, myRect.Y + myRect.Height - 2)
            e.Graphics.DrawLine(outlinePen, myRect.X, myRect.Y + myRect.Height - 2, myRect.X, myRect.Y + 2)
            e.Graphics.DrawLine(outlinePen, myRect.X, myRect.Y + 2, myRect.X + 2, myRect.Y)
        End If

        ' Dispose of unmanaged resources
        If outlinePen IsNot Nothing Then outlinePen.Dispose()
        outlinePen = Nothing
    End Sub

    Protected Sub CommandLink_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        _MouseDown = True
        Invalidate()
    End Sub

    Protected Sub CommandLink_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        _MouseOver = True
        Invalidate()
    End Sub

    Protected Sub CommandLink_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        _MouseOver = False
        Invalidate()
    End Sub

    Protected Sub CommandLink_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        _MouseDown = False
        Invalidate()
    End Sub

    Private Sub CommandLink_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ParentChanged
        ' Copying the parent's BackColor blends the panel with its container; labels with a
        ' transparent BackColor then show this color too.
        If Parent IsNot Nothing Then BackColor = Parent.BackColor
    End Sub
End Class
