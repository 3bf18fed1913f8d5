Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Infrastructure.Library

Namespace EntityTranslators
''' <summary>
''' Carries the card lists and a session ID; each card is translated through the service.
''' </summary>
Public Class EBTCardDataSetTranslator
    Inherits EntityMapperTranslator(Of cEBTCardDataSetEntity, EBTCardDataSetEntity)

    ''' <summary>The Session ID value to send to the service</summary>
    ''' <remarks>If the SessionID is <see cref="Guid.Empty"/> the translator
    ''' will call the login service for a SessionID value.</remarks>
    Private _sessionId As Guid

    Public Sub New()
        MyBase.New()
    End Sub

    Sub New(sessionId As Guid)
        _sessionId = sessionId
    End Sub

#Region "Properties"
    Public Overridable Property SessionID As Guid
        Get
            Return _sessionId
        End Get
        Set(value As Guid)
            _sessionId = value
        End Set
    End Property

#End Region

#Region "Helper Properties"

    ''' <summary>
    ''' An empty session ID, including the default from the parameterless constructor, falls back to
    ''' a login service call each time.
    ''' </summary>
    Private Function GetSessionID() As Guid
        Dim Id As Guid = Guid.Empty

        If _sessionId.Equals(Nothing) OrElse _sessionId.Equals(Guid.Empty) Then
            Id = (New LoginService).GetSessionID
        Else
            Id = _sessionId
        End If

        Return Id

    End Function
#End Region

#Region "Translate Methods"
    ''' <summary>
    ''' Translate from the Biz Entity to the Service Business Object
    ''' </summary>
    ''' <param name="service"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cEBTCardDataSetEntity) As EBTCardDataSetEntity
        ' Every outbound set carries a session ID. Both card lists must not be Nothing, since
        ' ToArray is called on them.
        Return New EBTCardDataSetEntity With
            {
                .SessionID = GetSessionID,
                .EBTCardList = service.Translate(Of EBTCard())(value.cEBTCardList.ToArray),
                .EBTCardDeletedList = service.Translate(Of EBTCard())(value.cEBTCardDeletedList.ToArray)
                }
    End Function


    ''' <summary>
    ''' Translate from the Service Business Object to the Biz Entity
    ''' </summary>
    ''' <param name="service"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As EBTCardDataSetEntity) As cEBTCardDataSetEntity
        ' The session ID is not copied back to the client entity.
        Dim result As cEBTCardDataSetEntity
        result = New cEBTCardDataSetEntity

        Dim eBTCardList() As cEBTCard = service.Translate(Of cEBTCard())(value.EBTCardList)
        result.cEBTCardList = New ClientList(Of cEBTCard)(eBTCardList)
        Dim eBTCardDeletedList() As cEBTCard = service.Translate(Of cEBTCard())(value.EBTCardDeletedList)
        result.cEBTCardDeletedList = New ClientList(Of cEBTCard)(eBTCardDeletedList)

        Return result

    End Function

#End Region

End Class
End Namespace
