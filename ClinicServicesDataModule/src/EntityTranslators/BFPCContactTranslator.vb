' Converts breast-feeding contact records between the client-side business object and the service
' object. On the way out, it stamps the audit fields and restores the saved date values when only
' their offset differs. On the way in, it converts the dates to local time and fills display-only
' fields. Both directions pass the nested documentation lists, including the deleted ones, to the
' translator service. The current staff id and the id-to-name map are either supplied through the
' constructor or fetched from a new LoginService when first needed. Inbound translation also
' snapshots each loaded value into OriginalValues.
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators
	Public Class BFPCContactTranslator
		Inherits EntityMapperTranslator(Of cBFPCContact, BFPCContact)

		''' <summary>
		''' Staff id written into the insert and modify audit fields; while it is Guid.Empty, each
		''' GetStfpID call asks a fresh LoginService instead.
		''' </summary>
		Dim _stfpId As System.Guid
		''' <summary>
		''' Staff id to user name map used for ModifiedUserName; it stays Nothing until the
		''' constructor supplies it or GetUserName fetches it, and after that this instance reuses
		''' it.
		''' </summary>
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
		''' Prefers the id set through the constructor or StfpID, and otherwise creates a
		''' LoginService on every call, so a new record triggers two lookups (insert and modify).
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
		''' Gives an empty string when the id is not in the map; if the login service also returns
		''' Nothing, the fetch is tried again on the next call.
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

		Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cBFPCContact) As BFPCContact
			Dim result = New BFPCContact

			result.isNew = value.isNew
			result.isChanged = value.isChanged

			result.ID = value.ID
			result.Preg_ID = value.Preg_ID
			result.ContactTypeCd = value.ContactTypeCd
			result.BFPC_ID = value.BFPC_ID
			result.Notes = value.Notes

			' Insert stamps are set only for new records, and modify stamps for new or changed
			' ones; otherwise the loaded audit values go back unchanged, so an untouched record
			' keeps its original author and times.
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

			If value.isChanged Or value.isNew Then
				result.ModifyStfpID = GetStfpID()
			Else
				result.ModifyStfpID = value.ModifyStfpID
			End If

			If value.isChanged Or value.isNew Then
				result.ModifyDt = Date.UtcNow
			Else
				result.ModifyDt = value.ModifyDt
			End If

			' check whether has only timezoneOffset changes
			Dim oldValue As DateTimeOffset = value.RecordedDtAsSaved
			oldValue = oldValue.ToLocalTime
			' Example: the record was saved as 10:00 +02:00 and loaded on a -05:00 machine, where
			' it showed as 03:00 -05:00; if it is still that instant, 10:00 +02:00 is sent back
			' rather than a value carrying the local offset.
			If oldValue.Equals(value.RecordedDt) Then
				result.RecordedDt = value.RecordedDtAsSaved
			Else
				result.RecordedDt = value.RecordedDt
			End If

			' check whether has only timezoneOffset changes
			oldValue = value.ContactDtAsSaved
			oldValue = oldValue.ToLocalTime
			If oldValue.Equals(value.ContactDt) Then
				result.ContactDt = value.ContactDtAsSaved
			Else
				result.ContactDt = value.ContactDt
			End If

			' The deleted list is translated alongside the live one so that removed documentation
			' rows reach the service side.
			result.BFPCDocumentationList = service.Translate(Of BFPCDocumentation())(value.cBFPCDocumentationList.ToArray())
			result.BFPCDocumentationDeletedList = service.Translate(Of BFPCDocumentation())(value.cBFPCDocumentationDeletedList.ToArray())

			Return result
		End Function

		Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As BFPCContact) As cBFPCContact
			Dim result = New cBFPCContact

			' Cleared first so that the snapshot holds only the values loaded for this record.
			result.OriginalValues.Clear()

			result.ID = value.ID
			result.OriginalValues.Add("ID", value.ID)
			result.Preg_ID = value.Preg_ID
			result.OriginalValues.Add("Preg_ID", value.Preg_ID)
			result.ContactTypeCd = value.ContactTypeCd
			result.OriginalValues.Add("ContactTypeCd", value.ContactTypeCd)
			result.BFPC_ID = value.BFPC_ID
			result.OriginalValues.Add("BFPC_ID", value.BFPC_ID)
			result.Notes = value.Notes
			result.OriginalValues.Add("Notes", value.Notes)
			result.InsertStfpID = value.InsertStfpID
			result.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
			result.InsertDt = value.InsertDt
			result.OriginalValues.Add("InsertDt", value.InsertDt)
			result.LocalInsertDt = value.InsertDt.ToLocalTime
			result.ModifyStfpID = value.ModifyStfpID
			result.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
			result.ModifiedUserName = GetUserName(value.ModifyStfpID)
			result.ModifyDt = value.ModifyDt
			result.OriginalValues.Add("ModifyDt", value.ModifyDt)
			' ModifiedDate uses the stored value, while LocalModifiedDate converts it first, so
			' 23:30 UTC shows a day later in LocalModifiedDate on a +02:00 machine; "/" follows
			' the current culture's date separator.
			result.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
			result.LocalModifiedDt = value.ModifyDt.ToLocalTime
			result.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
			result.RecordedDt = value.RecordedDt.ToLocalTime()
			result.RecordedDtAsSaved = value.RecordedDt
			' The date part is taken in local time, not in the stored offset.
			result.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
			' The snapshot keeps the local-converted date, matching what the RecordedDt property
			' now holds, not the as-saved value.
			result.OriginalValues.Add("RecordedDt", result.RecordedDt)
			result.ContactDt = value.ContactDt.ToLocalTime()
			result.ContactDtAsSaved = value.ContactDt
			result.ContactDtDate = value.ContactDt.ToLocalTime.Date
			result.OriginalValues.Add("ContactDt", result.ContactDt)

			Dim cBFPCDocumentationList = service.Translate(Of cBFPCDocumentation())(value.BFPCDocumentationList)
			result.cBFPCDocumentationList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cBFPCDocumentation)(cBFPCDocumentationList)

			Dim deletedList = service.Translate(Of cBFPCDocumentation())(value.BFPCDocumentationDeletedList)
			result.cBFPCDocumentationDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cBFPCDocumentation)(deletedList)

			Return result
		End Function
	End Class
End Namespace
