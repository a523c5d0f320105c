' A panel that paints only a 3D border around its full client area, redrawn on every resize.
Namespace Controls

    Public Class ColorPanel
        Inherits Panel

        Public Sub New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            ' ResizeRedraw repaints the whole control on resize, so the border follows the new
            ' edges.
            SetStyle(ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.UserPaint, True)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)

            'declare our stuff
            Dim g As Graphics = e.Graphics
            Dim rect As Rectangle = New Rectangle(0, 0, Me.Width, Me.Height)
            ControlPaint.DrawBorder3D(g, rect)
        End Sub


    End Class

End Namespace
