' Converts the dual-participant search dataset between its client form
' (cDualParticipantSearchDatasetEntity) and its service form (DualParticipantSearchDatasetEntity)
' by overriding the two hooks of EntityMapperTranslator. Outbound, it stamps a session ID and
' hands the current and deleted item lists to the translator service, which converts the items one
' by one. Inbound, it reverses those conversions and wraps the resulting arrays in ClientList
' instances. The session ID is the one given to the constructor or setter, or else is fetched from
' the login service at translation time.
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
Public Class DualParticipantSearchDatasetTranslator
    Inherits EntityMapperTranslator(Of cDualParticipantSearchDatasetEntity, DualParticipantSearchDatasetEntity)
#Region "Properties"
    ''' <summary>
    ''' Stays Guid.Empty after the parameterless constructor, which makes GetSessionID fall back to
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
    ''' Returns the stored ID when it is set; for an empty ID it asks a fresh LoginService on every
    ''' call and does not store the answer, so each translation repeats the lookup.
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
#Region "cDualParticipantSearchDatasetEntity and DualParticipantSearchDatasetEntity Translator"
    'Translate from BusinessEntity to Service Entity
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cDualParticipantSearchDatasetEntity) As DualParticipantSearchDatasetEntity
        ' Both client lists must be non-null because ToArray is called on them; a list of three
        ' items and a deleted list of one yield service arrays of three and one.
        Return New DualParticipantSearchDatasetEntity With
            {
               .SessionID = GetSessionID(),
               .DualParticipantSearchList = service.Translate(Of DualParticipantSearch())(value.cDualParticipantSearchList.ToArray()),
               .DualParticipantSearchDeletedList = service.Translate(Of DualParticipantSearch())(value.cDualParticipantSearchDeletedList.ToArray())
           }
    End Function
    'Translate from Service Entity to BusinessEntity 
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As DualParticipantSearchDatasetEntity) As cDualParticipantSearchDatasetEntity
        Dim entityToBe As cDualParticipantSearchDatasetEntity
        ' Besides the two lists, only the service messages come back; the service entity's
        ' SessionID is not carried into the client entity.
        entityToBe = New cDualParticipantSearchDatasetEntity With
            {
                        .cServiceMessages = New ClientList(Of String)(value.ServiceMessages)
            }
        ' Translates Complex Properties, if any
        ' Translate value.DualParticipantSearchList to cDualParticipantSearchList
        Dim cDualParticipantSearchListcArray() As cDualParticipantSearch = service.Translate(Of cDualParticipantSearch())(value.DualParticipantSearchList)
        entityToBe.cDualParticipantSearchList = New ClientList(Of cDualParticipantSearch)(cDualParticipantSearchListcArray)
        ' Translate value.DualParticipantSearchDeletedList to cDualParticipantSearchDeletedList
        Dim cDualParticipantSearchDeletedListcArray() As cDualParticipantSearch = service.Translate(Of cDualParticipantSearch())(value.DualParticipantSearchDeletedList)
        entityToBe.cDualParticipantSearchDeletedList = New ClientList(Of cDualParticipantSearch)(cDualParticipantSearchDeletedListcArray)


        Return entityToBe
    End Function
#End Region
End Class
End Namespace
