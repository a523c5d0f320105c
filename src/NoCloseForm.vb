''' <summary>
''' Form whose close box does nothing, so it closes only through its own buttons.
''' </summary>
Public Class NoCloseForm
    Inherits Form

    Private Const CS_NOCLOSE As Integer = &H200

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim Params As CreateParams = MyBase.CreateParams
            Params.ClassStyle = Params.ClassStyle Or CS_NOCLOSE
            Return Params
        End Get
    End Property

End Class
