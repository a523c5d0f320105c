Namespace Controls

    ''' <summary>
    ''' Arrow marker under a 104 px track that shows a position from 0 to 1 along the track's fill.
    ''' The slider sits 3 px left of its track, so the fill at track x 2 to 100 lies at x 5 to 103
    ''' here. Pressing or dragging with the left button moves the marker to the pointer.
    ''' </summary>
    Public Class Slider
        Inherits Control

        Private Const _TrackStart As Integer = 5
        Private Const _TrackLength As Integer = 98
        Private Const _ArrowHalfWidth As Integer = 4

        Private _Value As Single

        Public Event ValueChanged(ByVal Value As Single)

        Public Sub New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.UserPaint, True)
        End Sub

        ''' <summary>
        ''' Moves the marker and raises ValueChanged.
        ''' </summary>
        Public Property Value() As Single
            Get
                Return _Value
            End Get
            Set(ByVal value As Single)
                SetValue(value)
                RaiseEvent ValueChanged(_Value)
            End Set
        End Property

        ''' <summary>
        ''' Moves the marker without raising ValueChanged, for values pushed in from outside.
        ''' </summary>
        Public Sub SetValue(ByVal Value As Single)
            _Value = Math.Max(0.0F, Math.Min(1.0F, Value))
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)

            'draw the arrow pointing up at the track
            Dim x As Integer = _TrackStart + CInt(_Value * _TrackLength)
            Dim Arrow() As Point = New Point() {New Point(x, 0), New Point(x + _ArrowHalfWidth, Height - 1), New Point(x - _ArrowHalfWidth, Height - 1)}
            e.Graphics.FillPolygon(SystemBrushes.ControlText, Arrow)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = Windows.Forms.MouseButtons.Left Then MoveTo(e.X)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseMove(e)
            If e.Button = Windows.Forms.MouseButtons.Left Then MoveTo(e.X)
        End Sub

        Private Sub MoveTo(ByVal X As Integer)
            Value = CSng((X - _TrackStart) / _TrackLength)
        End Sub

    End Class

End Namespace
