' Converts serialized inventory item history records between the client business entity and the
' service business object. ServiceToBusiness shows RecordedDt and the optional DueDt in local
' time, keeps the raw values in the AsSaved fields, resolves the modifying staff id to a name and
' snapshots fields into OriginalValues. BusinessToService sends each raw date back when its local
' copy was not edited. It also stamps insert data on new records and modify data on new or changed
' ones.
Imports TALMEBEX.Infrastructure.Library
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
	Public Class SerializedInventoryItemHistoryTranslator

		Inherits Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSerializedInventoryItemHistory, TALMEBEX.Services.ClinicServices.BusinessObjects.SerializedInventoryItemHistory)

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
				' An empty staff id falls back to a new LoginService on each call, and the answer
				' is not stored.
				ret = CType(New LoginController.Services.LoginService, ILoginService).GetStfpID()
			Else
				ret = _stfpId
			End If
			Return ret
		End Function

		Private Function GetUserName(id As Guid) As String
			Dim result As String = String.Empty
			' Fetches the name map once per translator when none was supplied. Unknown ids give an
			' empty string.
			If _users Is Nothing Then
				Dim loginSvc As ILoginService = New LoginController.Services.LoginService
				_users = loginSvc.GetUserNames()
			End If
			If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
				result = _users(id)
			End If
			Return result
		End Function

		Protected Overrides Function BusinessToService(service As Infrastructure.Interface.Services.IEntityTranslatorService, value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSerializedInventoryItemHistory) As TALMEBEX.Services.ClinicServices.BusinessObjects.SerializedInventoryItemHistory
			Dim ret As New TALMEBEX.Services.ClinicServices.BusinessObjects.SerializedInventoryItemHistory
			ret.isNew = value.isNew
			ret.isChanged = value.isChanged
			ret.ID = value.ID
			' Unedited recorded times round-trip as the stored value. For example, 18:30 UTC is
			' shown as 13:30 at UTC-5 and 18:30 is sent back, while an edit to 14:00 is sent as
			' 14:00.
			If value.RecordedDtAsSaved.ToLocalTime().Equals(value.RecordedDt) Then
				ret.RecordedDt = value.RecordedDtAsSaved
			Else
				ret.RecordedDt = value.RecordedDt
			End If
			ret.SII_ID = value.SII_ID
			ret.Part_ID = value.Part_ID
			ret.Comment = value.Comment
			ret.TransactionTypeCd = value.TransactionTypeCd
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
			' Or evaluates both flags, so a new record always gets fresh modify stamps even when
			' isChanged is False.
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
			' AndAlso binds tighter than OrElse, so this reads as either both dates set and
			' unchanged in local time, or both empty. Either case sends DueDtAsSaved, which is
			' Nothing in the second case. Setting a date where none was saved, or clearing a saved
			' one, fails both tests and sends DueDt as is.
			If value.DueDt IsNot Nothing AndAlso value.DueDtAsSaved IsNot Nothing AndAlso value.DueDtAsSaved.Value.ToLocalTime.Equals(value.DueDt.Value) OrElse value.DueDt Is Nothing AndAlso value.DueDtAsSaved Is Nothing Then
				ret.DueDt = value.DueDtAsSaved
			Else
				ret.DueDt = value.DueDt
			End If
			Return ret
		End Function
		Protected Overrides Function ServiceToBusiness(service As Infrastructure.Interface.Services.IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.SerializedInventoryItemHistory) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSerializedInventoryItemHistory
			Dim ret As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSerializedInventoryItemHistory
			ret.OriginalValues.Clear()
			ret.ID = value.ID
			ret.OriginalValues.Add("ID", value.ID)
			ret.RecordedDt = value.RecordedDt.ToLocalTime()
			ret.RecordedDtAsSaved = value.RecordedDt
			ret.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
			' The snapshot records the local-time RecordedDt, not the raw stored value.
			ret.OriginalValues.Add("RecordedDt", ret.RecordedDt)
			ret.SII_ID = value.SII_ID
			ret.OriginalValues.Add("SII_ID", value.SII_ID)
			ret.Part_ID = value.Part_ID
			ret.OriginalValues.Add("Part_ID", value.Part_ID)
			ret.Comment = value.Comment
			ret.OriginalValues.Add("Comment", value.Comment)
			ret.TransactionTypeCd = value.TransactionTypeCd
			ret.OriginalValues.Add("TransactionTypeCd", value.TransactionTypeCd)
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
			' ModifiedDate formats the stored value and LocalModifiedDate its local conversion, so
			' they can differ by a day near midnight.
			ret.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
			ret.LocalModifiedDt = value.ModifyDt.ToLocalTime()
			ret.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
			' With no due date, DueDt and DueDtAsSaved both stay Nothing. A later save then sends
			' Nothing unless the user set a date.
			If value.DueDt IsNot Nothing Then
				ret.DueDt = value.DueDt.Value.ToLocalTime
				ret.DueDtAsSaved = value.DueDt
				ret.DueDtDate = value.DueDt.Value.ToLocalTime.Date
			Else
				ret.DueDt = value.DueDt
				ret.DueDtAsSaved = value.DueDt
				ret.DueDtDate = Nothing
			End If

			' Added after the branch so the snapshot holds the local due date or Nothing.
			ret.OriginalValues.Add("DueDt", ret.DueDt)
			Return ret

		End Function
	End Class
End Namespace
