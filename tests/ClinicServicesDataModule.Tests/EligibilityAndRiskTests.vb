Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

''' <summary>
''' High risk and risk priority, missing proofs, the eligibility check result's own rule and
''' the bloodwork normal checks, on the participants of a loaded family.
''' </summary>
Public Class EligibilityAndRiskTests

    <Fact>
    Public Sub TheCurrentRiskHeaderDecidesHighRisk()
        Dim linh As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1002), 100201)
        Assert.False(linh.IsHighRisk)
        Assert.DoesNotContain("HR", linh.Indicators)

        ' High risk follows the current risk header. HighRiskIn turns it on, and IsHighRiskYesNo
        ' and Indicators follow.
        linh.CurrentRiskHeader.HighRiskIn = True

        Assert.True(linh.IsHighRisk)
        Assert.Equal("Yes", linh.IsHighRiskYesNo)
        Assert.Contains("HR ", linh.Indicators)

        ' HRResolvedIn turns high risk off again, even though HighRiskIn is still True.
        linh.CurrentRiskHeader.HRResolvedIn = True

        Assert.False(linh.IsHighRisk)
        Assert.Equal("No", linh.IsHighRiskYesNo)
    End Sub

    <Fact>
    Public Sub TheHighestRiskPriorityIsTheLowestNumberOfTheCurrentHeader()
        Dim service = LoadedFamily.Load(1001)
        Dim diego As cParticipant = LoadedFamily.Participant(service, 100103)
        ' A lower number means a higher priority: member 100103 starts at 5 and member 100101 at
        ' 1.
        Assert.Equal(CShort(5), diego.HighestRiskPriority)
        Assert.Equal(CShort(1), LoadedFamily.Participant(service, 100101).HighestRiskPriority)

        Dim detail As New cRiskDet()
        detail.ParticipantRiskCd = "134"
        detail.ParticipantRiskPrtyNr = 3
        ' Adding a detail with priority 3 to the current header makes 3 the highest, because it is
        ' lower than 5.
        diego.CurrentRiskHeader.cRiskDetList.Add(detail)

        Assert.Equal(CShort(3), diego.HighestRiskPriority)
    End Sub

    ''' <summary>
    ''' A risk header that was never updated shows the day it was inserted, and no user, as its last change.
    ''' </summary>
    <Fact>
    Public Sub ARiskHeaderNeverUpdatedShowsItsInsertDayAsItsLastChange()
        Dim ana As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1001), 100101)
        Dim header As cRiskHeader = ana.CurrentRiskHeader
        ' This header has no UpdateDt, so MyModifiedDate falls back to InsertDt in local time as
        ' MM/dd/yyyy, and MyModifiedUser is String.Empty.
        Assert.Null(header.UpdateDt)

        Assert.Equal(header.InsertDt.ToLocalTime().ToString("MM/dd/yyyy"), header.MyModifiedDate)
        Assert.Equal(String.Empty, header.MyModifiedUser)
    End Sub

    ''' <summary>
    ''' A risk header updated by one staff member and last modified by another shows the one who updated it.
    ''' </summary>
    <Fact>
    Public Sub AnUpdatedRiskHeaderShowsTheStaffMemberWhoUpdatedIt()
        Dim rootWorkItem As WorkItem = Nothing
        ' Load also hands back the root work item it used, which is needed here to reach the
        ' entity translator service.
        Dim service = LoadedFamily.Load(1001, rootWorkItem)
        Dim translator As IEntityTranslatorService = rootWorkItem.Services.Get(Of IEntityTranslatorService)(True)
        ' The translators are registered only for this round trip and removed after the second
        ' Translate.
        Dim translators As List(Of IEntityTranslator) = service.RegisterBenefitFamilyEntityTranslators()
        ' The client family is translated to its server form so the header's staff IDs can be set
        ' there. Translating back builds the client header whose MyModifiedUser is checked.
        Dim serverFamily As BenefitFamilyDatasetEntity = translator.Translate(Of BenefitFamilyDatasetEntity)(service.BenefitFamilyDatasetEntity)
        Dim header As RiskHeader = serverFamily.BenefitFamilyList(0).FamilyMemberList.First(Function(m) m.FFMemberID = 100101).ParticipantList(0).RiskHeaderList(0)
        ' UpdateStfpID and ModifyStfpID name different staff members. The expected name belongs to
        ' the one in UpdateStfpID, which is set together with UpdateDt.
        header.UpdateStfpID = New Guid("11111111-0000-0000-0000-000000000002")
        header.UpdateDt = Date.UtcNow
        header.ModifyStfpID = New Guid("11111111-0000-0000-0000-000000000001")

        Dim clientFamily As cBenefitFamilyDatasetEntity = translator.Translate(Of cBenefitFamilyDatasetEntity)(serverFamily)
        service.RemoveBenefitFamilyTranslators(translators)

        Dim ana As cParticipant = clientFamily.cBenefitFamilyList(0).cFamilyMemberList.First(Function(m) m.FFMemberID = 100101).cParticipantList(0)
        Assert.Equal("James Chen", ana.cRiskHeaderList(0).MyModifiedUser)
    End Sub

    <Fact>
    Public Sub ProofsAreMissingWhenTheirCodeOrRecordIsMissing()
        Dim service = LoadedFamily.Load(1001)
        Dim ana As cParticipant = LoadedFamily.Participant(service, 100101)
        ' The family's first income determination is what the income and address proof checks
        ' receive.
        Dim determination As cIncomeDeterm = service.BenefitFamily.cIncomeFamilyList(0).cIncomeDetermList(0)
        Assert.False(ana.MissingProofOfID)
        Assert.False(ana.MissingProofOfAdjunctEligibility)
        Assert.False(ana.MissingProofOfIncome(determination))
        Assert.False(ana.MissingProofOfAddress(determination))

        ' Nothing and String.Empty both count as a missing code. Clearing DetermMethodCd on the
        ' first determination detail is enough to make income proof missing.
        ana.CurrentIdentity.ProofOfIdentityCd = Nothing
        ana.CurrentAdjunctEligibility.ProofOfAdjunctEligCd = String.Empty
        determination.cIncomeDetermDetailList(0).DetermMethodCd = Nothing

        Assert.True(ana.MissingProofOfID)
        Assert.True(ana.MissingProofOfAdjunctEligibility)
        Assert.True(ana.MissingProofOfIncome(determination))
        ' Passing Nothing for the determination counts as missing, for address proof and for
        ' income proof alike.
        Assert.True(ana.MissingProofOfAddress(Nothing))
        Assert.True(ana.MissingProofOfIncome(Nothing))
    End Sub

    ''' <summary>
    ''' Only Eligible for Waiting List with ActionTaken and no priority fails. A priority, no
    ''' action, or another result passes.
    ''' </summary>
    <Theory>
    <InlineData("Eligible for Waiting List", True, "", False)>
    <InlineData("Eligible for Waiting List", True, "3", True)>
    <InlineData("Eligible for Waiting List", False, "", True)>
    <InlineData("Eligible", True, "", True)>
    Public Sub AWaitingListResultWithActionTakenNeedsItsPriority(result As String, actionTaken As Boolean, priority As String, valid As Boolean)
        Dim mai As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1002), 100203)
        ' The check result is built from member 100203's ID, full name and current participant
        ' type.
        Dim check As New EligibilityCheckResult(mai.ID, True, mai.FullNameFirstNameFirst, mai.CurrentParticipantTypeCd, result)
        check.ActionTaken = actionTaken
        check.ExpectedPriorityNumber = priority

        ' Validation.Validate runs the SelfValidation methods only if EligibilityCheckResult is
        ' marked HasSelfValidation.
        Dim results As ValidationResults = Validation.Validate(check)

        Assert.Equal(valid, results.IsValid)
        If Not valid Then
            ' The single failure must be a WICValidationResult with code 9001, the field name as
            ' its only argument, and the check object as its target.
            Dim failure As WICValidationResult = Assert.IsType(Of WICValidationResult)(Assert.Single(results))
            Assert.Equal("9001", failure.MessageCode)
            Assert.Equal({"Expected Priority Number"}, failure.MessageArguments)
            Assert.Same(check, failure.Target)
        End If
    End Sub

    ''' <summary>
    ''' Hemoglobin counts as normal from 12.0 for member 100101 and from 10.5 for member 100201, so
    ''' a value equal to the lowest normal passes. For member 100103, 11.1 is normal but 11.0 is
    ''' not.
    ''' </summary>
    <Theory>
    <InlineData(1001, 100101, 12.0, True)>
    <InlineData(1001, 100101, 11.9, False)>
    <InlineData(1001, 100103, 11.1, True)>
    <InlineData(1001, 100103, 11.0, False)>
    <InlineData(1002, 100201, 10.5, True)>
    <InlineData(1002, 100201, 10.4, False)>
    Public Sub HemoglobinIsNormalFromTheLowestNormalValueOfTheCategory(family As Integer, ffMemberId As Integer, hemoglobin As Decimal, normal As Boolean)
        Dim participant As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(family), ffMemberId)

        participant.CurrentBloodWork.HemoglobinValue = hemoglobin

        ' The method given a bloodwork record and the property on the current bloodwork must
        ' agree.
        Assert.Equal(normal, participant.IsBloodworkHemoglobinNormal(participant.CurrentBloodWork))
        Assert.Equal(normal, participant.IsCurrentBloodworkHemoglobinNormal)
    End Sub

    <Fact>
    Public Sub APregnantParticipantsBloodworkIsJudgedByTheTrimesterItWasTakenIn()
        Dim linh As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1002), 100201)
        Dim bloodWork As cBloodWork = linh.CurrentBloodWork
        bloodWork.HemoglobinValue = 10.8D
        ' Collected 60 days after the last menstrual period. Given the pregnancy, the normal is
        ' 11, so 10.8 is low; without the pregnancy, the same 10.8 counts as normal.
        bloodWork.CollectionDt = linh.CurrentPregnancy.LastMenstrualPeriod.Value.AddDays(60)

        Assert.Equal(11D, linh.BloodNormal(bloodWork.PacksPerDayCd, "HGB", linh.CurrentPregnancy, bloodWork.CollectionDt.Value.Date).Value)
        Assert.False(linh.IsBloodworkHemoglobinNormal(bloodWork, linh.CurrentPregnancy))
        Assert.True(linh.IsBloodworkHemoglobinNormal(bloodWork))
    End Sub

    <Fact>
    Public Sub AnInfantUnderSixMonthsHasNoNormalValue()
        Dim service = LoadedFamily.Load(1002)
        Dim minh As cParticipant = LoadedFamily.Participant(service, 100202)

        Assert.Equal(11D, minh.BloodNormal(String.Empty, "HGB").Value)
        ' The birth date is changed on the family member. The participant's BloodNormal follows
        ' it, going from 11 to Nothing once the member is five months old.
        LoadedFamily.Member(service, 100202).BirthDtDate = Date.Today.AddMonths(-5)
        Assert.Null(minh.BloodNormal(String.Empty, "HGB"))
    End Sub

End Class
