' Holds the date range and notice flag used when printing participant violations, and checks them
' through Enterprise Library self-validation. When the validator runs, it calls Validate. Validate
' adds a WICValidationResult to the shared results for each rule that fails, so several errors can
' be reported at once. Nothing is checked unless the notice is selected.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Namespace Custom
    <Serializable()>
    <HasSelfValidation()>
    Public Class ParticipantViolationPrint
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property NoticeSelected As Boolean
        <SelfValidation()>
        Public Sub Validate(ByVal results As ValidationResults)
            ' The underscore names are the auto-property backing fields. An unset Date equals
            ' Nothing, which is Date.MinValue, so "= Nothing" means the date was never filled.
            If _NoticeSelected Then
                If _startDate = Nothing Then
                    results.AddResult(New WICValidationResult(New List(Of String) From {"Printing Date Range" & " " & "Start Date"}, "9001", Me, "Start Date", Nothing, Nothing))
                End If
                If _endDate = Nothing Then
                    results.AddResult(New WICValidationResult(New List(Of String) From {"Printing Date Range" & " " & "End Date"}, "9001", Me, "End Date", Nothing, Nothing))
                End If
                ' The order check runs only when both dates are set, so a missing date yields just
                ' its 9001 result.
                If _startDate <> Nothing And _endDate <> Nothing Then
                    If _startDate.Date > _endDate.Date Then
                        results.AddResult(New WICValidationResult(New List(Of String) From {"Printing Date Range" & " " & "End Date", "Printing Date Range" & " " & "Start Date"}, "9022", Me, "DateLessToday", Nothing, Nothing))
                    End If
                End If
                If _startDate <> Nothing Then
                    ' The start date must fall within the last two years. A start date three years
                    ' back is earlier than this cutoff and fails, and the cutoff date is passed
                    ' along as a message argument.
                    Dim maxDate = Date.Now.AddYears(-2)
                    If maxDate.Date > _startDate.Date Then
                        results.AddResult(New WICValidationResult(New List(Of String) From {"Printing Date Range" & " " & "Start Date", CStr(maxDate.Date)}, "9022", Me, "DateLess", Nothing, Nothing))
                    End If
                End If
                If _endDate <> Nothing Then
                    ' Only whole days are compared, so an end date of today passes.
                    If _endDate.Date > Date.Now.Date Then
                        results.AddResult(New WICValidationResult(New List(Of String) From {"Printing Date Range" & " " & "End Date"}, "9024", Me, "DateLess", Nothing, Nothing))
                    End If
                End If
            End If
        End Sub
    End Class
End Namespace
