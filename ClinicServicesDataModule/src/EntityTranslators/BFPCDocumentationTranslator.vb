' Converts breast-feeding documentation rows between the client business object and the service
' object. Outbound, it fills the insert audit fields for new rows and the modify audit fields for
' new or changed rows, taking the staff id from the constructor or a LoginService. Inbound, it
' copies the fields and records each one in OriginalValues. It also derives local-time and
' "MM/dd/yyyy" display values, and a modifier name looked up in a staff map that is loaded once
' per instance.
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators
	Public Class BFPCDocumentationTranslator
		Inherits EntityMapperTranslator(Of cBFPCDocumentation, BFPCDocumentation)

		''' <summary>
		''' Staff id for audit stamps; Guid.Empty means each GetStfpID call falls back to a new
		''' LoginService.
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
		''' Returns the supplied staff id when one is set; otherwise it asks the login service on
		''' every call.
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
		''' Returns an empty string for an id that is not found; a map fetched here is kept and
		''' reused by later calls on this instance.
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

		Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cBFPCDocumentation) As BFPCDocumentation
			Dim result = New BFPCDocumentation

			result.isNew = value.isNew
			result.isChanged = value.isChanged

			result.ID = value.ID
			result.BFPCC_ID = value.BFPCC_ID
			result.BFPCT_ID = value.BFPCT_ID

			' A new row gets the current staff id and UtcNow as its insert stamp; an existing row
			' passes its loaded insert stamp back unchanged.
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

			' Uses a non-short-circuit Or, but both operands are plain flags, so the result is the
			' same as with OrElse.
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

			Return result
		End Function

		Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As BFPCDocumentation) As cBFPCDocumentation
			Dim result = New cBFPCDocumentation

			' The snapshot is rebuilt from the service values, keyed by property name.
			result.OriginalValues.Clear()

			result.ID = value.ID
			result.OriginalValues.Add("ID", value.ID)
			result.BFPCC_ID = value.BFPCC_ID
			result.OriginalValues.Add("BFPCC_ID", value.BFPCC_ID)
			result.BFPCT_ID = value.BFPCT_ID
			result.OriginalValues.Add("BFPCT_ID", value.BFPCT_ID)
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
			' This is the stored date formatted as is; LocalModifiedDate converts to local time
			' first and can fall on a different day.
			result.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
			result.LocalModifiedDt = value.ModifyDt.ToLocalTime
			result.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

			Return result
		End Function
	End Class
End Namespace
