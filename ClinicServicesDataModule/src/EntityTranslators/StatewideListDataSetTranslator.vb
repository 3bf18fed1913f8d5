' Converts a batch of statewide list entries, together with a session id, between the client
' entity cStatewideListDataSetEntity and the service object StatewideListDataSetEntity. Going out,
' the session id is attached and the live and deleted entry lists are sent as arrays through the
' translator service. Coming back, the service messages and both translated entry arrays are
' wrapped in new ClientLists.
Option Strict On

Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators

    Public Class StatewideListDataSetTranslator
        Inherits EntityMapperTranslator(Of cStatewideListDataSetEntity, StatewideListDataSetEntity)

#Region " Public Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Lets the caller fix the session id, so GetSessionID does not need to consult a
        ''' LoginService.
        ''' </summary>
        Public Sub New(ByVal sessionId As Guid)
            Me.New()
            _sessionId = sessionId
        End Sub

#End Region

#Region " Public Properties "

        Private _sessionId As Guid
        Public Overridable Property SessionID As Guid
            Get
                Return _sessionId
            End Get
            Set(ByVal value As Guid)
                _sessionId = value
            End Set
        End Property

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Returns SessionID unless it is Guid.Empty; in that case it asks a new LoginService, and
        ''' that result is not cached.
        ''' </summary>
        Private Function GetSessionID() As Guid
            Dim idResult As Guid = Guid.Empty

            If Me._sessionId.Equals(Nothing) Or Me._sessionId.Equals(Guid.Empty) Then
                Dim loginService As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService
                idResult = loginService.GetSessionID
            Else
                idResult = Me._sessionId
            End If

            Return idResult
        End Function

#End Region

#Region " Translator "

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cStatewideListDataSetEntity) As StatewideListDataSetEntity
            ' Only the session id and the two entry lists are set here; service messages travel
            ' only from the service to the client.
            Return New StatewideListDataSetEntity With {
                    .SessionID = GetSessionID(),
                    .StatewideListList = service.Translate(Of StatewideList())(value.cStatewideListList.ToArray),
                    .StatewideListDeletedList = service.Translate(Of StatewideList())(value.cStatewideListDeletedList.ToArray)
                }
        End Function
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As StatewideListDataSetEntity) As cStatewideListDataSetEntity
            ' The messages returned by the service are copied into a client list so the caller can
            ' show them.
            Dim result As New cStatewideListDataSetEntity() With {
                .cServiceMessages = New Infrastructure.Interface.BusinessEntities.ClientList(Of String)(value.ServiceMessages)
                }

            Dim translatedList As cStatewideList() = service.Translate(Of cStatewideList())(value.StatewideListList)
            ' Translated entries replace the lists with new ClientLists, live and deleted kept
            ' apart.
            result.cStatewideListList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cStatewideList)(translatedList)

            Dim translatedDeletedList As cStatewideList() = service.Translate(Of cStatewideList())(value.StatewideListDeletedList)
            result.cStatewideListDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cStatewideList)(translatedDeletedList)

            Return result
        End Function

#End Region

    End Class

End Namespace
