Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

Partial Public Class cParticipant
    Inherits TALMEBEX.Infrastructure.[Interface].BusinessEntities.cWICBusinessObject

#Region " Helpers "

    ''' <summary>
    ''' Returns True only when this participant is neither new nor changed and every child
    ''' record also proved unchanged. As a side effect it prunes every child list below, so only
    ''' records that need saving stay. A True result also means every active and deleted list
    ''' checked here is now empty, because any record left behind sets the result to False.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        ' Assume everything is unchanged until found otherwise. Start by checking this object.
        Dim olngUnchangedCount As Boolean = Not (isNew OrElse isChanged)

        ' One index is shared by every pass below, so each pass must set it back to zero
        ' before it starts.
        Dim x As Integer

        ' The own-state check above does not stop the pruning. Child lists are pruned even
        ' when this participant is new or changed, so a save sends only the children that need
        ' it.
        x = 0
        ' Count is read again on every test because RemoveAt shrinks the list. On an empty
        ' list Count - 1 is -1 and the body never runs.
        Do While x <= _cApplicationList.Count - 1
            ' The child's own RemoveUnchanged prunes that child's lists before it answers, so
            ' the whole tree below is trimmed in one call. True means the child and everything
            ' under it need no save.
            If _cApplicationList(x).RemoveUnchanged() Then
                ' This cApplication is not changed. Remove it.
                Dim o As cApplication = _cApplicationList(x)
                ' The reference is taken first so the record can still be disposed once it is
                ' out of the list. Removal comes before Dispose, so the list never holds a
                ' disposed record.
                _cApplicationList.RemoveAt(x)
                ' Only records taken out of a list are disposed. Records that stay are left
                ' untouched for the save.
                o.Dispose()
            Else
                ' x moves on only when a record is kept. After RemoveAt the next record slides
                ' into slot x, so advancing there too would skip it. Example: [A unchanged, B
                ' changed, C unchanged]. A is removed at x = 0, B moves to 0 and is kept, and
                ' x becomes 1. C, now at 1, is removed. The list ends as [B] and the result is
                ' False.
                x += 1
                ' A cApplication with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        ' Deleted records are judged by isNew alone. Their own RemoveUnchanged is not called,
        ' so their child lists are left as they are.
        x = 0
        Do While x <= _cApplicationDeletedList.Count - 1
            ' A new record was never stored, so its deletion needs no work at save time. It is
            ' dropped here together with the deletion.
            If _cApplicationDeletedList(x).isNew Then
                ' This cApplication is not changed. Remove it.
                Dim o As cApplication = _cApplicationDeletedList(x)
                _cApplicationDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                ' A deleted record that is not new stands for a stored record that still has
                ' to be deleted. It stays and counts as a change.
                x += 1
                ' A cApplication with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' The reset is needed because the previous pass leaves x equal to the number of
        ' cApplication records it kept. Without it this pass would start part way into the
        ' cBloodWork list.
        x = 0
        Do While x <= _cBloodWorkList.Count - 1
            If _cBloodWorkList(x).RemoveUnchanged() Then
                ' This cBloodWork is not changed. Remove it.
                Dim o As cBloodWork = _cBloodWorkList(x)
                _cBloodWorkList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cBloodWork with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        ' Same rule as the other deleted lists: new cBloodWork deletions vanish, and stored
        ' ones stay and make the result False.
        x = 0
        Do While x <= _cBloodWorkDeletedList.Count - 1
            If _cBloodWorkDeletedList(x).isNew Then
                ' This cBloodWork is not changed. Remove it.
                Dim o As cBloodWork = _cBloodWorkDeletedList(x)
                _cBloodWorkDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cBloodWork with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cRiskHeader records follow the same pattern. A record is removed and disposed only
        ' when its own RemoveUnchanged returns True.
        x = 0
        Do While x <= _cRiskHeaderList.Count - 1
            If _cRiskHeaderList(x).RemoveUnchanged() Then
                ' This cRiskHeader is not changed. Remove it.
                Dim o As cRiskHeader = _cRiskHeaderList(x)
                _cRiskHeaderList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cRiskHeader with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        ' A stored cRiskHeader in the deleted list keeps the result False even when every
        ' active cRiskHeader was unchanged.
        x = 0
        Do While x <= _cRiskHeaderDeletedList.Count - 1
            If _cRiskHeaderDeletedList(x).isNew Then
                ' This cRiskHeader is not changed. Remove it.
                Dim o As cRiskHeader = _cRiskHeaderDeletedList(x)
                _cRiskHeaderDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cRiskHeader with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' Any cParticipantViolation that stays in the list means the participant needs saving,
        ' so the result can no longer be True.
        x = 0
        Do While x <= _cParticipantViolationList.Count - 1
            If _cParticipantViolationList(x).RemoveUnchanged() Then
                ' This cParticipantViolation is not changed. Remove it.
                Dim o As cParticipantViolation = _cParticipantViolationList(x)
                _cParticipantViolationList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantViolation with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        ' Each deleted list has its own pass after the active list of the same type. The two
        ' lists are pruned independently.
        x = 0
        Do While x <= _cParticipantViolationDeletedList.Count - 1
            If _cParticipantViolationDeletedList(x).isNew Then
                ' This cParticipantViolation is not changed. Remove it.
                Dim o As cParticipantViolation = _cParticipantViolationDeletedList(x)
                _cParticipantViolationDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantViolation with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantType records: x starts again at zero. It advances only past kept
        ' records, so the loop ends when x reaches the shrunken Count.
        x = 0
        Do While x <= _cParticipantTypeList.Count - 1
            If _cParticipantTypeList(x).RemoveUnchanged() Then
                ' This cParticipantType is not changed. Remove it.
                Dim o As cParticipantType = _cParticipantTypeList(x)
                _cParticipantTypeList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantType with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        ' The result flag only ever moves from True to False. Passes like this one can clear
        ' records but never make the result True again.
        x = 0
        Do While x <= _cParticipantTypeDeletedList.Count - 1
            If _cParticipantTypeDeletedList(x).isNew Then
                ' This cParticipantType is not changed. Remove it.
                Dim o As cParticipantType = _cParticipantTypeDeletedList(x)
                _cParticipantTypeDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantType with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cComment records are pruned through their own RemoveUnchanged. A comment that
        ' reports a change stays and sets the result to False.
        x = 0
        Do While x <= _cCommentList.Count - 1
            If _cCommentList(x).RemoveUnchanged() Then
                ' This cComment is not changed. Remove it.
                Dim o As cComment = _cCommentList(x)
                _cCommentList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cComment with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        ' New cComment records in the deleted list need no action at save time and are
        ' discarded here.
        x = 0
        Do While x <= _cCommentDeletedList.Count - 1
            If _cCommentDeletedList(x).isNew Then
                ' This cComment is not changed. Remove it.
                Dim o As cComment = _cCommentDeletedList(x)
                _cCommentDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cComment with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantRetrieval records follow the same remove-or-advance rule. Removing and
        ' advancing in the same step would skip the record that moves into slot x.
        x = 0
        Do While x <= _cParticipantRetrievalList.Count - 1
            If _cParticipantRetrievalList(x).RemoveUnchanged() Then
                ' This cParticipantRetrieval is not changed. Remove it.
                Dim o As cParticipantRetrieval = _cParticipantRetrievalList(x)
                _cParticipantRetrievalList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantRetrieval with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        ' Stored cParticipantRetrieval deletions are kept so the save can remove them.
        Do While x <= _cParticipantRetrievalDeletedList.Count - 1
            If _cParticipantRetrievalDeletedList(x).isNew Then
                ' This cParticipantRetrieval is not changed. Remove it.
                Dim o As cParticipantRetrieval = _cParticipantRetrievalDeletedList(x)
                _cParticipantRetrievalDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantRetrieval with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantRace records are pruned the same way. A list where every record is
        ' unchanged ends empty.
        x = 0
        Do While x <= _cParticipantRaceList.Count - 1
            If _cParticipantRaceList(x).RemoveUnchanged() Then
                ' This cParticipantRace is not changed. Remove it.
                Dim o As cParticipantRace = _cParticipantRaceList(x)
                _cParticipantRaceList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantRace with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cParticipantRaceDeletedList.Count - 1
            If _cParticipantRaceDeletedList(x).isNew Then
                ' This cParticipantRace is not changed. Remove it.
                Dim o As cParticipantRace = _cParticipantRaceDeletedList(x)
                _cParticipantRaceDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantRace with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantWaitlist records: reset x first, because the previous pass left it at
        ' that list's kept count.
        x = 0
        Do While x <= _cParticipantWaitlistList.Count - 1
            If _cParticipantWaitlistList(x).RemoveUnchanged() Then
                ' This cParticipantWaitlist is not changed. Remove it.
                Dim o As cParticipantWaitlist = _cParticipantWaitlistList(x)
                _cParticipantWaitlistList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantWaitlist with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cParticipantWaitlistDeletedList.Count - 1
            If _cParticipantWaitlistDeletedList(x).isNew Then
                ' This cParticipantWaitlist is not changed. Remove it.
                Dim o As cParticipantWaitlist = _cParticipantWaitlistDeletedList(x)
                _cParticipantWaitlistDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantWaitlist with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantIncFamily records are trimmed, and through their own RemoveUnchanged so
        ' are their children.
        x = 0
        Do While x <= _cParticipantIncFamilyList.Count - 1
            If _cParticipantIncFamilyList(x).RemoveUnchanged() Then
                ' This cParticipantIncFamily is not changed. Remove it.
                Dim o As cParticipantIncFamily = _cParticipantIncFamilyList(x)
                _cParticipantIncFamilyList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantIncFamily with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cParticipantIncFamilyDeletedList.Count - 1
            If _cParticipantIncFamilyDeletedList(x).isNew Then
                ' This cParticipantIncFamily is not changed. Remove it.
                Dim o As cParticipantIncFamily = _cParticipantIncFamilyDeletedList(x)
                _cParticipantIncFamilyDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantIncFamily with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cFI records: a record that reports changes stays in the list along with its
        ' remaining changed children.
        x = 0
        Do While x <= _cFIList.Count - 1
            If _cFIList(x).RemoveUnchanged() Then
                ' This cFI is not changed. Remove it.
                Dim o As cFI = _cFIList(x)
                _cFIList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cFI with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cFIDeletedList.Count - 1
            If _cFIDeletedList(x).isNew Then
                ' This cFI is not changed. Remove it.
                Dim o As cFI = _cFIDeletedList(x)
                _cFIDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cFI with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantCarePlan records are checked and removed the same way. Only an unchanged
        ' result lets a record go.
        x = 0
        Do While x <= _cParticipantCarePlanList.Count - 1
            If _cParticipantCarePlanList(x).RemoveUnchanged() Then
                ' This cParticipantCarePlan is not changed. Remove it.
                Dim o As cParticipantCarePlan = _cParticipantCarePlanList(x)
                _cParticipantCarePlanList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantCarePlan with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cParticipantCarePlanDeletedList.Count - 1
            If _cParticipantCarePlanDeletedList(x).isNew Then
                ' This cParticipantCarePlan is not changed. Remove it.
                Dim o As cParticipantCarePlan = _cParticipantCarePlanDeletedList(x)
                _cParticipantCarePlanDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantCarePlan with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cPregnancy records: the pass runs even when earlier lists already set the result to
        ' False, so this list is still pruned.
        x = 0
        Do While x <= _cPregnancyList.Count - 1
            If _cPregnancyList(x).RemoveUnchanged() Then
                ' This cPregnancy is not changed. Remove it.
                Dim o As cPregnancy = _cPregnancyList(x)
                _cPregnancyList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cPregnancy with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cPregnancyDeletedList.Count - 1
            If _cPregnancyDeletedList(x).isNew Then
                ' This cPregnancy is not changed. Remove it.
                Dim o As cPregnancy = _cPregnancyDeletedList(x)
                _cPregnancyDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cPregnancy with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cCompletedNtrEd records follow the same pattern. An empty list leaves the result as
        ' it was.
        x = 0
        Do While x <= _cCompletedNtrEdList.Count - 1
            If _cCompletedNtrEdList(x).RemoveUnchanged() Then
                ' This cCompletedNtrEd is not changed. Remove it.
                Dim o As cCompletedNtrEd = _cCompletedNtrEdList(x)
                _cCompletedNtrEdList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cCompletedNtrEd with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cCompletedNtrEdDeletedList.Count - 1
            If _cCompletedNtrEdDeletedList(x).isNew Then
                ' This cCompletedNtrEd is not changed. Remove it.
                Dim o As cCompletedNtrEd = _cCompletedNtrEdDeletedList(x)
                _cCompletedNtrEdDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cCompletedNtrEd with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cFCPNutritionEducation records: unchanged ones are removed and disposed, and changed
        ' ones are kept for the save.
        x = 0
        Do While x <= _cFCPNutritionEducationList.Count - 1
            If _cFCPNutritionEducationList(x).RemoveUnchanged() Then
                ' This cFCPNutritionEducation is not changed. Remove it.
                Dim o As cFCPNutritionEducation = _cFCPNutritionEducationList(x)
                _cFCPNutritionEducationList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cFCPNutritionEducation with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cFCPNutritionEducationDeletedList.Count - 1
            If _cFCPNutritionEducationDeletedList(x).isNew Then
                ' This cFCPNutritionEducation is not changed. Remove it.
                Dim o As cFCPNutritionEducation = _cFCPNutritionEducationDeletedList(x)
                _cFCPNutritionEducationDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cFCPNutritionEducation with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantBenefitRestriction records are pruned the same way. x must not advance
        ' after a removal.
        x = 0
        Do While x <= _cParticipantBenefitRestrictionList.Count - 1
            If _cParticipantBenefitRestrictionList(x).RemoveUnchanged() Then
                ' This cParticipantBenefitRestriction is not changed. Remove it.
                Dim o As cParticipantBenefitRestriction = _cParticipantBenefitRestrictionList(x)
                _cParticipantBenefitRestrictionList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantBenefitRestriction with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cParticipantBenefitRestrictionDeletedList.Count - 1
            If _cParticipantBenefitRestrictionDeletedList(x).isNew Then
                ' This cParticipantBenefitRestriction is not changed. Remove it.
                Dim o As cParticipantBenefitRestriction = _cParticipantBenefitRestrictionDeletedList(x)
                _cParticipantBenefitRestrictionDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantBenefitRestriction with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantHearing records: reset the shared index before walking this list.
        x = 0
        Do While x <= _cParticipantHearingList.Count - 1
            If _cParticipantHearingList(x).RemoveUnchanged() Then
                ' This cParticipantHearing is not changed. Remove it.
                Dim o As cParticipantHearing = _cParticipantHearingList(x)
                _cParticipantHearingList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantHearing with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cParticipantHearingDeletedList.Count - 1
            If _cParticipantHearingDeletedList(x).isNew Then
                ' This cParticipantHearing is not changed. Remove it.
                Dim o As cParticipantHearing = _cParticipantHearingDeletedList(x)
                _cParticipantHearingDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantHearing with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantReferral records: a kept record means this participant still needs
        ' saving.
        x = 0
        Do While x <= _cParticipantReferralList.Count - 1
            If _cParticipantReferralList(x).RemoveUnchanged() Then
                ' This cParticipantReferral is not changed. Remove it.
                Dim o As cParticipantReferral = _cParticipantReferralList(x)
                _cParticipantReferralList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantReferral with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cParticipantReferralDeletedList.Count - 1
            If _cParticipantReferralDeletedList(x).isNew Then
                ' This cParticipantReferral is not changed. Remove it.
                Dim o As cParticipantReferral = _cParticipantReferralDeletedList(x)
                _cParticipantReferralDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantReferral with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantRX records follow the same remove-or-advance loop.
        x = 0
        Do While x <= _cParticipantRXList.Count - 1
            If _cParticipantRXList(x).RemoveUnchanged() Then
                ' This cParticipantRX is not changed. Remove it.
                Dim o As cParticipantRX = _cParticipantRXList(x)
                _cParticipantRXList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantRX with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cParticipantRXDeletedList.Count - 1
            If _cParticipantRXDeletedList(x).isNew Then
                ' This cParticipantRX is not changed. Remove it.
                Dim o As cParticipantRX = _cParticipantRXDeletedList(x)
                _cParticipantRXDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantRX with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantSanction records are pruned through their own RemoveUnchanged before
        ' their state is judged here.
        x = 0
        Do While x <= _cParticipantSanctionList.Count - 1
            If _cParticipantSanctionList(x).RemoveUnchanged() Then
                ' This cParticipantSanction is not changed. Remove it.
                Dim o As cParticipantSanction = _cParticipantSanctionList(x)
                _cParticipantSanctionList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantSanction with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cParticipantSanctionDeletedList.Count - 1
            If _cParticipantSanctionDeletedList(x).isNew Then
                ' This cParticipantSanction is not changed. Remove it.
                Dim o As cParticipantSanction = _cParticipantSanctionDeletedList(x)
                _cParticipantSanctionDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantSanction with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cSerializedInventoryItemHistory records are treated like every other child list.
        ' Unchanged ones are dropped before the save.
        x = 0
        Do While x <= _cSerializedInventoryItemHistoryList.Count - 1
            If _cSerializedInventoryItemHistoryList(x).RemoveUnchanged() Then
                ' This cSerializedInventoryItemHistory is not changed. Remove it.
                Dim o As cSerializedInventoryItemHistory = _cSerializedInventoryItemHistoryList(x)
                _cSerializedInventoryItemHistoryList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cSerializedInventoryItemHistory with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cSerializedInventoryItemHistoryDeletedList.Count - 1
            If _cSerializedInventoryItemHistoryDeletedList(x).isNew Then
                ' This cSerializedInventoryItemHistory is not changed. Remove it.
                Dim o As cSerializedInventoryItemHistory = _cSerializedInventoryItemHistoryDeletedList(x)
                _cSerializedInventoryItemHistoryDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cSerializedInventoryItemHistory with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cAdjunctEligibility records: the shared index is reset so the pass starts at the
        ' first record.
        x = 0
        Do While x <= _cAdjunctEligibilityList.Count - 1
            If _cAdjunctEligibilityList(x).RemoveUnchanged() Then
                ' This cAdjunctEligibility is not changed. Remove it.
                Dim o As cAdjunctEligibility = _cAdjunctEligibilityList(x)
                _cAdjunctEligibilityList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cAdjunctEligibility with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cAdjunctEligibilityDeletedList.Count - 1
            If _cAdjunctEligibilityDeletedList(x).isNew Then
                ' This cAdjunctEligibility is not changed. Remove it.
                Dim o As cAdjunctEligibility = _cAdjunctEligibilityDeletedList(x)
                _cAdjunctEligibilityDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cAdjunctEligibility with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantIdentity records are checked one by one. Only unchanged ones are
        ' removed.
        x = 0
        Do While x <= _cParticipantIdentityList.Count - 1
            If _cParticipantIdentityList(x).RemoveUnchanged() Then
                ' This cParticipantIdentity is not changed. Remove it.
                Dim o As cParticipantIdentity = _cParticipantIdentityList(x)
                _cParticipantIdentityList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantIdentity with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cParticipantIdentityDeletedList.Count - 1
            If _cParticipantIdentityDeletedList(x).isNew Then
                ' This cParticipantIdentity is not changed. Remove it.
                Dim o As cParticipantIdentity = _cParticipantIdentityDeletedList(x)
                _cParticipantIdentityDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantIdentity with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cReturnedFormula records follow the same rule. A changed record stays and sets the
        ' result to False.
        x = 0
        Do While x <= _cReturnedFormulaList.Count - 1
            If _cReturnedFormulaList(x).RemoveUnchanged() Then
                ' This cReturnedFormula is not changed. Remove it.
                Dim o As cReturnedFormula = _cReturnedFormulaList(x)
                _cReturnedFormulaList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cReturnedFormula with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cReturnedFormulaDeletedList.Count - 1
            If _cReturnedFormulaDeletedList(x).isNew Then
                ' This cReturnedFormula is not changed. Remove it.
                Dim o As cReturnedFormula = _cReturnedFormulaDeletedList(x)
                _cReturnedFormulaDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cReturnedFormula with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantEBTIssuance records are pruned the same way. Their own children are
        ' trimmed by their RemoveUnchanged.
        x = 0
        Do While x <= _cParticipantEBTIssuanceList.Count - 1
            If _cParticipantEBTIssuanceList(x).RemoveUnchanged() Then
                ' This cParticipantEBTIssuance is not changed. Remove it.
                Dim o As cParticipantEBTIssuance = _cParticipantEBTIssuanceList(x)
                _cParticipantEBTIssuanceList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantEBTIssuance with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cParticipantEBTIssuanceDeletedList.Count - 1
            If _cParticipantEBTIssuanceDeletedList(x).isNew Then
                ' This cParticipantEBTIssuance is not changed. Remove it.
                Dim o As cParticipantEBTIssuance = _cParticipantEBTIssuanceDeletedList(x)
                _cParticipantEBTIssuanceDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantEBTIssuance with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantSurvey records: reset x, then remove or advance for each record.
        x = 0
        Do While x <= _cParticipantSurveyList.Count - 1
            If _cParticipantSurveyList(x).RemoveUnchanged() Then
                ' This cParticipantSurvey is not changed. Remove it.
                Dim o As cParticipantSurvey = _cParticipantSurveyList(x)
                _cParticipantSurveyList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantSurvey with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cParticipantSurveyDeletedList.Count - 1
            If _cParticipantSurveyDeletedList(x).isNew Then
                ' This cParticipantSurvey is not changed. Remove it.
                Dim o As cParticipantSurvey = _cParticipantSurveyDeletedList(x)
                _cParticipantSurveyDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantSurvey with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cFMCheckBook records are pruned like the other lists. Disposal happens only after
        ' removal.
        x = 0
        Do While x <= _cFMCheckBookList.Count - 1
            If _cFMCheckBookList(x).RemoveUnchanged() Then
                ' This cFMCheckBook is not changed. Remove it.
                Dim o As cFMCheckBook = _cFMCheckBookList(x)
                _cFMCheckBookList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cFMCheckBook with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cFMCheckBookDeletedList.Count - 1
            If _cFMCheckBookDeletedList(x).isNew Then
                ' This cFMCheckBook is not changed. Remove it.
                Dim o As cFMCheckBook = _cFMCheckBookDeletedList(x)
                _cFMCheckBookDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cFMCheckBook with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cAnthro records: an unchanged record and its unchanged children are removed
        ' together.
        x = 0
        Do While x <= _cAnthroList.Count - 1
            If _cAnthroList(x).RemoveUnchanged() Then
                ' This cAnthro is not changed. Remove it.
                Dim o As cAnthro = _cAnthroList(x)
                _cAnthroList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cAnthro with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cAnthroDeletedList.Count - 1
            If _cAnthroDeletedList(x).isNew Then
                ' This cAnthro is not changed. Remove it.
                Dim o As cAnthro = _cAnthroDeletedList(x)
                _cAnthroDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cAnthro with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cInterviewChild records follow the same remove-or-advance loop.
        x = 0
        Do While x <= _cInterviewChildList.Count - 1
            If _cInterviewChildList(x).RemoveUnchanged() Then
                ' This cInterviewChild is not changed. Remove it.
                Dim o As cInterviewChild = _cInterviewChildList(x)
                _cInterviewChildList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cInterviewChild with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cInterviewChildDeletedList.Count - 1
            If _cInterviewChildDeletedList(x).isNew Then
                ' This cInterviewChild is not changed. Remove it.
                Dim o As cInterviewChild = _cInterviewChildDeletedList(x)
                _cInterviewChildDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cInterviewChild with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cInterviewInfant records are pruned the same way. A kept record keeps the result
        ' False.
        x = 0
        Do While x <= _cInterviewInfantList.Count - 1
            If _cInterviewInfantList(x).RemoveUnchanged() Then
                ' This cInterviewInfant is not changed. Remove it.
                Dim o As cInterviewInfant = _cInterviewInfantList(x)
                _cInterviewInfantList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cInterviewInfant with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cInterviewInfantDeletedList.Count - 1
            If _cInterviewInfantDeletedList(x).isNew Then
                ' This cInterviewInfant is not changed. Remove it.
                Dim o As cInterviewInfant = _cInterviewInfantDeletedList(x)
                _cInterviewInfantDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cInterviewInfant with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cInterviewPPBF records: the shared index is reset before this pass.
        x = 0
        Do While x <= _cInterviewPPBFList.Count - 1
            If _cInterviewPPBFList(x).RemoveUnchanged() Then
                ' This cInterviewPPBF is not changed. Remove it.
                Dim o As cInterviewPPBF = _cInterviewPPBFList(x)
                _cInterviewPPBFList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cInterviewPPBF with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cInterviewPPBFDeletedList.Count - 1
            If _cInterviewPPBFDeletedList(x).isNew Then
                ' This cInterviewPPBF is not changed. Remove it.
                Dim o As cInterviewPPBF = _cInterviewPPBFDeletedList(x)
                _cInterviewPPBFDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cInterviewPPBF with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cInterviewPregnant records are checked and pruned like the others.
        x = 0
        Do While x <= _cInterviewPregnantList.Count - 1
            If _cInterviewPregnantList(x).RemoveUnchanged() Then
                ' This cInterviewPregnant is not changed. Remove it.
                Dim o As cInterviewPregnant = _cInterviewPregnantList(x)
                _cInterviewPregnantList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cInterviewPregnant with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cInterviewPregnantDeletedList.Count - 1
            If _cInterviewPregnantDeletedList(x).isNew Then
                ' This cInterviewPregnant is not changed. Remove it.
                Dim o As cInterviewPregnant = _cInterviewPregnantDeletedList(x)
                _cInterviewPregnantDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cInterviewPregnant with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cParticipantScannedDocument records follow the same rule. Unchanged ones are removed
        ' and disposed.
        x = 0
        Do While x <= _cParticipantScannedDocumentList.Count - 1
            If _cParticipantScannedDocumentList(x).RemoveUnchanged() Then
                ' This cParticipantScannedDocument is not changed. Remove it.
                Dim o As cParticipantScannedDocument = _cParticipantScannedDocumentList(x)
                _cParticipantScannedDocumentList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantScannedDocument with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cParticipantScannedDocumentDeletedList.Count - 1
            If _cParticipantScannedDocumentDeletedList(x).isNew Then
                ' This cParticipantScannedDocument is not changed. Remove it.
                Dim o As cParticipantScannedDocument = _cParticipantScannedDocumentDeletedList(x)
                _cParticipantScannedDocumentDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cParticipantScannedDocument with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' cBreastfeeding is the last list pruned. After its deleted list, the result reflects
        ' this participant and every list above.
        x = 0
        Do While x <= _cBreastfeedingList.Count - 1
            If _cBreastfeedingList(x).RemoveUnchanged() Then
                ' This cBreastfeeding is not changed. Remove it.
                Dim o As cBreastfeeding = _cBreastfeedingList(x)
                _cBreastfeedingList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cBreastfeeding with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop
        x = 0
        Do While x <= _cBreastfeedingDeletedList.Count - 1
            If _cBreastfeedingDeletedList(x).isNew Then
                ' This cBreastfeeding is not changed. Remove it.
                Dim o As cBreastfeeding = _cBreastfeedingDeletedList(x)
                _cBreastfeedingDeletedList.RemoveAt(x)
                o.Dispose()
            Else
                x += 1
                ' A cBreastfeeding with changes was encountered.
                olngUnchangedCount = False
            End If
        Loop

        ' No pass returns early, so every list is pruned even after the first change is found.
        ' An early exit on False would leave unchanged records in all the later lists.
        Return olngUnchangedCount
    End Function

#End Region

End Class
