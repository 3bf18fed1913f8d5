Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities

''' <summary>
''' Category, age, status, certification and application dates; pregnancy, gestation,
''' BMI and breastfeeding level, on the participants of a loaded family.
''' </summary>
Public Class ParticipantStatusTests

    ''' <summary>
    ''' Staff id passed as the recording staff member whenever a test creates a participant type or
    ''' status.
    ''' </summary>
    Private Shared ReadOnly Staff As New Guid("11111111-0000-0000-0000-000000000001")

    ''' <summary>
    ''' Each row names a family, a member, the expected category and then the infant, child,
    ''' pregnant and breastfeeding flags; exactly one flag is True in every row, and it is the one
    ''' matching the category.
    ''' </summary>
    <Theory>
    <InlineData(1001, 100101, "Breastfeeding", False, False, False, True)>
    <InlineData(1001, 100102, "Infant", True, False, False, False)>
    <InlineData(1001, 100103, "Child", False, True, False, False)>
    <InlineData(1002, 100201, "Pregnant", False, False, True, False)>
    <InlineData(1002, 100202, "Infant", True, False, False, False)>
    <InlineData(1002, 100203, "Child", False, True, False, False)>
    Public Sub CategoryFollowsTheLatestParticipantType(family As Integer, ffMemberId As Integer, category As String,
                                                       infant As Boolean, child As Boolean, pregnant As Boolean, breastfeeding As Boolean)
        Dim participant As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(family), ffMemberId)

        Assert.Equal(category, participant.Category)
        Assert.Equal(infant, participant.IsInfant)
        Assert.Equal(child, participant.IsChild)
        Assert.Equal(pregnant, participant.IsPregnant)
        Assert.Equal(breastfeeding, participant.IsBreastfeeding)
    End Sub

    <Fact>
    Public Sub ANewerParticipantTypeChangesTheCategory()
        Dim service = LoadedFamily.Load(1002)
        Dim linh As cParticipant = LoadedFamily.Participant(service, 100201)

        ' Adds a breastfeeding ("B") type on top of the pregnant one the fixture gives this
        ' member.
        linh.CreateParticipantType(linh, "B", Staff)
        ' Stamping the newest type's RecordedDt with the current time makes it rank as the latest,
        ' and the category is then read from it, so Pregnant gives way to Breastfeeding.
        linh.cParticipantTypeList.Last().RecordedDt = DateTime.Now

        Assert.Equal("Breastfeeding", linh.Category)
        Assert.False(linh.IsPregnant)
    End Sub

    <Fact>
    Public Sub AgesAreCountedFromTheBirthDate()
        Dim service = LoadedFamily.Load(1001)
        Dim sofia As cParticipant = LoadedFamily.Participant(service, 100102)
        Dim diego As cParticipant = LoadedFamily.Participant(service, 100103)

        ' Sofia's 130 days give 4 whole months.
        Assert.Equal(130, sofia.AgeInDays)
        Assert.Equal(4, sofia.AgeInMonths)
        ' Diego's 1160 days give 38 whole months, which is 3 years and 2 months (3 × 12 + 2 = 38),
        ' the two parts the "3 y 2 m" text shows.
        Assert.Equal(1160, diego.AgeInDays)
        Assert.Equal(38, diego.AgeInMonths)
        Assert.Equal(3, diego.AgeInYears)
        Assert.Equal("3 y 2 m", diego.Age)
    End Sub

    <Fact>
    Public Sub ATerminationEndsTheApplicationAndBecomesTheMostRecentStatus()
        Dim service = LoadedFamily.Load(1001)
        Dim diego As cParticipant = LoadedFamily.Participant(service, 100103)
        ' The loaded status is Active, so the asserts below show what the termination changed.
        Assert.Equal("Active", diego.CurrentWicStatusDescription)

        ' "T" terminates with reason "MOVE", effective now.
        diego.CreateParticipantStatus(diego, "T", "MOVE", DateTime.Now, Staff)

        ' The termination closes the latest application as of today, so no application is current
        ' any more and the current status code reads empty, while the most recent status still
        ' reports the termination.
        Assert.Equal(Date.Today, diego.LatestApplicationRec.ApplicationEndDt.Value.Date)
        Assert.Null(diego.CurrentApplication)
        Assert.Equal(String.Empty, diego.CurrentWicStatusCd)
        Assert.Equal("Terminated", diego.MostRecentWicStatusDescription)
        Assert.True(diego.IsTerminatedStatus)
        Assert.False(diego.IsActiveStatus)
    End Sub

    <Fact>
    Public Sub AWaitingListStatusKeepsTheApplicationOpen()
        Dim service = LoadedFamily.Load(1001)
        Dim diego As cParticipant = LoadedFamily.Participant(service, 100103)

        ' A waiting list status ("W") with the same code as its reason, effective now.
        diego.CreateParticipantStatus(diego, "W", "W", DateTime.Now, Staff)

        ' Unlike a termination, the application keeps no end date and the new status becomes the
        ' current one.
        Assert.False(diego.LatestApplicationRec.ApplicationEndDt.HasValue)
        Assert.Equal("W", diego.CurrentWicStatusCd)
        Assert.Equal("Waiting List", diego.CurrentWicStatusDescription)
        Assert.True(diego.IsWaitlistStatus)
    End Sub

    <Fact>
    Public Sub AStatusDatedLaterIsNotCurrentYet()
        Dim service = LoadedFamily.Load(1001)
        Dim diego As cParticipant = LoadedFamily.Participant(service, 100103)

        ' The termination is dated two days ahead, so it must not yet replace the current status.
        diego.CreateParticipantStatus(diego, "T", "MOVE", DateTime.Now.AddDays(2), Staff)

        ' The earlier Active ("A") status still counts as current.
        Assert.Equal("A", diego.CurrentWicStatusCd)
        Assert.True(diego.IsActiveStatus)
    End Sub

    <Fact>
    Public Sub CertificationAndApplicationDatesComeFromTheRecordInForce()
        Dim service = LoadedFamily.Load(1002)
        Dim mai As cParticipant = LoadedFamily.Participant(service, 100203)
        ' Fixture dates for Mai's certification, relative to today: 170 days back to 13 days
        ' ahead.
        Dim startDate As Date = Date.Today.AddDays(-170)
        Dim endDate As Date = Date.Today.AddDays(13)

        Assert.Equal(startDate, mai.CurrentCertificationStartDate.Value.Date)
        Assert.Equal(endDate, mai.CurrentCertificationEndDate.Value.Date)
        ' CertificationAsOf includes both the start and the end date, and gives Nothing one day
        ' outside either end.
        Assert.Same(mai.CurrentCertification, mai.CertificationAsOf(endDate))
        Assert.Same(mai.CurrentCertification, mai.CertificationAsOf(startDate))
        Assert.Null(mai.CertificationAsOf(startDate.AddDays(-1)))
        Assert.Null(mai.CertificationAsOf(endDate.AddDays(1)))
        ' Today falls in Mai's first application, and 176 days back lies before any application
        ' she has.
        Assert.Same(mai.cApplicationList(0), mai.ApplicationAsOf(Date.Today))
        Assert.Null(mai.ApplicationAsOf(Date.Today.AddDays(-176)))
        Assert.True(mai.IsInitialCertification)
    End Sub

    <Fact>
    Public Sub ADeceasedMemberLeavesTheCurrentParticipants()
        Dim service = LoadedFamily.Load(1001)
        Assert.False(service.BenefitFamily.OverAgeDeceasedExist)

        ' Hide reason "D" marks Diego as deceased.
        LoadedFamily.Member(service, 100103).HideReasonCd = "D"

        ' Only Ana and Sofia stay current, and the family now reports an over-age or deceased
        ' member.
        Assert.Equal({"Ana", "Sofia"}, service.BenefitFamily.CurrentParticipants.Select(Function(p) p.FirstName).OrderBy(Function(n) n))
        Assert.True(service.BenefitFamily.OverAgeDeceasedExist)
    End Sub

    <Fact>
    Public Sub AChildOfFiveIsOveragedOnlyWhenNoLongerActive()
        Dim service = LoadedFamily.Load(1002)
        Dim mai As cParticipant = LoadedFamily.Participant(service, 100203)
        ' Moves Mai's birth date back to five years and two months ago.
        LoadedFamily.Member(service, 100203).BirthDtDate = Date.Today.AddYears(-5).AddMonths(-2)

        ' While her status is still active, the age alone does not make her overaged, and all
        ' three participants stay current.
        Assert.False(mai.IsOveraged)
        Assert.Equal(3, service.BenefitFamily.CurrentParticipants.Count)

        ' Terminating her with reason "INEL" is what turns the age into overaged and drops her
        ' from the current participants, 3 to 2.
        mai.CreateParticipantStatus(mai, "T", "INEL", DateTime.Now, Staff)

        Assert.True(mai.IsOveraged)
        Assert.True(mai.IsOveraged(Date.Today))
        Assert.Equal(2, service.BenefitFamily.CurrentParticipants.Count)
    End Sub

    <Fact>
    Public Sub PregnantLinhIsTwentyWeeksInTheSecondTrimester()
        Dim linh As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1002), 100201)

        ' Linh's fixture pregnancy gives 20 full weeks, written "20 0/7" and in the second
        ' trimester.
        Assert.Equal(20D, linh.WeeksGestation)
        Assert.Equal("20 0/7", linh.WeeksGestationString)
        Assert.Equal(2, linh.Trimester)
        Assert.Equal(20D, linh.WeeksGestationForPregnancy(linh.CurrentPregnancy))
        ' Twenty weeks elapsed plus 140 days (20 weeks) ahead make a 40-week delivery date.
        Assert.Equal(Date.Today.AddDays(140), linh.ExpectedDeliveryDate.Value.Date)
        ' Both BMIs use the pounds-and-inches formula, weight × 703 / height²: the pre-pregnancy
        ' weight of 121 at 61.5 inches gives about 22.49, and the current weight of 130 at that
        ' height gives about 24.16, compared to 6 decimal places.
        Assert.Equal(121D * 703D / (61.5D * 61.5D), linh.PrePregnancyBMI.Value, 6)
        Assert.Equal(121D * 703D / (61.5D * 61.5D), linh.PregnancyBMI(linh.CurrentPregnancy).Value, 6)
        Assert.Equal(130D * 703D / (61.5D * 61.5D), linh.BMI.Value, 6)
    End Sub

    ''' <summary>
    ''' Weeks are written as whole weeks, a point, then leftover days, not as a decimal fraction: 91
    ''' days is 13 weeks 0 days (13.0, first trimester); 92 is 13 weeks 1 day (13.1, second); 188 is
    ''' 26 weeks 6 days (26.6); 189 is 27 weeks exactly (27.0, third).
    ''' </summary>
    <Theory>
    <InlineData(91, 13.0, 1)>
    <InlineData(92, 13.1, 2)>
    <InlineData(188, 26.6, 2)>
    <InlineData(189, 27.0, 3)>
    Public Sub TrimesterFollowsTheWeeksSinceTheLastMenstrualPeriod(daysSinceLmp As Integer, weeks As Decimal, trimester As Integer)
        Dim linh As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1002), 100201)

        ' Only the last menstrual period moves; every other pregnancy field stays as loaded.
        linh.CurrentPregnancy.LastMenstrualPeriod = New DateTimeOffset(Date.Today.AddDays(-daysSinceLmp))

        Assert.Equal(weeks, linh.WeeksGestation)
        Assert.Equal(trimester, linh.Trimester)
    End Sub

    <Theory>
    <InlineData(276, 39.3)>
    <InlineData(330, 46.0)>
    Public Sub WeeksOfGestationAtDeliveryRunFromTheLastMenstrualPeriod(daysToDelivery As Integer, weeks As Decimal)
        Dim ana As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1001), 100101)
        Dim pregnancy As cPregnancy = ana.LatestPregnancyRecord

        ' The last menstrual period is set relative to the actual delivery date, so the count runs
        ' up to delivery rather than up to today; 276 days is 39 weeks 3 days, written 39.3.
        pregnancy.LastMenstrualPeriod = pregnancy.ActualDeliveryDt.Value.AddDays(-daysToDelivery)

        Assert.Equal(weeks, ana.CalcWksGestBasedOnPregRecord(pregnancy))
    End Sub

    <Theory>
    <InlineData("EXCL", "FULL")>
    <InlineData("PART", "PART")>
    <InlineData("NEVR", "NONE")>
    Public Sub AnInfantsBreastfeedingLevelComesFromTheLatestInterview(bfActionCd As String, level As String)
        Dim sofia As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1001), 100102)
        ' The interview is built from Sofia's first breastfeeding record, then only its action
        ' code is changed.
        Dim interview As cInterviewInfant = sofia.cBreastfeedingList(0).ConvertToInterview(Of cInterviewInfant)()
        interview.BFActionCd = bfActionCd
        sofia.cInterviewInfantList.Add(interview)

        ' EXCL maps to FULL, PART stays PART and NEVR maps to NONE, both for a given date and for
        ' the current level code.
        Assert.Equal(level, sofia.GetBFLevel(Date.Today))
        Assert.Equal(level, sofia.BFLevelCd)
    End Sub

    <Fact>
    Public Sub AMothersBreastfeedingLevelFollowsHerInfant()
        Dim service = LoadedFamily.Load(1001)
        Dim ana As cParticipant = LoadedFamily.Participant(service, 100101)
        Dim sofia As cParticipant = LoadedFamily.Participant(service, 100102)
        ' Sofia gets the interview exactly as converted from her breastfeeding record, with no
        ' field changed.
        sofia.cInterviewInfantList.Add(sofia.cBreastfeedingList(0).ConvertToInterview(Of cInterviewInfant)())

        ' Ana's level is taken from her infant's interview and comes out as PTIN, while Linh,
        ' pregnant and with no infant in her family, gets NOBF.
        Assert.Equal("PTIN", ana.GetBFLevel(Date.Today))
        Assert.Equal("PTIN", ana.BFLevelCd)
        Assert.Equal("NOBF", LoadedFamily.Participant(LoadedFamily.Load(1002), 100201).GetBFLevel(Date.Today))
    End Sub

End Class
