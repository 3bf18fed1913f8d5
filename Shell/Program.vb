Imports System.Configuration
Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicProxyService
Imports TALMEBEX.ClinicServicesDataModule
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.SystemParameterController.Interface.Services
Imports TALMEBEX.SystemParameterController.Services
Imports TALMEBEX.FoodRuleController.Interface.Services
Imports TALMEBEX.FoodRuleController.Services
Imports TALMEBEX.GrowthDataController.Interface.Services
Imports TALMEBEX.GrowthDataController.Services
Imports TALMEBEX.ProfileFallbackController.Interface.Services
Imports TALMEBEX.ProfileFallbackController.Services
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.ErrorMessageController.Services
Imports TALMEBEX.CacheConfigController.Interface.Services
Imports TALMEBEX.CacheConfigController.Services

''' <summary>
''' The start: does the shell's part for the clinic services module and no more.
''' </summary>
Public Module Program

    ''' <summary>
    ''' Loads the family whose FF family id is the first argument and shows its participant header.
    ''' </summary>
    <STAThread()>
    Public Sub Main(ByVal args As String())
        Dim rootWorkItem As WorkItem = CreateRootWorkItem()
        rootWorkItem.Services.Get(Of IClinicServicesDataModuleService)(True).GetBenefitFamily(Integer.Parse(args(0)))
        Application.Run(rootWorkItem.Items.AddNew(Of BaseClass_ParticipantHeader_Navigator_Form)())
    End Sub

    ''' <summary>
    ''' Signs in the staff member of the shell's settings, builds the root WorkItem with the services the module
    ''' takes from it, and loads the module into it.
    ''' </summary>
    Public Function CreateRootWorkItem() As WorkItem
        Dim settings As AppSettingsSection = ConfigurationManager.OpenExeConfiguration(GetType(Program).Assembly.Location).AppSettings
        LoginService.SignIn(New Guid(settings.Settings("SignInStaffId").Value))

        Dim rootWorkItem As New WorkItem()
        rootWorkItem.Services.Add(Of IEntityTranslatorService)(New EntityTranslatorService())
        rootWorkItem.Services.Add(Of IClinicProxyService)(New InProcessClinicProxyService())
        rootWorkItem.Services.Add(Of ILoginService)(New LoginService())
        rootWorkItem.Services.Add(Of ISystemParameterService)(New SystemParameterService())
        rootWorkItem.Services.Add(Of IFoodRuleService)(New FoodRuleService())
        rootWorkItem.Services.Add(Of IGrowthDataService)(New GrowthDataService())
        rootWorkItem.Services.Add(Of IProfileFallbackService)(New ProfileFallbackService())
        rootWorkItem.Services.Add(Of IErrorMessageService)(New ErrorMessageService())
        rootWorkItem.Services.Add(Of ICacheConfigService)(New CacheConfigService())

        Dim clinicServicesModule As ModuleInitializer = rootWorkItem.Items.AddNew(Of ModuleInitializer)()
        clinicServicesModule.AddServices()
        clinicServicesModule.Load()
        Return rootWorkItem
    End Function

End Module
