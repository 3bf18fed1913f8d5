' Converts the benefits-available data set between its client and service forms. The translation
' is a container: both lists, live and deleted, are passed element by element to the translator
' service. Outbound, it also stamps a session id, taken from the constructor or SessionID, or else
' from a new LoginService. Inbound, the lists are wrapped in ClientList collections, and no
' session id is carried back.
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators
	Public Class BenefitsAvailableDataSetTranslator
		Inherits EntityMapperTranslator(Of cBenefitsAvailableDataSetEntity, BenefitsAvailableDataSetEntity)

		''' <summary>
		''' Session id sent with each outbound data set; while it is Guid.Empty, the login service
		''' supplies one.
		''' </summary>
		Dim _sessionId As System.Guid

		Public Sub New()
		End Sub

		Public Sub New(sessionId As System.Guid)
			_sessionId = sessionId
		End Sub

		Public Overridable Property SessionID() As System.Guid
			Get
				Return _sessionId
			End Get
			Set(value As System.Guid)
				_sessionId = value
			End Set
		End Property

		''' <summary>
		''' Creates a LoginService on each call when no session id was given.
		''' </summary>
		Private Function GetSessionID() As System.Guid
			Dim sessionId As System.Guid = System.Guid.Empty

			If _sessionId.Equals(Nothing) OrElse _sessionId.Equals(System.Guid.Empty) Then
				Dim loginService As ILoginService = New LoginController.Services.LoginService()
				sessionId = loginService.GetSessionID()
			Else
				sessionId = _sessionId
			End If

			Return sessionId
		End Function

		Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cBenefitsAvailableDataSetEntity) As BenefitsAvailableDataSetEntity
			' The session is set on every outbound data set, whatever the state of its rows; the
			' deleted list travels with it so that removals reach the service.
			Return New BenefitsAvailableDataSetEntity With
			{
				.SessionID = GetSessionID(),
				.BenefitsAvailableList = service.Translate(Of BenefitsAvailable())(value.cBenefitsAvailableList.ToArray()),
				.BenefitsAvailableDeletedList = service.Translate(Of BenefitsAvailable())(value.cBenefitsAvailableDeletedList.ToArray())
			}
		End Function

		Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As BenefitsAvailableDataSetEntity) As cBenefitsAvailableDataSetEntity
			Dim result = New cBenefitsAvailableDataSetEntity

			' Both translated arrays are wrapped in new ClientList instances, so the business
			' object gets its own collections rather than the service arrays.
			Dim cBenefitsAvailableList = service.Translate(Of cBenefitsAvailable())(value.BenefitsAvailableList)
			result.cBenefitsAvailableList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cBenefitsAvailable)(cBenefitsAvailableList)

			Dim deletedList = service.Translate(Of cBenefitsAvailable())(value.BenefitsAvailableDeletedList)
			result.cBenefitsAvailableDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cBenefitsAvailable)(deletedList)

			Return result
		End Function
	End Class
End Namespace
