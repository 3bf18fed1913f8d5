' Converts appointment history rows between the client-side cAppointmentHistoryReadOnly entity and
' the service AppointmentHistoryReadOnly object by overriding the two mapping hooks of
' EntityMapperTranslator. ServiceToBusiness copies each field, records what it loaded in
' OriginalValues, and turns service times into local time while keeping the received value in the
' matching AsSaved property. It also builds CreateBy from the modifier's name and the local modify
' date. BusinessToService copies the fields back and compares each local time with its AsSaved
' value, so an unedited time returns exactly as it arrived. User names come from a dictionary
' passed to the constructor or fetched once from LoginService on the first lookup.
Imports TALMEBEX.Infrastructure
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports ClinicEntities = TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Services.Base.BusinessObjects

Namespace EntityTranslators

    Public Class AppointmentHistoryReadOnlyTranslator
        Inherits TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAppointmentHistoryReadOnly, AppointmentHistoryReadOnly)

        ''' <summary>
        ''' Staff id given to the constructor or property; Guid.Empty here makes GetStfpID ask
        ''' LoginService instead.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Id-to-name lookup used to build CreateBy; if it is Nothing, GetUserName fills it from
        ''' LoginService on the first call.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' With this constructor both fields start empty, so the staff id and the user names come
        ''' from LoginService when first needed.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Passing an existing users dictionary lets several translators share one lookup and skips
        ''' the LoginService call.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' Setting Guid.Empty here sends later GetStfpID calls back to LoginService.
        ''' </summary>
        Public Overridable Property StfpID() As Guid
            Get
                Return Me._stfpId
            End Get
            Set(ByVal value As Guid)
                Me._stfpId = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the stored staff id when it is set; otherwise it creates a LoginService on each
        ''' call and returns its id without caching it.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim currentStfpID As Guid = Guid.Empty
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim login As ILoginService = New LoginService()
                currentStfpID = login.GetStfpID()
            Else
                currentStfpID = _stfpId
            End If
            Return currentStfpID
        End Function
        ''' <summary>
        ''' The dictionary is loaded at most once per translator and kept in _users for later calls.
        ''' If the load yields Nothing or the id is not a key, the result is an empty string rather
        ''' than an error.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            'Retrieve the user's name based on the modified id
            Dim name As String = String.Empty
            If _users Is Nothing Then
                Dim login As ILoginService = New LoginService()
                _users = login.GetUserNames
            End If
            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                name = _users(id)
            End If
            Return name
        End Function


        ''' <summary>
        ''' The isNew and isChanged flags pass through unchanged; CreateBy and the Date display
        ''' fields built in ServiceToBusiness are not sent back.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAppointmentHistoryReadOnly) As AppointmentHistoryReadOnly
            Dim result As New AppointmentHistoryReadOnly()

            result.isNew = value.isNew
            result.isChanged = value.isChanged

            result.ID = value.ID
            result.FFMemberID = value.FFMemberID
            result.FirstName = value.FirstName
            result.MiddleName = value.MiddleName
            result.LastName = value.LastName
            result.LastNameSuffix = value.LastNameSuffix
            result.ParticipantTypeCd = value.ParticipantTypeCd
            result.AppointmentTypeCd = value.AppointmentTypeCd
            result.AppointmentStatusCd = value.AppointmentStatusCd
            result.RescheduledReason = value.RescheduledReason
            result.DisplayText = value.DisplayText
            result.Cln_ID = value.Cln_ID
            result.AutoDialResult = value.AutoDialResult
            result.AutoDialPhoneNr = value.AutoDialPhoneNr
            result.AutoDialResponse = value.AutoDialResponse
            result.BFam_ID = value.BFam_ID
            result.Part_ID = value.Part_ID
            result.WICAppointmentTypeCd = value.WICAppointmentTypeCd
            ' StartTime holds the local copy of StartTimeAsSaved. For example, with a saved 14:00
            ' UTC and a local offset of -5, StartTime is 09:00, so the values match and the saved
            ' 14:00 is returned exactly. If the user moved it to 10:00, the times differ and the
            ' edited 10:00 is sent as it stands.
            If value.StartTimeAsSaved.ToLocalTime.Equals(value.StartTime) Then
                result.StartTime = value.StartTimeAsSaved
            Else
                result.StartTime = value.StartTime
            End If
            ' The saved value is returned when both dates are present and the local form of the
            ' saved one still equals the displayed one, or when both are absent. Any other case,
            ' including one side being null, sends the displayed value.
            If (value.AutoDialFileDt.HasValue AndAlso value.AutoDialFileDtAsSaved.HasValue AndAlso value.AutoDialFileDtAsSaved.Value.ToLocalTime.Equals(value.AutoDialFileDt.Value)) OrElse _
                (Not value.AutoDialFileDt.HasValue AndAlso Not value.AutoDialFileDtAsSaved.HasValue) Then
                result.AutoDialFileDt = value.AutoDialFileDtAsSaved
            Else
                result.AutoDialFileDt = value.AutoDialFileDt
            End If
            result.AppointmentParticipantAppointmentTypeCd = value.AppointmentParticipantAppointmentTypeCd

            Return result
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.AppointmentHistoryReadOnly) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAppointmentHistoryReadOnly
            Dim result As New ClinicEntities.cAppointmentHistoryReadOnly

            ' Clearing first leaves OriginalValues holding only the snapshot recorded below, keyed
            ' by property name.
            result.OriginalValues.Clear()

            result.ID = value.ID
            result.OriginalValues.Add("ID", value.ID)

            result.FFMemberID = value.FFMemberID
            result.OriginalValues.Add("FFMemberID", value.FFMemberID)

            result.FirstName = value.FirstName
            result.OriginalValues.Add("FirstName", value.FirstName)

            result.MiddleName = value.MiddleName
            result.OriginalValues.Add("MiddleName", value.MiddleName)

            result.LastName = value.LastName
            result.OriginalValues.Add("LastName", value.LastName)

            result.LastNameSuffix = value.LastNameSuffix
            result.OriginalValues.Add("LastNameSuffix", value.LastNameSuffix)

            result.ParticipantTypeCd = value.ParticipantTypeCd
            result.OriginalValues.Add("ParticipantTypeCd", value.ParticipantTypeCd)

            result.AppointmentTypeCd = value.AppointmentTypeCd
            result.OriginalValues.Add("AppointmentTypeCd", value.AppointmentTypeCd)

            result.AppointmentStatusCd = value.AppointmentStatusCd
            result.OriginalValues.Add("AppointmentStatusCd", value.AppointmentStatusCd)

            result.RescheduledReason = value.RescheduledReason
            result.OriginalValues.Add("RescheduledReason", value.RescheduledReason)

            result.DisplayText = value.DisplayText
            result.OriginalValues.Add("DisplayText", value.DisplayText)

            result.Cln_ID = value.Cln_ID
            result.OriginalValues.Add("Cln_ID", value.Cln_ID)

            result.AutoDialResult = value.AutoDialResult
            result.OriginalValues.Add("AutoDialResult", value.AutoDialResult)
            result.AutoDialPhoneNr = value.AutoDialPhoneNr
            result.OriginalValues.Add("AutoDialPhoneNr", value.AutoDialPhoneNr)
            result.AutoDialResponse = value.AutoDialResponse
            result.OriginalValues.Add("AutoDialResponse", value.AutoDialResponse)

            result.BFam_ID = value.BFam_ID
            result.OriginalValues.Add("BFam_ID", value.BFam_ID)

            result.Part_ID = value.Part_ID
            result.OriginalValues.Add("Part_ID", value.Part_ID)

            result.WICAppointmentTypeCd = value.WICAppointmentTypeCd
            result.OriginalValues.Add("WICAppointmentTypeCd", value.WICAppointmentTypeCd)

            ' ToLocalTime treats a Utc or Unspecified value as UTC and leaves a Local value as it
            ' is. The raw value goes into StartTimeAsSaved so BusinessToService can detect an
            ' unedited time. OriginalValues records the local StartTime, not the raw one.
            result.StartTime = value.StartTime.ToLocalTime
            result.StartTimeAsSaved = value.StartTime
            result.StartTimeDate = value.StartTime.ToLocalTime.Date
            result.OriginalValues.Add("StartTime", result.StartTime)

            ' The result is the modifier's name, a space, then the local modify date as
            ' MM/dd/yyyy, where the slash is the current culture's date separator. An unknown id
            ' gives an empty name, so the text starts with a space followed by the date.
            result.CreateBy = Me.GetUserName(value.ModifyStfpID) + " " + value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
            ' The nullable date goes through the same local and AsSaved split as StartTime. When
            ' it is absent, all three properties are left empty.
            If value.AutoDialFileDt.HasValue Then
                result.AutoDialFileDt = value.AutoDialFileDt.Value.ToLocalTime
                result.AutoDialFileDtAsSaved = value.AutoDialFileDt
                result.AutoDialFileDtDate = value.AutoDialFileDt.Value.ToLocalTime.Date
            Else
                result.AutoDialFileDt = value.AutoDialFileDt
                result.AutoDialFileDtAsSaved = value.AutoDialFileDt
                result.AutoDialFileDtDate = New DateTime?
            End If

            ' Records the local date, or Nothing, matching what BusinessToService compares
            ' against.
            result.OriginalValues.Add("AutoDialFileDt", result.AutoDialFileDt)
            result.AppointmentParticipantAppointmentTypeCd = value.AppointmentParticipantAppointmentTypeCd
            result.OriginalValues.Add("AppointmentParticipantAppointmentTypeCd", value.AppointmentParticipantAppointmentTypeCd)

            Return result
        End Function

    End Class

End Namespace
