' Converts participant program rows between cParticipantProgram on the client and
' ParticipantProgram on the service, via the two overrides the EntityMapperTranslator base calls.
' On the way out, new records get an insert stamp, and new or changed records get a modify stamp;
' each stamp is GetStfpID plus the current UTC time, and other records keep their loaded stamps.
' On the way in, every stored field is copied and snapshotted into OriginalValues. Display fields
' are derived as well: local times, MM/dd/yyyy strings, and the modifier's name from GetUserName,
' whose Guid-to-name map is loaded at most once unless the constructor supplied one.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
	Public Class ParticipantProgramTranslator
		Inherits EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantProgram, TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantProgram)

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
		''' Returns _stfpId unless it is Guid.Empty, in which case a new LoginService is asked each
		''' time; nothing is cached, so converting a new record calls the service twice, once per
		''' stamp.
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
		''' Fetches the name map from a LoginService on first use and keeps it in _users for later
		''' calls; if the service returns Nothing, the next call tries again, and an id missing from
		''' the map gives an empty string.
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

		Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantProgram) As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantProgram
			Dim returnValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantProgram
			returnValue.isNew = value.isNew
			returnValue.isChanged = value.isChanged
			returnValue.ID = value.ID
			returnValue.PI_ID = value.PI_ID
			returnValue.Prog_ID = value.Prog_ID
			returnValue.InsertStfpID = If(value.isNew, Me.GetStfpID, value.InsertStfpID)
			returnValue.InsertDt = If(value.isNew, System.DateTime.UtcNow, value.InsertDt)
			' Or evaluates both flags; example: isNew False and isChanged True keeps the loaded
			' insert stamp but replaces ModifyStfpID and ModifyDt, while both False leaves all
			' four stamps as loaded.
			returnValue.ModifyStfpID = If((value.isChanged Or value.isNew), Me.GetStfpID, value.ModifyStfpID)
			returnValue.ModifyDt = If((value.isChanged Or value.isNew), System.DateTime.UtcNow, value.ModifyDt)
			Return returnValue
		End Function
		Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantProgram) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantProgram
			Dim returnValue As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantProgram
			returnValue.OriginalValues.Clear()
			returnValue.ID = value.ID
			returnValue.OriginalValues.Add("ID", value.ID)
			returnValue.PI_ID = value.PI_ID
			returnValue.OriginalValues.Add("PI_ID", value.PI_ID)
			returnValue.Prog_ID = value.Prog_ID
			returnValue.OriginalValues.Add("Prog_ID", value.Prog_ID)
			returnValue.InsertStfpID = value.InsertStfpID
			returnValue.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
			returnValue.InsertDt = value.InsertDt
			returnValue.OriginalValues.Add("InsertDt", value.InsertDt)
			returnValue.LocalInsertDt = value.InsertDt.ToLocalTime
			returnValue.ModifyStfpID = value.ModifyStfpID
			returnValue.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
			returnValue.ModifiedUserName = GetUserName(value.ModifyStfpID)
			returnValue.ModifyDt = value.ModifyDt
			returnValue.OriginalValues.Add("ModifyDt", value.ModifyDt)
			' ModifiedDate formats the stored value, while LocalModifiedDate formats it after
			' ToLocalTime, so near midnight the two can differ: at 01:30 UTC with a local offset
			' of minus five hours, LocalModifiedDate falls on the previous day.
			returnValue.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
			returnValue.LocalModifiedDt = value.ModifyDt.ToLocalTime
			returnValue.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
			Return returnValue
		End Function
	End Class
End Namespace
