' Date-based lookups over the participant's own pregnancy, anthropometric, application and
' interview lists, plus a display category for infants and children. Each lookup makes one pass
' over an in-memory list and either keeps the best candidate so far or collects every record that
' falls in a date window. Ties on the compared date are broken with InsertDt. Most comparisons use
' .Date, so time of day is ignored. The category method combines ChildCertificationDt and
' ChildCertificationIn with GetFirstParticipantType and GetLatestParticipantType. The GetBFLevel
' overloads only forward to a three-argument overload with Nothing defaults.
Imports System.ComponentModel
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities


Partial Public Class cParticipant
    Inherits cWICBusinessObject

#Region "Class Methods"
    ''' <summary>
    ''' If the participant's certification date applies to the recorded date then return the category he was certified as (Child or Infant)
    ''' Else return the participant type category as of the recorded date
    ''' </summary>
    Public Function DisplayCertificationCategorybyPartType(ByVal recordedDate As Date) As String
        ' An empty result means the category has not been settled yet. It is also what gets
        ' returned when the participant is neither infant nor child.
        Dim result As String = String.Empty
        If IsInfant OrElse IsChild Then

            If ChildCertificationDt.HasValue Then
                If ChildCertificationIn.HasValue Then
                    ' Both participant-type lookups use the certification date without its time.
                    ' The latest one decides whether the certification applies, and the first
                    ' one's RecordedDt ends the window in which it applies.
                    Dim firstPartType As cParticipantType = Me.GetFirstParticipantType(ChildCertificationDt.Value.Date)
                    Dim latestPartType As cParticipantType = Me.GetLatestParticipantType(ChildCertificationDt.Value.Date)
                    Dim displayCertification As Boolean = False
                    ' The certified category is used only when the latest type as of the
                    ' certification date has the trimmed code "I". Any other code, or no record,
                    ' goes to the fallback below.
                    If latestPartType IsNot Nothing AndAlso latestPartType.ParticipantTypeCD.Trim.Equals("I") Then
                        If firstPartType IsNot Nothing Then
                            ' The window includes the certification day and excludes the moment
                            ' the first type was recorded. recordedDate keeps its time of day
                            ' here. For example, with certification on day 1 and the first type
                            ' recorded on day 100, a recordedDate of day 50 shows the certified
                            ' category but day 100 does not.
                            displayCertification = recordedDate >= ChildCertificationDt.Value.Date AndAlso recordedDate < firstPartType.RecordedDt.DateTime
                        Else
                            ' With no first type record, the window has no end, so any
                            ' recordedDate on or after the certification day qualifies.
                            displayCertification = recordedDate >= ChildCertificationDt.Value.Date
                        End If
                    End If
                    If displayCertification Then
                        ' ChildCertificationIn set to True means certified as Child, and False
                        ' means certified as Infant.
                        If ChildCertificationIn.Value Then
                            result = "Child"
                        Else
                            result = "Infant"
                        End If
                    End If

                End If
            End If
            ' The fallback runs when there is no certification date or flag, or when recordedDate
            ' falls outside the certification window.
            If result.Equals(String.Empty) Then
                Dim lastPartTypeCert As cParticipantType = Me.GetLatestParticipantType(recordedDate)
                If lastPartTypeCert IsNot Nothing Then
                    ' Codes other than "I" and "C" match no case and leave the result empty.
                    Select Case lastPartTypeCert.ParticipantTypeCD.Trim
                        Case "I"
                            result = "Infant"
                        Case "C"
                            result = "Child"
                    End Select
                Else

                    ' With no type record, the flags decide. IsInfant is checked first, and
                    ' because the outer guard requires IsInfant or IsChild, the Else branch is
                    ' reached only for a child.
                    If IsInfant Then
                        result = "Infant"
                    Else
                        result = "Child"
                    End If

                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Get the pregnancy whose actual delivery date matches the infant's birthDate.
    ''' </summary>
    Public Function GetPregnancyRelatedToInfantOrChild(ByVal birthDate As Date) As cPregnancy
        Dim result As cPregnancy = Nothing

        ' Birth dates are compared without time. The first match in list order wins, and Nothing
        ' is returned when no pregnancy has a matching actual delivery date.
        For Each pregnancy In Me.cPregnancyList
            If pregnancy.ActualDeliveryDt.HasValue AndAlso pregnancy.ActualDeliveryDt.Value.Date = birthDate.Date Then
                result = pregnancy
                Exit For
            End If
        Next
        Return result

    End Function

    ''' <summary>
    ''' Finds the pregnancy with the latest EffectiveDt on or after afterDate. The filter truncates
    ''' to the day, but the ranking compares full EffectiveDt values, so time of day matters between
    ''' candidates. Exact ties go to the larger InsertDt. Returns Nothing when nothing qualifies.
    ''' </summary>
    Public Function GetLatestPregnancyAfterADate(ByVal afterDate As Date) As cPregnancy
        Dim result As cPregnancy = Nothing

        For Each preg In cPregnancyList
            If preg.EffectiveDt.Date >= afterDate.Date Then
                If result Is Nothing Then
                    result = preg
                ElseIf preg.EffectiveDt > result.EffectiveDt Then
                    result = preg
                    'if equal then use insertdt to decide.
                ElseIf preg.EffectiveDt = result.EffectiveDt AndAlso preg.InsertDt > result.InsertDt Then
                    result = preg
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Get latest pregnancy who's effectivedt less than or equal to asofdate
    ''' </summary>
    ''' <param name="asofDate"></param>
    Public Function GetLatestPregnancy(ByVal asOfDate As Date) As cPregnancy
        Dim result As cPregnancy = Nothing
        For Each preg In Me.cPregnancyList
            If preg.EffectiveDt.Date <= asOfDate.Date Then
                If result Is Nothing Then
                    result = preg
                ElseIf preg.EffectiveDt > result.EffectiveDt Then
                    result = preg
                    'if equal then use insertdt to decide.
                ElseIf preg.EffectiveDt = result.EffectiveDt AndAlso preg.InsertDt > result.InsertDt Then
                    result = preg
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns the earliest anthro whose effective date is on or after asofDate. The effective date
    ''' is CollectedDt when present and RecordedDt otherwise, both truncated. On a tie, the one with
    ''' the smaller InsertDt is kept.
    ''' </summary>
    Public Function GetFirstAnthroUsingCollectedDate(ByVal asofDate As Date) As cAnthro
        Dim resultAnthro As cAnthro = Nothing
        ' recordedDate holds the effective date of the current best anthro. Its MinValue start is
        ' never compared, because the first match takes the Nothing branch.
        Dim recordedDate As Date = Date.MinValue

        For Each anthro In Me.cAnthroList
            Dim collectedDate As Date
            If anthro.CollectedDt.HasValue Then
                collectedDate = anthro.CollectedDt.Value.Date
            Else
                collectedDate = anthro.RecordedDt.Date
            End If
            If collectedDate.Date >= asofDate.Date Then
                If resultAnthro Is Nothing Then
                    resultAnthro = anthro
                    If resultAnthro.CollectedDt.HasValue Then
                        recordedDate = resultAnthro.CollectedDt.Value.Date
                    Else
                        recordedDate = resultAnthro.RecordedDt.Date
                    End If
                ElseIf collectedDate.Date < recordedDate.Date Then
                    resultAnthro = anthro
                    If resultAnthro.CollectedDt.HasValue Then
                        recordedDate = resultAnthro.CollectedDt.Value.Date
                    Else
                        recordedDate = resultAnthro.RecordedDt.Date
                    End If
                ElseIf collectedDate.Date = recordedDate.Date AndAlso anthro.InsertDt < resultAnthro.InsertDt Then
                    resultAnthro = anthro
                    If resultAnthro.CollectedDt.HasValue Then
                        recordedDate = resultAnthro.CollectedDt.Value.Date
                    Else
                        recordedDate = resultAnthro.RecordedDt.Date
                    End If
                End If
            End If
        Next

        Return resultAnthro
    End Function

    ''' <summary>
    ''' Picks the application with the latest ApplicationDt strictly between lmpDate and edd, so
    ''' applications dated on either boundary day are excluded. Same-day ties take the larger or
    ''' equal InsertDt, so with equal InsertDt the later one in list order wins.
    ''' </summary>
    Public Function GetApplication(lmpDate As Date, edd As Date)
        Dim resultApplication As cApplication = Nothing
        For Each app In Me.cApplicationList
            If app.ApplicationDt.Date > lmpDate.Date AndAlso
                app.ApplicationDt.Date < edd.Date Then
                If resultApplication Is Nothing Then
                    resultApplication = app
                ElseIf app.ApplicationDt.Date > resultApplication.ApplicationDt.Date Then
                    resultApplication = app
                ElseIf app.ApplicationDt.Date = resultApplication.ApplicationDt.Date Then
                    If app.InsertDt >= resultApplication.InsertDt Then
                        resultApplication = app
                    End If
                End If
            End If
        Next

        Return resultApplication

    End Function

    ''' <summary>
    ''' Earliest application on or after asofDate. Same-day ties keep the smaller InsertDt, and with
    ''' equal InsertDt the first one met in the list stays.
    ''' </summary>
    Public Function GetFirstApplication(asofDate As Date) As cApplication
        Dim firstAppDate As cApplication = Nothing

        For Each app In Me.cApplicationList
            ' asofDate is truncated here. A time of day on asofDate therefore does not exclude
            ' applications dated that same day.
            If app.ApplicationDt.Date >= asofDate.Date Then
                If firstAppDate Is Nothing Then
                    firstAppDate = app
                ElseIf app.ApplicationDt.Date < firstAppDate.ApplicationDt.Date Then
                    firstAppDate = app
                ElseIf app.ApplicationDt.Date = firstAppDate.ApplicationDt.Date Then
                    If app.InsertDt < firstAppDate.InsertDt Then
                        firstAppDate = app
                    End If
                End If
            End If
        Next
        Return firstAppDate
    End Function

    ''' <summary>
    ''' Latest anthro whose effective date (CollectedDt, else RecordedDt) lies inside the inclusive
    ''' startDate to endDate range. Same-day ties go to the larger InsertDt, and Nothing is returned
    ''' when none fall in range.
    ''' </summary>
    Public Function GetLatestAnthroUsingCollectedDate(ByVal startDate As Date, ByVal endDate As Date) As cAnthro
        Dim resultAnthro As cAnthro = Nothing
        Dim recordedDate As Date = Date.MinValue
        For Each anthro In Me.cAnthroList 'get latest anthro whose date is between startDate and endDate
            Dim collectedDate As Date
            If anthro.CollectedDt.HasValue Then
                collectedDate = anthro.CollectedDt.Value.Date
            Else
                collectedDate = anthro.RecordedDt.Date
            End If
            If collectedDate <= endDate.Date AndAlso collectedDate >= startDate.Date Then
                If resultAnthro Is Nothing Then
                    resultAnthro = anthro
                    If resultAnthro.CollectedDt.HasValue Then
                        recordedDate = resultAnthro.CollectedDt.Value.Date
                    Else
                        recordedDate = resultAnthro.RecordedDt.Date
                    End If
                ElseIf collectedDate.Date > recordedDate.Date Then
                    resultAnthro = anthro
                    If resultAnthro.CollectedDt.HasValue Then
                        recordedDate = resultAnthro.CollectedDt.Value.Date
                    Else
                        recordedDate = resultAnthro.RecordedDt.Date
                    End If
                ElseIf collectedDate.Date = recordedDate.Date AndAlso anthro.InsertDt > resultAnthro.InsertDt Then

                    resultAnthro = anthro
                    If resultAnthro.CollectedDt.HasValue Then
                        recordedDate = resultAnthro.CollectedDt.Value.Date
                    Else
                        recordedDate = resultAnthro.RecordedDt.Date
                    End If
                End If
            End If
        Next
        Return resultAnthro
    End Function


    ''' <summary>
    ''' Returns every anthro whose effective date falls in range, as a new list. The sort key is the
    ''' CollectedDt property itself, not the RecordedDt fallback used for filtering.
    ''' </summary>
    Public Function GetAnthroUsingCollectedDate(ByVal startDate As Date, ByVal endDate As Date) As ClientList(Of cAnthro)
        Dim result As New ClientList(Of cAnthro)

        For Each anthro In Me.cAnthroList 'get anthros whose date is between startDate and endDate
            Dim collectedDate As Date

            If anthro.CollectedDt.HasValue Then
                collectedDate = anthro.CollectedDt.Value.Date
            Else
                collectedDate = anthro.RecordedDt.Date
            End If
            Dim validAnthroAge As Boolean = False
            ' An endDate of Date.MinValue or Date.MaxValue leaves the range open-ended, so only
            ' startDate filters. For example, startDate day 10 with endDate MinValue keeps
            ' everything from day 10 on.
            If endDate.Equals(Date.MinValue) OrElse endDate.Equals(Date.MaxValue) Then
                validAnthroAge = collectedDate.Date >= startDate.Date
            Else
                validAnthroAge = collectedDate.Date <= endDate.Date AndAlso collectedDate.Date >= startDate.Date
            End If
            If validAnthroAge Then
                result.Add(anthro)
            End If
        Next
        result.SortList("CollectedDt", ListSortDirection.Descending)
        Return result
    End Function

    ''' <summary>
    ''' Same range rule as GetAnthroUsingCollectedDate, applied to postpartum breastfeeding
    ''' interviews by their recorded day. Results are sorted newest first by RecordedDt.
    ''' </summary>
    Public Function GetBFNonBFInterviewUsingDate(ByVal startDate As Date, ByVal endDate As Date) As ClientList(Of cInterviewPPBF)
        Dim results As New ClientList(Of cInterviewPPBF)

        For Each interview In Me.cInterviewPPBFList
            Dim recordedDate As Date
            recordedDate = interview.RecordedDt.DateTime
            Dim validInterviewDate As Boolean = False
            If endDate.Equals(Date.MinValue) OrElse endDate.Equals(Date.MaxValue) Then
                validInterviewDate = recordedDate.Date >= startDate.Date
            Else
                validInterviewDate = recordedDate.Date <= endDate.Date AndAlso recordedDate.Date >= startDate.Date
            End If
            If validInterviewDate Then
                results.Add(interview)
            End If
        Next
        results.SortList("RecordedDt", ListSortDirection.Descending)
        Return results
    End Function

    ''' <summary>
    ''' Same filtering and newest-first sort as GetBFNonBFInterviewUsingDate, over pregnancy
    ''' interviews.
    ''' </summary>
    Public Function GetPregnancyInterviewUsingDate(ByVal startDate As Date, ByVal endDate As Date) As ClientList(Of cInterviewPregnant)
        Dim results As New ClientList(Of cInterviewPregnant)

        For Each interview In Me.cInterviewPregnantList
            Dim recordedDate As Date
            recordedDate = interview.RecordedDt.DateTime
            Dim validInterviewDate As Boolean = False
            If endDate.Equals(Date.MinValue) OrElse endDate.Equals(Date.MaxValue) Then
                validInterviewDate = recordedDate.Date >= startDate.Date
            Else
                validInterviewDate = recordedDate.Date <= endDate.Date AndAlso recordedDate.Date >= startDate.Date
            End If
            If validInterviewDate Then
                results.Add(interview)
            End If
        Next
        results.SortList("RecordedDt", ListSortDirection.Descending)
        Return results
    End Function

    ''' <summary>
    ''' Latest anthro whose effective date (CollectedDt, else RecordedDt) is on or before asofDate.
    ''' Same-day ties go to the larger InsertDt.
    ''' </summary>
    Public Function GetLatestAnthroUsingCollectedDate(ByVal asofDate As Date) As cAnthro
        Dim resultAnthro As cAnthro = Nothing
        Dim recordedDate As Date = Date.MinValue

        For Each anthro In Me.cAnthroList
            Dim collectedDate As Date
            If anthro.CollectedDt.HasValue Then
                collectedDate = anthro.CollectedDt.Value.Date
            Else
                collectedDate = anthro.RecordedDt.Date
            End If
            If collectedDate <= asofDate.Date Then
                If resultAnthro Is Nothing Then
                    resultAnthro = anthro
                    If resultAnthro.CollectedDt.HasValue Then
                        recordedDate = resultAnthro.CollectedDt.Value.Date
                    Else
                        recordedDate = resultAnthro.RecordedDt.Date
                    End If
                ElseIf collectedDate.Date > recordedDate.Date Then
                    resultAnthro = anthro
                    If resultAnthro.CollectedDt.HasValue Then
                        recordedDate = resultAnthro.CollectedDt.Value.Date
                    Else
                        recordedDate = resultAnthro.RecordedDt.Date
                    End If
                ElseIf collectedDate.Date = recordedDate.Date AndAlso anthro.InsertDt > resultAnthro.InsertDt Then

                    resultAnthro = anthro
                    If resultAnthro.CollectedDt.HasValue Then
                        recordedDate = resultAnthro.CollectedDt.Value.Date
                    Else
                        recordedDate = resultAnthro.RecordedDt.Date
                    End If
                End If
            End If
        Next

        Return resultAnthro
    End Function

    ''' <summary>
    ''' Unlike the collected-date variants, this ignores CollectedDt and ranks only by the
    ''' RecordedDt day, with same-day ties going to the larger InsertDt.
    ''' </summary>
    Public Function GetLatestAnthroUsingRecordedDate(ByVal asofDate As Date) As cAnthro
        Dim resultAnthro As cAnthro = Nothing

        For Each anthro In Me.cAnthroList
            If anthro.RecordedDt.Date <= asofDate.Date Then
                If resultAnthro Is Nothing Then
                    resultAnthro = anthro
                ElseIf anthro.RecordedDt.Date > resultAnthro.RecordedDt.Date Then
                    resultAnthro = anthro
                ElseIf anthro.RecordedDt.Date = resultAnthro.RecordedDt.Date Then
                    If anthro.InsertDt > resultAnthro.InsertDt Then
                        resultAnthro = anthro
                    End If
                End If
            End If
        Next

        Return resultAnthro
    End Function

    ''' <summary>
    ''' Both dates default to Nothing, meaning no start or end is given.
    ''' </summary>
    Public Function GetBFLevel() As String
        Return GetBFLevel(Nothing, Nothing)
    End Function

    Public Function GetBFLevel(ByVal startDate As Nullable(Of Date)) As String
        Return GetBFLevel(startDate, Nothing)
    End Function

    Public Function GetBFLevel(ByVal startDate As Nullable(Of Date), ByVal endDate As Nullable(Of Date)) As String
        ' Passes Nothing as the first argument of the three-parameter overload and forwards both
        ' dates unchanged.
        Return GetBFLevel(Nothing, startDate, endDate)
    End Function

#End Region
End Class
