' Picks the "current", "latest" or "most recent" record for a participant from its pregnancies,
' applications, certifications, terminations, adjunct eligibilities, retrievals, income-family
' entries and breast pump inventory history. Most selectors copy a child collection into a new
' ClientList, sort it descending by a property named as a string, then walk it with a threshold
' date. Whether the first or the last accepted item wins depends on whether the loop also checks
' that returnVal is still Nothing. Several properties build on others: terminations on the
' certification selectors, the medical assistance id on CurrentAdjunctEligibility, and the
' due-back date on the issued inventory item of MostRecentBreastPump. Each getter recomputes on
' every read.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities.BusinessEntityAttributes
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICEnums
Imports TALMEBEX.Infrastructure.Interface.Utility
Imports TALMEBEX.Infrastructure.Interface.WICExtensions


Partial Public Class cParticipant
    Inherits cWICBusinessObject


#Region " Private Declarations "
#End Region

#Region " Property Defs "
    ''' <summary>
    ''' Returns Nothing when MostRecentPregnancy is Nothing or has no contacts. The contacts are
    ''' copied into a new ClientList before sorting, so the order of the pregnancy's own list is not
    ''' changed.
    ''' </summary>
    Public ReadOnly Property MostRecentBFPCContact() As cBFPCContact
        Get
            Dim returnVal As cBFPCContact = Nothing
            Dim enddateOfthevalidatedBFPCContact As Date? = Nothing
            Dim recentPregnancy As cPregnancy = MostRecentPregnancy
            If recentPregnancy IsNot Nothing Then

                Dim tempList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cBFPCContact)
                tempList.AddRange(recentPregnancy.cBFPCContactList)
                ' The sort key is passed as the string "RecordedDt", so the compiler will not
                ' catch a rename of that property.
                tempList.SortList("RecordedDt", System.ComponentModel.ListSortDirection.Descending)
                For Each contact In tempList
                    If Not enddateOfthevalidatedBFPCContact.HasValue Then
                        enddateOfthevalidatedBFPCContact = contact.RecordedDt.Date
                    End If
                    ' Only the first pass sets the threshold, to midnight of the newest
                    ' contact's day, and once a contact is picked later ones do not replace
                    ' it. Given the descending sort, contacts at 10 Mar 15:00, 10 Mar 09:00
                    ' and 9 Mar 18:00 give the 15:00 contact.
                    If returnVal Is Nothing AndAlso contact.RecordedDt >= enddateOfthevalidatedBFPCContact Then
                        returnVal = contact
                        enddateOfthevalidatedBFPCContact = contact.RecordedDt.Date
                    End If
                Next
            End If

            Return returnVal
        End Get
    End Property

    ''' <summary>
    ''' Plain wrapper over the _isEbt field, with no checks or side effects.
    ''' </summary>
    Public Property IsEBTState As Boolean
        Get
            Return _isEbt
        End Get
        Set(value As Boolean)
            _isEbt = value
        End Set
    End Property

    ''' <summary>
    ''' Same selection as MostRecentBFPCContact, but it starts from LatestPregnancyRecord instead of
    ''' MostRecentPregnancy. Because of the returnVal guard on the second test, the first contact in
    ''' descending RecordedDt order is returned.
    ''' </summary>
    Public ReadOnly Property CurrentBFPCContactwithlatestPregnancyRecord() As cBFPCContact
        Get
            Dim returnVal As cBFPCContact = Nothing
            Dim enddateOfthevalidatedBFPCContact As Date? = Nothing
            Dim latestPregnancy As cPregnancy = LatestPregnancyRecord
            If latestPregnancy IsNot Nothing Then

                Dim tempList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cBFPCContact)
                tempList.AddRange(latestPregnancy.cBFPCContactList)
                tempList.SortList("RecordedDt", System.ComponentModel.ListSortDirection.Descending)
                For Each contact In tempList
                    If Not enddateOfthevalidatedBFPCContact.HasValue Then
                        enddateOfthevalidatedBFPCContact = contact.RecordedDt.Date
                    End If
                    If returnVal Is Nothing AndAlso contact.RecordedDt >= enddateOfthevalidatedBFPCContact Then
                        returnVal = contact
                        enddateOfthevalidatedBFPCContact = contact.RecordedDt.Date
                    End If
                Next
            End If

            Return returnVal
        End Get
    End Property

    '•3.1  If a CS Certification record exists for a Participant, it is considered the initial CS Certification, 
    '      and it should not have a link to a CS ParticipantRecertification.
    Public ReadOnly Property IsInitialCertification() As Boolean
        Get
            ' Starts at True, so a participant with no applications gives True. Each application
            ' overwrites the flag with whether it has at least one certification, and the loop
            ' stops at the first application with none. The result is True only when every
            ' application has a certification.
            Dim returnVal As Boolean = True
            For Each application In cApplicationList
                returnVal = (application.cCertificationList.Count > 0)
                If returnVal = False Then
                    Exit For
                End If
            Next
            Return returnVal
        End Get
    End Property

    Public ReadOnly Property NoOfCertifications() As Byte
        Get
            ' The running total is held in a Byte, so it only covers counts from 0 to 255.
            Dim returnVal As Byte = 0
            For Each application In cApplicationList
                returnVal = returnVal + application.cCertificationList.Count
            Next

            Return returnVal
        End Get
    End Property

    '3.3  The one with the latest start date, and then the latest insert date, is considered the current certification 
    '     for which the Participant is A-Ok. The Certification Start and End Dates define the current start and end 
    '     dates on the next (re)certification.
    Public ReadOnly Property LatestCertificationOfThisParticipant() As cCertification
        Get
            ' Scans every certification of every application and keeps the maximum, with no sort.
            ' The result is Nothing when there are no certifications.
            Dim returnVal As cCertification = Nothing
            For Each application In cApplicationList
                For Each certification In application.cCertificationList
                    If returnVal Is Nothing Then
                        returnVal = certification
                    Else
                        ' Start dates are compared by calendar day only. For example, a start at 1
                        ' Mar 08:00 and one at 1 Mar 16:00 count as equal and go to the InsertDt
                        ' tie-break.
                        If returnVal.StartDt.Date.CompareTo(certification.StartDt.Date) < 0 Then
                            returnVal = certification
                        ElseIf returnVal.StartDt.Date.CompareTo(certification.StartDt.Date) = 0 Then
                            ' The comparison uses <=, so an equal InsertDt also replaces the held
                            ' certification. Among exact ties, the one visited last wins.
                            If returnVal.InsertDt.CompareTo(certification.InsertDt) <= 0 Then
                                returnVal = certification
                            End If
                        End If
                    End If

                Next
            Next
            Return returnVal
        End Get
    End Property

    ''' <summary>
    ''' Looks for a certification whose end falls before the start of CurrentCertification,
    ''' searching every application. Each application's certifications are sorted by
    ''' CertificationEndDt descending. The result is the last certification accepted across the
    ''' whole walk, so the order of applications in cApplicationList can affect it.
    ''' </summary>
    Public ReadOnly Property PreviousCertification() As cCertification
        Get
            Dim returnVal As cCertification = Nothing
            Dim enddateOfthePreviousApplication As Date? = Nothing
            Dim currentApp As cCertification = CurrentCertification
            For Each application In cApplicationList
                Dim certList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCertification)()
                certList.AddRange(application.cCertificationList)
                certList.SortList("CertificationEndDt", System.ComponentModel.ListSortDirection.Descending)
                For Each certification In certList
                    ' The threshold is declared outside the application loop, so it is set
                    ' only once, from the first certification that ends before the current
                    ' certification's StartDt (or the first one seen when there is no current
                    ' certification). It then carries across applications and is raised only
                    ' when a certification is accepted.
                    If Not enddateOfthePreviousApplication.HasValue AndAlso (currentApp Is Nothing OrElse certification.CertificationEndDt < currentApp.StartDt) Then
                        enddateOfthePreviousApplication = certification.CertificationEndDt.Date
                    End If
                    ' While the threshold is still empty, this lifted comparison with a Nothing
                    ' Date? gives Nothing, which If treats as False. Certifications seen before
                    ' the threshold is set are therefore skipped.
                    If certification.CertificationEndDt >= enddateOfthePreviousApplication Then
                        If currentApp IsNot Nothing Then
                            If certification.CertificationEndDt < currentApp.StartDt Then
                                ' There is no returnVal guard, so each later acceptance replaces
                                ' the result. Suppose the current certification starts 1 Jul and
                                ' certifications end 30 Jun 17:00 and 30 Jun 08:00. The threshold
                                ' becomes 30 Jun 00:00, both are accepted, and the 08:00 one is
                                ' returned.
                                returnVal = certification
                                enddateOfthePreviousApplication = certification.CertificationEndDt.Date
                            End If
                        Else
                            returnVal = certification
                            enddateOfthePreviousApplication = certification.CertificationEndDt.Date
                        End If
                    End If
                Next

            Next

            Return returnVal
        End Get
    End Property

    '•3.5  The current certification is the Certification where the current date is between the Start and End dates on 
    '      the application, or between the Certification Start and End Dates.
    Public ReadOnly Property CurrentCertification() As cCertification
        Get
            ' Delegates to CurrentApplication and its CurrentCertificationWithinRange. The result
            ' is Nothing when there is no current application.
            Dim returnVal As cCertification = Nothing
            Dim app = CurrentApplication
            If app IsNot Nothing Then
                returnVal = app.CurrentCertificationWithinRange
            End If

            Return returnVal
        End Get
    End Property

    Public ReadOnly Property MostCurrentCertification() As cCertification
        Get
            ' Unlike CurrentCertification, this starts from LatestApplicationRec and reads that
            ' application's CurrentCertification property.
            Dim returnVal As cCertification = Nothing
            Dim app = LatestApplicationRec
            If app IsNot Nothing Then
                returnVal = app.CurrentCertification
            End If

            Return returnVal
        End Get
    End Property

    Public ReadOnly Property FutureCertification() As cCertification
        Get
            ' Reads FutureCertification from CurrentApplication, the same application
            ' CurrentCertification uses. The result is Nothing when there is no current
            ' application.
            Dim returnVal As cCertification = Nothing
            Dim app = CurrentApplication
            If app IsNot Nothing Then
                returnVal = app.FutureCertification
            End If
            Return returnVal
        End Get
    End Property

    '•3.6  The most current certification is the one that is the extension of the current certification.   If the child is 
    '      On-Bord at the moment but there is no certification extension, the latest certification is the most current 
    '      certification.  It is the certification end date that matters for joining the certifications.    
    Public ReadOnly Property LatestCertification() As cCertification
        Get
            ' Delegates to LatestApplicationRec.LatestCertification.
            ' LatestCertificationTermination builds on this property.
            Dim returnVal As cCertification = Nothing
            Dim app = LatestApplicationRec
            If app IsNot Nothing Then
                returnVal = app.LatestCertification
            End If

            Return returnVal
        End Get
    End Property

    Public ReadOnly Property MostRecentCertification() As cCertification
        Get
            ' Looks only at the certifications of LatestApplicationRec. The list is sorted by
            ' StartLocalDate, but the tests below use StartDt.
            Dim returnVal As cCertification = Nothing
            Dim app = LatestApplicationRec
            If app IsNot Nothing Then
                Dim enddateOfthePreviousApplication As Date? = Nothing
                Dim certList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCertification)(app.cCertificationList)
                certList.SortList("StartLocalDate", System.ComponentModel.ListSortDirection.Descending)
                For Each certification In certList
                    If Not enddateOfthePreviousApplication.HasValue Then
                        enddateOfthePreviousApplication = certification.StartDt.Date
                    End If
                    ' There is no returnVal guard, so every certification starting on or after the
                    ' first one's start day replaces the result. With starts 5 Apr 10:00, 5 Apr
                    ' 08:00 and 2 Apr, the threshold is 5 Apr 00:00 and the 08:00 certification,
                    ' visited last, is returned. The 2 Apr one fails the test.
                    If certification.StartDt >= enddateOfthePreviousApplication Then
                        returnVal = certification
                        enddateOfthePreviousApplication = certification.StartDt.Date
                    End If
                Next
            End If

            Return returnVal
        End Get
    End Property

    '•4.1  If there is a termination on or after the certification start date (so someone terminated but certified later), 
    '      the last termination before the start of the current certification is considered the current termination.
    Public ReadOnly Property CurrentCertificationTermination() As cCertificationTermination
        Get
            ' Works only on the terminations of CurrentCertification and returns Nothing when
            ' there is none. The list is sorted by RecordedLocalDate, while the tests use
            ' RecordedDt.
            Dim returnVal As cCertificationTermination = Nothing
            Dim enddateOftheValidatedTermination As Date? = Nothing
            Dim currCertification As cCertification = CurrentCertification
            If currCertification IsNot Nothing Then

                Dim tempList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCertificationTermination)()
                tempList.AddRange(currCertification.cCertificationTerminationList)
                tempList.SortList("RecordedLocalDate", System.ComponentModel.ListSortDirection.Descending)
                For Each term In tempList
                    If Not enddateOfthevalidatedTermination.HasValue Then
                        enddateOfthevalidatedTermination = term.RecordedDt.Date
                    End If
                    ' With no returnVal guard, the last termination accepted on the newest
                    ' recorded day wins. For terminations at 3 May 14:00 and 3 May 09:00, the
                    ' 09:00 one is returned.
                    If term.RecordedDt >= enddateOfthevalidatedTermination Then
                        returnVal = term
                        enddateOfthevalidatedTermination = term.RecordedDt.Date
                    End If
                Next
            End If

            Return returnVal
        End Get
    End Property

    Public ReadOnly Property MostCurrentCertificationTermination() As cCertificationTermination
        Get
            ' Starts from MostCurrentCertification and uses a LINQ query instead of the threshold
            ' walk.
            Dim returnVal As cCertificationTermination = Nothing
            Dim latestCert As cCertification = MostCurrentCertification
            If latestCert IsNot Nothing Then
                Dim tempList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCertificationTermination)
                tempList = latestCert.cCertificationTerminationList
                ' Orders by RecordedDt, then InsertDt, both descending, and takes the first. The
                ' newest recorded termination wins, and a tie goes to the latest insert.
                ' FirstOrDefault gives Nothing for an empty list.
                returnVal = (From certTerm In tempList Order By certTerm.RecordedDt Descending,
                                             certTerm.InsertDt Descending Select certTerm).FirstOrDefault
            End If
            Return returnVal
        End Get
    End Property

    Public ReadOnly Property MostRecentCertificationTermination() As cCertificationTermination
        Get
            ' Same query as MostCurrentCertificationTermination, but it starts from
            ' MostRecentCertification.
            Dim returnVal As cCertificationTermination = Nothing
            Dim latestCert As cCertification = MostRecentCertification
            If latestCert IsNot Nothing Then
                Dim tempList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCertificationTermination)
                tempList = latestCert.cCertificationTerminationList
                returnVal = (From certTerm In tempList Order By certTerm.RecordedDt Descending,
                                             certTerm.InsertDt Descending Select certTerm).FirstOrDefault
            End If
            Return returnVal
        End Get
    End Property

    Public ReadOnly Property LatestCertificationTermination() As cCertificationTermination
        Get
            ' Same threshold walk as CurrentCertificationTermination, applied to the terminations
            ' of LatestCertification. The list is copied through the ClientList constructor
            ' instead of AddRange.
            Dim returnVal As cCertificationTermination = Nothing
            Dim enddateOftheValidatedTermination As Date? = Nothing
            Dim latestCert As cCertification = LatestCertification
            If latestCert IsNot Nothing Then
                Dim tempList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCertificationTermination)(latestCert.cCertificationTerminationList)
                tempList.SortList("RecordedLocalDate", System.ComponentModel.ListSortDirection.Descending)
                For Each term In tempList
                    If Not enddateOfthevalidatedTermination.HasValue Then
                        enddateOfthevalidatedTermination = term.RecordedDt.Date
                    End If
                    If term.RecordedDt >= enddateOfthevalidatedTermination Then
                        returnVal = term
                        enddateOfthevalidatedTermination = term.RecordedDt.Date
                    End If
                Next
            End If

            Return returnVal
        End Get
    End Property

    Public ReadOnly Property CurrentBreastPump() As cBreastPump
        Get
            Dim returnVal As cBreastPump = Nothing
            Dim enddateOfthevalidatedBreastPump As Date? = Nothing
            Dim latestPregnancy As cPregnancy = CurrentPregnancy
            ' Needs both IsPregnant and a CurrentPregnancy, so a participant who is not pregnant
            ' gets Nothing even if pumps are recorded.
            If IsPregnant AndAlso latestPregnancy IsNot Nothing Then

                Dim tempList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cBreastPump)
                tempList.AddRange(latestPregnancy.cBreastPumpList)
                tempList.SortList("RecordedDt", System.ComponentModel.ListSortDirection.Descending)
                For Each breastpump In tempList
                    If Not enddateOfthevalidatedBreastPump.HasValue Then
                        enddateOfthevalidatedBreastPump = breastpump.RecordedDt.Date
                    End If
                    ' The returnVal guard keeps the first pump in descending RecordedDt order,
                    ' which is the newest one.
                    If returnVal Is Nothing AndAlso breastpump.RecordedDt >= enddateOfthevalidatedBreastPump Then
                        returnVal = breastpump
                        enddateOfthevalidatedBreastPump = breastpump.RecordedDt.Date
                    End If
                Next
            End If

            Return returnVal
        End Get
    End Property

    Public ReadOnly Property MostRecentBreastPump() As cBreastPump
        Get
            ' Same selection as CurrentBreastPump, but without the IsPregnant check and starting
            ' from MostRecentPregnancy. The inventory-history properties below use it as their
            ' pump.
            Dim returnVal As cBreastPump = Nothing
            Dim enddateOfthevalidatedBreastPump As Date? = Nothing
            Dim recentPregnancy As cPregnancy = MostRecentPregnancy
            If recentPregnancy IsNot Nothing Then

                Dim tempList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cBreastPump)
                tempList.AddRange(recentPregnancy.cBreastPumpList)
                tempList.SortList("RecordedDt", System.ComponentModel.ListSortDirection.Descending)
                For Each breastpump In tempList
                    If Not enddateOfthevalidatedBreastPump.HasValue Then
                        enddateOfthevalidatedBreastPump = breastpump.RecordedDt.Date
                    End If
                    If returnVal Is Nothing AndAlso breastpump.RecordedDt >= enddateOfthevalidatedBreastPump Then
                        returnVal = breastpump
                        enddateOfthevalidatedBreastPump = breastpump.RecordedDt.Date
                    End If
                Next
            End If

            Return returnVal
        End Get
    End Property

    Public ReadOnly Property CurrentAdjunctEligibility() As cAdjunctEligibility
        Get
            ' Unlike the other walks, the threshold keeps the full ModifyDt instead of its date
            ' part. In descending order, only entries equal to the greatest ModifyDt pass the
            ' test.
            Dim returnVal As cAdjunctEligibility = Nothing
            Dim endDateOfValidatedCAR As Date? = Nothing
            Dim sortedCAR As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cAdjunctEligibility)
            sortedCAR.AddRange(cAdjunctEligibilityList)
            sortedCAR.SortList("ModifyDt", System.ComponentModel.ListSortDirection.Descending)
            For Each car In sortedCAR
                If Not endDateOfValidatedCAR.HasValue Then
                    endDateOfValidatedCAR = car.ModifyDt
                End If
                ' With no returnVal guard, among entries sharing the greatest ModifyDt the last
                ' one in sorted order is returned. An empty cAdjunctEligibilityList gives Nothing.
                If car.ModifyDt >= endDateOfValidatedCAR Then
                    returnVal = car
                    endDateOfValidatedCAR = car.ModifyDt
                End If
            Next

            Return returnVal
        End Get
    End Property

    Public Function GetAdjunctEligibility(ByVal incdID As Guid) As cAdjunctEligibility
        ' Builds a one-entry criteria table keyed "IncD_ID" and returns whatever
        ' FindFirstInTheList gives for it.
        Dim criteria As New System.Collections.Hashtable
        criteria.Add("IncD_ID", incdID)
        Return cAdjunctEligibilityList.FindFirstInTheList(criteria)
    End Function

    Public ReadOnly Property RecentParticipantRetrieval() As cParticipantRetrieval
        Get
            Dim returnVal As cParticipantRetrieval = Nothing
            Dim sortedList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantRetrieval)
            sortedList.AddRange(cParticipantRetrievalList)
            ' After sorting by EndDt descending, the first element is returned, which has the
            ' greatest EndDt. The result is Nothing when there are no retrievals.
            sortedList.SortList("EndDt", System.ComponentModel.ListSortDirection.Descending)
            If sortedList.Count > 0 Then
                returnVal = sortedList(0)
            End If
            Return returnVal
        End Get
    End Property

    Public ReadOnly Property CurrentMedicalAssistanceId() As String
        Get
            ' Returns Nothing both when there is no CurrentAdjunctEligibility and when that entry
            ' has no MedicalAssistanceID.
            Dim returnVal As String = Nothing
            Dim currentEligibility As cAdjunctEligibility = CurrentAdjunctEligibility
            If currentEligibility IsNot Nothing Then
                returnVal = currentEligibility.MedicalAssistanceID
            End If
            Return returnVal
        End Get
    End Property

    Public ReadOnly Property EarliestOutstandingBreastPumpDueBackDate() As Date?
        Get
            ' Scans the pumps of every pregnancy, not just the current one, and returns the
            ' earliest due date among outstanding pumps. The result is Nothing when none is
            ' outstanding.
            Dim returnVal As Date?
            For Each preg In cPregnancyList
                For Each breastpump As cBreastPump In preg.cBreastPumpList
                    ' A pump counts as outstanding when its issued history id is set and not
                    ' Guid.Empty, and its disposition id is absent or Guid.Empty.
                    If breastpump.SIIHIssued_ID IsNot Nothing AndAlso Not breastpump.SIIHIssued_ID.Equals(Guid.Empty) AndAlso (breastpump.SIIHDisposition_ID Is Nothing OrElse breastpump.SIIHDisposition_ID.Value.Equals(Guid.Empty)) Then
                        Dim biPumpDueBackDate As Date?
                        ' Finds the issued history entry by id and takes its DueDt through
                        ' GetDateOnly. The first match ends the search.
                        For Each serializeitemhistory As cSerializedInventoryItemHistory In cSerializedInventoryItemHistoryList
                            If serializeitemhistory.ID = breastpump.SIIHIssued_ID Then
                                biPumpDueBackDate = serializeitemhistory.DueDt.GetDateOnly
                                Exit For
                            End If
                        Next
                        ' Keeps the smaller date through CompareTo. With due dates of 12 May and 3
                        ' May, 3 May is returned.
                        If returnVal Is Nothing Then
                            returnVal = biPumpDueBackDate
                        Else
                            If Not IsNothing(biPumpDueBackDate) Then
                                If CType(biPumpDueBackDate, Date).CompareTo(CType(returnVal, Date)) < 0 Then
                                    returnVal = biPumpDueBackDate
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            Return returnVal
        End Get
    End Property

    Public ReadOnly Property CurrentBreastPumpDueBackDate() As Date?
        Get
            Dim returnVal As Date? = Nothing
            ' Relies on CurrentBreastPumpSerializedInventoryItemIssued, so the result is Nothing
            ' once the pump has a non-empty disposition.
            Dim curSerializedInventoryItemHist As cSerializedInventoryItemHistory = CurrentBreastPumpSerializedInventoryItemIssued
            If curSerializedInventoryItemHist IsNot Nothing Then
                ' Reads DueDt.Value, so a matching history entry without a DueDt raises
                ' InvalidOperationException. The time of day is dropped.
                returnVal = curSerializedInventoryItemHist.DueDt.Value.Date
            End If
            Return returnVal
        End Get
    End Property

    Public ReadOnly Property CurrentBreastPumpSerializedInventoryItemIssued() As cSerializedInventoryItemHistory
        Get
            Dim returnval As cSerializedInventoryItemHistory = Nothing
            ' Uses MostRecentBreastPump, which ignores whether the participant is pregnant now,
            ' and scans the backing list _cSerializedInventoryItemHistoryList.
            Dim curBreastPump As cBreastPump = MostRecentBreastPump
            If curBreastPump IsNot Nothing Then
                For Each serializeitemhistory As cSerializedInventoryItemHistory In _cSerializedInventoryItemHistoryList
                    ' The pump's issued id must match the entry, and the pump must have no
                    ' disposition or a Guid.Empty one. Once a real disposition is recorded, this
                    ' returns Nothing.
                    If curBreastPump.SIIHIssued_ID.HasValue AndAlso _
                        curBreastPump.SIIHIssued_ID.Value = serializeitemhistory.ID AndAlso _
                        (Not curBreastPump.SIIHDisposition_ID.HasValue OrElse _
                         (curBreastPump.SIIHDisposition_ID.HasValue AndAlso curBreastPump.SIIHDisposition_ID.Value.Equals(Guid.Empty))) Then
                        returnval = serializeitemhistory
                        Exit For
                    End If
                Next
            End If
            Return returnval
        End Get
    End Property

    Public ReadOnly Property CurrentBreastPumpSerializedInventoryItemDisposition() As cSerializedInventoryItemHistory
        Get
            Dim returnval As cSerializedInventoryItemHistory = Nothing
            ' Mirror of the issued lookup: it returns the history entry whose id equals the pump's
            ' disposition id, taking the first match.
            Dim curBreastPump As cBreastPump = MostRecentBreastPump
            If curBreastPump IsNot Nothing Then
                For Each serializeitemhistory As cSerializedInventoryItemHistory In _cSerializedInventoryItemHistoryList
                    If curBreastPump.SIIHDisposition_ID.HasValue AndAlso _
                             curBreastPump.SIIHDisposition_ID.Value = serializeitemhistory.ID Then
                        returnval = serializeitemhistory
                        Exit For
                    End If
                Next
            End If
            Return returnval
        End Get
    End Property

    Public ReadOnly Property CurrentParticipantIncFamily() As cParticipantIncFamily
        Get
            ' Selects by InsertDt using the full timestamp as the threshold. After the descending
            ' sort, only entries equal to the newest InsertDt are accepted.
            Dim returnVal As cParticipantIncFamily = Nothing
            Dim latestInsertDt As Date? = Nothing
            Dim sortedList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantIncFamily)()
            sortedList.AddRange(cParticipantIncFamilyList)
            sortedList.SortList("InsertDt", System.ComponentModel.ListSortDirection.Descending)
            For Each part In sortedList
                If Not latestInsertDt.HasValue Then
                    latestInsertDt = part.InsertDt
                End If
                ' With no returnVal guard, ties on the newest InsertDt resolve to the last one in
                ' sorted order. An empty list gives Nothing.
                If part.InsertDt >= latestInsertDt Then
                    returnVal = part
                    latestInsertDt = part.InsertDt
                End If
            Next
            Return returnVal
        End Get
    End Property


#End Region


End Class
