''' <summary>
''' Command link showing the selected font's name and size; clicking it or its label opens a
''' FontDialog seeded with that font.
''' </summary>
Public Class FontCommandLink
    Inherits CommandLink

    Private _SelectedFont As Font

    Public Shadows Event FontChanged(ByVal sender As Object)

    Private Sub FontCommandLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Dim fDialog As FontDialog = New FontDialog
        If _SelectedFont IsNot Nothing Then fDialog.Font = _SelectedFont

        ' Cancel leaves the font unchanged.
        If fDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SelectedFont = fDialog.Font
        End If
    End Sub

    Public Property SelectedFont() As Font
        Get
            Return _SelectedFont
        End Get
        Set(ByVal value As Font)
            _SelectedFont = value
            If _SelectedFont IsNot Nothing Then Text = _SelectedFont.Name & ", " & _SelectedFont.SizeInPoints & "pt"

            RaiseEvent FontChanged(Me)
        End Set
    End Property

End Class
