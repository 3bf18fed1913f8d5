Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.ObjectBuilder

Imports TALMEBEX.Infrastructure.Interface.Services

Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services

''' <summary>
''' Module entry point. It registers this module's entity translators with the shared translator
''' service and makes the clinic data service available from the root work item.
''' </summary>
Public Class ModuleInitializer
    Inherits ModuleInit

    Private _rootWorkItem As WorkItem
    Private _translator As IEntityTranslatorService

    ''' <summary>
    ''' ObjectBuilder uses this constructor and supplies both arguments from services already
    ''' registered on the root work item.
    ''' </summary>
    <InjectionConstructor()>
    Public Sub New(<ServiceDependency()> ByVal rootWorkItem As WorkItem, <ServiceDependency()> ByVal translator As IEntityTranslatorService)
        MyBase.New()
        _translator = translator
        _rootWorkItem = rootWorkItem
    End Sub

    ''' <summary>
    ''' Called automatically when the module is loaded.
    ''' </summary>
    Public Overrides Sub Load()
        ' The translators are registered before the base load runs.
        RegisterEntityTranslators()
        MyBase.Load()
    End Sub

    ''' <summary>
    ''' Register the entity translators provided by this module so that
    ''' they are available through the translator service.
    ''' </summary>
    Private Sub RegisterEntityTranslators()

        With _translator
            .RegisterEntityTranslator(New TALMEBEX.ClinicServicesDataModule.EntityTranslators.DualParticipantSearchDatasetTranslator)
            .RegisterEntityTranslator(New TALMEBEX.ClinicServicesDataModule.EntityTranslators.DualParticipantSearchTranslator)
        End With


    End Sub

    ''' <summary>
    ''' Register any services that are available.  When a particular 
    ''' controller needs to use the one of the services provided by this
    ''' submodule, it can register as either a At Startup service or
    ''' an On Demand service.  The controller doesn't care what module
    ''' has provided the service, just that the service is registered.
    ''' </summary>
    Public Overrides Sub AddServices()
        ' On demand, the service is created on first request rather than at module load.
        ' Callers ask for it by IClinicServicesDataModuleService, not by the concrete class.
        _rootWorkItem.Services.AddOnDemand(Of TALMEBEX.ClinicServicesDataModule.Services.ClinicServicesDataModuleService, IClinicServicesDataModuleService)()

    End Sub
End Class
