Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

''' <summary>
''' The Rx food package datasets the family load builds from its state FIs and parsed back, their
''' verification against the food rules, and the proration of a package to two thirds and one third.
''' </summary>
Public Class FoodPackageRxTests

    ''' <summary>Ana's seeded monthly package: container id suffix and quantity on her one FI.</summary>
    Private Shared ReadOnly AnasPackage As New Dictionary(Of String, Decimal) From {
        {"0103", 5D}, {"0104", 1D}, {"0301", 1D}, {"0401", 2D}, {"0501", 3D}, {"0601", 1D}, {"0701", 1D}, {"1601", 1D}, {"1901", 47D}}

    ''' <summary>
    ''' Takes the last four characters of the id's string form. A Guid prints as 36 characters, so
    ''' "77777777-0000-0000-0000-000000000103" gives "0103". The parameter is typed Object so
    ''' DataRow values and Guids can both be passed.
    ''' </summary>
    Private Shared Function Suffix(ByVal id As Object) As String
        Return id.ToString().Substring(32)
    End Function

    <Fact>
    Public Sub TheFullPackageHasARowPerContainerWithItsQuantityOnTheFI()
        Dim service = LoadedFamily.Load(1001)
        Dim rx As cParticipantRX = LoadedFamily.Participant(service, 100101).cParticipantRXList(0)

        Dim rows = rx.RxFoodPackage.Tables(0).Rows.Cast(Of DataRow)().ToList()
        ' The package table has one row per container, with the FI 1 quantity in F1. Comparing
        ' against the dictionary checks both the set of containers and each quantity.
        Assert.Equal(AnasPackage, rows.ToDictionary(Function(r) Suffix(r("ItemID")), Function(r) CDec(r("F1"))))
        ' Each Total equals F1, because the seeded package uses only the one FI column.
        Assert.All(rows, Sub(r) Assert.Equal(CDec(r("F1")), CDec(r("Total"))))
        ' Only the 1901 rows are selected, and they must be exactly one row flagged CVV.
        Assert.Equal({True}, rows.Where(Function(r) Suffix(r("ItemID")) = "1901").Select(Function(r) CBool(r("CVV"))))
        ' The two-thirds and one-third packages list the same containers, but every Total in them
        ' is 0, so the load does not fill them.
        For Each part As DataSet In {rx.TwoThirdRxFoodPackage, rx.OneThirdRxFoodPackage}
            Assert.Equal(AnasPackage.Keys.OrderBy(Function(k) k), part.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) Suffix(r("ItemID"))).OrderBy(Function(k) k))
            Assert.All(part.Tables(0).Rows.Cast(Of DataRow)(), Sub(r) Assert.Equal(0D, CDec(r("Total"))))
        Next
    End Sub

    <Fact>
    Public Sub AnInfantsFormulaPackageKeepsItsCans()
        Dim service = LoadedFamily.Load(1001)
        Dim rx As cParticipantRX = LoadedFamily.Participant(service, 100102).cParticipantRXList(0)

        ' Single requires the infant package to have exactly one row: container 2101 with 5 in F1.
        Dim row As DataRow = rx.RxFoodPackage.Tables(0).Rows.Cast(Of DataRow)().Single()
        Assert.Equal("2101", Suffix(row("ItemID")))
        Assert.Equal(5D, CDec(row("F1")))
        Assert.True(rx.HasFormula)
        Assert.Equal(450D, rx.DetermineAmountOfFormulaInPackage(String.Empty, CShort(4)))
    End Sub

    <Fact>
    Public Sub AParsedPackageGivesOneStateFIWithTheContainersQuantities()
        Dim service = LoadedFamily.Load(1001)
        Dim ana As cParticipant = LoadedFamily.Participant(service, 100101)
        Dim rx As cParticipantRX = ana.cParticipantRXList(0)
        Dim stateRx As cStateRx = Nothing
        Dim stateFIs As ClientList(Of cStateFI) = Nothing
        Dim foodItems As New ClientList(Of cFIFoodItem)

        ' stateRx and stateFIs start as Nothing and are read afterwards, so the method must fill
        ' them through ByRef parameters. foodItems is filled in place.
        rx.ParseRXFoodPackageDataset(stateRx, stateFIs, rx.RxFoodPackage, foodItems, ana.FoodRuleService)

        Assert.Equal({CByte(1)}, stateRx.cSRxContentsList.Select(Function(c) c.FISeqNr))
        Assert.Equal(stateFIs.Single().ID, stateRx.cSRxContentsList(0).SFI_ID)
        ' The state FI's contents and the food items both map each container to the same quantity
        ' as the package's F1 column.
        Assert.Equal(AnasPackage, stateFIs(0).cSFIContentsList.ToDictionary(Function(c) Suffix(c.PCon_ID), Function(c) c.ItemQt))
        Assert.Equal(AnasPackage, foodItems.ToDictionary(Function(f) Suffix(f.ContainerID), Function(f) f.ItemQt))
        Dim milk As cFIFoodItem = foodItems.First(Function(f) Suffix(f.ContainerID) = "0103")
        ' Category and subcategory names are filled in from the food rule service, not from the
        ' package table.
        Assert.Equal("Milk", milk.CategoryName)
        Assert.Equal("Milk, Low Fat", milk.SubCategoryName)
        Assert.Equal(stateFIs(0).ID, milk.SFI_ID)
    End Sub

    <Fact>
    Public Sub VerifyFoodPackageAlertsOnAFoodOverItsRule()
        Dim service = LoadedFamily.Load(1001)
        Dim ana As cParticipant = LoadedFamily.Participant(service, 100101)
        Dim rx As cParticipantRX = ana.cParticipantRXList(0)
        Dim alerts As New ClientList(Of Alert)
        ' The seeded package passes with no alerts. The same list is reused below, so
        ' Assert.Single there also shows that this first call added nothing.
        Assert.True(rx.VerifyExistingFoodPackage(ana, alerts, False))
        Assert.Empty(alerts)

        ' At 5, the 0103 milk plus the 0104 half gallon give 5×4+2 = 22 qt, exactly the limit. At
        ' 6 they give 24+2 = 26 qt, which produces the 31033 alert quoted below.
        rx.RxFoodPackage.Tables(0).Rows.Cast(Of DataRow)().First(Function(r) Suffix(r("ItemID")) = "0103")("F1") = 6

        Assert.False(rx.VerifyExistingFoodPackage(ana, alerts, False))
        Dim alert As Alert = Assert.Single(alerts)
        Assert.Equal("31033", alert.Number)
        Assert.EndsWith("exceeds the maximum allowed: 22.00 qt allowed, 26.00 qt issued.", alert.Description)
    End Sub

    <Fact>
    Public Sub VerifyFoodPackageWithoutAProfileAlerts4800()
        Dim service = LoadedFamily.Load(1001)
        Dim ana As cParticipant = LoadedFamily.Participant(service, 100101)
        Dim rx As cParticipantRX = ana.cParticipantRXList(0)
        Dim alerts As New ClientList(Of Alert)

        ' With no profile passed in, the check fails with exactly one alert, 4800.
        Assert.False(rx.VerifyFoodPackage(ana, alerts, Nothing, False))

        Assert.Equal({"4800"}, alerts.Select(Function(a) a.Number))
    End Sub

    ''' <summary>
    ''' A package that ships a food directly, where the participant's current package does not, fails the
    ''' direct-ship check with 4848.
    ''' </summary>
    <Fact>
    Public Sub VerifyFoodPackageAlertsOnADirectShipDifferentFromTheCurrentPackage()
        Dim service = LoadedFamily.Load(1001)
        Dim sofia As cParticipant = LoadedFamily.Participant(service, 100102)
        Dim current As cParticipantRX = sofia.cParticipantRXList(0)
        ' The new Rx is built from an empty change list, so its package matches the current Rx's.
        ' It is then given the current Rx's food rule service before it is verified.
        Dim rx As cParticipantRX = service.CreateParticipantRx(New ClientList(Of TALMEBEX.FoodRuleController.Interface.BusinessEntities.cFoodChange), current, Date.Today, current.PPro_ID)
        rx.FoodRuleService = current.FoodRuleService
        rx.RxFoodPackage.Tables(0).Rows(0)("Direct") = True
        Dim alerts As New ClientList(Of Alert)

        ' This overload also takes the family's current participants and a date range running from
        ' today to the day before the same date next month.
        Assert.False(rx.VerifyExistingFoodPackage(sofia, alerts, service.BenefitFamily.CurrentParticipants, False, Date.Today, Date.Today.AddMonths(1).AddDays(-1)))

        Assert.Contains("4848", alerts.Select(Function(a) a.Number))
    End Sub

    ''' <summary>Every quantity in a package that is not a whole number is reported, also after an earlier
    ''' row of that package has already raised an alert.</summary>
    <Theory>
    <InlineData("Full")>
    <InlineData("2/3")>
    <InlineData("1/3")>
    Public Sub EachFractionalQuantityIsReportedAfterAnEarlierAlert(ByVal level As String)
        Dim service = LoadedFamily.Load(1001)
        Dim ana As cParticipant = LoadedFamily.Participant(service, 100101)
        Dim rx As cParticipantRX = ana.cParticipantRXList(0)
        ' The level string chooses the package and also appears in the expected alert text.
        Dim package As DataSet = If(level = "Full", rx.RxFoodPackage, If(level = "2/3", rx.TwoThirdRxFoodPackage, rx.OneThirdRxFoodPackage))
        Dim rows = package.Tables(0).Rows.Cast(Of DataRow)()
        rows.First(Function(r) Suffix(r("ItemID")) = "0103")("F1") = 0.5D
        rows.First(Function(r) Suffix(r("ItemID")) = "0104")("F1") = 1.5D
        Dim alerts As New ClientList(Of Alert)

        Assert.False(rx.VerifyExistingFoodPackage(ana, alerts, False))

        ' Each fractional row adds its own 31043 alert after the 4824. alerts(2) is the second
        ' one, for the 1.5 row.
        Assert.Equal({"4824", "31043", "31043"}, alerts.Select(Function(a) a.Number))
        Assert.EndsWith($"half gallon {level} Qty of 1.5 is not a whole number of Whole units.", alerts(2).Description)
    End Sub

    <Theory>
    <InlineData(2, New Double() {3, 1, 1, 1, 2, 1, 1, 1, 47})>
    <InlineData(1, New Double() {2, 1, 1, 1, 1, 1, 1, 1, 47})>
    Public Sub ProrationTakesTwoThirdsOrOneThirdOfEachFood(packageAmount As Short, expected As Double())
        Dim service = LoadedFamily.Load(1001)
        Dim ana As cParticipant = LoadedFamily.Participant(service, 100101)
        Dim rx As cParticipantRX = ana.cParticipantRXList(0)
        Dim proration As New FoodBenefitsProration(packageAmount, ana.FoodRuleService)
        ' Rows are fed in suffix order, so the FoodItems sequence lines up with the expected
        ' arrays.
        Dim rows = rx.RxFoodPackage.Tables(0).Rows.Cast(Of DataRow)().OrderBy(Function(r) Suffix(r("ItemID"))).ToList()
        For Each row As DataRow In rows
            ' Each container is registered with its total and its Direct and CVV flags, and then
            ' its quantity is put on FI 1 through the index that was returned.
            Dim index As Integer = proration.PopulateProrationFoodItem(CType(row("ItemID"), Guid), CDec(row("Total")), CBool(row("Direct")), CBool(row("CVV")))
            proration.FoodItems(index).PopulateProrationFoodItemFI(1, CDec(row("F1")))
        Next

        Assert.True(proration.Prorate(False))

        ' The prorated package still fits on one FI, so FisForItem(0) holds the whole output and
        ' equals TotalQtyOut.
        Assert.Equal(CByte(1), proration.ProratedNumberOfFIs)
        Assert.Equal(expected.Select(Function(q) CDec(q)), proration.FoodItems.Select(Function(f) f.FisForItem(0)._qtyOut))
        Assert.Equal(expected.Select(Function(q) CDec(q)), proration.FoodItems.Select(Function(f) f.TotalQtyOut))
    End Sub

    <Fact>
    Public Sub AFullPackageIsNotProrated()
        Dim service = LoadedFamily.Load(1001)
        Dim proration As New FoodBenefitsProration(3, LoadedFamily.Participant(service, 100101).FoodRuleService)
        proration.PopulateProrationFoodItem(New Guid("77777777-0000-0000-0000-000000000103"), 5D, False, False)
        proration.FoodItems(0).PopulateProrationFoodItemFI(1, 5D)

        ' An amount of 3 is the full package: Prorate returns False and leaves the output quantity
        ' at 0.
        Assert.False(proration.Prorate(False))
        Assert.Equal(0D, proration.FoodItems(0).TotalQtyOut)
    End Sub

End Class
