' Converts SFI food item records between the client business entity and the service business
' object. BusinessToService carries the isNew and isChanged flags, ID, PCon_ID and ItemQt outward
' with no audit stamping. ServiceToBusiness copies the same three fields back and records each in
' OriginalValues. The staff id and name helpers fall back to the login service when the
' constructor supplied nothing.
Imports TALMEBEX.Infrastructure.Library
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
	Public Class SFIFoodItemTranslator

		Inherits Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSFIFoodItem, TALMEBEX.Services.ClinicServices.BusinessObjects.SFIFoodItem)

		Public Sub New()
			MyBase.New()
		End Sub
		''' <summary>
		''' Supplying a non-empty staff id and a preloaded name map keeps the helpers from calling
		''' the login service.
		''' </summary>
		Public Sub New(stfpId As System.Guid, users As Dictionary(Of Guid, String))
			MyBase.New()
			_stfpId = stfpId
			_users = users
		End Sub
		Public Overridable Property StfpID As System.Guid
			Get
				Return _stfpId
			End Get
			Set(value As System.Guid)
				_stfpId = value
			End Set
		End Property
		Private _stfpId As Guid
		Private _users As Dictionary(Of Guid, String)

		Private Function GetStfpID() As Guid
			Dim ret As New Guid
			' An empty id, which is what the parameterless constructor leaves, sends the lookup to
			' a new LoginService each time.
			If (_stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty)) Then
				ret = CType(New LoginController.Services.LoginService, ILoginService).GetStfpID()
			Else
				ret = _stfpId
			End If
			Return ret
		End Function

		Private Function GetUserName(id As Guid) As String
			Dim result As String = String.Empty
			' The map is fetched once and cached in _users. A missing id returns an empty string
			' rather than throwing.
			If _users Is Nothing Then
				Dim loginSvc As ILoginService = New LoginController.Services.LoginService
				_users = loginSvc.GetUserNames()
			End If
			If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
				result = _users(id)
			End If
			Return result
		End Function

		Protected Overrides Function BusinessToService(service As Infrastructure.Interface.Services.IEntityTranslatorService, value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSFIFoodItem) As TALMEBEX.Services.ClinicServices.BusinessObjects.SFIFoodItem
			Dim ret As New TALMEBEX.Services.ClinicServices.BusinessObjects.SFIFoodItem
			ret.isNew = value.isNew
			ret.isChanged = value.isChanged
			ret.ID = value.ID
			ret.PCon_ID = value.PCon_ID
			ret.ItemQt = value.ItemQt
			Return ret
		End Function
		Protected Overrides Function ServiceToBusiness(service As Infrastructure.Interface.Services.IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.SFIFoodItem) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSFIFoodItem
			Dim ret As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSFIFoodItem
			' Cleared before filling so OriginalValues reflects only the loaded ID, PCon_ID and
			' ItemQt.
			ret.OriginalValues.Clear()
			ret.ID = value.ID
			ret.OriginalValues.Add("ID", value.ID)
			ret.PCon_ID = value.PCon_ID
			ret.OriginalValues.Add("PCon_ID", value.PCon_ID)
			ret.ItemQt = value.ItemQt
			ret.OriginalValues.Add("ItemQt", value.ItemQt)
			Return ret
		End Function
	End Class
End Namespace
