Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Shell

''' <summary>
''' EBT cards are looked up by number and saved.
''' </summary>
Public Class EBTCardTests

    ''' <summary>
    ''' Card numbers are Decimal constants (D suffix), matching the CardNr type compared below.
    ''' </summary>
    Private Const Card1001 As Decimal = 6011000000001001D
    Private Const Card1002 As Decimal = 6011000000001002D

    Private _service As IClinicServicesDataModuleService

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own root work item and
    ''' service.
    ''' </summary>
    Public Sub New()
        _service = Program.CreateRootWorkItem().Services.Get(Of IClinicServicesDataModuleService)(True)
    End Sub

    <Fact>
    Public Sub LookupByOneAndByTwoNumbersFillsTheCardSet()
        ' The lookup fills EBTCardDataSetEntity, and the card brings its issuances with it: one
        ' issuance holding four issued foods.
        _service.GetEBTCardByCardNumber(Card1001)
        Dim one As cEBTCard = _service.EBTCardDataSetEntity.cEBTCardList.Single()
        Assert.Equal(New Guid("1f000000-0000-0000-0000-000000001001"), one.IncF_ID)
        Assert.Equal(4, one.cEBTIssuanceList.Single().cEBTIssuedFoodList.Count)

        ' After the two-number lookup the set holds exactly these two cards, not Card1001 twice.
        _service.GetEBTCardByCardNumber(Card1001, Card1002)

        Assert.Equal({Card1001, Card1002}, _service.EBTCardDataSetEntity.cEBTCardList.Select(Function(c) c.CardNr).OrderBy(Function(n) n).ToArray())
    End Sub

    <Fact>
    Public Sub LookupsThatReturnTheCardLeaveTheCardSet()
        _service.GetEBTCardByCardNumber(Card1001)

        ' Both of these lookups return a set of their own and leave EBTCardDataSetEntity with the
        ' card loaded before.
        Dim byNr As cEBTCardDataSetEntity = _service.GetEBTCardByCardNr(Card1002)
        Dim forActivities As cEBTCardDataSetEntity = _service.GetEBTCardByCardForCardActivities(Card1002)

        Assert.Equal(Card1002, byNr.cEBTCardList.Single().CardNr)
        Assert.Equal(Card1002, forActivities.cEBTCardList.Single().CardNr)
        Assert.Equal(Card1001, _service.EBTCardDataSetEntity.cEBTCardList.Single().CardNr)
    End Sub

    <Fact>
    Public Sub UnknownCardNumberGivesNoCard()
        ' A number with no card leaves an empty set rather than Nothing.
        _service.GetEBTCardByCardNumber(6011999999999999D)

        Assert.Empty(_service.EBTCardDataSetEntity.cEBTCardList)
    End Sub

    <Fact>
    Public Sub SaveKeepsANewCardTransactionOnTheServer()
        _service.GetEBTCardByCardNumber(Card1002)
        Dim card As cEBTCard = _service.EBTCardDataSetEntity.cEBTCardList.Single()
        ' The new transaction needs its own ID, and EBTC_ID points at the card.
        card.cEBTCardTransactionList.Add(New cEBTCardTransaction With {.ID = Guid.NewGuid(), .EBTC_ID = card.ID, .EBTTransactionTypeCd = "HOT", .HotCardReasonCd = "LOST"})

        _service.SaveEBTCard()

        ' Reading back with GetEBTCardByCardNr shows the saved card has exactly one transaction,
        ' carrying the reason.
        Dim saved As cEBTCard = _service.GetEBTCardByCardNr(Card1002).cEBTCardList.Single()
        Assert.Equal("LOST", saved.cEBTCardTransactionList.Single().HotCardReasonCd)
    End Sub

    <Fact>
    Public Sub SaveOfAReplacementCardSetSavesBothCards()
        _service.GetEBTCardByCardNumber(Card1001)
        Dim oldCard As cEBTCard = _service.EBTCardDataSetEntity.cEBTCardList.Single()
        oldCard.cEBTCardTransactionList.Add(New cEBTCardTransaction With {.ID = Guid.NewGuid(), .EBTC_ID = oldCard.ID, .EBTTransactionTypeCd = "HOT", .HotCardReasonCd = "DAMAGED"})
        Dim replacement As New cEBTCardDataSetEntity
        replacement.cEBTCardList.Add(oldCard)
        replacement.cEBTCardList.Add(New cEBTCard With {.ID = Guid.NewGuid(), .CardNr = 6011000000001003D, .IncF_ID = oldCard.IncF_ID})
        ' A replacement is saved through NewEBTCardDataSetEntity, holding the old card and a new
        ' one with the same IncF_ID. After SaveEBTCard the property is Nothing,
        ' EBTCardDataSetEntity holds both cards, and each card reads back from storage.
        _service.NewEBTCardDataSetEntity = replacement

        _service.SaveEBTCard()

        Assert.Null(_service.NewEBTCardDataSetEntity)
        Assert.Equal(2, _service.EBTCardDataSetEntity.cEBTCardList.Count)
        Assert.Equal("DAMAGED", _service.GetEBTCardByCardNr(Card1001).cEBTCardList.Single().cEBTCardTransactionList.Single().HotCardReasonCd)
        Assert.Equal(oldCard.IncF_ID, _service.GetEBTCardByCardNr(6011000000001003D).cEBTCardList.Single().IncF_ID)
    End Sub

End Class
