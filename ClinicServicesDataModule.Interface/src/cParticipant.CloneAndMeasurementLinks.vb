' CloneMe builds a new cParticipant that copies every scalar member of this one and fills each of
' its child lists with clones of this participant's child objects. The four Link methods below
' share one pattern, each over its own collection. Each sorts the collection by the CollectedDt of
' each entry's Anthro. It then walks the collection once, giving each entry its predecessor's
' Anthro and percentiles and giving the predecessor this entry's percentiles. The links only cover
' the entries present when a method runs, so entries added later stay unlinked until that method
' runs again.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.DataModule
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions

Partial Public Class cParticipant
    Inherits TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject

#Region "Clone Me"
    ''' <summary>
    ''' Values are read from the underscore-prefixed members of the source and written to the
    ''' members without the underscore on the new object.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipant
        Dim newParticipant = New cParticipant()
        ' The ID is copied, not cleared, so the clone carries the same identity as the source
        ' rather than standing for a new participant.
        newParticipant.ID = Me._ID
        newParticipant.FMem_ID = Me._FMem_ID
        newParticipant.SexCd = Me._SexCd
        newParticipant.HispanicIn = Me._HispanicIn
        newParticipant.FosterChildIn = Me._FosterChildIn
        newParticipant.FIIssuanceCd = Me._FIIssuanceCd
        newParticipant.FMEligibleIn = Me._FMEligibleIn
        newParticipant.MomPart_ID = Me._MomPart_ID
        newParticipant.MomFullName = Me._MomFullName
        newParticipant.MiscarriageIn = Me._MiscarriageIn
        newParticipant.InsertStfpID = Me._InsertStfpID
        newParticipant.InsertDt = Me._InsertDt
        newParticipant.ModifyStfpID = Me._ModifyStfpID
        newParticipant.ModifyDt = Me._ModifyDt
        newParticipant.ChildCertificationIn = Me._ChildCertificationIn
        ' All three members for this date (plain, AsSaved and Date) are copied together, as they
        ' are for each later date, so the clone matches the source in each form.
        newParticipant.FosterChildDt = Me._FosterChildDt
        newParticipant.FosterChildDtAsSaved = Me._FosterChildDtAsSaved
        newParticipant.FosterChildDtDate = Me._FosterChildDtDate
        newParticipant.FosterChildChangeDt = Me._FosterChildChangeDt
        newParticipant.FosterChildChangeDtAsSaved = Me._FosterChildChangeDtAsSaved
        newParticipant.FosterChildChangeDtDate = Me._FosterChildChangeDtDate
        newParticipant.ChildCertificationDt = Me._ChildCertificationDt
        newParticipant.ChildCertificationDtAsSaved = Me._ChildCertificationDtAsSaved
        newParticipant.ChildCertificationDtDate = Me._ChildCertificationDtDate
        newParticipant.ExpectedBirthDt = Me._ExpectedBirthDt
        newParticipant.ExpectedBirthDtAsSaved = Me._ExpectedBirthDtAsSaved
        newParticipant.ExpectedBirthDtDate = Me._ExpectedBirthDtDate
        newParticipant.OtherGender = Me._OtherGender
        newParticipant.OrientationCd = Me._OrientationCd
        newParticipant.OtherOrientation = Me._OtherOrientation
        newParticipant.MENAIn = Me._MENAIn
        '******** Child Lists ********'
        For Each thisApp In Me._cApplicationList
            newParticipant.cApplicationList.Add(thisApp.CloneMe())
        Next
        For Each thisDocument In Me._cBloodWorkList
            newParticipant.cBloodWorkList.Add(thisDocument.CloneMe())
        Next
        For Each thisDocument In Me._cRiskHeaderList
            newParticipant.cRiskHeaderList.Add(thisDocument.CloneMe())
        Next
        For Each thisParticipantViolation In Me._cParticipantViolationList
            newParticipant.cParticipantViolationList.Add(thisParticipantViolation.CloneMe())
        Next
        For Each thisParticipantType In Me._cParticipantTypeList
            newParticipant.cParticipantTypeList.Add(thisParticipantType.CloneMe())
        Next
        For Each thisDocument In Me._cCommentList
            newParticipant.cCommentList.Add(thisDocument.CloneMe())
        Next
        For Each thisDocument In Me._cParticipantRetrievalList
            newParticipant.cParticipantRetrievalList.Add(thisDocument.CloneMe())
        Next
        ' Loop variable names differ from list to list but carry no meaning. Every loop does the
        ' same clone-and-add step.
        For Each thisPR In Me._cParticipantRaceList
            newParticipant.cParticipantRaceList.Add(thisPR.CloneMe())
        Next
        For Each thisPW In Me._cParticipantWaitlistList
            newParticipant.cParticipantWaitlistList.Add(thisPW.CloneMe())
        Next
        For Each thisDocument In Me._cParticipantIncFamilyList
            newParticipant.cParticipantIncFamilyList.Add(thisDocument.CloneMe())
        Next
        For Each thisFI In Me._cFIList
            newParticipant.cFIList.Add(thisFI.CloneMe())
        Next
        For Each changeObject In Me._cParticipantCarePlanList
            newParticipant.cParticipantCarePlanList.Add(changeObject.CloneMe())
        Next
        For Each changeObject In Me._cPregnancyList
            newParticipant.cPregnancyList.Add(changeObject.CloneMe())
        Next
        For Each changeObject In Me._cCompletedNtrEdList
            newParticipant.cCompletedNtrEdList.Add(changeObject.CloneMe())
        Next
        For Each changeObject In Me._cFCPNutritionEducationList
            newParticipant.cFCPNutritionEducationList.Add(changeObject.CloneMe())
        Next
        For Each changeObject In Me._cParticipantBenefitRestrictionList
            newParticipant.cParticipantBenefitRestrictionList.Add(changeObject.CloneMe())
        Next
        For Each changeObject In Me._cParticipantHearingList
            newParticipant.cParticipantHearingList.Add(changeObject.CloneMe())
        Next
        For Each changeObject In Me._cParticipantReferralList
            newParticipant.cParticipantReferralList.Add(changeObject.CloneMe())
        Next
        For Each changeObject In Me._cParticipantRXList
            newParticipant.cParticipantRXList.Add(changeObject.CloneMe())
        Next
        For Each changeObject In Me._cParticipantSanctionList
            newParticipant.cParticipantSanctionList.Add(changeObject.CloneMe())
        Next
        For Each thisHistory In Me._cSerializedInventoryItemHistoryList
            newParticipant.cSerializedInventoryItemHistoryList.Add(thisHistory.CloneMe())
        Next
        For Each thisAdjunctEligibility In Me._cAdjunctEligibilityList
            newParticipant.cAdjunctEligibilityList.Add(thisAdjunctEligibility.CloneMe())
        Next
        For Each changeObject In Me._cParticipantIdentityList
            newParticipant.cParticipantIdentityList.Add(changeObject.CloneMe())
        Next
        For Each changeObject In Me._cReturnedFormulaList
            newParticipant.cReturnedFormulaList.Add(changeObject.CloneMe())
        Next
        For Each rpt In Me._cParticipantEBTIssuanceList
            newParticipant.cParticipantEBTIssuanceList.Add(rpt.CloneMe())
        Next
        For Each thisSurvey In Me._cParticipantSurveyList
            newParticipant.cParticipantSurveyList.Add(thisSurvey.CloneMe())
        Next
        For Each thisCheckBook In Me._cFMCheckBookList
            newParticipant.cFMCheckBookList.Add(thisCheckBook.CloneMe())
        Next
        For Each thisAnthro In Me._cAnthroList
            newParticipant.cAnthroList.Add(thisAnthro.CloneMe())
        Next
        For Each thisInterviewChild In Me._cInterviewChildList
            newParticipant.cInterviewChildList.Add(thisInterviewChild.CloneMe())
        Next
        For Each thisInterviewInfant In Me._cInterviewInfantList
            newParticipant.cInterviewInfantList.Add(thisInterviewInfant.CloneMe())
        Next
        For Each thisInterviewPPBF In Me._cInterviewPPBFList
            newParticipant.cInterviewPPBFList.Add(thisInterviewPPBF.CloneMe())
        Next
        For Each thisInterviewPregnant In Me._cInterviewPregnantList
            newParticipant.cInterviewPregnantList.Add(thisInterviewPregnant.CloneMe())
        Next
        For Each thisScannedDocument In Me._cParticipantScannedDocumentList
            newParticipant.cParticipantScannedDocumentList.Add(thisScannedDocument.CloneMe())
        Next
        For Each thisBreastfeeding In Me._cBreastfeedingList
            newParticipant.cBreastfeedingList.Add(thisBreastfeeding.CloneMe())
        Next

        ' Only the new object is changed. The source participant and its lists are left untouched.
        Return newParticipant
    End Function
#End Region

#Region "Measurement Links"
    ''' <summary>
    ''' Chains the weight-for-age entries in time order. For example, take entries A, B and C
    ''' collected on days 1, 3 and 2. Sorting gives A, C, B. C then gets A's Anthro and percentiles
    ''' as its Prev values, and B gets C's. A gets C's percentiles as its Next values, and C gets
    ''' B's.
    ''' </summary>
    Private Sub LinkWeightAges()
        ' OrderBy is a stable sort, so entries with equal CollectedDt keep their existing relative
        ' order. Every entry needs a non-null Anthro, or the key selector throws.
        Dim sortedList = WeightAges.OrderBy(Function(thisWtAge) thisWtAge.Anthro.CollectedDt)
        ' The collection itself is reordered, not just a local copy, so the loop below and any
        ' later reader see entries in collection order.
        WeightAges.ReplaceRange(sortedList)
        ' Starting from Nothing means the first entry gets no Prev values. Its Prev members keep
        ' whatever they held before.
        Dim prevWtAge As Custom.WeightAge = Nothing
        ' An empty collection does nothing. A single entry is visited but linked to nothing. The
        ' last entry's Next members are never set, so they keep earlier values.
        For Each thisWeightAge As Custom.WeightAge In WeightAges
            With thisWeightAge
                If prevWtAge IsNot Nothing Then
                    ' The predecessor's Next values can only be filled once its successor is
                    ' reached, so each link is written from the later entry back to the earlier
                    ' one.
                    prevWtAge.NextPercentile = .UnadjustedPercentile
                    prevWtAge.NextAdjustedPercentile = .AdjustedPercentile
                    ' Both the unadjusted and the adjusted percentile are carried across, so
                    ' consumers can compare either kind against the neighboring measurement.
                    .PrevAnthro = prevWtAge.Anthro
                    .PrevPercentile = prevWtAge.UnadjustedPercentile
                    .PrevAdjustedPercentile = prevWtAge.AdjustedPercentile
                End If
                ' The current entry becomes the predecessor only after its own links are set, so
                ' each entry is linked only to its immediate neighbors.
                prevWtAge = thisWeightAge
            End With
        Next
    End Sub

    ''' <summary>
    ''' Runs the same sort-and-link pass as LinkWeightAges over HeightAges. The same rules hold: a
    ''' stable sort by Anthro.CollectedDt, no Prev values on the first entry and no Next values on
    ''' the last.
    ''' </summary>
    Private Sub LinkHeightAges()
        Dim sortedList = HeightAges.OrderBy(Function(thisHtAge) thisHtAge.Anthro.CollectedDt)
        HeightAges.ReplaceRange(sortedList)
        Dim prevHtAge As Custom.HeightAge = Nothing
        ' Each link here only changes members on the HeightAge entries. The Anthro objects
        ' themselves are shared by reference, not altered.
        For Each thisHeightAge As Custom.HeightAge In HeightAges
            With thisHeightAge
                If prevHtAge IsNot Nothing Then
                    prevHtAge.NextPercentile = .UnadjustedPercentile
                    prevHtAge.NextAdjustedPercentile = .AdjustedPercentile
                    .PrevAnthro = prevHtAge.Anthro
                    .PrevPercentile = prevHtAge.UnadjustedPercentile
                    .PrevAdjustedPercentile = prevHtAge.AdjustedPercentile
                End If
                prevHtAge = thisHeightAge
            End With
        Next
    End Sub

    ''' <summary>
    ''' Runs the same sort-and-link pass over WeightHeights. This ordering is independent of the
    ''' other collections, so each Link method can run on its own.
    ''' </summary>
    Private Sub LinkWeightHeights()
        Dim sortedList = WeightHeights.OrderBy(Function(thiswtHt) thiswtHt.Anthro.CollectedDt)
        WeightHeights.ReplaceRange(sortedList)
        Dim prevWtHt As Custom.WeightHeight = Nothing
        For Each thisWeightHeight As Custom.WeightHeight In WeightHeights
            With thisWeightHeight
                ' Only the entry directly before the current one is linked. Gaps in time between
                ' measurements are not checked.
                If prevWtHt IsNot Nothing Then
                    prevWtHt.NextPercentile = .UnadjustedPercentile
                    prevWtHt.NextAdjustedPercentile = .AdjustedPercentile
                    .PrevAnthro = prevWtHt.Anthro
                    .PrevPercentile = prevWtHt.UnadjustedPercentile
                    .PrevAdjustedPercentile = prevWtHt.AdjustedPercentile
                End If
                prevWtHt = thisWeightHeight
            End With
        Next
    End Sub

    ''' <summary>
    ''' Runs the same sort-and-link pass over Head2PiRAges, with the same first-entry and last-entry
    ''' rules.
    ''' </summary>
    Private Sub LinkHead2PiRAges()
        Dim sortedList = Head2PiRAges.OrderBy(Function(thish2PiRAge) thish2PiRAge.Anthro.CollectedDt)
        Head2PiRAges.ReplaceRange(sortedList)
        Dim prevH2PiRAge As Custom.Head2PiRAge = Nothing
        For Each thisHead2PiRAge As Custom.Head2PiRAge In Head2PiRAges
            With thisHead2PiRAge
                ' As in the other passes, the first entry in sorted order skips this block.
                If prevH2PiRAge IsNot Nothing Then
                    prevH2PiRAge.NextPercentile = .UnadjustedPercentile
                    prevH2PiRAge.NextAdjustedPercentile = .AdjustedPercentile
                    .PrevAnthro = prevH2PiRAge.Anthro
                    .PrevPercentile = prevH2PiRAge.UnadjustedPercentile
                    .PrevAdjustedPercentile = prevH2PiRAge.AdjustedPercentile
                End If
                ' After the loop, the local variable holds the last entry, whose Next members this
                ' pass has left unchanged.
                prevH2PiRAge = thisHead2PiRAge
            End With
        Next
    End Sub
#End Region

End Class
