Namespace ProfileFallbackController.Interface.Services

    ''' <summary>
    ''' The age whose participant profile is used when no profile fits a participant's own age.
    ''' </summary>
    Public Interface IProfileFallbackService
        Function GetProfileFallback(ByVal ageMonths As Integer) As ValueTuple(Of Integer, Integer)
    End Interface

End Namespace
