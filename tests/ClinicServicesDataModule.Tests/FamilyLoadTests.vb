Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Shell

''' <summary>
''' A benefit family loads from the server stand-in in each of its forms.
''' </summary>
Public Class FamilyLoadTests

    Private ReadOnly Family1001 As New Guid("bf000000-0000-0000-0000-000000001001")
    Private ReadOnly Family1002 As New Guid("bf000000-0000-0000-0000-000000001002")

    Private _rootWorkItem As WorkItem
    Private _service As IClinicServicesDataModuleService
    Private _topics As TopicRecorder

    Public Sub New()
        _rootWorkItem = Program.CreateRootWorkItem()
        _service = _rootWorkItem.Services.Get(Of IClinicServicesDataModuleService)(True)
        ' TopicRecorder is added to the same root work item, and its Raised list is what the topic
        ' assertions compare.
        _topics = _rootWorkItem.Items.AddNew(Of TopicRecorder)()
    End Sub

    <Fact>
    Public Sub LoadByIdTranslatesTheFamilyAndPublishesTheLoad()
        ' Loading by ID raises BeforeProcess, BenefitFamilyDatasetEntityLoaded and AfterProcess in
        ' that order. It also makes the first current participant the current one, links that
        ' participant back to the family, and records the family once in the recent list.
        _service.GetBenefitFamily(Family1001)

        Dim family As cBenefitFamily = _service.BenefitFamily
        Assert.Equal(1001, family.FFFamilyID)
        Assert.Equal({100101, 100102, 100103}, family.cFamilyMemberList.Select(Function(m) m.FFMemberID).OrderBy(Function(n) n).ToArray())
        Assert.Equal(3, family.CurrentParticipants.Count)
        Assert.Same(family.CurrentParticipants(0), _service.CurrentParticipant)
        Assert.Same(family, _service.CurrentParticipant.FamilyMember.BenefitFamily)
        Assert.Equal(New Guid("33333333-0000-0000-0000-000000000001"), _service.CurrentFamilyClinicID)
        Assert.True(_service.CurrentParticipant.IsInterpreterNeeded)
        Assert.Equal(New Guid("33333333-0000-0000-0000-000000000001"), _service.CurrentParticipant.ClinicId)
        Assert.NotEmpty(_service.CurrentParticipant.AppointmentHistory)
        Assert.Equal({"BeforeProcess", "BenefitFamilyDatasetEntityLoaded", "AfterProcess"}, _topics.Raised)
        Assert.Equal(Family1001, _service.RecentlyReadFamilies.Single().BenefitFamilyId)
    End Sub

    <Fact>
    Public Sub LoadByFamilyNumberPublishesOnlyTheLoadedTopic()
        ' Loading by family number raises only the loaded topic, yet still records the family in
        ' the recent list.
        _service.GetBenefitFamily(1002)

        Assert.Equal(Family1002, _service.BenefitFamily.ID)
        Assert.Equal({"Linh", "Mai", "Minh"}, _service.BenefitFamily.cFamilyMemberList.Select(Function(m) m.FirstName).OrderBy(Function(n) n).ToArray())
        Assert.Equal({"BenefitFamilyDatasetEntityLoaded"}, _topics.Raised)
        Assert.Equal(Family1002, _service.RecentlyReadFamilies.Single().BenefitFamilyId)
    End Sub

    <Fact>
    Public Sub LoadForCardActivitiesKeepsTheRecentListAndPublishesNothing()
        ' For card activities the family and current participant are set, but no topic is raised
        ' and the recent list stays empty.
        _service.GetBenefitFamilyForCardActivities(1002)

        Assert.Equal(1002, _service.BenefitFamily.FFFamilyID)
        Assert.NotNull(_service.CurrentParticipant)
        Assert.Empty(_topics.Raised)
        Assert.Empty(_service.RecentlyReadFamilies)
    End Sub

    <Fact>
    Public Sub LoadForEBTCardOperationsReturnsTheFamilyAndKeepsTheLoadedOne()
        _service.GetBenefitFamily(1001)

        ' Returns the other family without replacing BenefitFamily.
        Dim other As cBenefitFamilyDatasetEntity = _service.GetBenefitFamilyForEBTCardOperations(1002)

        Assert.Equal(1002, other.cBenefitFamilyList.Single().FFFamilyID)
        Assert.Equal(6011000000001002D, other.cBenefitFamilyList(0).cIncomeFamilyList.Single().cEBTCardList.Single().CardNr)
        Assert.Equal(1001, _service.BenefitFamily.FFFamilyID)
    End Sub

    <Fact>
    Public Sub LoadToTransferMarksTheFamilyAndLinksItsParticipants()
        ' A transfer load sets HasAccessOnlyToTransferFamily and links each member's first
        ' participant back to that member. It raises BeforeProcess and AfterProcess without the
        ' loaded topic, and leaves the recent list empty.
        _service.GetBenefitFamilyToTransfer(Family1002)

        Assert.True(_service.HasAccessOnlyToTransferFamily)
        Assert.Equal(1002, _service.BenefitFamily.FFFamilyID)
        For Each member As cFamilyMember In _service.BenefitFamily.cFamilyMemberList
            Assert.Same(member, member.cParticipantList(0).FamilyMember)
        Next
        Assert.Empty(_service.RecentlyReadFamilies)
        Assert.Equal({"BeforeProcess", "AfterProcess"}, _topics.Raised)
    End Sub

    <Fact>
    Public Sub LightLoadReturnsTheMembersAndKeepsTheLoadedFamily()
        _service.GetBenefitFamily(1002)

        ' The light load returns members with an ID and a Name, and leaves family 1002 as the
        ' loaded family.
        Dim light As cLightBenefitFamilyDatasetEntity = _service.GetLightBenefitFamily(Family1001)

        Assert.Equal(3, light.cLightFamilyMemberList.Count)
        Assert.Contains(light.cLightFamilyMemberList, Function(m) m.ID = New Guid("fe000000-0000-0000-0000-000000100101") AndAlso m.Name.StartsWith("Ana"))
        Assert.Equal(1002, _service.BenefitFamily.FFFamilyID)
    End Sub

    <Fact>
    Public Sub UnknownFamilyIdLoadsNoFamilyAndLeavesTheRecentList()
        _service.GetBenefitFamily(1001)

        ' An unknown ID sets BenefitFamily to Nothing, while the earlier family stays as the only
        ' entry in the recent list.
        _service.GetBenefitFamily(Guid.NewGuid())

        Assert.Null(_service.BenefitFamily)
        Assert.Equal(Family1001, _service.RecentlyReadFamilies.Single().BenefitFamilyId)
    End Sub

End Class
