' Converts the member roster dataset between the client cMemberRosterDatasetEntity and the service
' MemberRosterDatasetEntity via the EntityMapperTranslator overrides. On the way out, a session ID
' is set and both ClinicRosterMember lists, current and deleted, are handed to the translator
' service, which converts each item. On the way back, both arrays are translated into client items
' and wrapped in ClientList, and the EntityException is copied across. The session ID comes from
' the constructor or property, or from the login service when that value is empty.
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
Public Class MemberRosterDatasetTranslator
    Inherits EntityMapperTranslator(Of cMemberRosterDatasetEntity, MemberRosterDatasetEntity)
#Region "Properties"
    ''' <summary>
    ''' Left as Guid.Empty by the parameterless constructor, which signals GetSessionID to consult
    ''' the login service.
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
    ''' A set ID is returned directly; an empty one causes a new LoginService lookup on every call,
    ''' and the answer is not cached.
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
#Region "cMemberRosterDatasetEntity and MemberRosterDatasetEntity Translator"
    'Translate from BusinessEntity to Service Entity
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cMemberRosterDatasetEntity) As MemberRosterDatasetEntity
        ' The deleted list travels alongside the current one, so removed members reach the service
        ' in the same call; both client lists must exist for ToArray to succeed.
        Return New MemberRosterDatasetEntity With
            {
               .SessionID = GetSessionID(),
               .ClinicRosterMemberList = service.Translate(Of ClinicRosterMember())(value.cClinicRosterMemberList.ToArray()),
               .ClinicRosterMemberDeletedList = service.Translate(Of ClinicRosterMember())(value.cClinicRosterMemberDeletedList.ToArray())
           }
    End Function
    'Translate from Service Entity to BusinessEntity 
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As MemberRosterDatasetEntity) As cMemberRosterDatasetEntity
        Dim entityToBe As cMemberRosterDatasetEntity
        ' Only EntityException is copied besides the two lists; the service's SessionID is not
        ' kept on the client entity.
        entityToBe = New cMemberRosterDatasetEntity With
            {
                        .EntityException = value.EntityException
            }
        ' Translates Complex Properties, if any
        ' Translate value.ClinicRosterMemberList to cClinicRosterMemberList
        Dim cClinicRosterMemberListcArray() As cClinicRosterMember = service.Translate(Of cClinicRosterMember())(value.ClinicRosterMemberList)
        entityToBe.cClinicRosterMemberList = New ClientList(Of cClinicRosterMember)(cClinicRosterMemberListcArray)
        ' Translate value.ClinicRosterMemberDeletedList to cClinicRosterMemberDeletedList
        Dim cClinicRosterMemberDeletedListcArray() As cClinicRosterMember = service.Translate(Of cClinicRosterMember())(value.ClinicRosterMemberDeletedList)
        entityToBe.cClinicRosterMemberDeletedList = New ClientList(Of cClinicRosterMember)(cClinicRosterMemberDeletedListcArray)


        Return entityToBe
    End Function
#End Region
End Class
End Namespace
