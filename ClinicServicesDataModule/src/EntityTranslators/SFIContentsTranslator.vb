' Converts SFI contents records between the client business entity and the service business
' object. BusinessToService copies the fields going out and, for new records only, stamps the
' inserting staff id and the current UTC time. ServiceToBusiness builds the client entity and
' snapshots each field into OriginalValues. The staff id comes from the constructor or StfpID,
' else from the login service.
Imports TALMEBEX.Infrastructure.Library
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
	Public Class SFIContentsTranslator

		Inherits Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSFIContents, TALMEBEX.Services.ClinicServices.BusinessObjects.SFIContents)

		Public Sub New()
			MyBase.New()
		End Sub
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

		''' <summary>
		''' Guid.Empty (which Nothing also equals for a Guid) means no id was given, so a new
		''' LoginService is asked. The answer is not kept in _stfpId, so each such call asks again.
		''' </summary>
		Private Function GetStfpID() As Guid
			Dim ret As New Guid
			If (_stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty)) Then
				ret = CType(New LoginController.Services.LoginService, ILoginService).GetStfpID()
			Else
				ret = _stfpId
			End If
			Return ret
		End Function

		''' <summary>
		''' Loads the name map on first use when none was passed in and keeps it in _users. An
		''' unknown id, or a map that failed to load, gives an empty string.
		''' </summary>
		Private Function GetUserName(id As Guid) As String
			Dim result As String = String.Empty
			If _users Is Nothing Then
				Dim loginSvc As ILoginService = New LoginController.Services.LoginService
				_users = loginSvc.GetUserNames()
			End If
			If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
				result = _users(id)
			End If
			Return result
		End Function

		Protected Overrides Function BusinessToService(service As Infrastructure.Interface.Services.IEntityTranslatorService, value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSFIContents) As TALMEBEX.Services.ClinicServices.BusinessObjects.SFIContents
			Dim ret As New TALMEBEX.Services.ClinicServices.BusinessObjects.SFIContents
			ret.isNew = value.isNew
			ret.isChanged = value.isChanged
			ret.ID = value.ID
			ret.PCon_ID = value.PCon_ID
			ret.SFI_ID = value.SFI_ID
			' Existing records keep the insert staff id and time they were loaded with, so
			' resaving never rewrites who created them.
			If value.isNew Then
				ret.InsertStfpID = GetStfpID()
			Else
				ret.InsertStfpID = value.InsertStfpID
			End If
			If value.isNew Then
				ret.InsertDt = DateTime.UtcNow
			Else
				ret.InsertDt = value.InsertDt
			End If
			ret.ItemQt = value.ItemQt
			Return ret
		End Function
		Protected Overrides Function ServiceToBusiness(service As Infrastructure.Interface.Services.IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.SFIContents) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSFIContents
			Dim ret As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSFIContents
			' Cleared first so the snapshot, keyed by property name, holds only the values from
			' this load.
			ret.OriginalValues.Clear()
			ret.ID = value.ID
			ret.OriginalValues.Add("ID", value.ID)
			ret.PCon_ID = value.PCon_ID
			ret.OriginalValues.Add("PCon_ID", value.PCon_ID)
			ret.SFI_ID = value.SFI_ID
			ret.OriginalValues.Add("SFI_ID", value.SFI_ID)
			ret.InsertStfpID = value.InsertStfpID
			ret.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
			ret.InsertDt = value.InsertDt
			ret.OriginalValues.Add("InsertDt", value.InsertDt)
			ret.LocalInsertDt = value.InsertDt.ToLocalTime()
			ret.ItemQt = value.ItemQt
			ret.OriginalValues.Add("ItemQt", value.ItemQt)
			Return ret
		End Function
	End Class
End Namespace
