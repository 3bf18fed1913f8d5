' Converts appointment participants between the client-side cAppointmentParticipant entity and the
' service AppointmentParticipant object through the two overrides of EntityMapperTranslator.
' BusinessToService copies the fields and stamps the audit columns. The insert staff and time are
' set only for new rows, the modify staff and time are set for new or changed rows, and otherwise
' the stored values pass through. ServiceToBusiness copies the fields, records originals, derives
' local times and formatted date strings, and resolves the modifier's name. The staff id and the
' user names come from the constructor or, when absent, from LoginService.
Imports TALMEBEX.Infrastructure
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports ClinicEntities = TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Services.Base.BusinessObjects

Namespace EntityTranslators

    Public Class AppointmentParticipantTranslator
        Inherits TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAppointmentParticipant, AppointmentParticipant)

        ''' <summary>
        ''' Staff id stamped into the audit fields; Guid.Empty makes GetStfpID fall back to
        ''' LoginService.
        ''' </summary>
        Private _stfpId As Guid
        Private _users As Dictionary(Of Guid, String)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Supplying both values avoids any LoginService call during translation.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub

        Public Overridable Property StfpID() As Guid
            Get
                Return Me._stfpId
            End Get
            Set(ByVal value As Guid)
                Me._stfpId = value
            End Set
        End Property
        ''' <summary>
        ''' Called up to twice per new row, once for insert and once for modify; with an empty
        ''' _stfpId, each call creates a new LoginService.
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
        ''' Before saving, the audit fields are filled according to the isNew and isChanged flags on
        ''' the entity.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAppointmentParticipant) As AppointmentParticipant
            Dim result As New AppointmentParticipant()

            result.isNew = value.isNew
            result.isChanged = value.isChanged

            result.ID = value.ID
            result.APT_Id = value.APT_Id
            result.Part_ID = value.Part_ID
            result.AppointmentTypeCd = value.AppointmentTypeCd
            result.AppointmentStatusCd = value.AppointmentStatusCd
            result.ExceedProcStandardIn = value.ExceedProcStandardIn

            ' New row: both insert and modify get the current staff id and UtcNow. Existing
            ' changed row: the insert fields are kept and the modify fields are restamped.
            ' Unchanged row: all four audit fields are passed through as stored.
            If value.isNew Then
                result.InsertStfpID = Me.GetStfpID
            Else
                result.InsertStfpID = value.InsertStfpID
            End If

            If value.isNew Then
                ' Stored in UTC, which ServiceToBusiness relies on when it calls ToLocalTime on
                ' InsertDt and ModifyDt.
                result.InsertDt = DateTime.UtcNow
            Else
                result.InsertDt = value.InsertDt
            End If

            ' Both operands are plain flags, so the non-short-circuit Or gives the same result as
            ' OrElse.
            If value.isChanged Or value.isNew Then
                result.ModifyDt = DateTime.UtcNow
            Else
                result.ModifyDt = value.ModifyDt
            End If

            If value.isChanged Or value.isNew Then
                result.ModifyStfpId = Me.GetStfpID
            Else
                result.ModifyStfpId = value.ModifyStfpId
            End If

            Return result
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.AppointmentParticipant) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAppointmentParticipant
            Dim result As New ClinicEntities.cAppointmentParticipant


            ' OriginalValues is emptied so it holds only the values loaded from this service
            ' object.
            result.OriginalValues.Clear()

            result.ID = value.ID
            result.OriginalValues.Add("ID", value.ID)

            result.APT_Id = value.APT_Id
            result.OriginalValues.Add("APT_Id", value.APT_Id)

            result.Part_ID = value.Part_ID
            result.OriginalValues.Add("Part_ID", value.Part_ID)

            result.AppointmentTypeCd = value.AppointmentTypeCd
            result.OriginalValues.Add("AppointmentTypeCd", value.AppointmentTypeCd)

            result.AppointmentStatusCd = value.AppointmentStatusCd
            result.OriginalValues.Add("AppointmentStatusCd", value.AppointmentStatusCd)

            result.ExceedProcStandardIn = value.ExceedProcStandardIn
            result.OriginalValues.Add("ExceedProcStandardIn", value.ExceedProcStandardIn)

            result.InsertStfpID = value.InsertStfpID
            result.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            result.InsertDt = value.InsertDt
            result.OriginalValues.Add("InsertDt", value.InsertDt)
            ' The local copy is for display; InsertDt itself stays in the form the service
            ' returned.
            result.LocalInsertDt = value.InsertDt.ToLocalTime

            result.ModifyDt = value.ModifyDt
            result.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate formats the raw value, while LocalModifiedDate formats the local one.
            ' Near midnight they can differ: 02:00 UTC at offset -5 falls on the previous local
            ' day.
            result.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            result.LocalModifiedDt = value.ModifyDt.ToLocalTime
            result.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            result.ModifyStfpId = value.ModifyStfpId
            result.OriginalValues.Add("ModifyStfpId", value.ModifyStfpId)
            ' Yields an empty string when the id is not in the user lookup.
            result.ModifiedUserName = Me.GetUserName(value.ModifyStfpId)

            Return result
        End Function

    End Class

End Namespace
