' Converts scanned document records between the client business entity and the service business
' object. ServiceToBusiness shows the scan time in local time, keeps the raw value in
' ScannedDtTmAsSaved, resolves the modifying staff id to a user name and snapshots fields into
' OriginalValues. BusinessToService sends the raw scan time back when the local copy is unchanged.
' It also stamps insert data on new records and modify data on new or changed ones.
Imports TALMEBEX.Infrastructure.Library
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
	Public Class ScannedDocumentTranslator

		Inherits Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cScannedDocument, TALMEBEX.Services.ClinicServices.BusinessObjects.ScannedDocument)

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

		Private Function GetStfpID() As Guid
			Dim ret As New Guid
			If (_stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty)) Then
				' Guid.Empty, left by the parameterless constructor, triggers a new LoginService
				' call. The result is not cached, so a new record makes two such calls: one for
				' insert and one for modify.
				ret = CType(New LoginController.Services.LoginService, ILoginService).GetStfpID()
			Else
				ret = _stfpId
			End If
			Return ret
		End Function

		Private Function GetUserName(id As Guid) As String
			Dim result As String = String.Empty
			' Once it loads, the name map is kept for the translator's lifetime, so reusing one
			' instance across many records avoids repeated service calls.
			If _users Is Nothing Then
				Dim loginSvc As ILoginService = New LoginController.Services.LoginService
				_users = loginSvc.GetUserNames()
			End If
			If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
				result = _users(id)
			End If
			Return result
		End Function

		Protected Overrides Function BusinessToService(service As Infrastructure.Interface.Services.IEntityTranslatorService, value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cScannedDocument) As TALMEBEX.Services.ClinicServices.BusinessObjects.ScannedDocument
			Dim ret As New TALMEBEX.Services.ClinicServices.BusinessObjects.ScannedDocument
			ret.isNew = value.isNew
			ret.isChanged = value.isChanged
			ret.ID = value.ID
			ret.BFam_ID = value.BFam_ID
			ret.Description = value.Description
			' If the edited local time still equals the saved value converted to local, the stored
			' value is sent back untouched. For example, a value saved as 14:00 UTC is shown as
			' 09:00 at UTC-5, and 14:00 is sent. If the user edits it to 10:00, the test fails and
			' 10:00 is sent as entered.
			If value.ScannedDtTmAsSaved.ToLocalTime().Equals(value.ScannedDtTm) Then
				ret.ScannedDtTm = value.ScannedDtTmAsSaved
			Else
				ret.ScannedDtTm = value.ScannedDtTm
			End If
			ret.DocumentImage = value.DocumentImage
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
			' Modify stamps are refreshed for new records as well as changed ones, so a new record
			' carries both insert and modify stamps.
			If value.isChanged Or value.isNew Then
				ret.ModifyStfpID = GetStfpID()
			Else
				ret.ModifyStfpID = value.ModifyStfpID
			End If
			If value.isChanged Or value.isNew Then
				ret.ModifyDt = DateTime.UtcNow
			Else
				ret.ModifyDt = value.ModifyDt
			End If
			ret.Vend_ID = value.Vend_ID
			ret.Part_Id = value.Part_Id
			ret.FileExtension = value.FileExtension
			Return ret
		End Function
		Protected Overrides Function ServiceToBusiness(service As Infrastructure.Interface.Services.IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.ScannedDocument) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cScannedDocument
			Dim ret As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cScannedDocument
			ret.OriginalValues.Clear()
			ret.ID = value.ID
			ret.OriginalValues.Add("ID", value.ID)
			ret.BFam_ID = value.BFam_ID
			ret.OriginalValues.Add("BFam_ID", value.BFam_ID)
			ret.Description = value.Description
			ret.OriginalValues.Add("Description", value.Description)
			ret.ScannedDtTm = value.ScannedDtTm.ToLocalTime()
			ret.ScannedDtTmAsSaved = value.ScannedDtTm
			ret.ScannedDtTmDate = value.ScannedDtTm.ToLocalTime.Date
			' The snapshot records the local-time value shown to the user, not the raw stored
			' value.
			ret.OriginalValues.Add("ScannedDtTm", ret.ScannedDtTm)
			ret.DocumentImage = value.DocumentImage
			ret.OriginalValues.Add("DocumentImage", value.DocumentImage)
			ret.InsertStfpID = value.InsertStfpID
			ret.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
			ret.InsertDt = value.InsertDt
			ret.OriginalValues.Add("InsertDt", value.InsertDt)
			ret.LocalInsertDt = value.InsertDt.ToLocalTime()
			ret.ModifyStfpID = value.ModifyStfpID
			ret.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
			ret.ModifiedUserName = GetUserName(value.ModifyStfpID)
			ret.ModifyDt = value.ModifyDt
			ret.OriginalValues.Add("ModifyDt", value.ModifyDt)
			' ModifiedDate formats the stored value while LocalModifiedDate formats its local
			' conversion, so the two can show different days near midnight.
			ret.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
			ret.LocalModifiedDt = value.ModifyDt.ToLocalTime()
			ret.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
			ret.Vend_ID = value.Vend_ID
			ret.OriginalValues.Add("Vend_ID", value.Vend_ID)
			ret.Part_Id = value.Part_Id
			ret.OriginalValues.Add("Part_Id", value.Part_Id)
			ret.FileExtension = value.FileExtension
			ret.OriginalValues.Add("FileExtension", value.FileExtension)
			Return ret
		End Function
	End Class
End Namespace
