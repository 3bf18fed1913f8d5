' Converts benefits-available rows between the client business object and the service object.
' Outbound, it copies the economic unit, clinic, agency, phone, card and do-not-contact fields
' together with the isNew and isChanged flags, and no audit fields are stamped. Inbound, it copies
' the same nine fields and records each one in OriginalValues under its property name. It also
' holds a staff id and a staff-name map, which are resolved through a LoginService when they are
' not supplied.
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators
	Public Class BenefitsAvailableTranslator
		Inherits EntityMapperTranslator(Of cBenefitsAvailable, BenefitsAvailable)

		''' <summary>
		''' Staff id given to the constructor or StfpID; when it is Guid.Empty, GetStfpID asks the
		''' login service.
		''' </summary>
		Dim _stfpId As System.Guid
		Dim _users As Dictionary(Of System.Guid, String)

		Public Sub New()
		End Sub

		Public Sub New(stfpId As System.Guid, users As Dictionary(Of System.Guid, String))
			_stfpId = stfpId
			_users = users
		End Sub

		Public Overridable Property StfpID() As System.Guid
			Get
				Return _stfpId
			End Get
			Set(value As System.Guid)
				_stfpId = value
			End Set
		End Property

		''' <summary>
		''' Returns the stored staff id when set, and otherwise asks a new LoginService on every
		''' call.
		''' </summary>
		Private Function GetStfpID() As System.Guid
			Dim stfpId As System.Guid = System.Guid.Empty

			If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(System.Guid.Empty) Then
				Dim loginService As ILoginService = New LoginController.Services.LoginService()
				stfpId = loginService.GetStfpID()
			Else
				stfpId = _stfpId
			End If

			Return stfpId
		End Function

		''' <summary>
		''' Loads the staff map once per instance if it was not supplied, and returns an empty
		''' string for any id that is not in it.
		''' </summary>
		Private Function GetUserName(id As System.Guid) As String
			Dim result As String = String.Empty

			If (_users Is Nothing) Then
				Dim loginService As ILoginService = New LoginController.Services.LoginService()
				_users = loginService.GetUserNames()
			End If

			If (Not _users Is Nothing) AndAlso (_users.ContainsKey(id)) Then
				result = _users(id)
			End If

			Return result
		End Function

		Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cBenefitsAvailable) As BenefitsAvailable
			Dim result = New BenefitsAvailable

			' The flags pass through unchanged, so the service side gets the client's own new or
			' changed state for this row.
			result.isNew = value.isNew
			result.isChanged = value.isChanged

			result.EconomicUnitNr = value.EconomicUnitNr
			result.EconomicUnitName = value.EconomicUnitName
			result.FFclinicId = value.FFclinicId
			result.FFlocalAgencyID = value.FFlocalAgencyID
			result.HomePhoneAreaCd = value.HomePhoneAreaCd
			result.HomePhoneNumber = value.HomePhoneNumber
			result.ActiveCardNumber = value.ActiveCardNumber
			result.DoNotCallIn = value.DoNotCallIn
			result.DoNotMailIn = value.DoNotMailIn

			Return result
		End Function

		Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As BenefitsAvailable) As cBenefitsAvailable
			Dim result = New cBenefitsAvailable

			' Starts the snapshot empty so that it holds exactly the nine values loaded below.
			result.OriginalValues.Clear()

			result.EconomicUnitNr = value.EconomicUnitNr
			result.OriginalValues.Add("EconomicUnitNr", value.EconomicUnitNr)

			result.EconomicUnitName = value.EconomicUnitName
			result.OriginalValues.Add("EconomicUnitName", value.EconomicUnitName)

			result.FFclinicId = value.FFclinicId
			result.OriginalValues.Add("FFclinicId", value.FFclinicId)

			result.FFlocalAgencyID = value.FFlocalAgencyID
			result.OriginalValues.Add("FFlocalAgencyID", value.FFlocalAgencyID)

			result.HomePhoneAreaCd = value.HomePhoneAreaCd
			result.OriginalValues.Add("HomePhoneAreaCd", value.HomePhoneAreaCd)

			result.HomePhoneNumber = value.HomePhoneNumber
			result.OriginalValues.Add("HomePhoneNumber", value.HomePhoneNumber)

			result.ActiveCardNumber = value.ActiveCardNumber
			result.OriginalValues.Add("ActiveCardNumber", value.ActiveCardNumber)

			result.DoNotCallIn = value.DoNotCallIn
			result.OriginalValues.Add("DoNotCallIn", value.DoNotCallIn)

			result.DoNotMailIn = value.DoNotMailIn
			result.OriginalValues.Add("DoNotMailIn", value.DoNotMailIn)

			Return result
		End Function
	End Class
End Namespace
