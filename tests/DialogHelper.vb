''' <summary>
''' Runs an action on the dialog form once its modal loop has started, and finds its controls.
''' </summary>
Friend Module DialogHelper

    ''' <summary>
    ''' Starts a timer that hands the newest open form to Act; Show runs the modal loop that
    ''' fires it. A failure inside Act closes the form and is thrown again after Show returns.
    ''' </summary>
    Friend Function ShowWith(Of T)(ByVal Show As Func(Of T), ByVal Act As Action(Of Form)) As T
        Dim Failure As Exception = Nothing
        Dim Tick As New Timer With {.Interval = 50}
        AddHandler Tick.Tick, Sub()
                                  Tick.Stop()
                                  Dim Dialog As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                  Try
                                      Act(Dialog)
                                  Catch ex As Exception
                                      Failure = ex
                                      Dialog.Close()
                                  End Try
                              End Sub
        Tick.Start()
        Dim Result As T = Show()
        Tick.Dispose()
        If Failure IsNot Nothing Then Throw New Exception("inside the dialog", Failure)
        Return Result
    End Function

    Friend Function Find(Of T As Control)(ByVal Parent As Control, ByVal Name As String) As T
        Return CType(Parent.Controls.Find(Name, True).Single(), T)
    End Function

    Friend Function AllControls(ByVal Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>
    ''' Calls a protected On... method of Target, as the user's click or key would.
    ''' </summary>
    Friend Sub Raise(ByVal Target As Control, ByVal Method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(Method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, {e})
    End Sub

    Friend Function FindButton(ByVal Parent As Control, ByVal Text As String) As Button
        Return Parent.Controls.OfType(Of Button)().Single(Function(b) b.Text = Text)
    End Function

End Module
