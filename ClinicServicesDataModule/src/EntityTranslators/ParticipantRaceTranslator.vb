' Maps participant race rows between the client entity cParticipantRace and the service object
' ParticipantRace, in both directions, for the EntityMapperTranslator base. Toward the service,
' Part_ID and RaceCd are copied along with the change flags, and only a new record receives a
' fresh InsertStfpID and a UTC InsertDt. Toward the client, each stored field is copied, its
' loaded value is recorded in OriginalValues, and a local-time InsertDt is added. GetStfpID
' supplies the stamp from the constructor or the StfpID property, and falls back to LoginService
' when that is Guid.Empty.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
	Public Class ParticipantRaceTranslator
		Inherits EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRace, TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRace)

		Private _stfpId As System.Guid
		Private _users As Dictionary(Of System.Guid, String)
		Public Sub New()
			MyBase.New
		End Sub
		Public Sub New(ByVal stfpId As System.Guid, ByVal users As Dictionary(Of System.Guid, String))
			_stfpId = stfpId
			_users = users
		End Sub
		''' <summary>
		''' Setting a non-empty Guid here makes later conversions stamp it without a LoginService
		''' call; setting Guid.Empty brings back the service lookup.
		''' </summary>
		Public Overridable Property StfpID() As System.Guid
			Get
				Return _stfpId
			End Get
			Set(ByVal Value As System.Guid)
				_stfpId = Value
			End Set
		End Property
		''' <summary>
		''' Nothing is cached: while _stfpId is Empty, each call creates a LoginService and asks it
		''' again.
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

		Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRace) As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRace
			Dim returnValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRace
			returnValue.isNew = value.isNew
			returnValue.isChanged = value.isChanged
			returnValue.ID = value.ID
			returnValue.Part_ID = value.Part_ID
			returnValue.RaceCd = value.RaceCd
			' Example: isNew False sends the record's own InsertStfpID and InsertDt back
			' unchanged; isNew True replaces both, whatever the client had set.
			returnValue.InsertStfpID = If(value.isNew, Me.GetStfpID, value.InsertStfpID)
			returnValue.InsertDt = If(value.isNew, System.DateTime.UtcNow, value.InsertDt)
			Return returnValue
		End Function
		Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRace) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRace
			Dim returnValue As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRace
			returnValue.OriginalValues.Clear()
			returnValue.ID = value.ID
			returnValue.OriginalValues.Add("ID", value.ID)
			returnValue.Part_ID = value.Part_ID
			returnValue.OriginalValues.Add("Part_ID", value.Part_ID)
			returnValue.RaceCd = value.RaceCd
			returnValue.OriginalValues.Add("RaceCd", value.RaceCd)
			returnValue.InsertStfpID = value.InsertStfpID
			returnValue.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
			returnValue.InsertDt = value.InsertDt
			returnValue.OriginalValues.Add("InsertDt", value.InsertDt)
			' LocalInsertDt is for display only and is not part of OriginalValues.
			returnValue.LocalInsertDt = value.InsertDt.ToLocalTime
			Return returnValue
		End Function
	End Class
End Namespace
