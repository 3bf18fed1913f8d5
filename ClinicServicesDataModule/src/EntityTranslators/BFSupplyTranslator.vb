' Converts supply rows between the client business object and the service object. Outbound, it
' copies the two reference ids and the state flags, and stamps the insert audit fields only for
' new rows. Inbound, it copies the same fields, records them in OriginalValues, and adds a
' local-time copy of the insert date. The staff id for stamping comes from the constructor or
' StfpID, or else from a new LoginService.
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators
	Public Class BFSupplyTranslator
		Inherits EntityMapperTranslator(Of cBFSupply, BFSupply)

		''' <summary>
		''' Staff id used for the insert stamp; left at Guid.Empty, it is looked up through the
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
		''' Every fallback lookup creates a new LoginService; nothing is cached.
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

		Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cBFSupply) As BFSupply
			Dim result = New BFSupply

			result.isNew = value.isNew
			result.isChanged = value.isChanged

			result.ID = value.ID
			result.BP_ID = value.BP_ID
			result.NSIT_ID = value.NSIT_ID

			' Only insert stamps are handled here, so an existing row always returns its loaded
			' insert id and date.
			If value.isNew Then
				result.InsertStfpID = GetStfpID()
			Else
				result.InsertStfpID = value.InsertStfpID
			End If

			If value.isNew Then
				result.InsertDt = Date.UtcNow
			Else
				result.InsertDt = value.InsertDt
			End If

			Return result
		End Function

		Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As BFSupply) As cBFSupply
			Dim result = New cBFSupply

			' The snapshot covers only the fields the service object carries in this translator.
			result.OriginalValues.Clear()

			result.ID = value.ID
			result.OriginalValues.Add("ID", value.ID)
			result.BP_ID = value.BP_ID
			result.OriginalValues.Add("BP_ID", value.BP_ID)
			result.NSIT_ID = value.NSIT_ID
			result.OriginalValues.Add("NSIT_ID", value.NSIT_ID)
			result.InsertStfpID = value.InsertStfpID
			result.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
			result.InsertDt = value.InsertDt
			result.OriginalValues.Add("InsertDt", value.InsertDt)
			result.LocalInsertDt = value.InsertDt.ToLocalTime

			Return result
		End Function
	End Class
End Namespace
