' Maps participant referral rows between cParticipantReferral on the client and
' ParticipantReferral on the service for the EntityMapperTranslator base. On the way out, fields
' are copied, new records get an insert stamp, and new or changed records get a modify stamp;
' RecordedDt is chosen so that an unedited value goes back exactly as it was loaded. On the way
' in, stored fields are copied and snapshotted in OriginalValues, and display fields are derived:
' local times, MM/dd/yyyy dates and the modifier's name. RecordedDt reaches the client in local
' time while RecordedDtAsSaved keeps the stored value, and the outbound comparison depends on that
' pair.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
	Public Class ParticipantReferralTranslator
		Inherits EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantReferral, TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantReferral)

		Private _stfpId As System.Guid
		Private _users As Dictionary(Of System.Guid, String)
		Public Sub New()
			MyBase.New
		End Sub
		Public Sub New(ByVal stfpId As System.Guid, ByVal users As Dictionary(Of System.Guid, String))
			_stfpId = stfpId
			_users = users
		End Sub
		Public Overridable Property StfpID() As System.Guid
			Get
				Return _stfpId
			End Get
			Set(ByVal Value As System.Guid)
				_stfpId = Value
			End Set
		End Property
		''' <summary>
		''' Returns _stfpId unless it is Guid.Empty; in that case a new LoginService is asked on
		''' every call, so a new record costs two service calls, one for each stamp.
		''' </summary>
		Private Function GetStfpID() As System.Guid
			Dim stfpId As System.Guid = System.Guid.Empty
			If _stfpId.Equals(System.Guid.Empty) OrElse _stfpId.Equals(System.Guid.Empty) Then
				' Service mode
				Dim service As ILoginService = New LoginService
				stfpId = service.GetStfpID
			Else
				stfpId = _stfpId
			End If
			Return stfpId
		End Function
		''' <summary>
		''' Loads the name map from a LoginService the first time it is needed and caches it in
		''' _users; a Nothing result is retried next time, and an unknown id gives an empty string.
		''' </summary>
		Private Function GetUserName(ByVal id As System.Guid) As String
			Dim ret As String = String.Empty
			If _users Is Nothing Then
				' Service mode
				Dim service As ILoginService = New LoginService
				_users = service.GetUserNames
			End If
			If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
				ret = _users.Item(id)
			End If
			Return ret
		End Function

		Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantReferral) As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantReferral
			Dim returnValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantReferral
			returnValue.isNew = value.isNew
			returnValue.isChanged = value.isChanged
			returnValue.ID = value.ID
			returnValue.Part_ID = value.Part_ID
			returnValue.Org_ID = value.Org_ID
			returnValue.FollowupCd = value.FollowupCd
			returnValue.TypeCd = value.TypeCd
			returnValue.SI_ID = value.SI_ID
			returnValue.InsertStfpID = If(value.isNew, Me.GetStfpID, value.InsertStfpID)
			returnValue.InsertDt = If(value.isNew, System.DateTime.UtcNow, value.InsertDt)
			' Example: isNew False and isChanged True keeps InsertStfpID and InsertDt as loaded,
			' but stamps ModifyStfpID and ModifyDt with GetStfpID and the current UTC time.
			returnValue.ModifyStfpID = If((value.isChanged Or value.isNew), Me.GetStfpID, value.ModifyStfpID)
			returnValue.ModifyDt = If((value.isChanged Or value.isNew), System.DateTime.UtcNow, value.ModifyDt)
			' as recorded in (client local) time (presumably already adjusted for time zone)
			If value.RecordedDtAsSaved.ToLocalTime.Equals(value.RecordedDt) Then
				' convert the UTC form of RecordedDts from its stored DateTimeOffset in the client local time zone 
				' into it's original DateTime form in the client local time zone 
				returnValue.RecordedDt = value.RecordedDtAsSaved
			Else
				' convert the DateTime values to its original DateTime form in the client local time zone 
				returnValue.RecordedDt = value.RecordedDt
			End If
			Return returnValue
		End Function
		Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantReferral) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantReferral
			Dim returnValue As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantReferral
			returnValue.OriginalValues.Clear()
			returnValue.ID = value.ID
			returnValue.OriginalValues.Add("ID", value.ID)
			returnValue.Part_ID = value.Part_ID
			returnValue.OriginalValues.Add("Part_ID", value.Part_ID)
			returnValue.Org_ID = value.Org_ID
			returnValue.OriginalValues.Add("Org_ID", value.Org_ID)
			returnValue.FollowupCd = value.FollowupCd
			returnValue.OriginalValues.Add("FollowupCd", value.FollowupCd)
			returnValue.TypeCd = value.TypeCd
			returnValue.OriginalValues.Add("TypeCd", value.TypeCd)
			returnValue.SI_ID = value.SI_ID
			returnValue.OriginalValues.Add("SI_ID", value.SI_ID)
			returnValue.InsertStfpID = value.InsertStfpID
			returnValue.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
			returnValue.InsertDt = value.InsertDt
			returnValue.OriginalValues.Add("InsertDt", value.InsertDt)
			returnValue.LocalInsertDt = value.InsertDt.ToLocalTime
			returnValue.ModifyStfpID = value.ModifyStfpID
			returnValue.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
			' ModifiedUserName is looked up by ModifyStfpID and comes out empty when that id is
			' not in the map.
			returnValue.ModifiedUserName = GetUserName(value.ModifyStfpID)
			returnValue.ModifyDt = value.ModifyDt
			returnValue.OriginalValues.Add("ModifyDt", value.ModifyDt)
			returnValue.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
			returnValue.LocalModifiedDt = value.ModifyDt.ToLocalTime
			returnValue.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
			' Worked round trip, assuming the stored value converts from UTC: a stored 14:00 with
			' a local offset of minus five gives RecordedDt 09:00 and RecordedDtAsSaved 14:00. If
			' the client leaves 09:00, BusinessToService finds that 14:00 ToLocalTime equals 09:00
			' and sends 14:00 back; an edit to 10:00 sends 10:00 instead.
			returnValue.RecordedDt = value.RecordedDt.ToLocalTime
			returnValue.RecordedDtAsSaved = value.RecordedDt
			' RecordedDtDate is the local day, not the stored value's day, so it matches the date of
			' RecordedDt.
			returnValue.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
			' Unlike the other OriginalValues entries, RecordedDt is snapshotted after conversion
			' to local time, which matches the form the client sees and edits.
			returnValue.OriginalValues.Add("RecordedDt", returnValue.RecordedDt)
			Return returnValue
		End Function
	End Class
End Namespace
