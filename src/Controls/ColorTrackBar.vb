Imports System.Drawing.Drawing2D

Namespace Controls

    ''' <summary>
    ''' Fixed 103 by 7 hue strip; painting uses hard-coded rectangles, so other sizes do not scale
    ''' it.
    ''' </summary>
    Public Class ColorTrackBar

        Public Sub New()
            SetStyle(ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.UserPaint, True)

            InitializeComponent()

            Width = 103
            Height = 7

            'init our stuff
            Dim rect As Rectangle = New Rectangle(0, 0, 99, 4)
            _GradBrush = New LinearGradientBrush(rect, Color.Blue, Color.Red, 0.0F, False)
            Dim Colors() As Color = New Color() {Color.Red, Color.Yellow, Color.FromArgb(0, 255, 0), Color.Cyan, Color.Blue, Color.Magenta, Color.Red}
            ' Same stops as NewColorBar, so the two hue sequences line up.
            Dim Positions() As Single = New Single() {0.0F, 0.1667F, 0.3372F, 0.502F, 0.6686F, 0.8313F, 1.0F}
            _ColorBlend = New ColorBlend()
            _ColorBlend.Colors = Colors
            _ColorBlend.Positions = Positions
            _GradBrush.InterpolationColors = _ColorBlend
            _BorderPen = New Pen(Color.Black)
        End Sub

        'declare our brush
        Private _GradBrush As LinearGradientBrush
        Private _BorderPen As Pen
        Private _ColorBlend As ColorBlend = New ColorBlend()

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)

            'declare our stuff
            Dim g As Graphics = e.Graphics
            Dim rect As Rectangle = New Rectangle(0, 0, 103, 7)
            ControlPaint.DrawBorder3D(g, rect)

            'draw our image
            Dim r As Rectangle = New Rectangle(2, 2, 99, 4)
            e.Graphics.FillRectangle(_GradBrush, r)

            'draw a black backdrop for the gradient
            ' DrawRectangle covers width + 1 pixels, so this outline spans x 1 to 101 and y 1 to
            ' 6, around the fill at x 2 to 100 and y 2 to 5.
            r = New Rectangle(1, 1, 100, 5)
            e.Graphics.DrawRectangle(_BorderPen, r)
        End Sub

    End Class

End Namespace
