' Works out a breastfeeding level description for a participant's prescription and stores it in
' the prescription's BFLevelDescription. The method loads the prescription's participant profile
' through the food rule service, then branches on the profile's participant type code, "P", "B" or
' "I". The "P" and "B" branches also read the other family members in BenefitFamily and their
' infant interviews, so that family data must already be loaded. GetInfantBFLevel supplies the
' text for partial-breastfeeding infants. Nothing is returned: the only output is the change to
' rx, and some paths leave an existing description untouched.
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Infrastructure.Library
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports System.Linq.Expressions
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Library
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.SupportingEntities
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities.QueueEvents

Namespace Services
    Partial Public Class ClinicServicesDataModuleService : Implements IClinicServicesDataModuleService

#Region "Breastfeeding Methods for Food Rule Evaluation"

        ''' <summary>
        ''' Text is written into rx only when a case below matches; unmatched type or level codes
        ''' leave the description as it was, and participant is read only in the "P" and "I"
        ''' branches.
        ''' </summary>
        Public Sub TryAssignBFLevelDescription(participant As cParticipant, rx As cParticipantRX) Implements IClinicServicesDataModuleService.TryAssignBFLevelDescription
            ' An existing description is kept for past prescriptions. A current or future
            ' prescription, or one with no description yet, is always worked out again.
            If (Not String.IsNullOrEmpty(rx.BFLevelDescription)) AndAlso (Not rx.IsThisCurrentRx) AndAlso (Not rx.IsThisFutureRx) Then
                Return
            End If
            Dim participantProfileID As Guid = Guid.Empty
            ' Without a profile ID nothing can be looked up, so the prescription is left
            ' unchanged.
            If rx.PPro_ID.HasValue Then
                participantProfileID = rx.PPro_ID.Value
                ' The profile lookup and the infant profile lookups in the "B" branch below both
                ' use this one service instance.
                Dim foodRuleService As TALMEBEX.FoodRuleController.Interface.Services.IFoodRuleService = _rootWorkItem.Services.Get(Of TALMEBEX.FoodRuleController.Interface.Services.IFoodRuleService)(True)
                Dim participantProfile As TALMEBEX.FoodRuleController.Interface.BusinessEntities.cPProfileReadOnly = foodRuleService.GetParticipantProfile(participantProfileID)
                If (Not participantProfile Is Nothing) Then
                    ' The type code is trimmed before matching, so a padded value such as "P "
                    ' still reaches the "P" case.
                    Dim participantType As String = participantProfile.ParticipantTypeCd.Trim
                    Select Case participantType
                        Case "P"
                            Dim bAssigned As Boolean = False
                            ' Get latest Exclusive BFIn from pregnant interview
                            Dim interviewPregnant As cInterviewPregnant = participant.cInterviewPregnantList.Where(Function(item) item.RecordDtDate <= rx.EffectiveBegDt.Date).OrderByDescending(Function(interviewPreg) interviewPreg.RecordDtDate).Select(Function(interviewPreg) interviewPreg).FirstOrDefault()
                            ' bAssigned is False only when that interview exists and says
                            ' exclusive breastfeeding. In every other case the multifetal check
                            ' further down runs straight away.
                            bAssigned = interviewPregnant Is Nothing OrElse ((Not interviewPregnant.ExclusiveBFIn Is Nothing) AndAlso (Not interviewPregnant.ExclusiveBFIn.Value)) OrElse (interviewPregnant.ExclusiveBFIn Is Nothing)
                            If interviewPregnant IsNot Nothing Then
                                ' This branch runs only when the interview marks exclusive
                                ' breastfeeding, and it tries to find infants in the family to
                                ' count.
                                If (Not interviewPregnant.ExclusiveBFIn Is Nothing) AndAlso CBool(interviewPregnant.ExclusiveBFIn) Then
                                    ' Check whether participant has any infants with exclusive bfin with Pro_id
                                    Dim list As New ClientList(Of cParticipant)
                                    ' First choice is family members flagged as infants whose
                                    ' current prescription has a profile ID. The null-conditional
                                    ' keeps an infant with no current prescription from throwing.
                                    Dim liInfant As IEnumerable(Of cParticipant) = From familyMember As cFamilyMember In BenefitFamily.cFamilyMemberList
                                                                                   From infant As cParticipant In familyMember.cParticipantList
                                                                                   Where infant.IsInfant AndAlso (Not infant.CurrentParticipantRx?.PPro_ID Is Nothing)
                                                                                   Select infant
                                    If liInfant Is Nothing OrElse liInfant.Count = 0 Then
                                        ' As a fallback, this takes family members who have a
                                        ' pregnancy with at least one born-infant record. A member
                                        ' is yielded once per such record, ordered by pregnancy
                                        ' effective date, newest first.
                                        liInfant = From familyMember As cFamilyMember In BenefitFamily.cFamilyMemberList
                                                   From part As cParticipant In familyMember.cParticipantList
                                                   From pregnant As cPregnancy In part.cPregnancyList
                                                   From infantBorn As cInfantBorn In pregnant.cInfantBornList
                                                   Order By pregnant.EffectiveDtDate Descending
                                                   Select part
                                    End If
                                    ' Check whether the participant has any infants with exclusive bfin with pro_id
                                    ' Guard Clause-Participant has no infants 
                                    If Not (liInfant Is Nothing OrElse liInfant.Count = 0) Then
                                        ' The query results are copied into a ClientList, which
                                        ' the evaluation query below then walks.
                                        list.AddRange(liInfant)
                                        ' For each participant, this keeps the interview whose
                                        ' InsertDt matches the latest EXCL, PRIM or COMP
                                        ' interview, ranked by recorded date and then insert time.
                                        ' It then groups by Part_ID and keeps one interview per
                                        ' participant.
                                        Dim liInfantEvaluation = From part As cParticipant In list
                                                                 From interviewInfant As cInterviewInfant In part.cInterviewInfantList
                                                                 Where interviewInfant.InsertDt = part.cInterviewInfantList.Where(Function(item) _
                                                                     (Trim(item.BFActionCd).Equals("EXCL") _
                                                                     OrElse (Trim(item.BFActionCd).Equals("PRIM")) _
                                                                     OrElse (Trim(item.BFActionCd).Equals("COMP")))) _
                                                                     .OrderByDescending(Function(Item As cInterviewInfant) Item.RecordedDt.Date).ThenByDescending(Function(Item As cInterviewInfant) Item.InsertDt).Select(Function(interview As cInterviewInfant) interview.InsertDt).FirstOrDefault()
                                                                 Group interviewInfant By Key = interviewInfant.Part_ID Into Group
                                                                 Select (From Item As cInterviewInfant In Group Order By Item.RecordedDt.Date Descending, Item.InsertDt Descending).FirstOrDefault
                                        ' If no participant has a matching interview, no case
                                        ' below runs. bAssigned then stays False and the
                                        ' multifetal step is skipped.
                                        If (Not liInfantEvaluation Is Nothing) AndAlso (liInfantEvaluation.Count > 0) Then
                                            Dim iCount As Integer = (From interview As cInterviewInfant In liInfantEvaluation
                                                                     Where Trim(interview.BFActionCd).Equals("EXCL") OrElse Trim(interview.BFActionCd).Equals("PRIM") OrElse Trim(interview.BFActionCd).Equals("COMP")
                                                                     Select interview).Count
                                            ' Example: two infants whose latest interviews are
                                            ' EXCL and COMP give iCount 2, so the text is
                                            ' "Exclusively Breastfeeding - Multiples".
                                            Select Case iCount
                                                Case 1
                                                    rx.BFLevelDescription = "Exclusively Breastfeeding"
                                                Case Is > 1
                                                    rx.BFLevelDescription = "Exclusively Breastfeeding - Multiples"
                                                ' A zero count sets "Breastfeeding" only for profile
                                                ' level FLBF. It then lets the multifetal check add
                                                ' or set "Multiples".
                                                Case Is = 0
                                                    If participantProfile.BFLevelCd = "FLBF" Then
                                                        rx.BFLevelDescription = "Breastfeeding"
                                                    End If
                                                    bAssigned = True
                                            End Select
                                        End If
                                    Else
                                        ' Finding no infants at all falls back to the multifetal
                                        ' check.
                                        bAssigned = True
                                    End If
                                End If
                            End If
                            If bAssigned Then
                                ' The pregnancy is looked up at the prescription's start date.
                                ' MultifetalIn must be exactly True, so a missing value counts as
                                ' not multifetal.
                                Dim pregnancy As cPregnancy = participant.GetPregnancy(rx.EffectiveBegDt.DateTime)
                                If pregnancy IsNot Nothing AndAlso pregnancy.MultifetalIn = True Then
                                    ' A blank description, or one already equal to "Multiples",
                                    ' becomes just "Multiples", so that case never gets the suffix
                                    ' twice.
                                    If String.IsNullOrWhiteSpace(rx.BFLevelDescription) OrElse WICExtensions.IsEqual(rx.BFLevelDescription, "Multiples") Then
                                        rx.BFLevelDescription = "Multiples"
                                    Else
                                        ' Example: "Breastfeeding" becomes "Breastfeeding -
                                        ' Multiples".
                                        rx.BFLevelDescription &= " - " + "Multiples"
                                    End If
                                End If
                            End If
                        Case "B"
                            ' The base text comes from the profile's BF level code. Any other code
                            ' keeps whatever description the prescription already had.
                            Select Case participantProfile.BFLevelCd
                                Case "FLBF"
                                    rx.BFLevelDescription = "No WIC Formula"
                                Case "PTIN"
                                    rx.BFLevelDescription = "Partial BF Within Range"
                                Case "PTOT"
                                    rx.BFLevelDescription = "Partial BF Out of Range"
                                Case "NOBF"
                                    rx.BFLevelDescription = "Full Formula"
                            End Select

                            ' check for Breastfeeding Multiples
                            Dim liInfantParticipant As IEnumerable(Of cParticipant) = From familyMember As cFamilyMember In BenefitFamily.cFamilyMemberList
                                                                                      From infant As cParticipant In familyMember.cParticipantList
                                                                                      Where infant.IsInfant
                                                                                      Select infant
                            ' Multiples are checked only when the family has more than one infant
                            ' participant.
                            If liInfantParticipant IsNot Nothing AndAlso liInfantParticipant.Count > 1 Then
                                Dim nExclusiveCount As Integer = 0
                                Dim nPartialCount As Integer = 0
                                For Each participantInfant As cParticipant In liInfantParticipant
                                    Dim infantEvaluation As cInterviewInfant = Nothing
                                    ' Each infant's interview is taken at the prescription's end
                                    ' date when one is set, and at its start date otherwise.
                                    If rx.EffectiveEndDt IsNot Nothing AndAlso rx.EffectiveEndDt > DateTime.MinValue Then
                                        infantEvaluation = participantInfant.GetInfantInterview(rx.EffectiveEndDt.Value.Date)
                                    Else
                                        infantEvaluation = participantInfant.GetInfantInterview(rx.EffectiveBegDt.Date)
                                    End If
                                    If infantEvaluation IsNot Nothing Then
                                        ' Select Case True picks the first matching code. Infants
                                        ' with interview codes other than PART or EXCL add to
                                        ' neither count.
                                        Select Case True
                                            Case WICExtensions.IsEqual(infantEvaluation.BFActionCd, "PART")
                                                ' A partial infant is counted only if its latest
                                                ' prescription at the start date has a profile ID.
                                                ' GetInfantBFLevel must then return exactly "Partial
                                                ' BF Within Range".
                                                Dim infantPartRx As cParticipantRX = participantInfant.GetLatestParticipantRx(rx.EffectiveBegDt.Date)
                                                If infantPartRx IsNot Nothing Then
                                                    If infantPartRx.PPro_ID IsNot Nothing AndAlso
                                                        infantPartRx.PPro_ID IsNot Nothing Then
                                                        Dim infantProfile = foodRuleService.GetParticipantProfile(infantPartRx.PPro_ID.Value)
                                                        Dim infantBFLevelDescription = GetInfantBFLevel(participantInfant, infantPartRx, infantProfile)
                                                        If Not String.IsNullOrWhiteSpace(infantBFLevelDescription) AndAlso infantBFLevelDescription = "Partial BF Within Range" Then
                                                            nPartialCount += 1
                                                        End If
                                                    End If
                                                End If
                                            Case WICExtensions.IsEqual(infantEvaluation.BFActionCd, "EXCL")
                                                nExclusiveCount += 1
                                        End Select
                                    End If
                                    ' Once two infants count as partial within range, this
                                    ' replaces the level text. The check repeats on later infants,
                                    ' but it only sets the same value again.
                                    If nPartialCount > 1 Then
                                        rx.BFLevelDescription = "Breastfeeding Multiples In Range"
                                    End If
                                    ' The second exclusive infant adds the suffix, for example "No
                                    ' WIC Formula - Multiples". Exit For stops the loop so the
                                    ' suffix is added only once.
                                    If nExclusiveCount > 1 Then
                                        rx.BFLevelDescription &= " - " + "Multiples"
                                        Exit For
                                    End If
                                Next
                            End If
                        Case "I"
                            ' The infant's own profile level decides the text. PART gets its
                            ' detailed wording from GetInfantBFLevel, using this participant and
                            ' prescription.
                            Select Case participantProfile.BFLevelCd
                                Case "FULL"
                                    rx.BFLevelDescription = "No WIC Formula"
                                Case "PART"
                                    rx.BFLevelDescription = GetInfantBFLevel(participant, rx, participantProfile)
                                Case "NONE"
                                    rx.BFLevelDescription = "Full Formula"
                            End Select
                    End Select
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
