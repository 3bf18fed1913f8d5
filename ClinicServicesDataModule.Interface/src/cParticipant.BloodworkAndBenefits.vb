Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Utils
Imports TALMEBEX.Infrastructure.Interface.WICExtensions.WICExtensions
Imports System.Resources
Imports System.ComponentModel.DataAnnotations
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

Partial Public Class cParticipant
    Inherits cWICBusinessObject

    ''' <summary>
    ''' Helper function the Domain entity uses to determine its current Blood work
    ''' </summary>
    Public ReadOnly Property CurrentBloodWork As cBloodWork
        Get
            Dim curBW As cBloodWork = Nothing
            Dim LUDT As DateTimeOffset? = Nothing
            Dim tempBloodWorkList As New ClientList(Of cBloodWork)()
            ' Sorting a copy leaves the order of cBloodWorkList unchanged.
            tempBloodWorkList.AddRange(cBloodWorkList)
            tempBloodWorkList.SortList("RecordedDt", ComponentModel.ListSortDirection.Descending)
            For Each bw As cBloodWork In tempBloodWorkList
                ' The newest by RecordedDt is the starting candidate, and its date seeds
                ' LUDT. A later entry replaces it on a later date, or on an equal date with a
                ' later InsertDt.
                If curBW Is Nothing Then
                    curBW = bw
                    Continue For
                End If
                Dim useCollectionDT As Boolean = True
                ' With useCollectionDT True the test is CollectionDt.HasValue, so the
                ' collection date is used when present and RecordedDt otherwise. Value is only
                ' read on the true branch.
                Dim useDT As DateTimeOffset = If(useCollectionDT = bw.CollectionDt.HasValue, bw.CollectionDt.Value, bw.RecordedDt)
                If LUDT Is Nothing Then LUDT = If(curBW.CollectionDt.HasValue, curBW.CollectionDt.Value, curBW.RecordedDt)
                If useDT > LUDT.Value Then
                    curBW = bw
                    LUDT = useDT
                Else
                    If useDT = LUDT.Value Then
                        If bw.InsertDt > curBW.InsertDt Then
                            curBW = bw
                            LUDT = useDT
                        End If
                    End If
                End If
            Next
            Return curBW
        End Get
    End Property

    ''' <summary>
    ''' Get the FM Check Book list sorted newest first, return the newest FM Check Book
    ''' </summary>
    Public ReadOnly Property CurrentFMCheckBook As cFMCheckBook
        Get
            Dim sortedList As New ClientList(Of cFMCheckBook)
            sortedList.AddRange(Me.cFMCheckBookList)
            ' RecordedDt is the main key, so the result is the newest RecordedDt, and InsertDt
            ' only breaks RecordedDt ties.
            Return sortedList.OrderByDescending(Function(fmcb) fmcb.RecordedDt).ThenByDescending(Function(fmcb) fmcb.InsertDt).FirstOrDefault()

        End Get
    End Property

    ''' <summary>
    ''' helper function to get the curParticipantIdentity
    ''' </summary>
    Public ReadOnly Property CurrentParticipantIdentity As cParticipantIdentity
        Get
            Dim curParticipantIdentity As cParticipantIdentity = Nothing
            Dim LUDate As Date? = Nothing

            Dim tempIdentityList As New ClientList(Of cParticipantIdentity)
            tempIdentityList.AddRange(Me.cParticipantIdentityList)
            tempIdentityList.SortList("RecordedDt", ComponentModel.ListSortDirection.Descending)

            For Each iD As cParticipantIdentity In tempIdentityList
                ' Seeded from the newest entry, so after the descending sort only entries tied
                ' with it pass >=. The last of those in sorted order is returned, and Nothing
                ' when the list is empty.
                If LUDate Is Nothing Then LUDate = iD.RecordedDt.DateTime

                If iD.RecordedDt >= LUDate.Value Then
                    curParticipantIdentity = iD
                    LUDate = iD.RecordedDt.DateTime
                End If
            Next

            Return curParticipantIdentity
        End Get

    End Property

    Public ReadOnly Property LatestBloodWorkBloodTaken() As cBloodWork
        Get
            ' grab the latest blood work by bloodtaken
            Dim LatestBloodWork As cBloodWork = Nothing
            Dim LatestDate As Date? = Nothing

            For Each iItem As cBloodWork In Me.cBloodWorkList
                ' LatestDate is seeded from the first taken-in entry in list order, so a
                ' taken-in entry recorded before that day is never picked.
                ' RecordedDt is compared with a day value, so any time on the stored day
                ' passes.
                If LatestDate Is Nothing AndAlso iItem.BloodWorkTakenIn Then LatestDate = iItem.RecordedDt.Date
                If iItem.BloodWorkTakenIn AndAlso iItem.RecordedDt >= LatestDate.Value Then
                    LatestBloodWork = iItem
                    LatestDate = iItem.RecordedDt.Date
                End If
            Next

            Return LatestBloodWork
        End Get
    End Property

    ''' <summary>
    ''' helper function to get list sorted desc., per WI
    ''' </summary>
    Public ReadOnly Property SortedBloodWorkBloodTaken() As ClientList(Of cBloodWork)
        Get
            Dim sortedList As New ClientList(Of cBloodWork)
            For Each bw As cBloodWork In Me.cBloodWorkList
                If bw.BloodWorkTakenIn Then sortedList.Add(bw)
            Next
            ' Newest RecordedDt first, with entries lacking BloodWorkTakenIn already dropped.
            sortedList.SortList("RecordedDt", ComponentModel.ListSortDirection.Descending)
            Return sortedList
        End Get
    End Property

    ''' <summary>
    ''' Get the latest Blood work with values per Collection Date and Insert DT per WI
    ''' </summary>
    Public ReadOnly Property LatestBloodWorkForBWRange() As cBloodWork
        Get
            Dim bw As cBloodWork = Nothing

            ' Only entries with a collection date and at least one of Hematocrit or Hemoglobin
            ' count. Nothing is returned when none do.
            Dim tmpList = Me.cBloodWorkList.Where(Function(x) x.CollectionDt.HasValue AndAlso (x.Hematocrit.HasValue OrElse x.Hemoglobin.HasValue))

            If tmpList.Count > 0 Then
                bw = tmpList.OrderByDescending(Function(x) x.CollectionDt).ThenByDescending(Function(x) x.InsertDt).FirstOrDefault()
            End If

            Return bw
        End Get
    End Property

    ''' <summary>
    ''' Get the latest Blood work per Collection Date and Insert DT per WI
    ''' </summary>
    Public ReadOnly Property LatestBloodWorkForBWRange(ByVal afterDate As Date) As cBloodWork
        Get
            Dim bw As cBloodWork = Nothing

            Dim tmpList = From x In Me.cBloodWorkList
                          Where x.BloodWorkValuesAfter(afterDate) = True

            If tmpList.Count > 0 Then
                bw = tmpList.OrderByDescending(Function(x) x.CollectionDt).ThenByDescending(Function(x) x.InsertDt).FirstOrDefault()
            End If

            Return bw
        End Get
    End Property

    ''' <summary>
    ''' Helper function to get the Current non future FI
    ''' </summary>
    Public ReadOnly Property CurrentNonFutureFI(ByVal LDTU As Date) As cFI
        Get
            Dim curFI As cFI = Nothing
            Dim tmpFIList As New ClientList(Of cFI)()
            tmpFIList.AddRange(Me.cFIList)
            tmpFIList.SortList("FirstUseDt", _
            ComponentModel.ListSortDirection.Descending)
            For Each fi In tmpFIList
                ' An FI without FirstUseDt is skipped. Only the calendar date is compared, so an
                ' FI first used at any time on the LDTU day still counts.
                If fi.FirstUseDt.HasValue AndAlso fi.FirstUseDt.Value.Date <= LDTU.Date Then
                    ' Voided FIs and ones not yet saved never become the current FI.
                    If fi.VoidDt Is Nothing AndAlso fi.isNew = False Then
                        If curFI Is Nothing Then
                            curFI = fi
                        Else
                            ' Strictly greater keeps the first of equal FirstUseDt values in
                            ' sorted order.
                            If curFI.FirstUseDt.Value < fi.FirstUseDt.Value Then
                                curFI = fi
                            End If
                        End If
                    End If
                End If
            Next
            Return curFI
        End Get
    End Property

    ''' <summary>
    ''' helper function to bind FI related controls,
    ''' return the FI with the highest FirstUseDt, does not include void
    ''' </summary>
    Public ReadOnly Property CurrentFI As cFI
        Get
            Dim curFI As cFI = Nothing
            Dim tmpFIList As New ClientList(Of cFI)
            tmpFIList.AddRange(Me.cFIList)
            tmpFIList.SortList("FirstUseDt", ComponentModel.ListSortDirection.Descending)
            For Each fi In tmpFIList
                ' Unlike CurrentFIForHeaders, unsaved FIs are left out here. From the second
                ' match on, FirstUseDt is read with Value, so each of those FIs must have one.
                If fi.VoidDt Is Nothing AndAlso fi.isNew = False Then
                    If curFI Is Nothing Then
                        curFI = fi
                    Else
                        If curFI.FirstUseDt.Value < fi.FirstUseDt.Value Then
                            curFI = fi
                        End If
                    End If
                End If
            Next

            Return curFI
        End Get
    End Property

    Public ReadOnly Property CurrentFIForHeaders As cFI
        Get
            Dim curFI As cFI = Nothing
            Dim curFIDate As Date? = Nothing

            Dim tmpFIList As New ClientList(Of cFI)()
            tmpFIList.AddRange(Me.cFIList)
            tmpFIList.SortList("FirstUseDt", ComponentModel.ListSortDirection.Descending)
            For Each fi As cFI In tmpFIList
                If fi.VoidDt Is Nothing Then
                    ' FIs without FirstUseDtDate are skipped, but unsaved FIs are not. The
                    ' first dated non-void FI seeds curFIDate. With the list newest first,
                    ' only FIs tied with it pass the >= test, and the last tie in sorted order
                    ' wins.
                    If fi.FirstUseDtDate.HasValue AndAlso curFIDate Is Nothing Then
                        curFIDate = fi.FirstUseDtDate
                    End If

                    If fi.FirstUseDtDate.HasValue AndAlso curFIDate.HasValue Then
                        '' if new/fi exists inside loop, just make it the current
                        If fi.FirstUseDtDate.Value >= curFIDate.Value Then
                            curFI = fi
                            ' NOTE!!! if curdt is changed, must change THE ISSUER Cd grabbing in cbo cfvalue, will be using the firstmonthuse at this point
                            curFIDate = fi.FirstUseDtDate
                        End If
                    End If
                End If
            Next

            Return curFI
        End Get
    End Property

    Public ReadOnly Property LastEBTIssuance As cParticipantEBTIssuance
        Get
            Dim lastEbtIssue As cParticipantEBTIssuance = Nothing

            Dim tmpList = (From issue In Me.cParticipantEBTIssuanceList
                           Where issue.isNew = False AndAlso
                               issue.FirstUseDt IsNot Nothing AndAlso
                               issue.CreateDt IsNot Nothing
                           Order By issue.FirstUseDt Descending, issue.CreateDt Descending
                           Select issue).ToList()

            ' reason NEW has reopened/redril in it. reopen/redril uses same month next, but second month is basically nothing done so novalue will display. 
            ' wi says skip until first month again(since last remo). not override 2nd of redril.
            Dim firstMonthDt As Date = Nothing
            ' Entries run newest first. A REMO entry stores its FirstMonthUse, and every entry
            ' with that same month is skipped, the REMO included. The first entry with a
            ' different month is returned. Example: REMO for month M, then another M entry,
            ' then an M-1 entry gives the M-1 entry. Before any REMO, firstMonthDt is
            ' Date.MinValue, so the newest entry is returned at once unless it is a REMO.
            For Each issue As cParticipantEBTIssuance In tmpList
                If issue.EBTIssueTypeCd.IsEqual("REMO") Then
                    ' CDate throws when FirstMonthUse cannot be read as a date.
                    firstMonthDt = CDate(issue.FirstMonthUse)
                End If
                If CDate(issue.FirstMonthUse) <> firstMonthDt Then
                    lastEbtIssue = issue
                    Exit For
                End If
            Next

            Return lastEbtIssue
        End Get
    End Property

    Public ReadOnly Property CurrentEBTIssuance As cParticipantEBTIssuance
        Get
            Dim curPartEbtIssue As cParticipantEBTIssuance = Nothing

            Dim curLuDType As Date? = Nothing

            ' Without active status this returns Nothing and never looks at the issuances.
            If Me.IsActiveStatus Then
                ' get current eligibility
                Dim tmpIssueList As New ClientList(Of cParticipantEBTIssuance)()

                tmpIssueList.AddRange(Me.cParticipantEBTIssuanceList)
                tmpIssueList.SortList("FirstUseDt", ComponentModel.ListSortDirection.Descending)
                For Each EbtIssue As cParticipantEBTIssuance In tmpIssueList

                    ' establish looper
                    If curLuDType Is Nothing AndAlso EbtIssue.isNew = False Then
                        curLuDType = EbtIssue.FirstUseDt.GetDateTime()
                    End If

                    If EbtIssue.FirstUseDt IsNot Nothing AndAlso curLuDType IsNot Nothing Then
                        '' if new/issuance exists inside loop, just make it the current
                        If EbtIssue.FirstUseDt.Value >= curLuDType.Value AndAlso EbtIssue.isNew = False Then
                            curPartEbtIssue = EbtIssue
                            ' NOTE!!! if curdt is changed, must change THE ISSUER Cd grabbing in cbo cfvalue, will be using the firstmonthuse at this point
                            curLuDType = EbtIssue.FirstUseDt.GetDateTime()
                        End If
                    End If

                Next
            End If

            Return curPartEbtIssue
        End Get
    End Property

    Public ReadOnly Property LastFoodBenefitUseDate() As Date?
        Get
            Dim Result As Date? = Nothing

            ' EBT states use LastEBTIssuance, not CurrentEBTIssuance. So the REMO month skip
            ' applies and active status is not checked.
            If Not Me.IsEBTState Then
                Dim curFI As cFI = Me.CurrentFIForHeaders
                If curFI IsNot Nothing Then
                    If curFI.FirstUseDtDate.HasValue Then
                        Result = curFI.FirstUseDtDate
                    End If
                End If
            Else
                ' If EBT state, get by first use date from the last EBT issuance
                Dim curEBTIssuance As cParticipantEBTIssuance = Me.LastEBTIssuance
                If curEBTIssuance IsNot Nothing Then
                    If curEBTIssuance.FirstUseDtDate.HasValue Then
                        Result = curEBTIssuance.FirstUseDtDate
                    End If
                End If
            End If

            Return Result
        End Get
    End Property

    Public ReadOnly Property FormattedLastFoodBenefitsDate() As String
        Get
            Dim dateResult As Date? = Me.LastFoodBenefitUseDate
            Dim stringResult As String = Nothing
            If dateResult.HasValue Then
                ' "MMM yy" follows the current culture, e.g. the third month of year 24 gives
                ' "Mar 24" in English. The result is Nothing, not an empty string, when there
                ' is no date.
                stringResult = dateResult.Value.ToString("MMM yy")
            End If
            Return stringResult
        End Get
    End Property

    Public ReadOnly Property CurrentIdentity As cParticipantIdentity
        Get
            ' Unlike CurrentParticipantIdentity, ties on RecordedDt are broken by the latest
            ' InsertDt.
            Return Me.cParticipantIdentityList.OrderByDescending(Function(item) item.RecordedDt).ThenByDescending(Function(item) item.InsertDt).FirstOrDefault
        End Get
    End Property

    Public ReadOnly Property BloodWorkDueDateRange As String
        Get
            Return Me.BloodWorkDueDateRangeFormatted("MM/dd/yyyy")
        End Get
    End Property

    Public ReadOnly Property BloodWorkDueDateRangeFormattedMMyyyy As String
        Get
            Return Me.BloodWorkDueDateRangeFormatted("MM/yyyy")
        End Get
    End Property

End Class
