Imports System.IO
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Shell
Imports TALMEBEX.SystemParameterController.Services

''' <summary>
''' Certification snapshots and manual FIs, read and saved with the family.
''' </summary>
Public Class CertificationAndManualFITests

    Private ReadOnly Ana As New Guid("fe000000-0000-0000-0000-000000100101")

    <Fact>
    Public Sub SnapshotsOfAMemberFillTheSnapshotSet()
        Dim service As IClinicServicesDataModuleService = CreateService()

        ' The return value is ignored. This overload fills CertificationSnapshotDataSetEntity, and
        ' Single then requires exactly one snapshot for this member.
        service.GetCertificationSnapshotByFamilyMemberId(Ana)

        Dim snapshot As cCertificationSnapshot = service.CertificationSnapshotDataSetEntity.cCertificationSnapshotList.Single()
        Assert.Equal(100101, snapshot.FFMemberID.Value)
        Assert.Equal("B", snapshot.ParticipantTypeCd)
    End Sub

    <Fact>
    Public Sub SnapshotOfACertificationIsTheOneStartingWithIt()
        Dim service As IClinicServicesDataModuleService = CreateService()
        service.GetBenefitFamily(1001)
        ' Family 1001 must be loaded first. Without it there is no participant, and so no
        ' LatestCertification to hand to the two-argument lookup.
        Dim participant As cParticipant = service.BenefitFamily.cFamilyMemberList.Single(Function(m) m.ID = Ana).cParticipantList(0)

        ' This overload returns the matching snapshot itself, not only through the snapshot set.
        Dim snapshot As cCertificationSnapshot = service.GetCertificationSnapshotByFamilyMemberId(Ana, participant.LatestCertification)

        Assert.Equal(New Guid("c0000000-0000-0000-0000-000000000001"), snapshot.ID)
        ' A different member ID with the same certification gives Nothing, so a matching
        ' certification alone is not enough for a hit.
        Assert.Null(service.GetCertificationSnapshotByFamilyMemberId(New Guid("fe000000-0000-0000-0000-000000100102"), participant.LatestCertification))
    End Sub

    ''' <summary>
    ''' A snapshot stored without a certification category reads as an empty category.
    ''' </summary>
    <Fact>
    Public Sub ASnapshotWithoutACategoryCodeHasAnEmptyCategory()
        Dim service As IClinicServicesDataModuleService = CreateService()
        service.GetCertificationSnapshotByFamilyMemberId(Ana)

        Dim snapshot As cCertificationSnapshot = service.CertificationSnapshotDataSetEntity.cCertificationSnapshotList.Single()
        ' The stored code stays Nothing, while the derived CertificationCategory text is
        ' String.Empty, so the derived value never passes the Nothing through.
        Assert.Null(snapshot.CertificationCategoryCd)
        Assert.Equal(String.Empty, snapshot.CertificationCategory)
    End Sub

    ''' <summary>
    ''' The previous certification is the one that ended before the current certification started.
    ''' </summary>
    <Fact>
    Public Sub ThePreviousCertificationIsTheOneEndedBeforeTheCurrentStarted()
        Dim participant As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1001), 100101)
        Dim current As cCertification = participant.CurrentCertification
        ' Before any older certification exists, PreviousCertification is Nothing.
        Assert.Null(participant.PreviousCertification)

        ' The older certification ends the day before the current one starts and begins twelve
        ' months earlier. For a current start on day D, that is an end of D-1 and a start twelve
        ' months before D. It reuses the current App_ID and goes into the current application's
        ' certification list.
        Dim older As New cCertification(True, current.App_ID) With {
            .ApplicationTypeCd = "REG", .StartDt = current.StartDt.AddMonths(-12), .CertificationEndDt = current.StartDt.AddDays(-1)}
        participant.CurrentApplication.cCertificationList.Add(older)

        ' Adding an older certification must not move CurrentCertification. The same instance
        ' stays current, and the added one is reported as previous.
        Assert.Same(current, participant.CurrentCertification)
        Assert.Same(older, participant.PreviousCertification)
    End Sub

    <Fact>
    Public Sub FamilySaveSavesAChangedSnapshot()
        Dim service As IClinicServicesDataModuleService = CreateService()
        service.GetBenefitFamily(1001)
        service.GetCertificationSnapshotByFamilyMemberId(Ana)
        ' The edit is made on the snapshot set, but it is SaveBenefitFamily, the family save, that
        ' has to persist it.
        service.CertificationSnapshotDataSetEntity.cCertificationSnapshotList(0).HighRiskIn = True

        service.SaveBenefitFamily()
        ' The snapshot is read back after the save, and the assertion checks the value that comes
        ' back.
        service.GetCertificationSnapshotByFamilyMemberId(Ana)

        Assert.True(service.CertificationSnapshotDataSetEntity.cCertificationSnapshotList.Single().HighRiskIn)
    End Sub

    <Fact>
    Public Sub ManualFIsAreFoundByTheirNumbers()
        Dim service As IClinicServicesDataModuleService = CreateService()

        ' Numbers are passed as one comma-separated string. The results are trimmed and sorted
        ' before comparing, so padding in FI_Nr and the order returned do not matter.
        Dim found As cManualFIDataSetEntity = service.GetManualFIsByFINumbers("9000101,9000201")

        Assert.Equal({"9000101", "9000201"}, found.cFIList.Select(Function(fi) fi.FI_Nr.Trim()).OrderBy(Function(n) n).ToArray())
        ' An empty number string gives an empty FI list.
        Assert.Empty(service.GetManualFIsByFINumbers("").cFIList)
    End Sub

    ''' <summary>
    ''' The same save runs under two delivery methods. With EBT, the new card transaction is kept
    ''' and the FI void is not; with FI, the void is kept and the transaction is not. So
    ''' SaveBenefitFamily saves only the side that matches the system parameter.
    ''' </summary>
    <Theory>
    <InlineData("EBT", 1, Nothing)>
    <InlineData("FI", 0, "LOST")>
    Public Sub FamilySaveSavesCardsInAnEBTStateAndManualFIsInAnFIState(deliveryMethod As String, cardTransactions As Integer, voidReason As String)
        ' The delivery method has to be in the parameter file while the service is built, because
        ' CreateService resets the file path right after creation.
        Dim service As IClinicServicesDataModuleService = CreateService(deliveryMethod)
        service.GetBenefitFamily(1001)
        service.GetEBTCardByCardNumber(6011000000001001D)
        Dim card As cEBTCard = service.EBTCardDataSetEntity.cEBTCardList(0)
        ' The new transaction gets its own ID, and EBTC_ID points at the loaded card.
        card.cEBTCardTransactionList.Add(New cEBTCardTransaction With {.ID = Guid.NewGuid(), .EBTC_ID = card.ID, .EBTTransactionTypeCd = "HOT", .HotCardReasonCd = "LOST"})
        ' ManualFIs is the list the family save takes manual FIs from. The FI is fetched by number
        ' and added there, so that its void reason can travel with the family.
        service.ManualFIs.AddRange(service.GetManualFIsByFINumbers("9000102").cFIList)
        service.ManualFIs(0).VoidReasonCd = "LOST"

        service.SaveBenefitFamily()

        ' GetEBTCardByCardNr returns its own set, so the count reflects what was stored: 1 in the
        ' EBT case and 0 in the FI case.
        Assert.Equal(cardTransactions, service.GetEBTCardByCardNr(6011000000001001D).cEBTCardList.Single().cEBTCardTransactionList.Count)
        Assert.Equal(voidReason, service.GetManualFIsByFINumbers("9000102").cFIList.Single().VoidReasonCd)
    End Sub

    ''' <summary>
    ''' A fresh start, with the food benefit delivery method of the system parameters replaced when one is given.
    ''' </summary>
    Private Function CreateService(Optional deliveryMethod As String = Nothing) As IClinicServicesDataModuleService
        ' With no delivery method given, the service is built on the default parameter file.
        If deliveryMethod Is Nothing Then Return Program.CreateRootWorkItem().Services.Get(Of IClinicServicesDataModuleService)(True)
        Dim parameterFile As String = Path.GetTempFileName()
        ' Each line is copied unchanged, except the one starting with
        ' System.FoodBenefitDeliveryMethod plus a tab, which is rewritten with the given value.
        ' Matching on key plus tab keeps a longer key with the same prefix from being replaced.
        File.WriteAllLines(parameterFile, File.ReadAllLines(SystemParameterService.DataFilePath).Select(
            Function(line) If(line.StartsWith("System.FoodBenefitDeliveryMethod" & vbTab), "System.FoodBenefitDeliveryMethod" & vbTab & deliveryMethod, line)))
        Try
            ' The path only has to point at the copy while the work item and service are built.
            ' Finally resets it to Nothing even if creation throws, so later code reads the
            ' default file.
            SystemParameterService.DataFilePath = parameterFile
            Return Program.CreateRootWorkItem().Services.Get(Of IClinicServicesDataModuleService)(True)
        Finally
            SystemParameterService.DataFilePath = Nothing
        End Try
    End Function

End Class
