' Translates the family roster dataset between the client cFamilyRosterDatasetEntity and the
' service FamilyRosterDatasetEntity through the two EntityMapperTranslator overrides. When
' sending, it attaches a session ID and passes the current and deleted ClinicRosterFamily lists to
' the translator service for item-by-item conversion. When receiving, it converts both arrays
' back, wraps them in ClientList, and carries over the service's EntityException. The session ID
' is the one given to the constructor or property, or the login service's when that is empty.
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
Public Class FamilyRosterDatasetTranslator
    Inherits EntityMapperTranslator(Of cFamilyRosterDatasetEntity, FamilyRosterDatasetEntity)
#Region "Properties"
    ''' <summary>
    ''' The default Guid.Empty means no ID was supplied and triggers the login-service fallback in
    ''' GetSessionID.
    ''' </summary>
    Private _sessionId As Guid
    Public Overridable Property SessionID() As Guid
        Get
            Return _sessionId
        End Get
        Set(value As Guid)
            _sessionId = value
        End Set
    End Property
#End Region
#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(sessionId As Guid)
        MyClass.New()
        _sessionId = sessionId
    End Sub
#End Region
#Region "Private Methods"
    ''' <summary>
    ''' With an empty stored ID, a new LoginService is queried each time; a supplied ID, for example
    ''' one passed to New(sessionId), is returned as is.
    ''' </summary>
    Private Function GetSessionID() As Guid
        Dim sid As Guid = Guid.Empty
        If _sessionId.Equals(Nothing) OrElse _sessionId.Equals(Guid.Empty) Then
            Dim ls As ILoginService = New LoginService
            sid = ls.GetSessionID()
        Else
            sid = _sessionId
        End If
        Return sid
    End Function
#End Region
#Region "cFamilyRosterDatasetEntity and FamilyRosterDatasetEntity Translator"
    'Translate from BusinessEntity to Service Entity
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cFamilyRosterDatasetEntity) As FamilyRosterDatasetEntity
        ' ToArray is called on both client lists, so neither may be Nothing; an empty list
        ' produces an empty array.
        Return New FamilyRosterDatasetEntity With
            {
               .SessionID = GetSessionID(),
               .ClinicRosterFamilyList = service.Translate(Of ClinicRosterFamily())(value.cClinicRosterFamilyList.ToArray()),
               .ClinicRosterFamilyDeletedList = service.Translate(Of ClinicRosterFamily())(value.cClinicRosterFamilyDeletedList.ToArray())
           }
    End Function
    'Translate from Service Entity to BusinessEntity 
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As FamilyRosterDatasetEntity) As cFamilyRosterDatasetEntity
        Dim entityToBe As cFamilyRosterDatasetEntity
        ' EntityException, not service messages, is the status field copied back here; the
        ' returned SessionID is dropped.
        entityToBe = New cFamilyRosterDatasetEntity With
            {
                        .EntityException = value.EntityException
            }
        ' Translates Complex Properties, if any
        ' Translate value.ClinicRosterFamilyList to cClinicRosterFamilyList
        Dim cClinicRosterFamilyListcArray() As cClinicRosterFamily = service.Translate(Of cClinicRosterFamily())(value.ClinicRosterFamilyList)
        entityToBe.cClinicRosterFamilyList = New ClientList(Of cClinicRosterFamily)(cClinicRosterFamilyListcArray)
        ' Translate value.ClinicRosterFamilyDeletedList to cClinicRosterFamilyDeletedList
        Dim cClinicRosterFamilyDeletedListcArray() As cClinicRosterFamily = service.Translate(Of cClinicRosterFamily())(value.ClinicRosterFamilyDeletedList)
        entityToBe.cClinicRosterFamilyDeletedList = New ClientList(Of cClinicRosterFamily)(cClinicRosterFamilyDeletedListcArray)


        Return entityToBe
    End Function
#End Region
End Class
End Namespace
