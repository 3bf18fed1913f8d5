Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Shell

''' <summary>
''' The module loads as the start joins it.
''' </summary>
Public Class ModuleLoadTests

    <Fact>
    Public Sub ModuleAddsTheServiceOnDemandAndItReadsItsSystemParameters()
        Dim rootWorkItem As WorkItem = Program.CreateRootWorkItem()
        ' Passing True creates the service on demand.
        Dim service As IClinicServicesDataModuleService = rootWorkItem.Services.Get(Of IClinicServicesDataModuleService)(True)

        ' A second Get without the flag returns the same instance.
        Assert.Same(service, rootWorkItem.Services.Get(Of IClinicServicesDataModuleService)())
        ' These three values come from the shipped system parameters.
        Assert.True(service.IsEBTState)
        Assert.True(service.IsOnlineEBTState)
        Assert.Equal("Head of Household", service.HeadOfHouseholdLabel)
    End Sub

End Class
