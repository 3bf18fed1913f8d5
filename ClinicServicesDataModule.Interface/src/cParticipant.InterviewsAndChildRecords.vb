' Extends cParticipant with read-only lookups that pick one "current" or "latest" record from the
' participant's child collections: applications, blood work, sanctions, violations, prescriptions,
' interviews and comments. Each lookup reads the matching child list and sorts, filters or scans
' it. Each call recomputes its result, so nothing is cached between calls. Most pick the newest
' record by a business date and break ties with InsertDt. The interview helpers can also narrow to
' one calendar day and to records with or without the FromBF flag.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports System.ComponentModel

Partial Public Class cParticipant
    Inherits cWICBusinessObject

#Region " Child table collections "

    Public ReadOnly Property LatestApplicationRec As cApplication
        Get
            ' Newest ApplicationDt wins; among equal ApplicationDt values the later InsertDt wins.
            ' FirstOrDefault gives Nothing when cApplicationList is empty.
            Dim latestApp = cApplicationList.OrderByDescending(Function(app) app.ApplicationDt).ThenByDescending(Function(app) app.InsertDt).Select(Function(app) app).FirstOrDefault()


            Return latestApp

        End Get
    End Property

    ''' <summary>
    ''' Returns the newest application whose ApplicationDt falls on or before the calendar day of
    ''' asOfDate, or Nothing if none qualifies.
    ''' </summary>
    Public Function GetApplication(ByVal asOfDate As DateTime) As cApplication
        Dim foundthis As cApplication = Nothing
        For Each itm In cApplicationList
            ' Only the date parts are compared here, so asOfDate 5 Mar 09:00 still admits an
            ' application dated 5 Mar 18:00.
            If itm.ApplicationDt.DateTime.Date <= asOfDate.Date Then
                If (foundthis Is Nothing) Then
                    foundthis = itm
                ElseIf itm.ApplicationDt.DateTime > foundthis.ApplicationDt.DateTime Then
                    foundthis = itm
                ElseIf itm.ApplicationDt.DateTime = foundthis.ApplicationDt.DateTime AndAlso itm.InsertDt >= foundthis.InsertDt Then
                    foundthis = itm
                End If
            End If
        Next
        Return foundthis
    End Function

    Public Function GetApplication(ByVal id As Guid) As cApplication
        ' Returns the first application with a matching Id, or Nothing when there is none.
        Return cApplicationList.Where(Function(app) app.Id = id).FirstOrDefault
    End Function

#Region "BloodWork"

    ''' <summary>
    ''' Returns every blood-work record rather than a single one, ordered newest RecordedDt first,
    ''' so callers take the first item for the latest.
    ''' </summary>
    Public ReadOnly Property LatestRiskRecord As ClientList(Of cBloodWork)
        Get
            Dim thisList As New ClientList(Of cBloodWork)
            thisList.AddRange(cBloodWorkList)
            ' SortList takes the property name as a string, so renaming RecordedDt on cBloodWork
            ' must be matched here.
            thisList.SortList("RecordedDt", ListSortDirection.Descending)
            Return thisList
        End Get
    End Property

#End Region

#Region "Medical History"

#End Region

#Region "Prescription"

#End Region

#Region "Participant"

    Public ReadOnly Property CurrentParticipantSanction() As cParticipantSanction
        Get
            Dim currentps As cParticipantSanction = Nothing
            Dim thisList As New ClientList(Of cParticipantSanction)
            ' Only sanctions accepted by the CurrentParticipantSanctions predicate are considered;
            ' the rest are dropped before sorting.
            thisList.AddRange(cParticipantSanctionList.FindAll(AddressOf CurrentParticipantSanctions))
            thisList.SortList("StartDt", ListSortDirection.Descending)


            ' After the descending sort, the first item has the greatest StartDt and later items
            ' have equal or smaller ones. Because of the >= test, the last of the items tied at
            ' the greatest StartDt is returned. For example, with StartDt values 5 Mar (A), 5 Mar
            ' (B) and 1 Mar (C), B is returned.
            For Each item As cParticipantSanction In thisList
                If (currentps Is Nothing) Then
                    currentps = item
                ElseIf item.StartDt >= currentps.StartDt Then
                    currentps = item
                ElseIf item.StartDt.DateTime = currentps.StartDt.DateTime AndAlso item.InsertDt >= currentps.InsertDt Then
                    currentps = item
                End If
            Next

            Return currentps
        End Get
    End Property

    ''' <summary>
    ''' Picks from all violations in the same way as CurrentParticipantSanction, keyed on
    ''' ViolationDt, and returns Nothing when the list is empty.
    ''' </summary>
    Public ReadOnly Property CurrentParticipantViolation() As cParticipantViolation
        Get
            Dim currentpv As cParticipantViolation = Nothing
            Dim thisList As New ClientList(Of cParticipantViolation)
            thisList.AddRange(cParticipantViolationList)
            thisList.SortList("ViolationDt", ListSortDirection.Descending)


            For Each item As cParticipantViolation In thisList
                If (currentpv Is Nothing) Then
                    currentpv = item
                ElseIf item.ViolationDt >= currentpv.ViolationDt Then
                    currentpv = item
                ElseIf item.ViolationDt.DateTime = currentpv.ViolationDt.DateTime AndAlso item.InsertDt >= currentpv.InsertDt Then
                    currentpv = item
                End If
            Next

            Return currentpv
        End Get
    End Property

    Public ReadOnly Property CurrentParticipantRx() As cParticipantRX
        Get

            Dim thisList As New ClientList(Of cParticipantRX)
            thisList.AddRange(cParticipantRXList.FindAll(AddressOf CurrentParticipantRXs))

            thisList.SortList("EffectiveBegDt", ListSortDirection.Descending)

            ' The returned prescription is chosen from cParticipantRXList with only one filter:
            ' its EffectiveBegDt day must be today or earlier. A record starting tomorrow is
            ' skipped. Among the remaining records, the latest EffectiveBegDt wins, then the
            ' latest InsertDt.
            Dim LatestParticipantRX = cParticipantRXList.Where(Function(rx) rx.EffectiveBegDt.Date <= DateTime.Now.Date).OrderByDescending(Function(rx) rx.EffectiveBegDt).ThenByDescending(Function(rx) rx.InsertDt).Select(Function(rx) rx).FirstOrDefault()

            Return LatestParticipantRX
        End Get
    End Property

#End Region

#Region " Interview sessions "

    Public Function GetLatestAmongInterviewsWithDate(ByVal theDate As DateTime, ByVal list As ClientList(Of cInterviewInfant), ByVal fromBF As Boolean) As cInterviewInfant

        ' FromBF is nullable, so a record with no FromBF value compares to Nothing, which Where
        ' treats as False. Such records are excluded whichever fromBF is passed.
        Dim trimmedList = list.Where(Function(interlist) interlist.FromBF = fromBF).Select(Function(interlist) interlist).ToList
        Dim newList As New ClientList(Of cInterviewInfant)
        newList.AddRange(trimmedList)

        ' The filtered items are wrapped in a ClientList so the call resolves to the date-only
        ' overload below.
        Return GetLatestAmongInterviewsWithDate(theDate, newList)

    End Function

    ''' <summary>
    ''' Considers only interviews recorded on the same calendar day as theDate and returns the
    ''' latest of them, or Nothing.
    ''' </summary>
    Public Function GetLatestAmongInterviewsWithDate(ByVal theDate As DateTime, ByVal list As ClientList(Of cInterviewInfant)) As cInterviewInfant
        Dim latest As cInterviewInfant = Nothing
        For Each interview As cInterviewInfant In list
            If theDate.Date = interview.RecordedDt.Date Then
                If (latest Is Nothing) Then
                    latest = interview
                ElseIf interview.RecordedDt > latest.RecordedDt Then
                    latest = interview
                ElseIf interview.RecordedDt = latest.RecordedDt AndAlso interview.InsertDt > latest.InsertDt Then
                    latest = interview
                End If
            End If
        Next
        Return latest
    End Function

    Public Function GetLatestAmongInterviewsWithDate(ByVal theDate As DateTime, ByVal list As ClientList(Of cInterviewChild), ByVal fromBF As Boolean) As cInterviewChild

        Dim trimmedList = list.Where(Function(interlist) interlist.FromBF = fromBF).Select(Function(interlist) interlist).ToList
        Dim newList As New ClientList(Of cInterviewChild)
        newList.AddRange(trimmedList)

        Return GetLatestAmongInterviewsWithDate(theDate, newList)

    End Function

    ''' <summary>
    ''' Same day-and-latest rule as the infant overload. For example, with theDate of 4 Apr and
    ''' interviews at 4 Apr 09:00 and 4 Apr 14:30, the 14:30 one is returned, and a 3 Apr interview
    ''' is ignored.
    ''' </summary>
    Public Function GetLatestAmongInterviewsWithDate(ByVal theDate As DateTime, ByVal list As ClientList(Of cInterviewChild)) As cInterviewChild
        Dim latest As cInterviewChild = Nothing
        For Each interview As cInterviewChild In list
            If theDate.Date = interview.RecordedDt.Date Then
                If (latest Is Nothing) Then
                    latest = interview
                ElseIf interview.RecordedDt > latest.RecordedDt Then
                    latest = interview
                ElseIf interview.RecordedDt = latest.RecordedDt AndAlso interview.InsertDt > latest.InsertDt Then
                    latest = interview
                End If
            End If
        Next
        Return latest
    End Function

    ''' <summary>
    ''' Pregnant interviews are selected by the same rule, comparing the DateTime part of
    ''' RecordedDt.
    ''' </summary>
    Public Function GetLatestAmongInterviewsWithDate(ByVal theDate As DateTime, ByVal list As ClientList(Of cInterviewPregnant)) As cInterviewPregnant
        Dim latest As cInterviewPregnant = Nothing
        For Each interview As cInterviewPregnant In list
            If theDate.Date = interview.RecordedDt.Date Then
                If (latest Is Nothing) Then
                    latest = interview
                ElseIf interview.RecordedDt.DateTime > latest.RecordedDt.DateTime Then
                    latest = interview
                ElseIf interview.RecordedDt.DateTime = latest.RecordedDt.DateTime AndAlso interview.InsertDt > latest.InsertDt Then
                    latest = interview
                End If
            End If
        Next
        Return latest
    End Function

    ''' <summary>
    ''' Postpartum/breastfeeding interviews follow the same rule. Note that the second test compares
    ''' RecordedDt directly, while the tie test compares its DateTime part.
    ''' </summary>
    Public Function GetLatestAmongInterviewsWithDate(ByVal theDate As DateTime, ByVal list As ClientList(Of cInterviewPPBF)) As cInterviewPPBF
        Dim latest As cInterviewPPBF = Nothing
        For Each interview As cInterviewPPBF In list
            If theDate.Date = interview.RecordedDt.Date Then
                If (latest Is Nothing) Then
                    latest = interview
                ElseIf interview.RecordedDt > latest.RecordedDt Then
                    latest = interview
                ElseIf interview.RecordedDt.DateTime = latest.RecordedDt.DateTime AndAlso interview.InsertDt > latest.InsertDt Then
                    latest = interview
                End If
            End If
        Next
        Return latest
    End Function

    Public ReadOnly Property CurrentInterviewChild() As cInterviewChild
        Get
            Dim thisList As New ClientList(Of cInterviewChild)
            thisList.AddRange(cInterviewChildList)

            ' Covers all child interviews regardless of FromBF or date. Latest RecordedDt wins,
            ' then latest InsertDt, and the result is Nothing when the list is empty.
            Dim Currentinterview = thisList.OrderByDescending(Function(interview) interview.RecordedDt).ThenByDescending(Function(interview) interview.InsertDt).FirstOrDefault
            Return Currentinterview
        End Get
    End Property

    Public ReadOnly Property CurrentNonBFInterviewChild() As cInterviewChild
        Get
            Dim thisList As New ClientList(Of cInterviewChild)
            ' Keeps only records whose FromBF is set and False. A record with FromBF unset is left
            ' out here, although NextLatestChildInterview counts it as non-BF.
            thisList.AddRange(cInterviewChildList.Where(Function(interview) interview Is Nothing OrElse (interview.FromBF IsNot Nothing AndAlso interview.FromBF = False)))

            Dim Currentinterview = thisList.OrderByDescending(Function(interview) interview.RecordedDt).ThenByDescending(Function(interview) interview.InsertDt).FirstOrDefault
            Return Currentinterview
        End Get
    End Property

    Public ReadOnly Property CurrentInterviewInfant() As cInterviewInfant
        Get
            Dim thisList As New ClientList(Of cInterviewInfant)
            thisList.AddRange(cInterviewInfantList)

            Dim Currentinterview = thisList.OrderByDescending(Function(interview) interview.RecordedDt).ThenByDescending(Function(interview) interview.InsertDt).FirstOrDefault
            Return Currentinterview
        End Get
    End Property

    ''' <summary>
    ''' Returns the second-newest interview that is not from BF (FromBF unset or False), ordered by
    ''' RecordedDt and then InsertDt. For example, with non-BF interviews on 1 Jan, 10 Feb and 3
    ''' Mar, the 10 Feb interview is returned.
    ''' </summary>
    Public ReadOnly Property NextLatestInfantInterview As cInterviewInfant
        Get
            Dim list As New ClientList(Of cInterviewInfant)
            Dim currentInt As cInterviewInfant = Nothing
            If Me.cInterviewInfantList.Count > 0 Then
                Dim currentIntTmp = Me.cInterviewInfantList.FindAll(Function(item) item.FromBF Is Nothing OrElse Not item.FromBF.Value).OrderByDescending(Function(item) item.RecordedDt).ThenByDescending(Function(item) item.InsertDt)
                If currentIntTmp IsNot Nothing Then
                    list.AddRange(currentIntTmp)
                    ' With fewer than two qualifying interviews, Nothing is returned.
                    If list.Count > 1 Then
                        currentInt = list.Item(1)
                    End If

                End If
            End If
            Return currentInt
        End Get
    End Property

    ''' <summary>
    ''' Child counterpart of NextLatestInfantInterview, with the same filter and ordering, returning
    ''' index 1 of the sorted list.
    ''' </summary>
    Public ReadOnly Property NextLatestChildInterview As cInterviewChild
        Get
            Dim list As New ClientList(Of cInterviewChild)
            Dim currentInt As cInterviewChild = Nothing
            If Me.cInterviewChildList.Count > 0 Then
                Dim currentIntTmp = Me.cInterviewChildList.FindAll(Function(item) item.FromBF Is Nothing OrElse Not item.FromBF.Value).OrderByDescending(Function(item) item.RecordedDt).ThenByDescending(Function(item) item.InsertDt)
                If currentIntTmp IsNot Nothing Then
                    list.AddRange(currentIntTmp)
                    If list.Count > 1 Then
                        currentInt = list.Item(1)
                    End If

                End If
            End If
            Return currentInt
        End Get
    End Property

    Public ReadOnly Property CurrentInterviewPregnant() As cInterviewPregnant
        Get
            Dim thisList As New ClientList(Of cInterviewPregnant)
            thisList.AddRange(cInterviewPregnantList)

            ' Newest pregnant interview by RecordedDt, then InsertDt, with no date filter.
            Dim Currentinterview = thisList.OrderByDescending(Function(interview) interview.RecordedDt).ThenByDescending(Function(interview) interview.InsertDt).FirstOrDefault
            Return Currentinterview
        End Get
    End Property

    Public ReadOnly Property CurrentInterviewPPBF() As cInterviewPPBF
        Get
            Dim thisList As New ClientList(Of cInterviewPPBF)
            thisList.AddRange(cInterviewPPBFList)

            ' Newest PPBF interview by RecordedDt, then InsertDt, with no date filter.
            Dim Currentinterview = thisList.OrderByDescending(Function(interview) interview.RecordedDt).ThenByDescending(Function(interview) interview.InsertDt).FirstOrDefault
            Return Currentinterview
        End Get
    End Property

#End Region

#Region "Comment item"

    ''' <summary>
    ''' Builds a new list of comments flagged as alerts that have not yet expired. It is rebuilt on
    ''' every read against the current local time.
    ''' </summary>
    Public ReadOnly Property CurrentCommentsAlerts As ClientList(Of cComment)
        Get
            Dim thelistout = New ClientList(Of cComment)

            For Each cmtObj As cComment In cCommentList
                If cmtObj.AlertIn Then
                    ' A comment with no AlertExpireDt never expires. One whose expiry equals
                    ' DateTime.Now is already excluded, because the test is strictly greater.
                    If (cmtObj.AlertExpireDt IsNot Nothing AndAlso cmtObj.AlertExpireDt > DateTime.Now) OrElse cmtObj.AlertExpireDt Is Nothing Then
                        thelistout.Add(cmtObj)
                    End If
                End If
            Next

            Return thelistout
        End Get
    End Property


#End Region

#End Region

End Class
