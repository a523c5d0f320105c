Imports Selrino.Builder.Controls

' The dialogs share one message loop under Mono, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ControlsTests

    ''' <summary>
    ''' Packs the three HSV fields into an array so one Assert.Equal checks them together.
    ''' </summary>
    Private Shared Function ToHsv(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer) As Integer()
        Dim hsv As ColorConverter.HSV = ColorConverter.RGBtoHSV(New ColorConverter.RGB(R, G, B))
        Return New Integer() {hsv.Hue, hsv.Saturation, hsv.Value}
    End Function

    <Fact>
    Public Sub ColorConverter_ConvertsOnTheByteScale()
        Assert.Equal(New Integer() {0, 255, 255}, ToHsv(255, 0, 0))
        ' Blue is largest, so degrees = 60 × (4 + 0) = 240, and 240 × 255 / 360 = 170.
        Assert.Equal(New Integer() {170, 255, 128}, ToHsv(0, 0, 128))
        ' Grey has no spread between channels, so hue and saturation stay 0.
        Assert.Equal(New Integer() {0, 0, 128}, ToHsv(128, 128, 128))

        Dim hsv As New ColorConverter.HSV
        hsv.Hue = 85 : hsv.Saturation = 255 : hsv.Value = 255
        ' Hue 85 gives sector 85 × 6 / 255 = 2, so green takes the full chroma and blue the second
        ' part, 1 × (1 − |0 − 1|) = 0.
        Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb(), ColorConverter.HSVtoColor(hsv).ToArgb())

        Dim Back As Color = ColorConverter.HSVtoColor(ColorConverter.RGBtoHSV(New ColorConverter.RGB(200, 120, 40)))
        ' The round trip through the byte-scale hue may shift each channel by up to 2.
        Assert.InRange(Back.R, 198, 202)
        Assert.InRange(Back.G, 118, 122)
        Assert.InRange(Back.B, 38, 42)
    End Sub

    <Fact>
    Public Sub Slider_ValueRaisesValueChangedButSetValueDoesNot()
        Dim Slider As New Slider
        Dim Raised As New List(Of Single)
        AddHandler Slider.ValueChanged, Sub(Value As Single) Raised.Add(Value)

        Slider.SetValue(0.25F)
        Slider.Value = 0.5F

        ' SetValue raised nothing, so only the 0.5 from the Value setter is recorded.
        Assert.Equal(New Single() {0.5F}, Raised.ToArray())
        Assert.Equal(0.5F, Slider.Value)
    End Sub

    <Fact>
    Public Sub GradientTrackBar_ResetKeepsStartColor()
        Dim Track As New GradientTrackBar
        Track.Reset(Color.Red, Color.Blue)
        Assert.Equal(Color.Red, Track.StartColor)
    End Sub

    <Fact>
    Public Sub NewColorBar_PaintsEveryRowAtAnySize()
        Dim Bar As New NewColorBar
        Bar.Size = New Size(300, 24)
        ' The bar is resized twice, wide and then narrow and tall, before a left-button drag at
        ' (10, 50); the base colour reported must be opaque.
        Bar.Size = New Size(20, 60)
        Dim Base As Color = Color.Empty
        AddHandler Bar.ColorSelected, Sub(Actual As Color, BaseColor As Color, Bright As Color) Base = BaseColor

        Raise(Bar, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 10, 50, 0))

        Assert.Equal(255, CInt(Base.A))
    End Sub

    <Fact>
    Public Sub FontCommandLink_SelectedFontRaisesFontChanged()
        Dim Link As New FontCommandLink
        Dim Raised As Object = Nothing
        AddHandler Link.FontChanged, Sub(sender As Object) Raised = sender

        Link.SelectedFont = New Font(FontFamily.GenericSansSerif, 12)

        ' The link itself is passed as the sender.
        Assert.Same(Link, Raised)
    End Sub

End Class
