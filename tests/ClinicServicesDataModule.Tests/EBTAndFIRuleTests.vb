Imports System.IO
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.SystemParameterController.Services

''' <summary>
''' The EBT card rules (active, hot, replacement) on a loaded family's card, the FI rules
''' (reprintable, voidable, its description) and the family's floating day.
''' </summary>
Public Class EBTAndFIRuleTests

    ''' <summary>
    ''' Returns the first card of the first income family of the loaded family.
    ''' </summary>
    Private Shared Function Card(ByVal ffFamilyId As Integer) As cEBTCard
        Return LoadedFamily.Load(ffFamilyId).BenefitFamily.cIncomeFamilyList(0).cEBTCardList(0)
    End Function

    ''' <summary>
    ''' Builds a transaction that carries only a type code and dates. Each Date is wrapped in a
    ''' DateTimeOffset using the local offset, and HotCardEffectiveDt stays unset unless a value is
    ''' passed.
    ''' </summary>
    Private Shared Sub AddTransaction(ByVal card As cEBTCard, ByVal typeCd As String, ByVal transactionDt As Date, Optional ByVal hotCardEffectiveDt As Date? = Nothing)
        Dim transaction As New cEBTCardTransaction()
        transaction.EBTTransactionTypeCd = typeCd
        transaction.TransactionDt = New DateTimeOffset(transactionDt)
        If hotCardEffectiveDt.HasValue Then transaction.HotCardEffectiveDt = New DateTimeOffset(hotCardEffectiveDt.Value)
        card.cEBTCardTransactionList.Add(transaction)
    End Sub

    <Fact>
    Public Sub ASetUpCardIsActiveUntilItIsHotCarded()
        Dim ebtCard As cEBTCard = Card(1001)
        AddTransaction(ebtCard, "SETP", Date.Today.AddMonths(-2))
        ' With only a SETP transaction, the card is active, not hot, and has no HotCardedDate.
        Assert.True(ebtCard.IsAnActiveCard)
        Assert.False(ebtCard.IsAHotCard)
        Assert.Null(ebtCard.HotCardedDate)

        ' A HOTC transaction dated now, with no effective date, makes the card a current hot card
        ' and no longer active.
        AddTransaction(ebtCard, "HOTC", DateTime.Now)

        Assert.False(ebtCard.IsAnActiveCard)
        Assert.True(ebtCard.IsAHotCard)
        Assert.True(ebtCard.IsACurrentHotCard)
        ' HotCardedDate holds the day only, so a HOTC at DateTime.Now compares equal to
        ' Date.Today.
        Assert.Equal(Date.Today, ebtCard.HotCardedDate.Value)
    End Sub

    <Fact>
    Public Sub AHotCardEffectiveLaterStaysActiveUntilThen()
        Dim ebtCard As cEBTCard = Card(1002)
        AddTransaction(ebtCard, "SETP", Date.Today.AddMonths(-2))
        ' With HOTC effective three days from today, the card counts as hot but not currently hot.
        ' It stays active and has no HotCardedDate yet.
        AddTransaction(ebtCard, "HOTC", DateTime.Now, Date.Today.AddDays(3))

        Assert.True(ebtCard.IsAHotCard)
        Assert.False(ebtCard.IsACurrentHotCard)
        Assert.True(ebtCard.IsAnActiveCard)
        Assert.Null(ebtCard.HotCardedDate)
    End Sub

    ''' <summary>
    ''' A hot card's reason is the one on its hot card transaction, not on a later balance inquiry,
    ''' and the card's newest transaction is the latest one of its latest day.
    ''' </summary>
    <Fact>
    Public Sub TheHotCardReasonComesFromTheHotCardTransactionNotALaterInquiry()
        Dim ebtCard As cEBTCard = Card(1001)
        AddTransaction(ebtCard, "SETP", Date.Today.AddMonths(-2))
        AddTransaction(ebtCard, "HOTC", Date.Today.AddDays(-1))
        ' At this point the HOTC just added is the last list entry, so the reason lands on it.
        ebtCard.cEBTCardTransactionList.Last().HotCardReasonCd = "LOST"
        ' Two BALQ transactions today at 8 and 10 o'clock, both later than yesterday's HOTC. The
        ' newest transaction must be the 10 o'clock one, so the choice uses the time within the
        ' day, not just the date.
        AddTransaction(ebtCard, "BALQ", Date.Today.AddHours(8))
        AddTransaction(ebtCard, "BALQ", Date.Today.AddHours(10))

        Assert.True(ebtCard.IsAHotCard)
        Assert.Equal("LOST", ebtCard.HotCardReasonCode)
        ' The .DateTime of the DateTimeOffset is compared, because the expected value is a plain
        ' local Date.
        Assert.Equal(Date.Today.AddHours(10), ebtCard.MostRecentCardTransaction.TransactionDt.Value.DateTime)
    End Sub

    ''' <summary>
    ''' A REPL dated one month ago counts as a replacement and one six months ago does not, so the
    ''' window edge lies between these two cases.
    ''' </summary>
    <Theory>
    <InlineData(-1, True)>
    <InlineData(-6, False)>
    Public Sub AReplacementCountsForTheLastFourMonths(monthsAgo As Integer, replacement As Boolean)
        Dim ebtCard As cEBTCard = Card(1001)
        Dim replacedOn As Date = Date.Today.AddMonths(monthsAgo)
        AddTransaction(ebtCard, "REPL", replacedOn)

        Assert.Equal(replacement, ebtCard.IsAReplacementCard)
        ' ReplacementInitDate is the REPL date when it counts and Nothing otherwise.
        ' CType(Nothing, Date?) makes the expected value a typed nullable Nothing, so Assert.Equal
        ' compares nullable dates.
        Assert.Equal(If(replacement, replacedOn, CType(Nothing, Date?)), ebtCard.ReplacementInitDate)
        ' A REPL transaction alone leaves the card active.
        Assert.True(ebtCard.IsAnActiveCard)
    End Sub

    <Fact>
    Public Sub AnFIIsVoidableAndReprintableUntilItsLastUseDatePasses()
        Dim anasFI As cFI = LoadedFamily.Participant(LoadedFamily.Load(1001), 100101).cFIList(0)
        Dim linhsFI As cFI = LoadedFamily.Participant(LoadedFamily.Load(1002), 100201).cFIList(0)
        Assert.True(anasFI.Voidable)
        ' Voidable holds without any food items, but Reprintable needs at least one, so it only
        ' turns true after a FIFoodQty is added.
        Assert.False(anasFI.Reprintable)

        anasFI.FoodItems.Add(New FIFoodQty())

        Assert.True(anasFI.Reprintable)
        linhsFI.FoodItems.Add(New FIFoodQty())
        ' Member 100201's FI has a LastUseDt of yesterday. Even with a food item it is then
        ' neither voidable nor reprintable.
        Assert.Equal(Date.Today.AddDays(-1), linhsFI.LastUseDt.Value.Date)
        Assert.False(linhsFI.Voidable)
        Assert.False(linhsFI.Reprintable)
    End Sub

    <Theory>
    <InlineData("void")>
    <InlineData("redeem")>
    Public Sub AVoidedOrRedeemedFIIsNeitherVoidableNorReprintable(change As String)
        Dim fi As cFI = LoadedFamily.Participant(LoadedFamily.Load(1001), 100101).cFIList(0)
        ' A food item is added first, so that Reprintable would otherwise be true. Either a void
        ' reason or a redemption date then turns both flags off.
        fi.FoodItems.Add(New FIFoodQty())
        If change = "void" Then
            fi.VoidReasonCd = "LOST"
        Else
            fi.RedemptionDt = DateTimeOffset.Now
        End If

        Assert.False(fi.Voidable)
        Assert.False(fi.Reprintable)
    End Sub

    <Fact>
    Public Sub TheFIDescriptionShowsItsProrationWhenProrationIsAllowed()
        Dim fi As cFI = LoadedFamily.Participant(LoadedFamily.Load(1001), 100101).cFIList(0)
        ' With the default parameters, the description is the FI number followed by the proration
        ' in parentheses, here Full.
        Assert.Equal("9000102 (Full)", fi.TreeViewDescription)

        fi.ProrationCd = "2"
        fi.VoidReasonCd = "LOST"

        ' ProrationCd 2 shows as 2/3, and the void reason appends [ Voided ].
        Assert.Equal("9000102 (2/3) [ Voided ]", fi.TreeViewDescription)
    End Sub

    <Fact>
    Public Sub TheFIDescriptionHasNoProrationWhenProrationIsNotAllowed()
        ' The default parameter file sits in a Data folder next to the assembly that holds
        ' SystemParameterService.
        Dim parameters As String = Path.Combine(Path.GetDirectoryName(GetType(SystemParameterService).Assembly.Location), "Data", "SystemParameters.txt")
        Dim copy As String = Path.GetTempFileName()
        ' The FI.ProrateAllowed line becomes NO followed by four empty tab-separated fields, and
        ' every other line is copied unchanged.
        File.WriteAllLines(copy, File.ReadAllLines(parameters).Select(Function(l) If(l.StartsWith("FI.ProrateAllowed" & vbTab), "FI.ProrateAllowed" & vbTab & "NO" & vbTab & vbTab & vbTab & vbTab, l)))
        SystemParameterService.DataFilePath = copy
        Try
            Dim fi As cFI = LoadedFamily.Participant(LoadedFamily.Load(1001), 100101).cFIList(0)

            Assert.Equal("9000102", fi.TreeViewDescription)
        Finally
            ' The path is reset before the copy is deleted, so nothing afterwards points at the
            ' missing file.
            SystemParameterService.DataFilePath = Nothing
            File.Delete(copy)
        End Try
    End Sub

    <Fact>
    Public Sub TheFloatingDayIsTheFirstUseDayOfTheEarliestCertifiedParticipantWithAnFI()
        Dim service = LoadedFamily.Load(1002)
        Dim linhsFI As cFI = LoadedFamily.Participant(service, 100201).cFIList(0)
        ' Setting the first use date to the 20th of the current month makes the family floating
        ' day 20.
        linhsFI.FirstUseDt = New DateTimeOffset(New Date(Date.Today.Year, Date.Today.Month, 20))

        Assert.Equal(CShort(20), service.BenefitFamily.FamilyFloatingDayToUse)

        ' With no FI left on that participant, FamilyFloatingDayToUse falls back to 0.
        LoadedFamily.Participant(service, 100201).cFIList.Clear()

        Assert.Equal(CShort(0), service.BenefitFamily.FamilyFloatingDayToUse)
    End Sub

End Class
