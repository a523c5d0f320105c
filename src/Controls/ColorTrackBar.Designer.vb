Namespace Controls

    Partial Class ColorTrackBar
        Inherits PictureBox

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then

                If components IsNot Nothing Then
                    components.Dispose()
                End If

                _GradBrush.Dispose()
                _GradBrush = Nothing

                _BorderPen.Dispose()
                _BorderPen = Nothing

            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Control Designer
        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            components = New System.ComponentModel.Container
        End Sub

    End Class

End Namespace
