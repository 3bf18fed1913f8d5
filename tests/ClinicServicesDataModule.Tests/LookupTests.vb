Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Shell

''' <summary>
''' Read-only lookups and the recently read families.
''' </summary>
Public Class LookupTests

    ''' <summary>
    ''' Family numbers 1001 and 1002 as Guids. GetBenefitFamily accepts either form, and the recent
    ''' families test reads 1001 both ways.
    ''' </summary>
    Private ReadOnly Family1001 As New Guid("bf000000-0000-0000-0000-000000001001")
    Private ReadOnly Family1002 As New Guid("bf000000-0000-0000-0000-000000001002")

    Private _service As IClinicServicesDataModuleService

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own root work item and
    ''' service.
    ''' </summary>
    Public Sub New()
        _service = Program.CreateRootWorkItem().Services.Get(Of IClinicServicesDataModuleService)(True)
    End Sub

    <Fact>
    Public Sub BenefitsAvailableListsTheEconomicUnitsWithFoodLeftToUse()
        ' With every filter Nothing, all economic units with food left are listed, and there is
        ' exactly one.
        Dim all As cBenefitsAvailableDataSetEntity = _service.GetBenefitsAvailable(Nothing, Nothing, Nothing, Nothing)
        ' Filtering on this agency and clinic leaves that unit out, giving an empty list rather
        ' than Nothing.
        Dim ofClinic As cBenefitsAvailableDataSetEntity = _service.GetBenefitsAvailable(New Guid("22222222-0000-0000-0000-000000000001"), New Guid("33333333-0000-0000-0000-000000000002"), Nothing, Nothing)

        Dim unit As cBenefitsAvailable = all.cBenefitsAvailableList.Single()
        Assert.Equal(5001001L, unit.EconomicUnitNr.Value)
        Assert.Equal(6011000000001001D, unit.ActiveCardNumber.Value)
        Assert.Equal(CShort(101), unit.FFclinicId.Value)
        Assert.Empty(ofClinic.cBenefitsAvailableList)
    End Sub

    <Fact>
    Public Sub StatewideListGivesTheEntriesOfTheMember()
        ' Member 100103 has exactly one entry. Member 100102 has none, which gives an empty list.
        Dim entry As cStatewideList = _service.GetStatewideListByFFMemberId(100103).cStatewideListList.Single()

        Assert.Equal("Diego", entry.FirstName)
        Assert.Equal(1001, entry.FFFamilyID.Value)
        Assert.Empty(_service.GetStatewideListByFFMemberId(100102).cStatewideListList)
    End Sub

    <Fact>
    Public Sub ClinicOfAnEconomicUnitIsTheFamilyClinic()
        Assert.Equal(New Guid("33333333-0000-0000-0000-000000000002"), _service.GetClinicIdByEconmicUnitNumber(5001002L))
        ' An unknown economic unit number gives Guid.Empty, not an exception.
        Assert.Equal(Guid.Empty, _service.GetClinicIdByEconmicUnitNumber(5009999L))
    End Sub

    <Fact>
    Public Sub ScannedDocumentGivesTheImage()
        Dim image As Byte() = _service.GetScannedDocument(New Guid("d0c00000-0000-0000-0000-000000000001"))

        Assert.Equal(70, image.Length)
        ' The bytes are turned into Integers so that both sides of Assert.Equal have the same
        ' element type.
        Assert.Equal({&H89, &H50, &H4E, &H47}, image.Take(4).Select(Function(b) CInt(b)))
        ' An unknown document ID gives Nothing.
        Assert.Null(_service.GetScannedDocument(Guid.NewGuid()))
    End Sub

    <Fact>
    Public Sub ReadFamiliesAreListedOnceNewestFirstAndCanBeDeleted()
        _service.GetBenefitFamily(1001)
        _service.GetBenefitFamily(1002)
        ' Reading 1001 again, this time by Guid, moves it to the front instead of adding a second
        ' entry.
        _service.GetBenefitFamily(Family1001)

        Assert.Equal({Family1001, Family1002}, _service.RecentlyReadFamilies.Select(Function(f) f.BenefitFamilyId))
        Assert.Equal("1001 - Ana Garcia", _service.RecentlyReadFamilies(0).DisplayValue)
        Assert.Equal(New Guid("33333333-0000-0000-0000-000000000002"), _service.RecentlyReadFamilies(1).ClinicId)
        Assert.Equal(New Guid("22222222-0000-0000-0000-000000000001"), _service.RecentlyReadFamilies(1).LocalAgencyId)

        ' Passing a ClientList that holds every recent entry deletes all of them.
        _service.DeleteFromRecentFamilyList(New ClientList(Of RecentlyReadFamily)(_service.RecentlyReadFamilies))

        Assert.Empty(_service.RecentlyReadFamilies)
    End Sub

    <Fact>
    Public Sub RecentFamiliesKeepTheTenNewest()
        ' Eleven new families are saved. If the first gets number 1003, the ten kept are 1013 down
        ' to 1004, newest first, and the oldest is dropped.
        For i As Integer = 1 To 11
            _service.CreateNewBenefitFamily(0, Guid.Empty, New Guid("33333333-0000-0000-0000-000000000001"))
            _service.SaveBenefitFamily()
        Next

        Assert.Equal(10, _service.RecentlyReadFamilies.Count)
        Assert.Equal(Enumerable.Range(1004, 10).Reverse(), _service.RecentlyReadFamilies.Select(Function(f) CInt(f.DisplayValue.Split(" "c)(0))))
    End Sub

End Class
