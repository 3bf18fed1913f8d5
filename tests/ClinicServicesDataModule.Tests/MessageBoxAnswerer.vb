Imports System.Reflection

''' <summary>
''' Answers the message boxes shown while it is in use, as staff would (under Mono a modal form in
''' Application.OpenForms), counts them and keeps the last one's caption and text.
''' </summary>
Friend NotInheritable Class MessageBoxAnswerer
    Implements IDisposable

    Private ReadOnly _timer As New Timer With {.Interval = 100}
    Private ReadOnly _answer As DialogResult
    Private _answered As Form

    Public Property Asked As Integer
    Public Property Caption As String
    Public Property Text As String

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
            Caption = box.Text
            Text = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(box))
            box.DialogResult = _answer
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub

End Class
