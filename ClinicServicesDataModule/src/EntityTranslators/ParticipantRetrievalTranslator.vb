' Converts a participant retrieval record between cParticipantRetrieval and its service object, in
' both directions. ServiceToBusiness copies the participant, family, clinic, agency, name and card
' fields and shows the end date in local time while keeping its stored form. It records every
' field in OriginalValues and fills the display forms of the audit values. BusinessToService
' returns the stored end date when the local copy is unchanged. It stamps insert fields for new
' records and modify fields for new or changed records, with the staff id given to the constructor
' or taken from the login service.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators
    ''' <summary>
    ''' Maps a participant retrieval record (the family, clinic and agency a participant was retrieved
    ''' from) both ways.
    ''' </summary>
    Public Class ParticipantRetrievalTranslator
        Inherits EntityMapperTranslator(Of cParticipantRetrieval, TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRetrieval)

        ''' <summary>
        ''' Staff id for the audit stamps; while unset, the login service supplies it on each call.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Id-to-name map used for ModifiedUserName; loaded once from the login service if not
        ''' passed in.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Supplying both values here keeps translation from creating LoginService instances.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            MyBase.New()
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

        Private Function GetStfpID() As Guid
            Dim currentStfpID As Guid = Guid.Empty
            ' New Guid() and Guid.Empty are equal, so this is a single unset-id test; the service
            ' answer is not kept, so later calls ask again.
            If _stfpId.Equals(New Guid()) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginController.Services.LoginService()
                currentStfpID = loginService.GetStfpID()
            Else
                currentStfpID = _stfpId
            End If
            Return currentStfpID
        End Function

        ''' <summary>
        ''' Returns the name for an id, loading the map on first use; unknown ids and a missing map
        ''' give an empty string.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim name As String = String.Empty
            If _users Is Nothing Then
                Dim loginService As ILoginService = New LoginController.Services.LoginService()
                _users = loginService.GetUserNames()
            End If

            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                name = _users(id)
            End If
            Return name
        End Function

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cParticipantRetrieval) As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRetrieval
            Dim ret As New TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRetrieval()
            ret.isNew = value.isNew
            ret.isChanged = value.isChanged

            ret.ID = value.ID
            ret.Part_ID = value.Part_ID
            ret.FFFamilyID = value.FFFamilyID
            ret.FFClinicID = value.FFClinicID
            ret.FFLocalAgencyID = value.FFLocalAgencyID
            ret.PGFullName = value.PGFullName
            ret.EBTCardNr = value.EBTCardNr
            ' The saved value goes back with its original offset unless the local copy was edited.
            If value.EndDtAsSaved.ToLocalTime().Equals(value.EndDt) Then
                ' EndDt always has a value here. Example: stored 05:00 UTC, local eight hours
                ' behind, shown as 21:00 the day before; if still 21:00, the stored value goes
                ' back unchanged.
                ret.EndDt = value.EndDtAsSaved
            Else
                ' Any edit makes the comparison fail, so the local value the user entered is sent.
                ret.EndDt = value.EndDt
            End If
            ' Insert stamps are set only when the record is new; later saves keep the loaded ones.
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
            ' Modify stamps are set on any new or changed record, so a new record gets identical
            ' insert and modify staff ids.
            If value.isChanged Or value.isNew Then
                ret.ModifyStfpID = GetStfpID()
            Else
                ret.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                ret.ModifyDt = DateTime.UtcNow
            Else
                ret.ModifyDt = value.ModifyDt
            End If
            Return ret
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRetrieval) As cParticipantRetrieval
            Dim ret As New cParticipantRetrieval()
            ' Emptied first so that the snapshot holds exactly the keys added here.
            ret.OriginalValues.Clear()
            ret.ID = value.ID
            ret.OriginalValues.Add("ID", value.ID)
            ret.Part_ID = value.Part_ID
            ret.OriginalValues.Add("Part_ID", value.Part_ID)
            ret.FFFamilyID = value.FFFamilyID
            ret.OriginalValues.Add("FFFamilyID", value.FFFamilyID)
            ret.FFClinicID = value.FFClinicID
            ret.OriginalValues.Add("FFClinicID", value.FFClinicID)
            ret.FFLocalAgencyID = value.FFLocalAgencyID
            ret.OriginalValues.Add("FFLocalAgencyID", value.FFLocalAgencyID)
            ret.PGFullName = value.PGFullName
            ret.OriginalValues.Add("PGFullName", value.PGFullName)
            ret.EBTCardNr = value.EBTCardNr
            ret.OriginalValues.Add("EBTCardNr", value.EBTCardNr)
            ' Shown and edited in local time; the saved value is kept for the way back.
            ret.EndDt = value.EndDt.ToLocalTime()
            ' The stored end date is kept so that BusinessToService can return it if the user
            ' leaves the local copy alone.
            ret.EndDtAsSaved = value.EndDt
            ' The local calendar day; with the earlier example it is the day before the stored
            ' date.
            ret.EndDtDate = value.EndDt.ToLocalTime.Date
            ' The snapshot holds the local end date that the user edits, not the stored one.
            ret.OriginalValues.Add("EndDt", ret.EndDt)
            ret.InsertStfpID = value.InsertStfpID
            ret.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            ret.InsertDt = value.InsertDt
            ret.OriginalValues.Add("InsertDt", value.InsertDt)
            ret.LocalInsertDt = value.InsertDt.ToLocalTime()
            ret.ModifyStfpID = value.ModifyStfpID
            ret.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Can be the call that loads the name map for the first time.
            ret.ModifiedUserName = GetUserName(value.ModifyStfpID)
            ret.ModifyDt = value.ModifyDt
            ret.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' Formatted from the stored, unconverted time; the "/" is the culture's date
            ' separator, so the text varies with culture.
            ret.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            ret.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            ret.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")
            Return ret
        End Function
    End Class
End Namespace
