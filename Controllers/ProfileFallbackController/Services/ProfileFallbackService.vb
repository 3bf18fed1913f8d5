Imports TALMEBEX.ProfileFallbackController.Interface.Services

Namespace ProfileFallbackController.Services

    ''' <summary>
    ''' Answers from Data\ProfileFallback.txt (tab-separated: from age, to age, fallback profile minimum and maximum
    ''' age, in months). The file is read once.
    ''' </summary>
    Public Class ProfileFallbackService
        Implements IProfileFallbackService

        Private _bands As List(Of Integer())

        ''' <summary>
        ''' The minimum and maximum age of the profile to fall back to for an age in months, or (-1, -1) when the
        ''' age has no fallback.
        ''' </summary>
        Public Function GetProfileFallback(ByVal ageMonths As Integer) As ValueTuple(Of Integer, Integer) Implements IProfileFallbackService.GetProfileFallback
            If _bands Is Nothing Then
                _bands = ReadBands()
            End If
            For Each band As Integer() In _bands
                If ageMonths >= band(0) AndAlso ageMonths <= band(1) Then
                    Return (band(2), band(3))
                End If
            Next
            Return (-1, -1)
        End Function

        Private Shared Function ReadBands() As List(Of Integer())
            Return ReadRows(DataFilePath("ProfileFallback.txt")).ConvertAll(Function(fields) Array.ConvertAll(fields, Function(f) Integer.Parse(f)))
        End Function

    End Class

End Namespace
