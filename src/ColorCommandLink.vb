''' <summary>
''' Shows a color swatch beside a text label; a click on the panel or the label opens a ColorDialog
''' seeded with Color. On OK the Color setter rebuilds the swatch brush, repaints and raises
''' ColorChanged. Hover and press styling comes from CommandLinkBase, whose handlers the label also
''' feeds.
''' </summary>
Public Class ColorCommandLink
    Inherits CommandLinkBase

    Private _Color As Color
    Private _Brush As SolidBrush
    Private _Label As Label

    Public Sub New()
        'init our brush
        _Brush = New SolidBrush(Color.Black)

        '_Hyperlink shit
        _Label = New Label
        _Label.Font = _Font
        _Label.Width = 40
        _Label.Height = 34
        _Label.TextAlign = ContentAlignment.MiddleLeft
        _Label.Location = New Point(48, 4)
        _Label.BackColor = Color.Transparent
        ' Label mouse events go to the base handlers, so the pointer over the label gives the same
        ' hover and pressed look as over the panel.
        AddHandler _Label.MouseDown, AddressOf CommandLink_MouseDown
        AddHandler _Label.MouseUp, AddressOf CommandLink_MouseUp
        AddHandler _Label.MouseEnter, AddressOf CommandLink_MouseEnter
        AddHandler _Label.MouseLeave, AddressOf CommandLink_MouseLeave
        AddHandler _Label.Click, AddressOf ColorCommandLink_Click
        Controls.Add(_Label)
    End Sub

    Private Sub ColorCommandLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Using cDialog As ColorDialog = New ColorDialog
            cDialog.Color = Color

            If cDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Color = cDialog.Color
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Draws a square swatch Height - 8 on a side at (10, 4); with Height 42 it is 34 pixels wide,
    ''' ending at x 43, before the label at x 48. Until Color is set, the brush is black.
    ''' </summary>
    Private Sub ColorCommandLink_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        'get our rectangle
        Dim rect As Rectangle = New Rectangle(10, 4, Height - 8, Height - 8)

        'draw our color box
        e.Graphics.FillRectangle(_Brush, rect.X, rect.Y, rect.Width, rect.Height)
        ControlPaint.DrawBorder3D(e.Graphics, rect)
    End Sub

    Private Sub ColorCommandLink_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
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

    Public Event ColorChanged(ByVal sender As Object)

    Public Property Color() As Color
        Get
            Return _Color
        End Get
        Set(ByVal value As Color)
            'declare our new value
            _Color = value

            'reinit our brush
            If _Brush IsNot Nothing Then : _Brush.Dispose() : _Brush = Nothing : End If
            ' Raises ColorChanged on every set, even when the value is unchanged.
            _Brush = New SolidBrush(_Color)
            Invalidate()

            'call the color changed event
            RaiseEvent ColorChanged(Me)
        End Set
    End Property

End Class
