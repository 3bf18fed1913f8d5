Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Shell

''' <summary>
''' Create, save, retrieve participants into, clear, refresh and clone a family.
''' </summary>
Public Class FamilySaveTests

    ''' <summary>
    ''' Guid of the seeded family that the tests load by its number 1001. Reloading by this Guid
    ''' after a save reads the saved state back, so a change that survives the reload reached the
    ''' server.
    ''' </summary>
    Private ReadOnly Family1001 As New Guid("bf000000-0000-0000-0000-000000001001")
    ''' <summary>
    ''' Clinic passed to CreateNewBenefitFamily. The new participant's ClinicId and the saved family
    ''' clinic row's Cln_ID are both expected to equal it.
    ''' </summary>
    Private ReadOnly MainStreetClinic As New Guid("33333333-0000-0000-0000-000000000001")

    Private _rootWorkItem As WorkItem
    Private _service As IClinicServicesDataModuleService
    Private _topics As TopicRecorder

    ''' <summary>
    ''' xUnit builds a fresh instance for each test, so every test gets its own root work item,
    ''' service and recorder, and no loaded family or recorded topic carries over.
    ''' </summary>
    Public Sub New()
        _rootWorkItem = Program.CreateRootWorkItem()
        ' The True argument makes the lookup fail instead of returning Nothing when the service is
        ' not registered.
        _service = _rootWorkItem.Services.Get(Of IClinicServicesDataModuleService)(True)
        ' The recorder is added to the root work item, so it sees the topics the service
        ' publishes; Raised keeps their names in the order they were raised.
        _topics = _rootWorkItem.Items.AddNew(Of TopicRecorder)()
    End Sub

    <Fact>
    Public Sub SaveKeepsTheChangeOnTheServerAndRefreshes()
        _service.GetBenefitFamily(1001)
        _service.BenefitFamily.HomePhoneNr = "5550199"
        _service.BenefitFamily.cFamilyMemberList.Single(Function(m) m.FFMemberID = 100103).FirstName = "Diego Luis"
        ' Topics raised by the load and the edits are cleared here, so the assertion after the
        ' save sees only what the save itself published.
        _topics.Raised.Clear()

        _service.SaveBenefitFamily()
        Assert.Equal({"BenefitFamilyDatasetEntityRefreshed"}, _topics.Raised)
        ' The reload replaces BenefitFamily, so the phone number and first name asserted below
        ' come from the server and not from the edited objects.
        _service.GetBenefitFamily(Family1001)

        Assert.Equal("5550199", _service.BenefitFamily.HomePhoneNr)
        Assert.Equal("Diego Luis", _service.BenefitFamily.cFamilyMemberList.Single(Function(m) m.FFMemberID = 100103).FirstName)
    End Sub

    <Fact>
    Public Sub SaveForCardActivitiesKeepsTheChangeOnTheServer()
        ' The family is loaded and saved through the card-activity path, then read through the
        ' plain load, to show both paths work on the same stored family.
        _service.GetBenefitFamilyForCardActivities(1001)
        _service.BenefitFamily.EmailAddress = "ana@example.org"

        _service.SaveBenefitFamilyForCardActivities()
        _service.GetBenefitFamily(Family1001)

        Assert.Equal("ana@example.org", _service.BenefitFamily.EmailAddress)
    End Sub

    <Fact>
    Public Sub SaveRemovesARowMovedToItsDeletedList()
        _service.GetBenefitFamily(1001)
        Dim address As cFamilyAddress = _service.BenefitFamily.cFamilyAddressList.Single()
        ' Removing the address from its list is not enough on its own. It must also go onto the
        ' deleted list for the save to delete it on the server. After the reload the family has no
        ' address.
        _service.BenefitFamily.cFamilyAddressList.Remove(address)
        _service.BenefitFamily.cFamilyAddressDeletedList.Add(address)

        _service.SaveBenefitFamily()
        _service.GetBenefitFamily(Family1001)

        Assert.Empty(_service.BenefitFamily.cFamilyAddressList)
    End Sub

    ''' <summary>
    ''' With DoNotMailIn set to True, the save asks for exactly one update of the income family;
    ''' with it set to False it asks for none. The phone edit makes sure there is something to save
    ''' in both cases.
    ''' </summary>
    <Theory>
    <InlineData(True, 1)>
    <InlineData(False, 0)>
    Public Sub SaveOfAMailingChangeAsksForAnEBAUpdate(stopMail As Boolean, updates As Integer)
        _service.GetBenefitFamily(1001)
        _service.BenefitFamily.DoNotMailIn = stopMail
        _service.BenefitFamily.HomePhoneNr = "5550199"

        _service.SaveBenefitFamily()

        ' Enumerable.Repeat with a count of 0 yields an empty sequence, so the False case asserts
        ' that no update was requested at all.
        Assert.Equal(Enumerable.Repeat(New Guid("1f000000-0000-0000-0000-000000001001"), updates), _topics.UpdatedIncomeFamilies)
    End Sub

    <Fact>
    Public Sub SaveOfNewNutritionEducationMarksTodaysAppointmentSeen()
        _service.GetBenefitFamily(1001)
        Dim diego As cParticipant = _service.BenefitFamily.cFamilyMemberList.Single(Function(m) m.FFMemberID = 100103).cParticipantList(0)
        ' The new completed nutrition-education row is the only change saved. The test then shows
        ' that the save also sets the status of today's seeded appointment.
        diego.cCompletedNtrEdList.Add(New cCompletedNtrEd(True, diego.ID))

        _service.SaveBenefitFamily()
        _service.GetBenefitFamily(Family1001)

        Dim today As cAppointment = _service.Appointments.Single(Function(a) a.ID = New Guid("a9000000-0000-0000-0000-000000000002"))
        Assert.Equal("2", today.AppointmentStatusCd)
        ' The appointment and every one of its participant rows must all carry status "2", not
        ' just the appointment itself.
        Assert.All(today.cAppointmentParticipantList, Sub(p) Assert.Equal("2", p.AppointmentStatusCd))
    End Sub

    <Fact>
    Public Sub SaveIsRefusedWhenAnIssuedBreastPumpItemIsTakenOff()
        Dim issuedItem As Guid = Guid.NewGuid()
        _service.GetBenefitFamily(1001)
        PregnancyOfAna().cBreastPumpList.Add(New cBreastPump(True, PregnancyOfAna().ID, issuedItem))
        ' The first save stores a breast pump entry linked to the issued item. Only after that is
        ' taking the item off a change to already-saved data.
        _service.SaveBenefitFamily()
        PregnancyOfAna().cBreastPumpList.Single().SIIHIssued_ID = Nothing

        ' The answerer clicks OK on the box the refused save shows and keeps its caption.
        ' Reloading afterwards proves the refused change never reached the server.
        Using box As New MessageBoxAnswerer(DialogResult.OK)
            _service.SaveBenefitFamily()
            Assert.Equal("Data Integrity Isssue", box.Caption)
        End Using
        _service.GetBenefitFamily(Family1001)

        Assert.Equal(issuedItem, PregnancyOfAna().cBreastPumpList.Single().SIIHIssued_ID)
    End Sub

    <Fact>
    Public Sub NewFamilyWithAMemberIsInitializedAndSaved()
        _service.CreateNewBenefitFamily(0, New Guid("22222222-0000-0000-0000-000000000001"), MainStreetClinic)
        Dim family As cBenefitFamily = _service.BenefitFamily
        Dim member As New cFamilyMember(True, family.ID) With {.FirstName = "Rosa", .LastName = "Diaz"}
        Dim participant As New cParticipant(True, member)
        member.cParticipantList.Add(participant)
        family.cFamilyMemberList.Add(member)

        ' The member is initialized before the participant that is built from it. The assertions
        ' that follow check what the two calls set: back references, the clinic, the family clinic
        ' row, EBT state and the food rule service.
        _service.InitializeMember(member)
        _service.InitializeParticipant(participant, member)

        ' Only the topic of the new family's creation is recorded, so neither initialize call
        ' publishes a topic.
        Assert.Equal({"BenefitFamilyDatasetEntityLoaded"}, _topics.Raised)
        Assert.Equal("ENGL", family.OutputLanguageCd)
        Assert.Same(family, member.BenefitFamily)
        Assert.Same(member, participant.FamilyMember)
        Assert.Equal(MainStreetClinic, participant.ClinicId)
        Assert.Equal(family.cFamilyClinicList.Single().ID, participant.FamilyClinicId)
        Assert.True(participant.IsEBTState)
        Assert.NotNull(participant.FoodRuleService)

        _service.SaveBenefitFamily()
        _service.GetBenefitFamily(family.ID)

        ' The saved family gets number 1003, the next after the seeded families 1001 and 1002.
        Assert.Equal(1003, _service.BenefitFamily.FFFamilyID)
        Assert.Equal(MainStreetClinic, _service.BenefitFamily.cFamilyClinicList.Single().Cln_ID)
        Assert.Equal("Rosa", _service.BenefitFamily.cFamilyMemberList.Single().FirstName)
        Assert.Equal(participant.ID, _service.BenefitFamily.cFamilyMemberList(0).cParticipantList.Single().ID)
    End Sub

    <Fact>
    Public Sub RetrieveParticipantsMovesMembersIntoTheFamily()
        _service.GetBenefitFamily(1001)
        _topics.Raised.Clear()

        ' Members are passed as one comma-separated string of member numbers. Members 100202 and
        ' 100203 move out of family 1002, which keeps only 100201, as the reload of 1002 below
        ' shows.
        _service.RetrieveParticipants("100202, 100203", New Guid("11111111-0000-0000-0000-000000000001"))

        ' The member numbers are sorted first, because the test does not depend on where the moved
        ' members land in the list.
        Assert.Equal({100101, 100102, 100103, 100202, 100203}, _service.BenefitFamily.cFamilyMemberList.Select(Function(m) m.FFMemberID).OrderBy(Function(n) n).ToArray())
        Assert.Equal({"BenefitFamilyDatasetEntityRefreshed"}, _topics.Raised)
        _service.GetBenefitFamily(New Guid("bf000000-0000-0000-0000-000000001002"))
        Assert.Equal({100201}, _service.BenefitFamily.cFamilyMemberList.Select(Function(m) m.FFMemberID).ToArray())
    End Sub

    <Fact>
    Public Sub RetrieveParticipantsWithAnUnknownMemberPublishesTheServerMessage()
        _service.GetBenefitFamily(1001)
        _topics.Raised.Clear()

        ' The unknown member number comes back as a save message containing that number. No
        ' refresh topic is raised, and the family keeps its three members.
        _service.RetrieveParticipants("999999", New Guid("11111111-0000-0000-0000-000000000001"))

        Assert.Equal({"ClinicServicesSaveMessageAlert"}, _topics.Raised)
        Assert.Contains("999999", _topics.SaveMessages.Single())
        Assert.Equal(3, _service.BenefitFamily.cFamilyMemberList.Count)
    End Sub

    ''' <summary>
    ''' Retrieving participants after a card change leaves that card on its income family once.
    ''' </summary>
    <Fact>
    Public Sub RetrieveParticipantsAfterACardChangeKeepsTheCardOnceOnTheIncomeFamily()
        _service.GetBenefitFamily(1001)
        _service.GetEBTCardByCardNumber(6011000000001001D)
        Dim card As cEBTCard = _service.EBTCardDataSetEntity.cEBTCardList.Single()
        ' A HOT transaction with reason LOST is added to the card before retrieving, so the
        ' retrieve runs with a card change pending.
        card.cEBTCardTransactionList.Add(New cEBTCardTransaction With {.ID = Guid.NewGuid(), .EBTC_ID = card.ID, .EBTTransactionTypeCd = "HOT", .HotCardReasonCd = "LOST"})

        _service.RetrieveParticipants("100202", New Guid("11111111-0000-0000-0000-000000000001"))

        ' IncF_ID.Value requires the card to be linked to an income family. The card is then
        ' expected exactly once in that income family's card list.
        Dim incomeFamily As cIncomeFamily = _service.BenefitFamily.cIncomeFamilyList.Single(Function(i) i.ID = card.IncF_ID.Value)
        Assert.Equal({card.ID}, incomeFamily.cEBTCardList.Select(Function(c) c.ID).ToArray())
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheServiceAndPublishesTheClear()
        _service.GetBenefitFamily(1001)

        _service.ClearBenefitFamilyDataset()

        Assert.Null(_service.BenefitFamilyDatasetEntity)
        Assert.Null(_service.BenefitFamily)
        Assert.Null(_service.CurrentParticipant)
        ' Last is used because loading the family raised topics earlier; the clear must be the
        ' final one.
        Assert.Equal("BenefitFamilyDatasetEntityCleared", _topics.Raised.Last())
    End Sub

    <Fact>
    Public Sub RefreshPublishesTheRefreshFamilyTopic()
        ' No family is loaded, and RefreshFamily still raises exactly one topic.
        _service.RefreshFamily()

        Assert.Equal({"RefreshFamily"}, _topics.Raised)
    End Sub

    <Fact>
    Public Sub CloneCopiesTheFamilyApartFromTheLoadedOne()
        _service.GetBenefitFamily(1001)

        Dim clone As cBenefitFamilyDatasetEntity = _service.CloneBenefitFamilyDataSet()
        clone.cBenefitFamilyList(0).HomePhoneNr = "5550000"

        Assert.Equal(1001, clone.cBenefitFamilyList.Single().FFFamilyID)
        Assert.Equal(3, clone.cBenefitFamilyList(0).cFamilyMemberList.Count)
        Assert.NotSame(_service.BenefitFamily, clone.cBenefitFamilyList(0))
        ' The loaded family keeps its seeded phone number after the clone is edited, so the clone
        ' shares no family object with the service.
        Assert.Equal("5550101", _service.BenefitFamily.HomePhoneNr)
    End Sub

    ''' <summary>
    ''' Looked up on each call rather than kept, so after a reload it reads from whichever family is
    ''' loaded at that moment.
    ''' </summary>
    Private Function PregnancyOfAna() As cPregnancy
        Return _service.BenefitFamily.cFamilyMemberList.Single(Function(m) m.FFMemberID = 100101).cParticipantList(0).cPregnancyList.Single()
    End Function

End Class
