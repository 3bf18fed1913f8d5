Imports System.Runtime.CompilerServices

Namespace [Interface].WICExtensions

    ''' <summary>
    ''' Helpers for the codes and dates the records hold. Codes are stored padded with spaces, so they compare
    ''' without trailing spaces and case.
    ''' </summary>
    Public Module WICExtensions

        ''' <summary>
        ''' True when both codes are the same once spaces and case are set aside; Nothing counts as empty.
        ''' </summary>
        <Extension()>
        Public Function IsEqual(ByVal value As String, ByVal other As String) As Boolean
            Return String.Equals(If(value, String.Empty).Trim(), If(other, String.Empty).Trim(), StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Clears extra spaces from a code before it is assigned.
        ''' </summary>
        <Extension()>
        Public Function AssignCode(ByVal code As String) As String
            If code Is Nothing Then Return Nothing
            Return code.Trim()
        End Function

        ''' <summary>
        ''' The date part of the value, or Nothing.
        ''' </summary>
        <Extension()>
        Public Function GetDateOnly(ByVal value As DateTimeOffset?) As Date?
            If Not value.HasValue Then Return Nothing
            Return value.Value.Date
        End Function

        ''' <summary>
        ''' The date and time of the value, or Nothing.
        ''' </summary>
        <Extension()>
        Public Function GetDateTime(ByVal value As DateTimeOffset?) As Date?
            If Not value.HasValue Then Return Nothing
            Return value.Value.DateTime
        End Function

        ''' <summary>
        ''' True when the value equals an OriginalValues entry (a boxed DateTimeOffset, Date or Nothing).
        ''' </summary>
        <Extension()>
        Public Function NullableDTOConvertAndEquals(ByVal value As DateTimeOffset?, ByVal original As Object) As Boolean
            Dim originalValue As DateTimeOffset? = Nothing
            If TypeOf original Is DateTimeOffset Then
                originalValue = DirectCast(original, DateTimeOffset)
            ElseIf TypeOf original Is Date Then
                originalValue = New DateTimeOffset(DirectCast(original, Date))
            End If
            Return NullableDTOEquals(value, originalValue)
        End Function

        ''' <summary>
        ''' True when both are Nothing or both stand for the same instant.
        ''' </summary>
        Public Function NullableDTOEquals(ByVal a As DateTimeOffset?, ByVal b As DateTimeOffset?) As Boolean
            If a.HasValue <> b.HasValue Then Return False
            Return Not a.HasValue OrElse a.Value.Equals(b.Value)
        End Function

    End Module

End Namespace
