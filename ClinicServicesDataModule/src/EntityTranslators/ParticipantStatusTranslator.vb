' Translates a participant status record between cParticipantStatus and the service's
' ParticipantStatus. Only insert stamps are handled here: a new record is stamped with a staff id
' and the current UTC time, and an existing one keeps its loaded stamp. RecordedDt is converted to
' local time when loaded, and its loaded form is kept in RecordedDtAsSaved. On save, an unedited
' RecordedDt goes back with its saved offset.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators
	Public Class ParticipantStatusTranslator
		Inherits EntityMapperTranslator(Of cParticipantStatus, TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantStatus)

		''' <summary>
		''' Both the staff id and the user map start unset, so the login service supplies them when
		''' needed.
		''' </summary>
		Sub New()
			MyBase.New()
		End Sub

		Private _stfpId As Guid
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Supplying the id avoids a login-service call for each new record.
        ''' </summary>
        Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' Replaces the staff id used for new records. An empty value restores the login-service
        ''' lookup.
        ''' </summary>
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

        ''' <summary>
        ''' A non-empty _stfpId wins. Otherwise the login service is asked each time, because
        ''' nothing is cached.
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
        ''' Lazily fills _users from the login service and returns the mapped name, or an empty
        ''' string when the id or the map is absent.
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

        Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cParticipantStatus) As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantStatus
            Dim ret As New TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantStatus()
            ' copy isNew to apply it to services isNew
            ret.isNew = value.isNew
            ' Status, reason, and id fields are copied as they are. This type carries no modify
            ' stamp, so isChanged affects no field set here.
            ret.isChanged = value.isChanged

            ret.ID = value.ID
            ret.App_ID = value.App_ID
            ret.WICStatusCd = value.WICStatusCd
            ret.ChangeReasonCd = value.ChangeReasonCd
            ' Only new records take the current staff id. Existing ones keep InsertStfpID from
            ' when they were loaded.
            If value.isNew Then
                ret.InsertStfpID = GetStfpID()
            Else
                ret.InsertStfpID = value.InsertStfpID
            End If
            ' InsertDt for a new record is UTC now. An existing InsertDt passes through unchanged.
            If value.isNew Then
                ret.InsertDt = DateTime.UtcNow
            Else
                ret.InsertDt = value.InsertDt
            End If
            ' IMPORTANT: wcf serialization does not preserve original datetimeoffset, so check if the local computer datetimeoffset is the same. if so, use 
            '  original datetimeoffset else use new datetimeoffset which has the same date and time but different offset
            If value.RecordedDtAsSaved.ToLocalTime().Equals(value.RecordedDt) Then
                ' Example: a RecordedDt saved at +00:00 and viewed at -05:00 matches after
                ' ToLocalTime if untouched, so the +00:00 value is sent. Once edited, the local
                ' value is sent.
                ret.RecordedDt = value.RecordedDtAsSaved
            Else
                ret.RecordedDt = value.RecordedDt
            End If

            Return ret
        End Function

        Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantStatus) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantStatus
            Dim ret As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantStatus()
            ' Emptied first so the snapshot holds only this record's values.
            ret.OriginalValues.Clear()
            ret.ID = value.ID
            ret.OriginalValues.Add("ID", value.ID)
            ret.App_ID = value.App_ID
            ret.OriginalValues.Add("App_ID", value.App_ID)
            ret.WICStatusCd = value.WICStatusCd
            ret.OriginalValues.Add("WICStatusCd", value.WICStatusCd)
            ret.ChangeReasonCd = value.ChangeReasonCd
            ret.OriginalValues.Add("ChangeReasonCd", value.ChangeReasonCd)
            ret.InsertStfpID = value.InsertStfpID
            ret.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            ret.InsertDt = value.InsertDt
            ret.OriginalValues.Add("InsertDt", value.InsertDt)
            ' A local copy is for display only. InsertDt itself keeps its loaded form.
            ret.LocalInsertDt = value.InsertDt.ToLocalTime()
            ' RecordedDtAsSaved is what restores the offset on save; RecordedDtDate is taken in
            ' local time, so it matches the local date.
            ret.RecordedDt = value.RecordedDt.ToLocalTime()
            ret.RecordedDtAsSaved = value.RecordedDt
            ret.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
            ' The snapshot keeps the local RecordedDt, matching what the user edits.
            ret.OriginalValues.Add("RecordedDt", ret.RecordedDt)

            Return ret
        End Function
    End Class
End Namespace
