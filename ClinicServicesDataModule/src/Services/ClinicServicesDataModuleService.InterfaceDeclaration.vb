Imports TALMEBEX.ClinicServicesDataModule.Interface.Services

Namespace Services


    Partial Public Class ClinicServicesDataModuleService
        Implements IClinicServicesDataModuleService

    End Class


End Namespace
