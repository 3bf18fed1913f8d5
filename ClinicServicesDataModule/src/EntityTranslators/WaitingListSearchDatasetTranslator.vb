' Translates the waiting-list search dataset between the client cWaitingListSearchDatasetEntity
' and the service WaitingListSearchDatasetEntity by overriding the EntityMapperTranslator hooks.
' Outbound, it stamps a session ID and sends the current and deleted WaitingListSearch lists
' through the translator service, which converts each element. Inbound, it converts both arrays
' back into client items, wraps them in ClientList, and copies the service messages into a client
' list of strings. The session ID is taken from the constructor or property, or from the login
' service when it is empty.
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
Public Class WaitingListSearchDatasetTranslator
    Inherits EntityMapperTranslator(Of cWaitingListSearchDatasetEntity, WaitingListSearchDatasetEntity)
#Region "Properties"
    ''' <summary>
    ''' Guid.Empty here, the default after New(), makes GetSessionID fall back to the login service.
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
    ''' Returns the supplied ID when present; otherwise each call creates a LoginService and asks
    ''' it, without saving the answer.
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
#Region "cWaitingListSearchDatasetEntity and WaitingListSearchDatasetEntity Translator"
    'Translate from BusinessEntity to Service Entity
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cWaitingListSearchDatasetEntity) As WaitingListSearchDatasetEntity
        ' Calls ToArray on both client lists, so each must be non-null; for example, two current
        ' entries and no deleted ones give arrays of length two and zero.
        Return New WaitingListSearchDatasetEntity With
            {
               .SessionID = GetSessionID(),
               .WaitingListSearchList = service.Translate(Of WaitingListSearch())(value.cWaitingListSearchList.ToArray()),
               .WaitingListSearchDeletedList = service.Translate(Of WaitingListSearch())(value.cWaitingListSearchDeletedList.ToArray())
           }
    End Function
    'Translate from Service Entity to BusinessEntity 
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As WaitingListSearchDatasetEntity) As cWaitingListSearchDatasetEntity
        Dim entityToBe As cWaitingListSearchDatasetEntity
        ' Service messages are wrapped in a ClientList; the SessionID from the service entity is
        ' not copied back.
        entityToBe = New cWaitingListSearchDatasetEntity With
            {
                        .cServiceMessages = New ClientList(Of String)(value.ServiceMessages)
            }
        ' Translates Complex Properties, if any
        ' Translate value.WaitingListSearchList to cWaitingListSearchList
        Dim cWaitingListSearchListcArray() As cWaitingListSearch = service.Translate(Of cWaitingListSearch())(value.WaitingListSearchList)
        entityToBe.cWaitingListSearchList = New ClientList(Of cWaitingListSearch)(cWaitingListSearchListcArray)
        ' Translate value.WaitingListSearchDeletedList to cWaitingListSearchDeletedList
        Dim cWaitingListSearchDeletedListcArray() As cWaitingListSearch = service.Translate(Of cWaitingListSearch())(value.WaitingListSearchDeletedList)
        entityToBe.cWaitingListSearchDeletedList = New ClientList(Of cWaitingListSearch)(cWaitingListSearchDeletedListcArray)


        Return entityToBe
    End Function
#End Region
End Class
End Namespace
