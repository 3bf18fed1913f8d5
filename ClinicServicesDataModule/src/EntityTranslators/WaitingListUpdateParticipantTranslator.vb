' Converts waiting-list participant updates between cWaitingListUpdateParticipant and
' WaitingListUpdateParticipant by copying only Action and Part_ID each way, with no OriginalValues
' tracking and no audit stamps. A session id can be given to the constructor or the SessionID
' property; GetSessionID returns it, or one from a new LoginService while it is empty.
Option Strict Off

Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators

    Public Class WaitingListUpdateParticipantTranslator
        Inherits EntityMapperTranslator(Of cWaitingListUpdateParticipant, WaitingListUpdateParticipant)

        ''' <summary>
        ''' Session id returned by GetSessionID; Guid.Empty means none was set.
        ''' </summary>
        Private _sessionId As Guid
        Public Overridable Property SessionID() As Guid
            Get
                Return _sessionId
            End Get
            Set(ByVal Value As Guid)
                _sessionId = Value
            End Set
        End Property
        ''' <summary>
        ''' The service fallback isn't cached, so each call made while the session id is empty
        ''' creates a LoginService and asks again.
        ''' </summary>
        Private Function GetSessionID() As Guid
            Dim retId As Guid
            If _sessionId.Equals(Nothing) OrElse _sessionId.Equals(Guid.Empty) Then
                Dim service As ILoginService
                service = New LoginService
                retId = service.GetSessionID()
            Else
                retId = _sessionId
            End If
            Return retId
        End Function

        Public Sub New(ByVal sessionId As Guid)
            _sessionId = sessionId
        End Sub
        ''' <summary>
        ''' Leaves the session id empty, so GetSessionID falls back to LoginService until SessionID
        ''' is set.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Only Action and Part_ID are set; any other members of the new entity keep their
        ''' defaults.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cWaitingListUpdateParticipant) As WaitingListUpdateParticipant

            Dim retValue As New WaitingListUpdateParticipant
            retValue.Action = value.Action
            retValue.Part_ID = value.Part_ID

            Return retValue

        End Function
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As WaitingListUpdateParticipant) As cWaitingListUpdateParticipant

            Dim retValue As New cWaitingListUpdateParticipant
            retValue.Action = value.Action
            retValue.Part_ID = value.Part_ID

            Return retValue

        End Function

    End Class

End Namespace
