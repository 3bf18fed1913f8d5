Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators

    ''' <summary>
    ''' A translator class to map between a BusinessEntity and ServiceObject with the same properties and property names.
    ''' </summary>
    Public Class CommentTranslator
        Inherits Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of cComment, TALMEBEX.Services.ClinicServices.BusinessObjects.Comment)

#Region " Class Properties and Constructor "

        ''' <summary>
        ''' Leaves the employee id empty and the name map unset, so both are fetched from
        ''' LoginService the first time they are needed.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' A non-empty stfpId is used for every audit stamp, and a supplied users map is used for
        ''' name lookups instead of loading one.
        ''' </summary>
        Public Sub New(stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' Returns the employee to stamp on inserts and edits. An empty id is not cached, so a new
        ''' LoginService is asked on every call and a new record asks twice.
        ''' </summary>
        Private Function GetStfpID() As Guid

            Dim stfp As Guid = Guid.Empty

            'Simple assign to the current employee
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then

                Dim loginSvc As ILoginService = New LoginService
                stfp = loginSvc.GetStfpID

            Else

                stfp = _stfpId

            End If

            Return stfp

        End Function

        ''' <summary>
        ''' Unknown ids, and every id when no map can be had, give an empty string rather than an
        ''' error.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String

            Dim result As String = String.Empty

            ' Loads the whole id-to-name map once and keeps it for later records. If the service
            ' returns Nothing, the next call asks again.
            If _users Is Nothing Then

                Dim loginSvc As ILoginService = New LoginService
                _users = loginSvc.GetUserNames()

            End If

            If Not _users Is Nothing AndAlso _users.ContainsKey(id) Then

                result = _users(id)
            End If

            Return result

        End Function

        Private _stfpId As Guid

        ''' <summary>
        ''' This is the currently logged in employee.
        ''' We cheat here, by passing this as a property here, when we really need it in
        ''' the Participant but this is easier than passing this into the participant method.
        ''' </summary>
        ''' <value>Currently logged in employee Guid</value>
        ''' <returns>Currently logged in employee Guid</returns>
        ''' <remarks>This will be loaded by the participant translator</remarks>
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

        Private _users As Dictionary(Of Guid, String)

#End Region

        ''' <summary>
        ''' Supply the overriding mapping method to translate a Business Entity to a Service Object
        ''' </summary>
        ''' <param name="service">An instance of the translator service.  Used to translate
        ''' any related objects to other service objects.</param>
        ''' <param name="value">The Business Entity to translate</param>
        ''' <returns>A Service Object</returns>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cComment) As TALMEBEX.Services.ClinicServices.BusinessObjects.Comment

            Dim returnValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.Comment()

            ' These flags also decide below which audit stamps are renewed.
            returnValue.isNew = value.isNew
            returnValue.isChanged = value.isChanged

            returnValue.ID = value.ID
            returnValue.Part_ID = value.Part_ID
            returnValue.CommentText = value.CommentText
            returnValue.AlertIn = value.AlertIn
            ' EffectiveDtAsSaved is the value as read, and EffectiveDt is its local-time copy for
            ' editing. If the copy still matches the saved value in local time, the saved value
            ' goes back with its original offset; otherwise the edit is sent. Example: read as
            ' 14:00 +00:00 on a UTC-5 machine, it shows as 09:00 -05:00, and if left alone 14:00
            ' +00:00 is sent.
            Dim dtoFix As DateTimeOffset = value.EffectiveDtAsSaved
            dtoFix = dtoFix.ToLocalTime
            If dtoFix.Equals(value.EffectiveDt) Then
                returnValue.EffectiveDt = value.EffectiveDtAsSaved
            Else
                returnValue.EffectiveDt = value.EffectiveDt
            End If
            returnValue.StaffFullNm = value.StaffFullNm
            ' Insert stamps are set only for a new record. An existing one resends what was read,
            ' so an edit never changes who created it or when.
            If value.isNew Then
                returnValue.InsertStfpID = GetStfpID
            Else
                returnValue.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                ' Audit times are stored in UTC and turned into local time only when read back.
                returnValue.InsertDt = DateTime.UtcNow
            Else
                returnValue.InsertDt = value.InsertDt
            End If
            ' New or changed records get the current employee and time, and unchanged ones resend
            ' the values read.
            If value.isChanged Or value.isNew Then
                returnValue.ModifyStfpID = GetStfpID
            Else
                returnValue.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                returnValue.ModifyDt = DateTime.UtcNow
            Else
                returnValue.ModifyDt = value.ModifyDt
            End If
            ' The effective-date round-trip rule applies here only when both the edited and the
            ' saved expiry have a value.
            If value.AlertExpireDt.HasValue AndAlso value.AlertExpireDtAsSaved.HasValue Then
                dtoFix = value.AlertExpireDtAsSaved.Value
                dtoFix = dtoFix.ToLocalTime
                If dtoFix.Equals(value.AlertExpireDt.Value) Then
                    returnValue.AlertExpireDt = value.AlertExpireDtAsSaved
                Else
                    returnValue.AlertExpireDt = value.AlertExpireDt
                End If
            ElseIf value.AlertExpireDt.HasValue OrElse value.AlertExpireDtAsSaved.HasValue Then
                returnValue.AlertExpireDt = value.AlertExpireDt
            Else
                ' Neither side has a value, so this sends Nothing.
                returnValue.AlertExpireDt = value.AlertExpireDtAsSaved
            End If

            Return returnValue

        End Function

        ''' <summary>
        ''' Supply the overriding mapping method to translate a Service Object to a Business Entity
        ''' </summary>
        ''' <param name="service">An instance of the translator service.  Used to translate
        ''' any related objects to other service objects.</param>
        ''' <param name="value">The Service Object to translate</param>
        ''' <returns>A Business Entity</returns>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.Comment) As cComment

            Dim returnValue As New cComment()

            ' OriginalValues must hold only what this read returned, since later change checks
            ' compare against it.
            returnValue.OriginalValues.Clear()

            returnValue.ID = value.ID
            returnValue.OriginalValues.Add("ID", value.ID)

            returnValue.Part_ID = value.Part_ID
            returnValue.OriginalValues.Add("Part_ID", value.Part_ID)

            returnValue.CommentText = value.CommentText
            returnValue.OriginalValues.Add("CommentText", value.CommentText)

            returnValue.AlertIn = value.AlertIn
            returnValue.OriginalValues.Add("AlertIn", value.AlertIn)

            ' The date is shown and edited in local time, and the value as stored is kept apart
            ' for BusinessToService.
            returnValue.EffectiveDt = value.EffectiveDt.ToLocalTime
            returnValue.EffectiveDtAsSaved = value.EffectiveDt
            returnValue.EffectiveDtDate = value.EffectiveDt.ToLocalTime.Date
            ' The original is recorded in local time, the same form as the editable EffectiveDt,
            ' so an untouched date compares equal.
            returnValue.OriginalValues.Add("EffectiveDt", returnValue.EffectiveDt)

            returnValue.StaffFullNm = value.StaffFullNm
            returnValue.OriginalValues.Add("StaffFullNm", value.StaffFullNm)

            returnValue.InsertStfpID = value.InsertStfpID
            returnValue.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            returnValue.InsertDt = value.InsertDt
            returnValue.OriginalValues.Add("InsertDt", value.InsertDt)
            returnValue.LocalInsertDt = value.InsertDt.ToLocalTime

            returnValue.ModifyStfpID = value.ModifyStfpID
            returnValue.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' An id missing from the name map leaves the name empty.
            returnValue.ModifiedUserName = GetUserName(value.ModifyStfpID)

            returnValue.ModifyDt = value.ModifyDt
            returnValue.OriginalValues.Add("ModifyDt", value.ModifyDt)
            returnValue.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            returnValue.LocalModifiedDt = value.ModifyDt.ToLocalTime
            returnValue.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            ' With no expiry, all three fields stay Nothing and Nothing is recorded as the
            ' original.
            If value.AlertExpireDt.HasValue Then
                returnValue.AlertExpireDt = value.AlertExpireDt.Value.ToLocalTime
                returnValue.AlertExpireDtAsSaved = value.AlertExpireDt
                returnValue.AlertExpireDtDate = value.AlertExpireDt.Value.ToLocalTime.Date
            Else
                returnValue.AlertExpireDt = value.AlertExpireDt
                returnValue.AlertExpireDtAsSaved = value.AlertExpireDt
                returnValue.AlertExpireDtDate = Nothing
            End If
            returnValue.OriginalValues.Add("AlertExpireDt", returnValue.AlertExpireDt)

            Return returnValue

        End Function

    End Class

End Namespace
