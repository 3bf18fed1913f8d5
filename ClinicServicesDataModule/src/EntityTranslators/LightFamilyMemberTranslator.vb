' Converts family member records between the client-side cLightFamilyMember and the service-side
' LightFamilyMember through the two overrides of EntityMapperTranslator. BusinessToService copies
' the fields and the isNew and isChanged flags outward. ServiceToBusiness copies them back and
' records each loaded value in OriginalValues. The staff ID and user-name map held by the instance
' serve only the private helpers, which fall back to the login service when nothing was supplied.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators

Public Class LightFamilyMemberTranslator
    Inherits EntityMapperTranslator(Of cLightFamilyMember, LightFamilyMember)

    ''' <summary>
    ''' Staff ID returned by GetStfpID; when left at Guid.Empty the helper asks the login service
    ''' instead.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Map from staff ID to user name, either supplied by the constructor or loaded lazily by
    ''' GetUserName.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)

#Region "Constructors"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Lets a caller pass a known staff ID and a preloaded user map so the helpers need not call
    ''' the login service.
    ''' </summary>
    Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
        _stfpId = stfpId
        _users = users
    End Sub
#End Region

#Region "Properties"
    Public Overridable Property StfpID() As Guid
        Get
            Return _stfpId
        End Get
        Set(ByVal value As Guid)
            _stfpId = value
        End Set
    End Property

    'If the stfpID is not specified use the current user's stfpID
    Private Function GetStfpID() As Guid
        Dim retID As Guid = Guid.Empty
        ' For a Guid, Nothing is the default value Guid.Empty, so either test means unset, and the
        ' current user's ID from a new LoginService is returned instead.
        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            Dim svc As ILoginService = New LoginService
            retID = svc.GetStfpID()
        Else
            retID = _stfpId
        End If
        Return retID
    End Function

    Private Function GetUserName(ByVal id As Guid) As String
        Dim retString As String = String.Empty
        ' The map is fetched on the first lookup and kept for later ones; if the service returns
        ' Nothing, the next call fetches again.
        If _users Is Nothing Then
            Dim svc As ILoginService = New LoginService
            _users = svc.GetUserNames
        End If
        ' An ID missing from the map yields String.Empty rather than an exception.
        If Not _users Is Nothing AndAlso
           _users.ContainsKey(id) Then
            retString = _users.Item(id)
        End If
        Return retString

    End Function
#End Region

#Region "Translator"
    Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cLightFamilyMember) As LightFamilyMember
        Dim retProduct As New LightFamilyMember
        ' The change flags travel with the entity; this type carries no audit fields to stamp.
        retProduct.isNew = value.isNew
        retProduct.isChanged = value.isChanged
        retProduct.Name = value.Name
        retProduct.proxyin = value.proxyin
        retProduct.parentguardianIn = value.parentguardianIn
        retProduct.parentguardian2In = value.parentguardian2In
        retProduct.ID = value.ID

        Return retProduct
    End Function

    Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As LightFamilyMember) As cLightFamilyMember
        Dim retProduct As New cLightFamilyMember
        ' Emptied first so it holds only the values loaded here, each keyed by its property's
        ' name.
        retProduct.OriginalValues.Clear()
        retProduct.Name = value.Name
        retProduct.OriginalValues.Add("Name", value.Name)
        retProduct.proxyin = value.proxyin
        retProduct.OriginalValues.Add("proxyin", value.proxyin)
        retProduct.parentguardianIn = value.parentguardianIn
        retProduct.OriginalValues.Add("parentguardianIn", value.parentguardianIn)
        retProduct.parentguardian2In = value.parentguardian2In
        retProduct.OriginalValues.Add("parentguardian2In", value.parentguardian2In)
        retProduct.ID = value.ID
        retProduct.OriginalValues.Add("ID", value.ID)

        Return retProduct
    End Function
#End Region

End Class
End Namespace
