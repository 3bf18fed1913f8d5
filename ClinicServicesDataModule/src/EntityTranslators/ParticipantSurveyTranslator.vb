' Translates a participant survey, including its lists of responses, between cParticipantSurvey
' and the service's ParticipantSurvey. Insert stamps are filled from isNew using a staff id from
' _stfpId or the login service. CollectedDt is optional, so both directions handle a missing value
' separately from a present one. The response and deleted-response lists are handed to the
' translator service, so each element is translated by what that service has for the response
' types. Both lists are carried with the survey in each direction.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators
	Public Class ParticipantSurveyTranslator
		Inherits EntityMapperTranslator(Of cParticipantSurvey, TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantSurvey)

		''' <summary>
		''' Without arguments, the staff id and user map come from the login service when needed.
		''' </summary>
		Sub New()
			MyBase.New()
		End Sub

		Private _stfpId As Guid
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' The given id is used for stamps unless it is empty.
        ''' </summary>
        Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

        ''' <summary>
        ''' Falls back to a new LoginService only when _stfpId is empty. The fallback result is not
        ''' cached.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim currentStfpID As Guid = Guid.Empty
            If _stfpId.Equals(New Guid()) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginController.Services.LoginService()
                currentStfpID = loginService.GetStfpID()
            Else
                currentStfpID = _stfpId
            End If
            Return currentStfpID
        End Function

        ''' <summary>
        ''' Gives String.Empty when the id is unknown or no map could be loaded. A loaded map is
        ''' kept in _users.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim name As String = String.Empty
            If _users Is Nothing Then
                ' shouldnt happen but just in case
                Dim loginService As ILoginService = New LoginController.Services.LoginService()
                _users = loginService.GetUserNames()
            End If

            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                name = _users(id)
            End If
            Return name
        End Function

        Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cParticipantSurvey) As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantSurvey
            Dim ret As New TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantSurvey()
            ' copy isNew to apply it to services isNew
            ret.isNew = value.isNew
            ret.isChanged = value.isChanged

            ret.ID = value.ID
            ret.Sur_ID = value.Sur_ID
            ret.Part_ID = value.Part_ID
            ret.DeclinedIn = value.DeclinedIn
            ' New surveys get the current staff id and UTC time as insert stamps. Existing ones
            ' keep theirs.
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
            ' IMPORTANT: wcf serialization does not preserve original datetimeoffset, so check if the local computer datetimeoffset is the same. if so, use 
            '  original datetimeoffset else use new datetimeoffset which has the same date and time but different offset
            If value.CollectedDt.HasValue AndAlso value.CollectedDtAsSaved.HasValue AndAlso value.CollectedDtAsSaved.Value.ToLocalTime().Equals(value.CollectedDt.Value) Then
                ' Reached only when both values exist and the edited date equals the saved one in
                ' local time, so the saved offset is sent.
                ret.CollectedDt = value.CollectedDtAsSaved
            ElseIf value.CollectedDt.HasValue OrElse value.CollectedDtAsSaved.HasValue Then
                ret.CollectedDt = value.CollectedDt
            Else
                ' Neither value exists, so Nothing is sent.
                ret.CollectedDt = value.CollectedDtAsSaved
            End If
            ' Both lists must be non-null here, because ToArray is called on each.
            ret.ParticipantResponseList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantResponse())(value.cParticipantResponseList.ToArray())
            ret.ParticipantResponseDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantResponse())(value.cParticipantResponseDeletedList.ToArray())

            Return ret
        End Function

        Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantSurvey) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantSurvey
            Dim ret As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantSurvey()
            ret.OriginalValues.Clear()
            ret.ID = value.ID
            ret.OriginalValues.Add("ID", value.ID)
            ret.Sur_ID = value.Sur_ID
            ret.OriginalValues.Add("Sur_ID", value.Sur_ID)
            ret.Part_ID = value.Part_ID
            ret.OriginalValues.Add("Part_ID", value.Part_ID)
            ret.DeclinedIn = value.DeclinedIn
            ret.OriginalValues.Add("DeclinedIn", value.DeclinedIn)
            ret.InsertStfpID = value.InsertStfpID
            ret.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            ret.InsertDt = value.InsertDt
            ret.OriginalValues.Add("InsertDt", value.InsertDt)
            ret.LocalInsertDt = value.InsertDt.ToLocalTime()
            ' With a date present, CollectedDt becomes local time for editing and
            ' CollectedDtAsSaved keeps the loaded value with its offset.
            If value.CollectedDt.HasValue Then
                ret.CollectedDt = value.CollectedDt.Value.ToLocalTime()
                ret.CollectedDtAsSaved = value.CollectedDt
                ' Date in local time, not the saved offset.
                ret.CollectedDtDate = value.CollectedDt.Value.ToLocalTime.Date
            Else
                ' With no date, all three fields are left empty, so the save logic takes its last
                ' branch unless the user enters a date.
                ret.CollectedDt = value.CollectedDt
                ret.CollectedDtAsSaved = value.CollectedDt
                ret.CollectedDtDate = Nothing
            End If
            ' The snapshot holds the local CollectedDt, or Nothing.
            ret.OriginalValues.Add("CollectedDt", ret.CollectedDt)
            ' Translated arrays are wrapped in ClientList for the client entity. The deleted list
            ' is rebuilt the same way, so it round-trips with the survey.
            Dim pResponse As cParticipantResponse() = service.Translate(Of cParticipantResponse())(value.ParticipantResponseList)
            ret.cParticipantResponseList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantResponse)(pResponse)
            Dim delpResp As cParticipantResponse() = service.Translate(Of cParticipantResponse())(value.ParticipantResponseDeletedList)
            ret.cParticipantResponseDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantResponse)(delpResp)

            Return ret
        End Function
    End Class
End Namespace
