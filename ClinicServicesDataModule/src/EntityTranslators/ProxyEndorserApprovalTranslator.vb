Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services


Namespace EntityTranslators
    ''' <summary>
    ''' Maps a proxy endorser approval between the client and service forms. On the way out it
    ''' stamps the insert and modify audit fields; BeginDt and EndDt are converted between stored
    ''' UTC and local display time.
    ''' </summary>
    Public Class ProxyEndorserApprovalTranslator
        Inherits EntityMapperTranslator(Of cProxyEndorserApproval, ProxyEndorserApproval)

        Private _stfpId As Guid
        Private _users As Dictionary(Of Guid, String)

        Public Sub New()
        End Sub

        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        ' By default, the StfpID is that of the logged on user.
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

        ''' <summary>
        ''' Guid.Empty means no ID was given. Then the logged-on user's ID comes from a new
        ''' LoginService on every call.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim id = Guid.Empty
            If _stfpId.Equals(New Guid) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim s As ILoginService = New LoginService()
                id = s.GetStfpID()
            Else
                id = _stfpId
            End If
            Return id
        End Function

        ''' <summary>
        ''' Loads the name list once, on first need, and keeps it. An unknown ID or a Nothing list
        ''' gives an empty string.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim un = String.Empty
            If _users Is Nothing Then
                Dim loginSvc As ILoginService = New LoginService()
                _users = loginSvc.GetUserNames
            End If
            If _users IsNot Nothing Then
                If _users.ContainsKey(id) Then
                    un = _users(id)
                End If
            End If

            Return un
        End Function

        Protected Overrides Function BusinessToService(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cProxyEndorserApproval) As TALMEBEX.Services.ClinicServices.BusinessObjects.ProxyEndorserApproval


            Dim tgt As New TALMEBEX.Services.ClinicServices.BusinessObjects.ProxyEndorserApproval
            tgt.isNew = value.isNew
            tgt.isChanged = value.isChanged
            tgt.ID = value.ID
            tgt.FMem_ID = value.FMem_ID

            ''''''''''''
            ' The InsertStfpID always comes from the stfpID attribute in the translator passed in from the method that creates it.
            If value.isNew Then
                ' A new row is stamped with this translator's StfpID, or with the logged-on user's
                ' when none was set. An existing row keeps its stored inserter.
                tgt.InsertStfpID = GetStfpID()
            Else
                tgt.InsertStfpID = value.InsertStfpID
            End If

            '''''''''
            ' The InsertDate is always set to the current date if it is a new record.
            'Insert date is always UTC
            If value.isNew Then
                tgt.InsertDt = DateTime.UtcNow
            Else
                tgt.InsertDt = value.InsertDt
            End If

            '''''''''''''
            ' The modifiedBy is always set to the current user id if it is a modified row.
            ' If it is an existing row that is unchanged, we keep the same value.
            ' Modified date is always UTC
            If value.isChanged Or value.isNew Then
                ' A new row counts as changed, so it gets the same modifier as its inserter. Or
                ' reads both flags, and either one set restamps the row.
                tgt.ModifyStfpID = GetStfpID()
            Else
                tgt.ModifyStfpID = value.ModifyStfpID
            End If

            '''''''''
            ' The ModifiedDt is always set to the current date if it is a changed row.
            ' Modified date is always UTC
            If value.isChanged Or value.isNew Then
                ' UtcNow is read again here, so on a new row ModifyDt can be a few ticks later
                ' than InsertDt instead of equal to it.
                tgt.ModifyDt = DateTime.UtcNow
            Else
                tgt.ModifyDt = value.ModifyDt
            End If
            tgt.MemberTypeCd = value.MemberTypeCd
            ' BeginDt was saved converted to UTC, if the BeginDt property was unchanged by the user, we use that
            If value.BeginDtAsSaved.ToLocalTime.Equals(value.BeginDt) Then
                ' Equals compares ticks only and ignores Kind. Example: stored 14:00 UTC is shown
                ' at UTC-5 as 09:00. If BeginDt is still 09:00, the stored 14:00 goes back
                ' untouched and no false change is written.
                tgt.BeginDt = value.BeginDtAsSaved
            Else ' otherwise, use the current value (as the user decided to change it, with the intent that we save this instead)
                tgt.BeginDt = value.BeginDt
            End If

            ' EndDt is nullable, so interpret the logic carefully here.
            If value.EndDt.HasValue Then
                ' Cases: both set and equal after conversion sends the saved UTC value. Both set
                ' but different, or only EndDt set, sends EndDt. Only the saved value set means
                ' the user cleared it, so Nothing is sent. Neither set sends Nothing.
                If value.EndDtAsSaved.HasValue Then ' if the EndDtAsSaved has a value, then we just use it.
                    ' EndDt was saved converted to UTC, if the EndDt property was unchanged by the user, we use that
                    If value.EndDtAsSaved.Value.ToLocalTime.Equals(value.EndDt.Value) Then
                        tgt.EndDt = value.EndDtAsSaved
                    Else ' otherwise, use the current value (as the user decided to change it, with the intent that we save this instead)
                        tgt.EndDt = value.EndDt
                    End If
                Else ' the EndDtAsSaved was null, so the user has set a new value
                    tgt.EndDt = value.EndDt
                End If
            Else ' the end dt WAS null
                If value.EndDtAsSaved.HasValue Then ' if the EndDtAsSaved has a value, then we need to use the current value as it has been changed.
                    tgt.EndDt = value.EndDt
                Else ' if both are null, we use the AsSaved
                    ' both were null, just use the asSaved value
                    tgt.EndDt = value.EndDtAsSaved
                End If
            End If


            Return tgt
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.ProxyEndorserApproval) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cProxyEndorserApproval
            Dim tgt As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cProxyEndorserApproval
            tgt.OriginalValues.Clear()

            tgt.ID = value.ID
            tgt.OriginalValues.Add("ID", value.ID)
            tgt.FMem_ID = value.FMem_ID
            tgt.OriginalValues.Add("FMem_ID", value.FMem_ID)
            tgt.InsertStfpID = value.InsertStfpID
            tgt.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            tgt.InsertDt = value.InsertDt
            tgt.OriginalValues.Add("InsertDt", value.InsertDt)
            ' this is read only, and not persisted, so we dont need to keep it in OriginalValues
            tgt.LocalInsertDt = value.InsertDt.ToLocalTime


            tgt.ModifyStfpID = value.ModifyStfpID
            tgt.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Empty when the ID has no name; the first call may load the full name list.
            tgt.ModifiedUserName = GetUserName(value.ModifyStfpID)
            ' ModifyDt stays in UTC. ModifiedDate formats the UTC day and LocalModifiedDate the
            ' local day, so near midnight they differ: 02:00 UTC on 03/05 at UTC-5 gives 03/05 and
            ' 03/04.
            tgt.ModifyDt = value.ModifyDt
            tgt.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' set these following are read only, and not persisted, property values so we may not need to keep them in the OriginalValues

            ''' the new Modified Date is what we use for display purposes
            tgt.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            ' Translate ModifyDt from UTC to local time for user display purposes on the web page
            ' this is to the minute - DO NOT use for comparisons in Cache.
            tgt.LocalModifiedDt = value.ModifyDt.ToLocalTime
            ' Translate ModifyDt from UTC to local time for user display purposes on the web page
            tgt.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            tgt.MemberTypeCd = value.MemberTypeCd
            tgt.OriginalValues.Add("MemberTypeCd", value.MemberTypeCd)
            ' BeginDt AND EndDt are stored in the DB in UTC time, BUT
            ' we need to convert their values to the local time to display on the screen.  So, they are
            ' pushed down to the translator in UTC, then converted to LOCAL here in the returned VO.
            ' We keep the original UTC values in case the user doesnt change those fields, we want to push
            ' the exact same value back up.  If we convert to local and back to UTC, there is a possibility
            ' of rounding issues which could shift that value as much as microseconds, which would cause
            ' the record to be sent back to the database even though nothing on the screen changed.
            tgt.BeginDt = value.BeginDt.ToLocalTime
            ' BeginDtDate is cut from the local value, so it names the same day as the
            ' local BeginDt. For example, 03:00 UTC on 03/05 at UTC-5 shows as 22:00 on 03/04, and
            ' BeginDtDate is 03/04.
            tgt.BeginDtAsSaved = value.BeginDt
            '' BeginDtDate is for display and validation purposes.
            tgt.BeginDtDate = value.BeginDt.ToLocalTime.Date
            ' The baseline holds the local value, not the stored UTC one.
            tgt.OriginalValues.Add("BeginDt", tgt.BeginDt)

            If value.EndDt.HasValue Then
                tgt.EndDt = value.EndDt.Value.ToLocalTime
                tgt.EndDtAsSaved = value.EndDt
                ' EndDtDate is for display and validation purposes.
                tgt.EndDtDate = value.EndDt.Value.ToLocalTime.Date
            Else
                tgt.EndDt = value.EndDt
                tgt.EndDtAsSaved = value.EndDt
                tgt.EndDtDate = Nothing
            End If
            ' Nothing when no end date was stored, otherwise the local value.
            tgt.OriginalValues.Add("EndDt", tgt.EndDt)


            Return tgt
        End Function

    End Class
End Namespace
