Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Shell

''' <summary>
''' A seeded family loaded through the start and the service, for the tests of the entities' rules
''' (a class, so its members are not in scope unqualified as a module's would be).
''' </summary>
Friend NotInheritable Class LoadedFamily

    Friend Shared Function Load(ByVal ffFamilyId As Integer, Optional ByRef rootWorkItem As WorkItem = Nothing) As IClinicServicesDataModuleService
        rootWorkItem = Program.CreateRootWorkItem()
        Dim service As IClinicServicesDataModuleService = rootWorkItem.Services.Get(Of IClinicServicesDataModuleService)(True)
        service.GetBenefitFamily(ffFamilyId)
        Return service
    End Function

    Friend Shared Function Member(ByVal service As IClinicServicesDataModuleService, ByVal ffMemberId As Integer) As cFamilyMember
        Return service.BenefitFamily.cFamilyMemberList.First(Function(m) m.FFMemberID = ffMemberId)
    End Function

    Friend Shared Function Participant(ByVal service As IClinicServicesDataModuleService, ByVal ffMemberId As Integer) As cParticipant
        Return Member(service, ffMemberId).cParticipantList(0)
    End Function

End Class
