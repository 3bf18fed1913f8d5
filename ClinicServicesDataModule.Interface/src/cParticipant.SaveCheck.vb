' Decides whether a participant or any of its child records needs to be written, and exposes four
' pairs of child lists: interviews for PPBF, interviews for pregnant participants, scanned
' documents and breastfeeding records, each with a deleted-item companion. CheckIfSaveNeeded
' starts from the participant's own isNew and isChanged flags, then walks 34 pairs of child
' collections in a fixed order. For each pair it asks the live children for their own
' CheckIfSaveNeeded result, and it treats any non-empty deleted list as pending work. The first
' positive answer ends all further enumeration. The properties read and write the same backing
' fields the check walks, so a list assigned through a setter is the one examined next time.
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Partial Public Class cParticipant
    Inherits cWICBusinessObject

#Region " fields"

    ''' <summary>
    ''' Live PPBF interview children; CheckIfSaveNeeded enumerates this list item by item, so it
    ''' must not be Nothing by the time the check reaches it.
    ''' </summary>
    Public Overridable Property cInterviewPPBFList As ClientList(Of cInterviewPPBF)
        Get
            Return _cInterviewPPBFList
        End Get
        Set(value As ClientList(Of cInterviewPPBF))
            ' Replaces the whole list reference with no check; a Nothing assigned here makes
            ' CheckIfSaveNeeded throw when it reaches this pair while no earlier collection has
            ' reported a change.
            _cInterviewPPBFList = value
        End Set
    End Property

    ''' <summary>
    ''' Only its Count is consulted by CheckIfSaveNeeded: one or more entries forces a save, and the
    ''' entries themselves are never inspected there.
    ''' </summary>
    Public Overridable Property cInterviewPPBFDeletedList As ClientList(Of cInterviewPPBF)
        Get
            Return _cInterviewPPBFDeletedList
        End Get
        Set(value As ClientList(Of cInterviewPPBF))
            _cInterviewPPBFDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Live pregnant-interview children, walked by CheckIfSaveNeeded after the PPBF interview pair.
    ''' </summary>
    Public Overridable Property cInterviewPregnantList As ClientList(Of cInterviewPregnant)
        Get
            Return _cInterviewPregnantList
        End Get
        Set(value As ClientList(Of cInterviewPregnant))
            _cInterviewPregnantList = value
        End Set
    End Property

    ''' <summary>
    ''' Any entry here counts as pending work, even when every live pregnant-interview child reports
    ''' no change.
    ''' </summary>
    Public Overridable Property cInterviewPregnantDeletedList As ClientList(Of cInterviewPregnant)
        Get
            Return _cInterviewPregnantDeletedList
        End Get
        Set(value As ClientList(Of cInterviewPregnant))
            _cInterviewPregnantDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Live scanned-document children, checked second to last.
    ''' </summary>
    Public Overridable Property cParticipantScannedDocumentList As ClientList(Of cParticipantScannedDocument)
        Get
            Return _cParticipantScannedDocumentList
        End Get
        Set(value As ClientList(Of cParticipantScannedDocument))
            _cParticipantScannedDocumentList = value
        End Set
    End Property

    ''' <summary>
    ''' A non-empty deleted list means a save is needed; the contents are not examined.
    ''' </summary>
    Public Overridable Property cParticipantScannedDocumentDeletedList As ClientList(Of cParticipantScannedDocument)
        Get
            Return _cParticipantScannedDocumentDeletedList
        End Get
        Set(value As ClientList(Of cParticipantScannedDocument))
            _cParticipantScannedDocumentDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Live breastfeeding children, the final collection CheckIfSaveNeeded walks.
    ''' </summary>
    Public Overridable Property cBreastfeedingList As ClientList(Of cBreastfeeding)
        Get
            Return _cBreastfeedingList
        End Get
        Set(value As ClientList(Of cBreastfeeding))
            _cBreastfeedingList = value
        End Set
    End Property

    ''' <summary>
    ''' The last condition evaluated. It is reached only when everything before it reported no
    ''' change.
    ''' </summary>
    Public Overridable Property cBreastfeedingDeletedList As ClientList(Of cBreastfeeding)
        Get
            Return _cBreastfeedingDeletedList
        End Get
        Set(value As ClientList(Of cBreastfeeding))
            _cBreastfeedingDeletedList = value
        End Set
    End Property

#End Region

#Region " interface"
    ''' <summary>
    ''' Returns True as soon as any evidence of unsaved work is found. The evidence can be the
    ''' participant being new or changed, a live child whose own CheckIfSaveNeeded is True, or a
    ''' deleted list with at least one entry. Collections are visited in the fixed order below, and
    ''' every later list is skipped once the answer is True.
    ''' </summary>
    Public Overridable Overloads Function CheckIfSaveNeeded() As Boolean
        Dim SaveNeeded As Boolean
        ' The participant's own state is tested first; if it is new or changed, no child
        ' collection is enumerated at all.
        SaveNeeded = isNew OrElse isChanged
        ' Each block enters its loop only while the answer is still False. This is what lets an
        ' earlier True skip every later enumeration.
        If SaveNeeded = False Then
            For Each WICBO As cApplication In _cApplicationList
                ' Overwriting SaveNeeded inside the loop is harmless: the loop is only entered
                ' when the value is False, and it exits on the first True.
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                ' Stops at the first changed child. For example, a change found in the second of
                ' five applications means the last three are never asked.
                If SaveNeeded Then Exit For
            Next
        End If
        ' OrElse short-circuits, so once SaveNeeded is True the deleted list's Count is not read.
        ' A Nothing list past that point is therefore never touched.
        SaveNeeded = SaveNeeded OrElse
                     _cApplicationDeletedList.Count > 0
        ' Blood work is checked next. For example, suppose the participant is unchanged, no
        ' application is changed and the deleted applications list is empty, but the first blood
        ' work child reports True. The loop exits, and every later block skips both its loop and
        ' its Count.
        If SaveNeeded = False Then
            For Each WICBO As cBloodWork In _cBloodWorkList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        ' An empty live list leaves SaveNeeded False, and only this deleted-count test can then
        ' turn it True.
        SaveNeeded = SaveNeeded OrElse
                     _cBloodWorkDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cRiskHeader In _cRiskHeaderList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cRiskHeaderDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantViolation In _cParticipantViolationList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantViolationDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantType In _cParticipantTypeList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantTypeDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cComment In _cCommentList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cCommentDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantRetrieval In _cParticipantRetrievalList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantRetrievalDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantRace In _cParticipantRaceList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantRaceDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantWaitlist In _cParticipantWaitlistList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantWaitlistDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantIncFamily In _cParticipantIncFamilyList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantIncFamilyDeletedList.Count > 0
        ' The same pattern continues for each remaining collection. Any one of them being Nothing
        ' raises an exception only if the check reaches it while SaveNeeded is still False.
        If SaveNeeded = False Then
            For Each WICBO As cFI In _cFIList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cFIDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantCarePlan In _cParticipantCarePlanList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantCarePlanDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cPregnancy In _cPregnancyList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cPregnancyDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cCompletedNtrEd In _cCompletedNtrEdList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cCompletedNtrEdDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cFCPNutritionEducation In _cFCPNutritionEducationList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cFCPNutritionEducationDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantBenefitRestriction In _cParticipantBenefitRestrictionList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantBenefitRestrictionDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantHearing In _cParticipantHearingList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantHearingDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantReferral In _cParticipantReferralList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantReferralDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantRX In _cParticipantRXList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantRXDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantSanction In _cParticipantSanctionList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantSanctionDeletedList.Count > 0
        ' Serialized inventory history follows the same rule as the others: a changed item, or any
        ' deleted entry, forces a save.
        If SaveNeeded = False Then
            For Each WICBO As cSerializedInventoryItemHistory In _cSerializedInventoryItemHistoryList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cSerializedInventoryItemHistoryDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cAdjunctEligibility In _cAdjunctEligibilityList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cAdjunctEligibilityDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantIdentity In _cParticipantIdentityList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantIdentityDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cReturnedFormula In _cReturnedFormulaList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cReturnedFormulaDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantEBTIssuance In _cParticipantEBTIssuanceList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantEBTIssuanceDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cParticipantSurvey In _cParticipantSurveyList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantSurveyDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cFMCheckBook In _cFMCheckBookList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cFMCheckBookDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cAnthro In _cAnthroList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cAnthroDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cInterviewChild In _cInterviewChildList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cInterviewChildDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cInterviewInfant In _cInterviewInfantList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cInterviewInfantDeletedList.Count > 0
        ' PPBF interviews exposed by the property above are walked here, through the same backing
        ' field the getter returns.
        If SaveNeeded = False Then
            For Each WICBO As cInterviewPPBF In _cInterviewPPBFList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        ' A PPBF interview removed from the live list and kept in the deleted list is enough on
        ' its own to require a save.
        SaveNeeded = SaveNeeded OrElse
                     _cInterviewPPBFDeletedList.Count > 0
        If SaveNeeded = False Then
            For Each WICBO As cInterviewPregnant In _cInterviewPregnantList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cInterviewPregnantDeletedList.Count > 0
        ' Scanned documents are checked only after all interview collections have come back
        ' unchanged.
        If SaveNeeded = False Then
            For Each WICBO As cParticipantScannedDocument In _cParticipantScannedDocumentList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cParticipantScannedDocumentDeletedList.Count > 0
        ' Breastfeeding records are the last collection, so a change here is found only after
        ' every earlier collection has been fully enumerated.
        If SaveNeeded = False Then
            For Each WICBO As cBreastfeeding In _cBreastfeedingList
                SaveNeeded = WICBO.CheckIfSaveNeeded()
                If SaveNeeded Then Exit For
            Next
        End If
        SaveNeeded = SaveNeeded OrElse
                     _cBreastfeedingDeletedList.Count > 0
        ' False means that the participant, each of the 34 live child collections and each deleted
        ' list all showed no pending work; True means at least one did.
        Return SaveNeeded
    End Function

#End Region

End Class
