Namespace Custom
    ''' <summary>
    ''' Holds one risk's name, status and action flag, with an optional expected priority.
    ''' </summary>
    Public Class RiskEligibility
        Public Sub New(ByVal name As String, ByVal status As String, ByVal action As Boolean)
            ' ExpectedPriority stays Nothing with this overload; use the four-argument constructor
            ' to set it.
            Me.New(name, status, action, Nothing)
        End Sub
        ''' <summary>
        ''' Writes the auto-property backing fields directly; a Nothing expectedPriority leaves
        ''' ExpectedPriority without a value.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal status As String, ByVal action As Boolean, ByVal expectedPriority? As Integer)
            _name = name
            _status = status
            _action = action
            _expectedPriority = expectedPriority
        End Sub
        Public Property Name() As String
        Public Property Status() As String
        Public Property Action() As Boolean
        ''' <summary>
        ''' Nullable, so callers must check HasValue before reading Value.
        ''' </summary>
        Public Property ExpectedPriority As Integer?
    End Class
End Namespace
