' Converts a participant hearing between the client-side cParticipantHearing and the service
' ParticipantHearing object, in both directions, through the two overrides the
' EntityMapperTranslator base calls. ServiceToBusiness copies each field and records its starting
' value in OriginalValues. It also shifts each date to local time and keeps the value as received
' in the matching AsSaved property. BusinessToService goes the other way: it stamps the insert and
' modify audit fields from the current staff id and the UTC clock, and sends each AsSaved date
' back unless its local value was edited. The staff id and the user-name map come from the
' constructor or, when absent, from a LoginService.
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports mb = TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Services.Base
Imports LoginServices = TALMEBEX.LoginController.Services
Imports loginInterface = TALMEBEX.LoginController.Interface.Services


Namespace EntityTranslators

    ''' <summary>
    ''' Translates cParticipantHearing objects to ParticipantHearing objects.
    ''' </summary>
    Public Class ParticipantHearingTranslator
        Inherits EntityMapperTranslator(Of cParticipantHearing, mb.ParticipantHearing)

        ''' <summary>
        ''' Staff id stamped into the audit fields; while it is Guid.Empty, GetStfpID asks the login
        ''' service instead.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Staff id to user name map used for ModifiedUserName; GetUserName loads it when it is
        ''' Nothing.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Leaves both fields unset, so the staff id and user names are fetched from the login
        ''' service when first needed.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Lets the caller supply the staff id and a user-name map, so translation needs no
        ''' login-service lookup for either.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Setting a non-empty id makes later BusinessToService calls stamp it; setting Guid.Empty
        ''' goes back to asking the login service.
        ''' </summary>
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' The login-service result is not stored, so each call made while no id is set creates a
        ''' new LoginService and asks again.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim id As Guid = Guid.Empty
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginSvc As loginInterface.ILoginService = New LoginServices.LoginService()
                id = loginSvc.GetStfpID()
            Else
                id = _stfpId
            End If
            Return id
        End Function

        ''' <summary>
        ''' The map is loaded on first use and kept in _users for later calls. An id not in the map
        ''' gives an empty string. If the service returns Nothing, the next call tries again.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim userName As String = String.Empty
            If _users Is Nothing Then
                Dim loginSvc As loginInterface.ILoginService = New LoginServices.LoginService()
                _users = loginSvc.GetUserNames()
            End If
            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                userName = _users(id)
            End If
            Return userName
        End Function

#End Region

#Region "Overrides"

        ''' <summary>
        ''' Builds the service object from the edited client object, choosing audit values from the
        ''' isNew and isChanged flags.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cParticipantHearing) As mb.ParticipantHearing
            Dim part_HearingBO As New mb.ParticipantHearing
            part_HearingBO.isNew = value.isNew
            part_HearingBO.isChanged = value.isChanged
            part_HearingBO.ID = value.ID
            part_HearingBO.Part_ID = value.Part_ID
            part_HearingBO.Description = value.Description
            part_HearingBO.HearingTypeCd = value.HearingTypeCd
            part_HearingBO.OutcomeTypeCd = value.OutcomeTypeCd
            part_HearingBO.OutcomeDescription = value.OutcomeDescription
            ' A new record takes the current staff id and time as its creator; an existing one
            ' keeps the creator it was loaded with.
            If value.isNew Then
                part_HearingBO.InsertStfpID = GetStfpID()
            Else
                part_HearingBO.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                part_HearingBO.InsertDt = DateTime.UtcNow
            Else
                part_HearingBO.InsertDt = value.InsertDt
            End If
            ' Any new or changed record is stamped as modified now by the current staff; an
            ' untouched one passes its stored modify values through.
            If value.isChanged Or value.isNew Then
                part_HearingBO.ModifyStfpID = GetStfpID()
            Else
                part_HearingBO.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                part_HearingBO.ModifyDt = DateTime.UtcNow
            Else
                part_HearingBO.ModifyDt = value.ModifyDt
            End If
            'Dates
            Dim localDateTime As DateTimeOffset
            ' If the saved value, converted to local time, still equals AppealDt, the date was not
            ' edited and the saved value goes back as it came. For example, 14:00 at +00:00 shown
            ' at -05:00 is 09:00; an untouched 09:00 sends the original 14:00 at +00:00, and any
            ' other value sends the edit.
            localDateTime = value.AppealDtAsSaved.ToLocalTime()
            If localDateTime.Equals(value.AppealDt) Then
                part_HearingBO.AppealDt = value.AppealDtAsSaved
            Else
                part_HearingBO.AppealDt = value.AppealDt
            End If

            ' Nullable dates follow three cases. If both are set and they match, the saved value
            ' is sent. If only one is set, or both are set but differ, the current value is sent,
            ' so clearing a date sends Nothing and a new date is sent as entered. If neither is
            ' set, Nothing is sent.
            If value.HearingDt.HasValue AndAlso value.HearingDtAsSaved.HasValue AndAlso
                value.HearingDtAsSaved.Value.ToLocalTime().Equals(value.HearingDt.Value) Then

                part_HearingBO.HearingDt = value.HearingDtAsSaved   'Not Changed
            ElseIf value.HearingDt.HasValue OrElse value.HearingDtAsSaved.HasValue Then
                part_HearingBO.HearingDt = value.HearingDt          'Changed or One or the other is nothing
            Else
                part_HearingBO.HearingDt = value.HearingDtAsSaved
            End If

            ' The same three-case rule as HearingDt, applied to the closed date.
            If value.ClosedDt.HasValue AndAlso value.ClosedDtAsSaved.HasValue AndAlso
                value.ClosedDtAsSaved.Value.ToLocalTime().Equals(value.ClosedDt.Value) Then

                part_HearingBO.ClosedDt = value.ClosedDtAsSaved    'Not Changed
            ElseIf value.ClosedDt.HasValue OrElse value.ClosedDtAsSaved.HasValue Then
                part_HearingBO.ClosedDt = value.ClosedDt          'Changed or One or the other is nothing
            Else
                part_HearingBO.ClosedDt = value.ClosedDtAsSaved
            End If

            ' The same rule again, for the outcome date.
            If value.OutcomeDt.HasValue AndAlso value.OutcomeDtAsSaved.HasValue AndAlso
                value.OutcomeDtAsSaved.Value.ToLocalTime().Equals(value.OutcomeDt.Value) Then

                part_HearingBO.OutcomeDt = value.OutcomeDtAsSaved 'Not Changed
            ElseIf value.OutcomeDt.HasValue OrElse value.OutcomeDtAsSaved.HasValue Then
                part_HearingBO.OutcomeDt = value.OutcomeDt          'Changed or One or the other is nothing
            Else
                part_HearingBO.OutcomeDt = value.OutcomeDtAsSaved
            End If

            Return part_HearingBO
        End Function

        ''' <summary>
        ''' Builds the client object; OriginalValues is cleared first so it holds only the starting
        ''' values recorded below, one key per field.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As mb.ParticipantHearing) As cParticipantHearing
            Dim part_HearingDO As New cParticipantHearing
            part_HearingDO.OriginalValues.Clear()

            part_HearingDO.ID = value.ID
            part_HearingDO.OriginalValues.Add("ID", value.ID)
            part_HearingDO.Part_ID = value.Part_ID
            part_HearingDO.OriginalValues.Add("Part_ID", value.Part_ID)
            part_HearingDO.Description = value.Description
            part_HearingDO.OriginalValues.Add("Description", value.Description)
            part_HearingDO.HearingTypeCd = value.HearingTypeCd
            part_HearingDO.OriginalValues.Add("HearingTypeCd", value.HearingTypeCd)
            part_HearingDO.OutcomeTypeCd = value.OutcomeTypeCd
            part_HearingDO.OriginalValues.Add("OutcomeTypeCd", value.OutcomeTypeCd)
            part_HearingDO.OutcomeDescription = value.OutcomeDescription
            part_HearingDO.OriginalValues.Add("OutcomeDescription", value.OutcomeDescription)
            part_HearingDO.InsertStfpID = value.InsertStfpID
            part_HearingDO.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            part_HearingDO.InsertDt = value.InsertDt
            part_HearingDO.OriginalValues.Add("InsertDt", value.InsertDt)
            ' The insert and modify times are kept as received, so BusinessToService can send them
            ' back unchanged, with separate local copies for display.
            part_HearingDO.LocalInsertDt = value.InsertDt.ToLocalTime()
            part_HearingDO.ModifyStfpID = value.ModifyStfpID
            part_HearingDO.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            part_HearingDO.ModifiedUserName = GetUserName(value.ModifyStfpID)
            part_HearingDO.ModifyDt = value.ModifyDt
            part_HearingDO.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate formats the unconverted value and LocalModifiedDate the local one, so
            ' they can show different days: 03:00 at +00:00 is 22:00 of the previous day at
            ' -05:00.
            part_HearingDO.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            part_HearingDO.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            part_HearingDO.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")

            part_HearingDO.AppealDt = value.AppealDt.ToLocalTime()
            part_HearingDO.AppealDtAsSaved = value.AppealDt
            ' The date part comes from the local value, not the service one. For example, 02:00 at
            ' +00:00 is 21:00 the day before at -05:00, and this holds that day before.
            part_HearingDO.AppealDtDate = value.AppealDt.ToLocalTime.Date
            ' The local AppealDt is recorded as the original, not the service value, so the
            ' original and current values share a time zone.
            part_HearingDO.OriginalValues.Add("AppealDt", part_HearingDO.AppealDt)

            ' A missing hearing date leaves the value, its saved copy and its date part all
            ' Nothing, which BusinessToService treats as the case where neither is set.
            If value.HearingDt.HasValue Then
                part_HearingDO.HearingDt = value.HearingDt.Value.ToLocalTime()
                part_HearingDO.HearingDtAsSaved = value.HearingDt
                part_HearingDO.HearingDtDate = value.HearingDt.Value.ToLocalTime.Date
            Else
                part_HearingDO.HearingDt = value.HearingDt
                part_HearingDO.HearingDtAsSaved = value.HearingDt
                part_HearingDO.HearingDtDate = Nothing
            End If
            ' Recorded after the branch, so the entry is either the local value or Nothing.
            part_HearingDO.OriginalValues.Add("HearingDt", part_HearingDO.HearingDt)

            ' The same pattern as HearingDt, for the closed date.
            If value.ClosedDt.HasValue Then
                part_HearingDO.ClosedDt = value.ClosedDt.Value.ToLocalTime()
                part_HearingDO.ClosedDtAsSaved = value.ClosedDt
                part_HearingDO.ClosedDtDate = value.ClosedDt.Value.ToLocalTime.Date
            Else
                part_HearingDO.ClosedDt = value.ClosedDt
                part_HearingDO.ClosedDtAsSaved = value.ClosedDt
                part_HearingDO.ClosedDtDate = Nothing
            End If
            part_HearingDO.OriginalValues.Add("ClosedDt", part_HearingDO.ClosedDt)

            ' The same pattern again, for the outcome date.
            If value.OutcomeDt.HasValue Then
                part_HearingDO.OutcomeDt = value.OutcomeDt.Value.ToLocalTime()
                part_HearingDO.OutcomeDtAsSaved = value.OutcomeDt
                part_HearingDO.OutcomeDtDate = value.OutcomeDt.Value.ToLocalTime.Date
            Else
                part_HearingDO.OutcomeDt = value.OutcomeDt
                part_HearingDO.OutcomeDtAsSaved = value.OutcomeDt
                part_HearingDO.OutcomeDtDate = Nothing
            End If
            part_HearingDO.OriginalValues.Add("OutcomeDt", part_HearingDO.OutcomeDt)

            Return part_HearingDO
        End Function

#End Region

    End Class
End Namespace
