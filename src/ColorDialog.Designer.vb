Imports Selrino.Builder.Controls

Partial Class ColorDialog
    Inherits System.Windows.Forms.Form

    Private _Ok As Button
    Private _Cancel As Button
    Private _Content As Panel
    Private _HtmlValueLabel As Label
    Private _HtmlValue As TextBox
    Private _ToolBar As ToolStrip
    Private _ToolBarHsvButton As ToolStripButton
    Private _ToolBarRgbButton As ToolStripButton
    Private _ColorBar As NewColorBar
    Private _ColorPanel As ColorPanel
    Private _BlackColorPanel As ColorPanel
    Private _WhiteColorPanel As ColorPanel

    Private _PanelHsl As Panel
    Private _TrackH As ColorTrackBar
    Private _TrackS As GradientTrackBar
    Private _TrackL As GradientTrackBar
    Private _SliderH As Slider
    Private _SliderS As Slider
    Private _SliderL As Slider
    Private _LabelH As Label
    Private _LabelS As Label
    Private _LabelL As Label
    Private _TextH As TextBox
    Private _TextS As TextBox
    Private _TextL As TextBox
    Private _TextLabelH As Label
    Private _TextLabelS As Label
    Private _TextLabelL As Label

    Private _PanelRgb As Panel
    Private _TrackR As GradientTrackBar
    Private _TrackG As GradientTrackBar
    Private _TrackB As GradientTrackBar
    Private _SliderR As Slider
    Private _SliderG As Slider
    Private _SliderB As Slider
    Private _LabelR As Label
    Private _LabelG As Label
    Private _LabelB As Label
    Private _TextR As TextBox
    Private _TextG As TextBox
    Private _TextB As TextBox

End Class
