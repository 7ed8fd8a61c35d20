''' <summary>
''' Answers the dialogs that the code under test opens, from a WinForms timer on the test's own
''' thread, so that no test waits on a person. Each new visible form is handed once to the answer.
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    Private ReadOnly _timer As New Timer With {.Interval = 50}
    Private ReadOnly _handled As New List(Of Form)
    Public ReadOnly Seen As New List(Of String)

    Public Sub New(answer As Action(Of Form))
        AddHandler _timer.Tick,
            Sub()
                For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If form.Visible AndAlso Not _handled.Contains(form) Then
                        _handled.Add(form)
                        Seen.Add(If(TypeOf form Is LoginForm1, "login", "message"))
                        answer(form)
                    End If
                Next
            End Sub
        _timer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
    End Sub
End Class
