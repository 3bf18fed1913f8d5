' Converts a participant identity record between the client-side cParticipantIdentity and the
' service ParticipantIdentity, in both directions, through the EntityMapperTranslator overrides.
' Besides copying the identity codes, it stamps the audit fields and handles the confirmation and
' recorded dates. It also passes two nested lists of participant programs to the shared
' IEntityTranslatorService, which converts each item. Dates arrive as service values, are shown in
' local time with the service value kept in an AsSaved property, and are sent back unchanged
' unless edited. The staff id and user names come from the constructor or, lacking those, from a
' LoginService.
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
    ''' Translates cParticipantIdentity objects to ParticipantIdentity objects.
    ''' </summary>
    Public Class ParticipantIdentityTranslator
        Inherits EntityMapperTranslator(Of cParticipantIdentity, mb.ParticipantIdentity)

        ''' <summary>
        ''' Staff id used for the audit stamps; while it is empty, GetStfpID asks the login service
        ''' on each call.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Staff id to user name map used for ModifiedUserName; it is filled on first need when
        ''' Nothing.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' With both fields unset, the ids and names come from the login service.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Supplying both values avoids login-service calls during translation.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

#Region "Properties"

        ''' <summary>
        ''' A non-empty value replaces the login-service lookup in later BusinessToService calls;
        ''' Guid.Empty restores it.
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
        ''' Nothing is cached here, so each call made while _stfpId is empty creates a LoginService
        ''' and asks again.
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
        ''' The map is cached after the first successful load. An unknown id gives an empty string,
        ''' and a Nothing result from the service is retried on the next call.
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
        ''' Maps the edited client object to the service object. It sets the audit fields and dates
        ''' from the edit state and translates both program lists.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cParticipantIdentity) As mb.ParticipantIdentity
            Dim part_IdentityBO As New mb.ParticipantIdentity
            part_IdentityBO.isNew = value.isNew
            part_IdentityBO.isChanged = value.isChanged
            part_IdentityBO.ID = value.ID
            part_IdentityBO.Part_ID = value.Part_ID
            part_IdentityBO.ProofOfIdentityCd = value.ProofOfIdentityCd
            part_IdentityBO.AffiidavitReasonCd = value.AffiidavitReasonCd
            part_IdentityBO.PhysicallySeenCd = value.PhysicallySeenCd
            part_IdentityBO.MedicalReasonCd = value.MedicalReasonCd
            part_IdentityBO.SI_ID = value.SI_ID
            ' The creator is stamped only on new records; existing ones keep the creator and time
            ' they were loaded with.
            If value.isNew Then
                part_IdentityBO.InsertStfpID = GetStfpID()
            Else
                part_IdentityBO.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                part_IdentityBO.InsertDt = DateTime.UtcNow
            Else
                part_IdentityBO.InsertDt = value.InsertDt
            End If
            ' New or changed records get the current staff id and UTC time as the last modifier.
            If value.isChanged Or value.isNew Then
                part_IdentityBO.ModifyStfpID = GetStfpID()
            Else
                part_IdentityBO.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                part_IdentityBO.ModifyDt = DateTime.UtcNow
            Else
                part_IdentityBO.ModifyDt = value.ModifyDt
            End If
            'Dates
            If value.ConfirmationDt.HasValue AndAlso value.ConfirmationDtAsSaved.HasValue AndAlso
                value.ConfirmationDtAsSaved.Value.ToLocalTime().Equals(value.ConfirmationDt.Value) Then

                ' Both values are present and the saved one, in local time, equals the shown one,
                ' so the date is unedited and the service value goes back as it was.
                part_IdentityBO.ConfirmationDt = value.ConfirmationDtAsSaved   'Not Changed
            ElseIf value.ConfirmationDt.HasValue OrElse value.ConfirmationDtAsSaved.HasValue Then
                ' Reached when only one side has a value or the two differ, so a cleared date is
                ' sent as Nothing and a new one is sent as entered.
                part_IdentityBO.ConfirmationDt = value.ConfirmationDt  'Changed or One or the other is nothing
            Else
                part_IdentityBO.ConfirmationDt = value.ConfirmationDtAsSaved
            End If

            ' RecordedDt is not nullable, so a single comparison decides. For example, a saved
            ' 14:00 at +00:00 seen at -05:00 is 09:00; if RecordedDt is still 09:00 the original
            ' goes back, otherwise the edit does.
            Dim localDateTime As DateTimeOffset
            localDateTime = value.RecordedDtAsSaved.ToLocalTime()
            If localDateTime.Equals(value.RecordedDt) Then
                part_IdentityBO.RecordedDt = value.RecordedDtAsSaved
            Else
                part_IdentityBO.RecordedDt = value.RecordedDt
            End If

            part_IdentityBO.UseHIECd = value.UseHIECd

            ' The service picks the translator for each element type; deleted programs go in their
            ' own list alongside the current ones.
            part_IdentityBO.ParticipantProgramList = service.Translate(Of mb.ParticipantProgram())(value.cParticipantProgramList.ToArray())

            part_IdentityBO.ParticipantProgramDeletedList = service.Translate(Of mb.ParticipantProgram())(value.cParticipantProgramDeletedList.ToArray())

            Return part_IdentityBO
        End Function

        ''' <summary>
        ''' Builds the client object; OriginalValues is emptied first and then gets one entry per
        ''' field, holding its starting value.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As mb.ParticipantIdentity) As cParticipantIdentity
            Dim part_IdentityDO As New cParticipantIdentity
            part_IdentityDO.OriginalValues.Clear()

            part_IdentityDO.ID = value.ID
            part_IdentityDO.OriginalValues.Add("ID", value.ID)
            part_IdentityDO.Part_ID = value.Part_ID
            part_IdentityDO.OriginalValues.Add("Part_ID", value.Part_ID)
            part_IdentityDO.ProofOfIdentityCd = value.ProofOfIdentityCd
            part_IdentityDO.OriginalValues.Add("ProofOfIdentityCd", value.ProofOfIdentityCd)
            part_IdentityDO.AffiidavitReasonCd = value.AffiidavitReasonCd
            part_IdentityDO.OriginalValues.Add("AffiidavitReasonCd", value.AffiidavitReasonCd)
            part_IdentityDO.PhysicallySeenCd = value.PhysicallySeenCd
            part_IdentityDO.OriginalValues.Add("PhysicallySeenCd", value.PhysicallySeenCd)
            part_IdentityDO.MedicalReasonCd = value.MedicalReasonCd
            part_IdentityDO.OriginalValues.Add("MedicalReasonCd", value.MedicalReasonCd)
            part_IdentityDO.SI_ID = value.SI_ID
            part_IdentityDO.OriginalValues.Add("SI_ID", value.SI_ID)
            part_IdentityDO.InsertStfpID = value.InsertStfpID
            part_IdentityDO.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            part_IdentityDO.InsertDt = value.InsertDt
            part_IdentityDO.OriginalValues.Add("InsertDt", value.InsertDt)
            part_IdentityDO.LocalInsertDt = value.InsertDt.ToLocalTime()
            part_IdentityDO.ModifyStfpID = value.ModifyStfpID
            part_IdentityDO.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Empty when the modifying id is not in the user map.
            part_IdentityDO.ModifiedUserName = GetUserName(value.ModifyStfpID)
            part_IdentityDO.ModifyDt = value.ModifyDt
            part_IdentityDO.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate uses the day of the unconverted value and LocalModifiedDate the local
            ' day; 03:00 at +00:00 is the previous day at -05:00, so the two can differ.
            part_IdentityDO.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            part_IdentityDO.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            part_IdentityDO.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")

            ' When the date is absent, the value, its saved copy and its date part are all
            ' Nothing, matching the case in BusinessToService where neither is set.
            If value.ConfirmationDt.HasValue Then
                part_IdentityDO.ConfirmationDt = value.ConfirmationDt.Value.ToLocalTime()
                part_IdentityDO.ConfirmationDtAsSaved = value.ConfirmationDt
                part_IdentityDO.ConfirmationDtDate = value.ConfirmationDt.Value.ToLocalTime.Date
            Else
                part_IdentityDO.ConfirmationDt = value.ConfirmationDt
                part_IdentityDO.ConfirmationDtAsSaved = value.ConfirmationDt
                part_IdentityDO.ConfirmationDtDate = Nothing
            End If
            ' Records the local value, in the same zone as ConfirmationDt itself.
            part_IdentityDO.OriginalValues.Add("ConfirmationDt", part_IdentityDO.ConfirmationDt)
            ''convert timezone
            part_IdentityDO.RecordedDt = value.RecordedDt.ToLocalTime()
            ' Kept unconverted so BusinessToService can send it back unchanged.
            part_IdentityDO.RecordedDtAsSaved = value.RecordedDt
            ' Date part of the local value, so it is the local day.
            part_IdentityDO.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
            ' The local value is recorded as the original, as with the other dates.
            part_IdentityDO.OriginalValues.Add("RecordedDt", part_IdentityDO.RecordedDt)

            part_IdentityDO.UseHIECd = value.UseHIECd
            part_IdentityDO.OriginalValues.Add("UseHIECd", value.UseHIECd)

            ' Each program is translated back to its client form and wrapped in a ClientList, for
            ' the current list and the deleted list alike.
            Dim cParticipantProgramList As cParticipantProgram() = service.Translate(Of cParticipantProgram())(value.ParticipantProgramList)
            part_IdentityDO.cParticipantProgramList = New ClientList(Of cParticipantProgram)(cParticipantProgramList)

            Dim cParticipantProgramDeletedList As cParticipantProgram() = service.Translate(Of cParticipantProgram())(value.ParticipantProgramDeletedList)
            part_IdentityDO.cParticipantProgramDeletedList = New ClientList(Of cParticipantProgram)(cParticipantProgramDeletedList)

            Return part_IdentityDO
        End Function

#End Region

    End Class
End Namespace
