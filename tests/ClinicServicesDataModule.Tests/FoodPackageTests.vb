Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports TALMEBEX.FoodRuleController.Interface.Services
Imports TALMEBEX.Shell

''' <summary>
''' Prorating and parsing Rx packages, formula amounts, breastfeeding level
''' descriptions and the participant Rxs made from profiles, on family 1001 (Ana, Sofia, Diego) and 1002 (Linh).
''' </summary>
Public Class FoodPackageTests

    ''' <summary>
    ''' Container ids of the seeded foods; Quantity looks rows up by these to read their Total.
    ''' </summary>
    Private Shared ReadOnly MilkLowFatGallon As New Guid("77777777-0000-0000-0000-000000000103")
    Private Shared ReadOnly MilkWholeGallon As New Guid("77777777-0000-0000-0000-000000000101")
    Private Shared ReadOnly Juice As New Guid("77777777-0000-0000-0000-000000000401")
    Private Shared ReadOnly FruitsAndVegetables As New Guid("77777777-0000-0000-0000-000000001901")
    Private Shared ReadOnly FormulaPowder As New Guid("77777777-0000-0000-0000-000000002101")
    Private Shared ReadOnly InfantCereal As New Guid("77777777-0000-0000-0000-000000001001")
    Private Shared ReadOnly InfantFruitsAndVegetables As New Guid("77777777-0000-0000-0000-000000001101")

    ''' <summary>
    ''' Set by field initializers, so each test instance, and therefore each test, starts from its
    ''' own root work item.
    ''' </summary>
    Private ReadOnly _rootWorkItem As WorkItem = Program.CreateRootWorkItem()
    Private ReadOnly _service As IClinicServicesDataModuleService = _rootWorkItem.Services.Get(Of IClinicServicesDataModuleService)(True)
    Private ReadOnly _foodRules As IFoodRuleService = _rootWorkItem.Services.Get(Of IFoodRuleService)(True)

    ''' <summary>
    ''' Puts the number into the last Guid group padded to 12 digits, e.g. 13 gives
    ''' "44444444-0000-0000-0000-000000000013".
    ''' </summary>
    Private Shared Function ProfileId(ByVal profileNr As Integer) As Guid
        Return New Guid(String.Format("44444444-0000-0000-0000-{0:D12}", profileNr))
    End Function

    ''' <summary>
    ''' Dates in these tests are set relative to the first of the current month, so outcomes do not
    ''' depend on the day the tests run.
    ''' </summary>
    Private Shared ReadOnly Property FirstOfMonth As Date
        Get
            Return New Date(Date.Today.Year, Date.Today.Month, 1)
        End Get
    End Property

    Private Function Model(ByVal profileNr As Integer) As cModelForProfile
        ' Takes only the first model the food rule service returns for the profile, with the two
        ' flags as passed here.
        Return _foodRules.GetModelRxsForProfile(ProfileId(profileNr), True, False)(0)
    End Function

    Private Function Member(ByVal ffMemberId As Integer) As cParticipant
        ' First throws if no current participant has that member number, so a missing member fails
        ' the test right away.
        Return _service.BenefitFamily.CurrentParticipants.First(Function(p) p.FamilyMember.FFMemberID = ffMemberId)
    End Function

    ''' <summary>
    ''' Gives an Rx the three packages of a profile's model, as a new Rx gets them.
    ''' </summary>
    Private Sub GivePackages(ByVal rx As cParticipantRX, ByVal profileNr As Integer)
        Dim profileModel As cModelForProfile = Model(profileNr)
        ' Each package is copied, so edits to the Rx's tables never change the model that later
        ' tests read again through Model.
        rx.RxFoodPackage = profileModel.FullRxDataset.Copy()
        rx.TwoThirdRxFoodPackage = profileModel.TwoThirdRxDataset.Copy()
        rx.OneThirdRxFoodPackage = profileModel.OneThirdRxDataset.Copy()
    End Sub

    Private Shared Function Quantity(ByVal package As DataSet, ByVal containerId As Guid) As Decimal
        ' Reads Total, not F1, and Single requires exactly one row for the container.
        Return CDec(package.Tables(0).Rows.Cast(Of DataRow)().Single(Function(r) r("ItemID").Equals(containerId))("Total"))
    End Function

    ''' <summary>
    ''' Sofia as an infant of the age given on the first of this month, with an Rx from that day holding the
    ''' cans of formula given.
    ''' </summary>
    Private Function SofiaWithFormula(ByVal ageMonths As Integer, ByVal cans As Integer) As cParticipant
        Dim sofia As cParticipant = Member(100102)
        ' The participant's birth date and the member's birth date are both set, to the first of a
        ' month, so the infant is exactly ageMonths old on the day the Rx begins.
        sofia.BirthDt = New DateTimeOffset(FirstOfMonth.AddMonths(-ageMonths))
        sofia.FamilyMember.BirthDtDate = FirstOfMonth.AddMonths(-ageMonths)
        Dim rx As cParticipantRX = sofia.cParticipantRXList(0)
        rx.EffectiveBegDt = FirstOfMonth
        GivePackages(rx, 35)
        ' Row 0 is the formula row that the cans go into.
        rx.RxFoodPackage.Tables(0).Rows(0)("F1") = cans
        Return sofia
    End Function

    ''' <summary>
    ''' Diego with an Rx of the 12 to 23 month child profile, turning 24 months in the middle of this month.
    ''' </summary>
    Private Function DiegoTurningTwo() As cParticipant
        _service.GetBenefitFamily(1001)
        Dim diego As cParticipant = Member(100103)
        ' Birth is placed 24 months before the first of this month plus 14 days, so the child
        ' turns 24 months in the middle of this month and is still on the 12 to 23 month profile
        ' 51 at its start.
        diego.BirthDt = New DateTimeOffset(FirstOfMonth.AddMonths(-24).AddDays(14))
        diego.FamilyMember.BirthDtDate = FirstOfMonth.AddMonths(-24).AddDays(14)
        Dim rx As cParticipantRX = diego.cParticipantRXList(0)
        rx.PPro_ID = ProfileId(51)
        rx.Name = Model(51).Name
        GivePackages(rx, 51)
        Return diego
    End Function

#Region " Prorate and parse an Rx "

    <Fact>
    Public Sub ProrateAndParseRxDatasetBuildsThePartialPackagesAndReparsesTheFamilysFoodItems()
        _service.GetBenefitFamily(1001)
        Dim rx As cParticipantRX = Member(100101).cParticipantRXList(0)
        ' Only the full package is replaced. The call below must build the two partial packages
        ' from it.
        rx.RxFoodPackage = Model(13).FullRxDataset.Copy()
        Dim savedItems As Integer = _service.FIFoodItems.Count

        _service.ProrateAndParseRxDataset(rx, rx.RxFoodPackage, String.Empty, False)

        Assert.Equal(3D, Quantity(rx.TwoThirdRxFoodPackage, MilkLowFatGallon))
        Assert.Equal(2D, Quantity(rx.OneThirdRxFoodPackage, MilkLowFatGallon))
        Assert.Equal(1D, Quantity(rx.OneThirdRxFoodPackage, Juice))
        Assert.Equal(47D, Quantity(rx.OneThirdRxFoodPackage, FruitsAndVegetables))
        Dim newItems = _service.FIFoodItems.Where(Function(i) i.isNew).ToList()
        ' The 27 new food items are spread over the full, two-thirds and one-third state Rx ids.
        ' For low fat milk they are 5, 3 and 2, as the three assertions below show.
        Assert.Equal(27, newItems.Count)
        Assert.Equal(5D, newItems.Single(Function(i) i.SRX_ID.Equals(rx.SRx_ID) AndAlso i.ContainerID = MilkLowFatGallon).ItemQt)
        Assert.Equal(3D, newItems.Single(Function(i) i.SRX_ID.Equals(rx.SRX2_ID) AndAlso i.ContainerID = MilkLowFatGallon).ItemQt)
        Assert.Equal(2D, newItems.Single(Function(i) i.SRX_ID.Equals(rx.SRx1_ID) AndAlso i.ContainerID = MilkLowFatGallon).ItemQt)

        ' The second run leaves the count at savedItems + 27, so reparsing replaces the Rx's
        ' earlier new items instead of adding a second set.
        _service.ProrateAndParseRxDataset(rx, rx.RxFoodPackage, String.Empty, False)

        Assert.Equal(savedItems + 27, _service.FIFoodItems.Count)
    End Sub

    <Fact>
    Public Sub ProrateOnlyKeepsPackagesAlreadyBuiltAndTheFoodItems()
        _service.GetBenefitFamily(1001)
        Dim rx As cParticipantRX = Member(100101).cParticipantRXList(0)
        GivePackages(rx, 13)
        ' The two-thirds milk is edited to 4, and the assertion on Total shows that Total follows
        ' F1 here.
        rx.TwoThirdRxFoodPackage.Tables(0).Rows.Cast(Of DataRow)().Single(Function(r) r("ItemID").Equals(MilkLowFatGallon))("F1") = 4
        rx.OneThirdRxFoodPackage = Nothing
        Dim items As Integer = _service.FIFoodItems.Count

        ' Passing True keeps the two-thirds package already built, with its 4, and builds only the
        ' missing one-third package. The food item count stays the same.
        _service.ProrateAndParseRxDataset(rx, rx.RxFoodPackage, String.Empty, True)

        Assert.Equal(4D, Quantity(rx.TwoThirdRxFoodPackage, MilkLowFatGallon))
        Assert.Equal(2D, Quantity(rx.OneThirdRxFoodPackage, MilkLowFatGallon))
        Assert.Equal(items, _service.FIFoodItems.Count)
    End Sub

    <Theory>
    <InlineData("Partially Breastfeeding", 3, 2)>
    <InlineData("No such model", 7, 3)>
    <InlineData("", 7, 3)>
    Public Sub MissingPartialPackagesComeFromTheNamedModelOrFromProration(ByVal modelName As String, ByVal twoThirds As Integer, ByVal oneThird As Integer)
        _service.GetBenefitFamily(1001)
        Dim rx As cParticipantRX = Member(100101).cParticipantRXList(0)
        rx.TwoThirdRxFoodPackage = Nothing
        rx.OneThirdRxFoodPackage = Nothing
        Dim tenGallons As DataSet = Model(13).FullRxDataset.Copy()
        ' With 10 gallons and no partial packages, proration gives 7 and 3. A model found by name
        ' instead supplies its own partial packages, 3 and 2, whatever the full amount. An unknown
        ' or empty name falls back to proration.
        tenGallons.Tables(0).Rows.Cast(Of DataRow)().Single(Function(r) r("ItemID").Equals(MilkLowFatGallon))("F1") = 10

        _service.ProrateAndParseRxDataset(rx, tenGallons, modelName, True)

        Assert.Equal(CDec(twoThirds), Quantity(rx.TwoThirdRxFoodPackage, MilkLowFatGallon))
        Assert.Equal(CDec(oneThird), Quantity(rx.OneThirdRxFoodPackage, MilkLowFatGallon))
    End Sub

#End Region

#Region " Formula amount in a package "

    <Fact>
    Public Sub FormulaAmountCountsThePreparedOuncesOfFormulaRowsOnly()
        _service.GetBenefitFamily(1001)
        Dim sofiasRx As cParticipantRX = Member(100102).cParticipantRXList(0)
        GivePackages(sofiasRx, 36)
        Dim anasRx As cParticipantRX = Member(100101).cParticipantRXList(0)
        GivePackages(anasRx, 13)

        ' The profile 36 package holds formula and gives 360; the profile 13 package has no
        ' formula rows and gives 0.
        Assert.Equal(360D, _service.DetermineAmountOfFormulaInPackage(sofiasRx))
        Assert.Equal(0D, _service.DetermineAmountOfFormulaInPackage(anasRx))
    End Sub

#End Region

#Region " Breastfeeding level description "

    <Fact>
    Public Sub AssignBFLevelDescriptionDescribesTheRxsOfTheFamily()
        _service.GetBenefitFamily(1001)
        Dim sofia As cParticipant = SofiaWithFormula(4, 5)

        ' Without arguments, every Rx of the family is described. The infant is set up at 4 months
        ' with 5 cans, which counts as within range, and member 100103 gets no description.
        _service.AssignBFLevelDescription()

        Assert.Equal("Partial BF Within Range", Member(100101).cParticipantRXList(0).BFLevelDescription)
        Assert.Equal("Partial BF Within Range", sofia.cParticipantRXList(0).BFLevelDescription)
        Assert.True(String.IsNullOrEmpty(Member(100103).cParticipantRXList(0).BFLevelDescription))
    End Sub

    <Theory>
    <InlineData(100101, 11, "No WIC Formula")>
    <InlineData(100101, 13, "Partial BF Within Range")>
    <InlineData(100101, 14, "Partial BF Out of Range")>
    <InlineData(100101, 15, "Full Formula")>
    <InlineData(100102, 31, "No WIC Formula")>
    <InlineData(100102, 38, "Full Formula")>
    Public Sub BreastfeedingAndInfantRxsAreDescribedByTheirProfile(ByVal ffMemberId As Integer, ByVal profileNr As Integer, ByVal expected As String)
        _service.GetBenefitFamily(1001)
        Dim participant As cParticipant = Member(ffMemberId)
        Dim rx As cParticipantRX = participant.cParticipantRXList(0)
        rx.PPro_ID = ProfileId(profileNr)
        GivePackages(rx, profileNr)

        _service.TryAssignBFLevelDescription(participant, rx)
        Assert.Equal(expected, rx.BFLevelDescription)
        ' The description is cleared between the two calls, so AssignBFLevelDescription has to set
        ' it itself and cannot pass on what TryAssign left.
        rx.BFLevelDescription = Nothing
        _service.AssignBFLevelDescription(participant, rx)
        Assert.Equal(expected, rx.BFLevelDescription)
    End Sub

    <Theory>
    <InlineData(4, 5, "Partial BF Within Range")>
    <InlineData(3, 5, "Partial BF Out of Range")>
    <InlineData(4, 10, "Full Formula")>
    <InlineData(4, 0, "No WIC Formula")>
    Public Sub PartiallyBreastfedInfantIsDescribedByTheFormulaForItsAge(ByVal ageMonths As Integer, ByVal cans As Integer, ByVal expected As String)
        _service.GetBenefitFamily(1001)
        Dim sofia As cParticipant = SofiaWithFormula(ageMonths, cans)
        Dim rx As cParticipantRX = sofia.cParticipantRXList(0)

        _service.TryAssignBFLevelDescription(sofia, rx)
        Assert.Equal(expected, rx.BFLevelDescription)
        rx.BFLevelDescription = Nothing
        _service.AssignBFLevelDescription(sofia, rx)
        Assert.Equal(expected, rx.BFLevelDescription)
    End Sub

    <Fact>
    Public Sub PartiallyBreastfedInfantIsDescribedOnTheFloatingCycleOfAFamilyNeverIssued()
        ' The issuance cycle is set to Floating, and clearing every participant's FIs and EBT
        ' issuances leaves a family never issued. The fixed birth and begin dates make the
        ' expected range independent of today.
        Dim service = IssuanceDateTests.CreateRootWorkItemWith("FI.FoodIssuanceCycle", "Floating").Services.Get(Of IClinicServicesDataModuleService)(True)
        service.GetBenefitFamily(1001)
        For Each participant In service.BenefitFamily.CurrentParticipants
            participant.cFIList.Clear()
            participant.cParticipantEBTIssuanceList.Clear()
        Next
        Dim sofia As cParticipant = service.BenefitFamily.CurrentParticipants.First(Function(p) p.FamilyMember.FFMemberID = 100102)
        sofia.BirthDt = New DateTimeOffset(#9/1/2024#)
        sofia.FamilyMember.BirthDtDate = #9/1/2024#
        Dim rx As cParticipantRX = sofia.cParticipantRXList(0)
        rx.EffectiveBegDt = #2/10/2025#
        GivePackages(rx, 35)

        service.TryAssignBFLevelDescription(sofia, rx)
        Assert.Equal("Partial BF Within Range", rx.BFLevelDescription)
        rx.BFLevelDescription = Nothing
        service.AssignBFLevelDescription(sofia, rx)
        Assert.Equal("Partial BF Within Range", rx.BFLevelDescription)
    End Sub

    <Fact>
    Public Sub PregnantRxIsDescribedOnlyForAMultifetalPregnancy()
        _service.GetBenefitFamily(1002)
        Dim linh As cParticipant = Member(100201)
        Dim rx As cParticipantRX = linh.cParticipantRXList(0)

        _service.TryAssignBFLevelDescription(linh, rx)
        _service.AssignBFLevelDescription(linh, rx)
        ' Without a multifetal pregnancy, neither call describes a pregnant woman's Rx.
        Assert.True(String.IsNullOrEmpty(rx.BFLevelDescription))

        linh.CurrentPregnancy.MultifetalIn = True
        _service.TryAssignBFLevelDescription(linh, rx)
        Assert.Equal("Multiples", rx.BFLevelDescription)
        rx.BFLevelDescription = Nothing
        _service.AssignBFLevelDescription(linh, rx)
        Assert.Equal("Multiples", rx.BFLevelDescription)
    End Sub

    ''' <summary>
    ''' A pregnant woman who breastfeeds only, and whose infant's newest interview says so, is described as
    ''' exclusively breastfeeding.
    ''' </summary>
    <Fact>
    Public Sub PregnantAndBreastfeedingRxIsDescribedByTheInfantsInterview()
        _service.GetBenefitFamily(1001)
        Dim ana As cParticipant = Member(100101)
        Dim rx As cParticipantRX = ana.cParticipantRXList(0)
        ' Profile 3 begins next month. Both the woman's pregnant interview and the infant's newest
        ' interview must report exclusive breastfeeding to get this description.
        rx.PPro_ID = ProfileId(3)
        rx.EffectiveBegDt = FirstOfMonth.AddMonths(1)
        ana.cInterviewPregnantList.Add(New cInterviewPregnant(True, ana.ID) With {.ExclusiveBFIn = True})
        Dim sofia As cParticipant = Member(100102)
        Dim interview As cInterviewInfant = sofia.cBreastfeedingList(0).ConvertToInterview(Of cInterviewInfant)()
        interview.BFActionCd = "EXCL"
        sofia.cInterviewInfantList.Add(interview)

        _service.TryAssignBFLevelDescription(ana, rx)

        Assert.Equal("Exclusively Breastfeeding", rx.BFLevelDescription)
    End Sub

    <Fact>
    Public Sub PastRxKeepsItsDescription()
        _service.GetBenefitFamily(1001)
        Dim ana As cParticipant = Member(100101)
        Dim rx As cParticipantRX = ana.cParticipantRXList(0)
        ' The Rx ended a month ago, and both calls leave its existing description unchanged.
        rx.EffectiveBegDt = Date.Today.AddMonths(-3)
        rx.EffectiveEndDt = Date.Today.AddMonths(-1)
        rx.BFLevelDescription = "Full Formula"

        _service.TryAssignBFLevelDescription(ana, rx)
        _service.AssignBFLevelDescription(ana, rx)

        Assert.Equal("Full Formula", rx.BFLevelDescription)
    End Sub

#End Region

#Region " Create participant Rxs "

    <Fact>
    Public Sub CreateParticipantRxsAddsTheRxOfTheProfileAChildGrowsInto()
        Dim diego As cParticipant = DiegoTurningTwo()
        Dim previousRx As cParticipantRX = diego.cParticipantRXList(0)
        Dim nextMonth As Date = FirstOfMonth.AddMonths(1)

        ' The result maps each participant's name to the begin dates of the Rxs created, each with
        ' a Boolean. Because the child turns 24 in mid-month, the profile 52 Rx begins on the
        ' first of next month, and the old Rx ends one millisecond before that.
        Dim created As Dictionary(Of String, Dictionary(Of Date, Boolean)) = _service.CreateParticipantRxs(True)

        Assert.Equal({nextMonth}, created("Diego Garcia").Keys.ToArray())
        Assert.True(created("Diego Garcia")(nextMonth))
        Dim newRx As cParticipantRX = diego.cParticipantRXList.Single(Function(r) r.isNew)
        Assert.Equal(ProfileId(52), newRx.PPro_ID)
        Assert.Equal(nextMonth, newRx.EffectiveBegDt.Date)
        Assert.Equal("Changed Child 12-23 Low Fat Milk", newRx.Name)
        Assert.Equal(4D, Quantity(newRx.RxFoodPackage, MilkLowFatGallon))
        ' The new package carries 4 gallons of low fat milk and no whole milk row at all.
        Assert.DoesNotContain(newRx.RxFoodPackage.Tables(0).Rows.Cast(Of DataRow)(), Function(r) r("ItemID").Equals(MilkWholeGallon))
        Assert.Equal(nextMonth.AddMilliseconds(-1), previousRx.EffectiveEndDt.Value.DateTime)
    End Sub

    <Fact>
    Public Sub CreateParticipantRxsLooksAtTheExtraMonthOnlyWhenAsked()
        DiegoTurningTwo()

        ' With False, the growth into next month's profile is not looked at: nothing is added, and
        ' the child keeps one Rx.
        Dim created As Dictionary(Of String, Dictionary(Of Date, Boolean)) = _service.CreateParticipantRxs(False)

        Assert.False(created.ContainsKey("Diego Garcia"))
        Assert.Single(Member(100103).cParticipantRXList)
    End Sub

    ''' <summary>
    ''' A tailored Rx is followed, like any other, by the Rx of the profile the child grows into.
    ''' </summary>
    <Fact>
    Public Sub CreateParticipantRxsAddsTheNextRxAfterATailoredRx()
        Dim diego As cParticipant = DiegoTurningTwo()
        ' Prefixing the name with "Tailored" does not stop the next Rx from being created.
        diego.cParticipantRXList(0).Name = "Tailored " & diego.cParticipantRXList(0).Name

        Dim created As Dictionary(Of String, Dictionary(Of Date, Boolean)) = _service.CreateParticipantRxs(True)

        Assert.Contains("Diego Garcia", created.Keys)
        Assert.True(created("Diego Garcia")(FirstOfMonth.AddMonths(1)))
        Assert.Equal(ProfileId(52), diego.cParticipantRXList.Single(Function(r) r.isNew).PPro_ID)
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub AnUnsavedRxOfTheMonthIsReplacedOnlyWhenStaffAgree(ByVal agree As Boolean)
        Dim diego As cParticipant = DiegoTurningTwo()
        Dim nextMonth As Date = FirstOfMonth.AddMonths(1)
        ' An unsaved profile 51 Rx begins on day 5 of next month, the month the new Rx would
        ' start. The answerer replies to the one question asked. Yes moves the unsaved Rx to the
        ' deleted list and adds the profile 52 Rx; No keeps it, and nothing is created.
        Dim unsavedRx As cParticipantRX = _service.CreateParticipantRx(Model(51), nextMonth.AddDays(4), ProfileId(51))
        unsavedRx.Part_ID = diego.ID
        diego.cParticipantRXList.Add(unsavedRx)
        Dim created As Dictionary(Of String, Dictionary(Of Date, Boolean))

        Using answerer As New MessageBoxAnswerer(If(agree, DialogResult.Yes, DialogResult.No))
            created = _service.CreateParticipantRxs(True)
            Assert.Equal(1, answerer.Asked)
        End Using

        Assert.Equal(agree, created.ContainsKey("Diego Garcia"))
        Assert.Equal(agree, diego.cParticipantRXDeletedList.Contains(unsavedRx))
        Assert.Equal(Not agree, diego.cParticipantRXList.Contains(unsavedRx))
        Assert.Equal(agree, diego.cParticipantRXList.Any(Function(r) ProfileId(52).Equals(r.PPro_ID) AndAlso r.EffectiveBegDt.Date = nextMonth))
    End Sub

    ''' <summary>
    ''' Staff agreeing to replace the unsaved Rx of the month replace that Rx, not an earlier unsaved one.
    ''' </summary>
    <Fact>
    Public Sub ReplacingTheUnsavedRxOfTheMonthKeepsAnEarlierUnsavedRx()
        Dim diego As cParticipant = DiegoTurningTwo()
        ' The earlier unsaved Rx begins a month before the current one and is inserted first in
        ' the list. Only the unsaved Rx of next month may end up on the deleted list.
        Dim earlierRx As cParticipantRX = _service.CreateParticipantRx(Model(51), diego.cParticipantRXList(0).EffectiveBegDt.Date.AddMonths(-1), ProfileId(51))
        earlierRx.Part_ID = diego.ID
        diego.cParticipantRXList.Insert(0, earlierRx)
        Dim unsavedRx As cParticipantRX = _service.CreateParticipantRx(Model(51), FirstOfMonth.AddMonths(1).AddDays(4), ProfileId(51))
        unsavedRx.Part_ID = diego.ID
        diego.cParticipantRXList.Add(unsavedRx)

        Using answerer As New MessageBoxAnswerer(DialogResult.Yes)
            _service.CreateParticipantRxs(True)
            Assert.Equal(1, answerer.Asked)
        End Using

        Assert.Contains(earlierRx, diego.cParticipantRXList)
        Assert.Equal({unsavedRx}, diego.cParticipantRXDeletedList)
    End Sub

    <Fact>
    Public Sub CreateParticipantRxFromAModelTakesTheModelsPackages()
        _service.GetBenefitFamily(1001)

        Dim rx As cParticipantRX = _service.CreateParticipantRx(Model(52), FirstOfMonth, ProfileId(52))

        Assert.Equal("Changed Child 24-59 Low Fat Milk", rx.Name)
        Assert.Equal(ProfileId(52), rx.PPro_ID)
        Assert.Equal(FirstOfMonth, rx.EffectiveBegDt.Date)
        Assert.True(rx.EditableIn)
        Assert.Equal(4D, Quantity(rx.RxFoodPackage, MilkLowFatGallon))
        Assert.Equal(3D, Quantity(rx.TwoThirdRxFoodPackage, MilkLowFatGallon))
        ' Seven food items are parsed under the new Rx's full state Rx id.
        Assert.Equal(7, _service.FIFoodItems.Where(Function(i) i.SRX_ID.Equals(rx.SRx_ID)).Count())
    End Sub

    <Fact>
    Public Sub CreateParticipantRxFromFoodChangesChangesACopyOfThePreviousPackages()
        _service.GetBenefitFamily(1001)
        Dim previousRx As cParticipantRX = Member(100102).cParticipantRXList(0)
        GivePackages(previousRx, 35)
        Dim changes = _foodRules.GetParticipantProfile(ProfileId(36)).cFoodChangeList

        ' Profile 36's food changes apply to a copy of the profile 35 packages: formula goes from
        ' 5 to 4, and the partial packages get 3 and 1. The previous Rx keeps its 5.
        Dim rx As cParticipantRX = _service.CreateParticipantRx(changes, previousRx, FirstOfMonth, ProfileId(36))

        Assert.Equal("Changed Infant Partially Breastfed 6-11", rx.Name)
        Assert.Equal(4D, Quantity(rx.RxFoodPackage, FormulaPowder))
        Assert.Equal(3D, Quantity(rx.RxFoodPackage, InfantCereal))
        Assert.Equal(32D, Quantity(rx.RxFoodPackage, InfantFruitsAndVegetables))
        Assert.Equal(3D, Quantity(rx.TwoThirdRxFoodPackage, FormulaPowder))
        Assert.Equal(1D, Quantity(rx.OneThirdRxFoodPackage, FormulaPowder))
        Assert.Equal(5D, Quantity(previousRx.RxFoodPackage, FormulaPowder))
    End Sub

    ''' <summary>
    ''' On paper, a raised cash-value voucher gets its new F columns right after its own, while the foods on
    ''' later F columns keep their quantities and the columns stay named F1 to Fn.
    ''' </summary>
    <Fact>
    Public Sub RaisingAPaperVoucherKeepsTheOtherFoodsOnTheirFIs()
        ' The FI delivery method makes the packages paper. Juice is moved from F1 to a new F2
        ' column, and Total becomes the sum of both columns.
        Dim service = IssuanceDateTests.CreateRootWorkItemWith("System.FoodBenefitDeliveryMethod", "FI").Services.Get(Of IClinicServicesDataModuleService)(True)
        service.GetBenefitFamily(1001)
        Dim previousRx As cParticipantRX = service.BenefitFamily.CurrentParticipants.First(Function(p) p.FamilyMember.FFMemberID = 100101).cParticipantRXList(0)
        GivePackages(previousRx, 13)
        Dim previous As DataTable = previousRx.RxFoodPackage.Tables(0)
        previous.Columns.Add("F2", GetType(Decimal))
        Dim juiceRow As DataRow = previous.Rows.Cast(Of DataRow)().Single(Function(r) r("ItemID").Equals(Juice))
        juiceRow("F2") = juiceRow("F1")
        juiceRow("F1") = DBNull.Value
        previous.Columns("Total").Expression = "ISNULL(F1, 0) + ISNULL(F2, 0)"
        Dim raise As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFoodChange) From {
            New cFoodChange With {.PCon_ID = FruitsAndVegetables, .ChangeTypeCd = "CHNG", .ChangeQt = 49}}

        Dim rx As cParticipantRX = service.CreateParticipantRx(raise, previousRx, FirstOfMonth, ProfileId(13))

        Dim table As DataTable = rx.RxFoodPackage.Tables(0)
        ' Skip(14) relies on the F columns following the first 14 columns of the table.
        Assert.Equal({"F1", "F2", "F3", "F4"}, table.Columns.Cast(Of DataColumn)().Skip(14).Select(Function(c) c.ColumnName))
        Dim row = Function(id As Guid) table.Rows.Cast(Of DataRow)().Single(Function(r) r("ItemID").Equals(id))
        ' The 49 is split as 47 on F1 and 1 each on F2 and F3, which is 47+1+1 = 49. Juice moves
        ' from F2 to F4 and keeps its 2.
        Assert.Equal({47D, 1D, 1D}, {"F1", "F2", "F3"}.Select(Function(f) CDec(row(FruitsAndVegetables)(f))))
        Assert.Equal(2D, CDec(row(Juice)("F4")))
        Assert.Equal(49D, Quantity(rx.RxFoodPackage, FruitsAndVegetables))
    End Sub

    <Fact>
    Public Sub AdjustParticipantRxDatesEndsEachRxTheDayBeforeTheNextBegins()
        _service.GetBenefitFamily(1001)
        Dim ana As cParticipant = Member(100101)
        Dim firstRx As cParticipantRX = ana.cParticipantRXList(0)
        Dim secondRx As cParticipantRX = _service.CreateParticipantRx(Model(14), FirstOfMonth, ProfileId(14))
        Dim duplicateRx As cParticipantRX = _service.CreateParticipantRx(Model(14), FirstOfMonth.AddMonths(1), ProfileId(14))
        duplicateRx.DuplicateIn = True
        Dim lastRx As cParticipantRX = _service.CreateParticipantRx(Model(13), FirstOfMonth.AddMonths(2), ProfileId(13))
        ana.cParticipantRXList.AddRange({secondRx, duplicateRx, lastRx})

        ' Each Rx ends one millisecond before the next non-duplicate one begins. The second Rx
        ' therefore ends before the last one, skipping the duplicate. The duplicate and the last
        ' Rx get no end date.
        _service.AdjustParticipantRxDates(ana)

        Assert.Equal(FirstOfMonth.AddMilliseconds(-1), firstRx.EffectiveEndDt.Value.DateTime)
        Assert.Equal(FirstOfMonth.AddMonths(2).AddMilliseconds(-1), secondRx.EffectiveEndDt.Value.DateTime)
        Assert.Null(duplicateRx.EffectiveEndDt)
        Assert.Null(lastRx.EffectiveEndDt)
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub CopyRXProdContainerMedDocCopiesContainersAndDocumentsOntoTheNewRx(ByVal copyDocumentId As Boolean)
        _service.GetBenefitFamily(1001)
        Dim previousRx As cParticipantRX = Member(100102).cParticipantRXList(0)
        Dim document As New cMedicalDocumentation With {.ID = Guid.NewGuid(), .DocumentationIDNr = 1, .PRx_ID = previousRx.ID, .MedicalDiagCd = "ALRG"}
        previousRx.cMedicalDocumentationList.Add(document)
        previousRx.cParticipantRxProdContainerList.Clear()
        previousRx.cParticipantRxProdContainerList.Add(New cParticipantRXProdContainer With {.ID = Guid.NewGuid(), .PRx_ID = previousRx.ID, .PCon_ID = FormulaPowder, .OddEvenCd = "ALL", .MedDoc_ID = document.ID})
        Dim rx As cParticipantRX = _service.CreateParticipantRx(Model(35), FirstOfMonth, ProfileId(35))
        ' The new package row points at the previous Rx's document, so the copy has a reference to
        ' remap.
        rx.RxFoodPackage.Tables(0).Rows(0)("MedDocID") = document.ID

        _service.CopyRXProdContainerMedDoc(rx, previousRx, copyDocumentId)

        Dim copiedDocument As cMedicalDocumentation = rx.cMedicalDocumentationList.Single()
        Assert.NotEqual(document.ID, copiedDocument.ID)
        Assert.Equal(rx.ID, copiedDocument.PRx_ID)
        Assert.Equal("ALRG", copiedDocument.MedicalDiagCd)
        Dim container As cParticipantRXProdContainer = rx.cParticipantRxProdContainerList.Single()
        Assert.Equal(FormulaPowder, container.PCon_ID)
        Dim expectedDocument As Guid = If(copyDocumentId, copiedDocument.ID, Guid.Empty)
        ' With copyDocumentId True, the row and the container both point at the copied document.
        ' With False both hold Guid.Empty, and GetValueOrDefault also turns a Nothing MedDoc_ID
        ' into Guid.Empty.
        Assert.Equal(expectedDocument, rx.RxFoodPackage.Tables(0).Rows(0)("MedDocID"))
        Assert.Equal(expectedDocument, container.MedDoc_ID.GetValueOrDefault())
    End Sub

    <Theory>
    <InlineData("I", "PART", False, 8, 36)>
    <InlineData("I", "PART", True, 8, 44)>
    <InlineData("B", "PTOT", False, Nothing, 14)>
    <InlineData("X", "", False, Nothing, 0)>
    Public Sub GetParticipantProfileFindsTheProfileThatFits(ByVal type As String, ByVal bfLevel As String, ByVal specialDiet As Boolean, ByVal age As Integer?, ByVal profileNr As Integer)
        ' CType(Nothing, Byte?) keeps a missing age as Nothing. With a plain Byte in the other
        ' branch, If would type the result as Byte and turn Nothing into 0.
        Dim profile As cPProfileReadOnly = _service.GetParticipantProfile(type, bfLevel, specialDiet, False, If(age.HasValue, CByte(age.Value), CType(Nothing, Byte?)))

        ' A profile number of 0 stands for no match. The Guid? cast keeps the expected value
        ' Nothing, so it can be compared with profile?.ID.
        Assert.Equal(If(profileNr = 0, Nothing, CType(ProfileId(profileNr), Guid?)), profile?.ID)
    End Sub

    <Theory>
    <InlineData(8, True, "21", 5)>
    <InlineData(8, True, "21,41", 5)>
    <InlineData(8, True, "21,10", Nothing)>
    <InlineData(8, False, "21", Nothing)>
    <InlineData(3, True, "21", Nothing)>
    Public Sub ProfileFallbackIsFoundForASpecialDietOfFormulaOnly(ByVal age As Integer, ByVal specialDiet As Boolean, ByVal categoryNrs As String, ByVal fallbackAge As Integer?)
        Dim rx As New cParticipantRX With {.SpecialDietIn = specialDiet}
        ' Each category number in the comma-separated string becomes one food item on the Rx.
        rx.FIFoodItem = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFIFoodItem)(
            categoryNrs.Split(","c).Select(Function(nr) New cFIFoodItem With {.CategoryNr = Byte.Parse(nr)}))

        Assert.True(_service.ProfileFallbackNeeded)
        ' An 8-month-old on a special diet of category 21, alone or with 41, falls back to age 5.
        ' Adding category 10, dropping the special diet, or an age of 3 gives no fallback.
        Assert.Equal(fallbackAge, _service.CheckForProfileFallback(age, rx))
    End Sub

    <Fact>
    Public Sub ProfileFallbackIsNotNeededWhenTheStateTurnsItOff()
        ' Setting Food.Profile.Fallback to "NO" turns the fallback off, so even a special-diet Rx
        ' gets Nothing.
        Dim service = IssuanceDateTests.CreateRootWorkItemWith("Food.Profile.Fallback", "NO").Services.Get(Of IClinicServicesDataModuleService)(True)
        Dim rx As New cParticipantRX With {.SpecialDietIn = True}

        Assert.False(service.ProfileFallbackNeeded)
        Assert.Null(service.CheckForProfileFallback(8, rx))
    End Sub

#End Region

End Class
