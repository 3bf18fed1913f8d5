' Converts a participant sanction between the client-side cParticipantSanction and the service's
' ParticipantSanction, with one direction in each override of EntityMapperTranslator. On the way
' to the service, the insert and modify stamps are filled according to isNew and isChanged. The
' staff id for those stamps comes from _stfpId, or from the login service when _stfpId is empty.
' On the way back, each stored value is also recorded in OriginalValues and dates are shifted to
' local time. The untouched StartDt and EndDt are kept as AsSaved copies, which BusinessToService
' compares against to restore the original offset.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators
	Public Class ParticipantSanctionTranslator
		Inherits EntityMapperTranslator(Of cParticipantSanction, TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantSanction)

		''' <summary>
		''' Leaves _stfpId empty and _users unset, so GetStfpID and GetUserName both fall back to
		''' the login service when they are used.
		''' </summary>
		Sub New()
			MyBase.New()
		End Sub

		Private _stfpId As Guid
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Passing the staff id and the user-name map here avoids calls to the login service during
        ''' translation.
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
        ''' Returns _stfpId unless it is empty. When it is empty, a new LoginService is asked on
        ''' every call, because the answer is not stored back into _stfpId.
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
        ''' Maps a staff id to a display name. An id missing from the map, or a map that could not
        ''' be loaded, gives String.Empty instead of an error.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim name As String = String.Empty
            If _users Is Nothing Then
                ' shouldnt happen but just in case
                Dim loginService As ILoginService = New LoginController.Services.LoginService()
                ' The loaded map is kept in _users, so later lookups reuse it.
                _users = loginService.GetUserNames()
            End If

            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                name = _users(id)
            End If
            Return name
        End Function

        Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cParticipantSanction) As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantSanction
            Dim ret As New TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantSanction()
            ' copy isNew to apply it to services isNew
            ret.isNew = value.isNew
            ret.isChanged = value.isChanged

            ret.ID = value.ID
            ret.Part_ID = value.Part_ID
            ret.SanctionTypeCd = value.SanctionTypeCd
            ret.ClaimRequestedIn = value.ClaimRequestedIn
            ret.SI_ID = value.SI_ID
            ' A new record gets the current staff id and UTC time as its insert stamp. An existing
            ' record keeps the stamp it was loaded with, so saving does not rewrite who created
            ' it.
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
            ' Modify stamps are refreshed for both new and changed records. An unchanged record
            ' passes its loaded stamps back as they are.
            If (value.isChanged Or value.isNew) Then
                ret.ModifyStfpID = GetStfpID()
            Else
                ret.ModifyStfpID = value.ModifyStfpID
            End If
            If (value.isChanged Or value.isNew) Then
                ret.ModifyDt = DateTime.UtcNow
            Else
                ret.ModifyDt = value.ModifyDt
            End If
            ' IMPORTANT: wcf serialization does not preserve original datetimeoffset, so check if the local computer datetimeoffset is the same. if so, use 
            '  original datetimeoffset else use new datetimeoffset which has the same date and time but different offset
            If value.StartDtAsSaved.ToLocalTime().Equals(value.StartDt) Then
                ' Example: a value saved as 10:00 +00:00 loads as 05:00 -05:00 on a machine at
                ' -05:00. If the user leaves it alone, the two match and the +00:00 value is sent.
                ' If the user sets 06:00, they differ and the edited value is sent.
                ret.StartDt = value.StartDtAsSaved
            Else
                ret.StartDt = value.StartDt
            End If
            ' EndDt follows the same rule as StartDt, independently, so one date can keep its
            ' saved offset while the other is sent with the local offset.
            If value.EndDtAsSaved.ToLocalTime().Equals(value.EndDt) Then
                ret.EndDt = value.EndDtAsSaved
            Else
                ret.EndDt = value.EndDt
            End If

            Return ret
        End Function

        Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantSanction) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantSanction
            Dim ret As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantSanction()
            ' The snapshot is emptied first so that it holds only the values read here, keyed by
            ' property name.
            ret.OriginalValues.Clear()
            ret.ID = value.ID
            ret.OriginalValues.Add("ID", value.ID)
            ret.Part_ID = value.Part_ID
            ret.OriginalValues.Add("Part_ID", value.Part_ID)
            ret.SanctionTypeCd = value.SanctionTypeCd
            ret.OriginalValues.Add("SanctionTypeCd", value.SanctionTypeCd)
            ret.ClaimRequestedIn = value.ClaimRequestedIn
            ret.OriginalValues.Add("ClaimRequestedIn", value.ClaimRequestedIn)
            ret.SI_ID = value.SI_ID
            ret.OriginalValues.Add("SI_ID", value.SI_ID)
            ret.InsertStfpID = value.InsertStfpID
            ret.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            ret.InsertDt = value.InsertDt
            ret.OriginalValues.Add("InsertDt", value.InsertDt)
            ret.LocalInsertDt = value.InsertDt.ToLocalTime()
            ret.ModifyStfpID = value.ModifyStfpID
            ret.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' A ModifyStfpID that is not in the map leaves ModifiedUserName empty.
            ret.ModifiedUserName = GetUserName(value.ModifyStfpID)
            ret.ModifyDt = value.ModifyDt
            ret.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate is formatted without converting to local time, so it can be a day off
            ' from LocalModifiedDate. For example, 02:00 at +00:00 viewed at -05:00 falls on the
            ' previous day locally.
            ret.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            ret.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            ret.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")
            ret.StartDt = value.StartDt.ToLocalTime()
            ret.StartDtAsSaved = value.StartDt
            ' The date part comes from local time, not from the saved offset.
            ret.StartDtDate = value.StartDt.ToLocalTime.Date
            ' The snapshot stores the local StartDt, which is the same form the user edits, rather
            ' than the value as saved.
            ret.OriginalValues.Add("StartDt", ret.StartDt)
            ret.EndDt = value.EndDt.ToLocalTime()
            ret.EndDtAsSaved = value.EndDt
            ret.EndDtDate = value.EndDt.ToLocalTime.Date
            ret.OriginalValues.Add("EndDt", ret.EndDt)

            Return ret
        End Function
    End Class
End Namespace
