''' <summary>
''' Answers the message boxes the data service shows while it is in use, as staff would, and counts them.
''' </summary>
Friend NotInheritable Class MessageBoxAnswerer
    Implements IDisposable

    Private ReadOnly _timer As New Timer With {.Interval = 100}
    Private ReadOnly _answer As DialogResult
    Private _answered As Form

    Public Property Asked As Integer

    Public Sub New(ByVal answer As DialogResult)
        _answer = answer
        AddHandler _timer.Tick, AddressOf OnTick
        _timer.Start()
    End Sub

    Private Sub OnTick(ByVal sender As Object, ByVal e As EventArgs)
        Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal AndAlso f IsNot _answered)
        If box IsNot Nothing Then
            Asked += 1
            _answered = box
            box.DialogResult = _answer
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub

End Class
