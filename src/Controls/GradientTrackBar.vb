Imports System.Drawing.Drawing2D

Namespace Controls

    ''' <summary>
    ''' Two-colour strip with the border and fill geometry of ColorTrackBar; Reset redraws it with
    ''' new end colours.
    ''' </summary>
    Public Class GradientTrackBar
        Inherits PictureBox

        Private _GradBrush As LinearGradientBrush
        Private _BorderPen As Pen
        Private _StartColor As Color

        Public Sub New()
            SetStyle(ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.UserPaint, True)

            Width = 103
            Height = 7

            _BorderPen = New Pen(Color.Black)
            Reset(Color.Black, Color.White)
        End Sub

        Public ReadOnly Property StartColor() As Color
            Get
                Return _StartColor
            End Get
        End Property

        Public Sub Reset(ByVal StartColor As Color, ByVal EndColor As Color)
            _StartColor = StartColor

            If _GradBrush IsNot Nothing Then _GradBrush.Dispose()
            ' The same 99 by 4 fill as ColorTrackBar; the brush is one pixel wider so the last
            ' column gets the end colour.
            _GradBrush = New LinearGradientBrush(New Rectangle(1, 2, 100, 4), StartColor, EndColor, 0.0F, False)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)

            ControlPaint.DrawBorder3D(e.Graphics, New Rectangle(0, 0, 103, 7))
            e.Graphics.FillRectangle(_GradBrush, New Rectangle(2, 2, 99, 4))
            e.Graphics.DrawRectangle(_BorderPen, New Rectangle(1, 1, 100, 5))
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                _GradBrush.Dispose()
                _BorderPen.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
