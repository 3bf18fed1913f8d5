Imports System.Guid
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.Translators
Imports TALMEBEX.Services.ClinicServices.Interface.Services
Imports TALMEBEX.Services.Base.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities


Namespace EntityTranslators

    ''' <summary>
    ''' Translates blood test records between the client entity and the service object. Service
    ''' times are read as universal and shown in local time, and saving stamps the insert and modify
    ''' details.
    ''' </summary>
    Public Class BloodWorkTranslator
        Inherits EntityMapperTranslator(Of cBloodWork, TALMEBEX.Services.ClinicServices.BusinessObjects.BloodWork)

        ''' <summary>
        ''' Set default constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

            ' The default constructor leaves the staff id empty and the user names unset, so both
            ' are fetched from LoginService when first needed.
            MyBase.New()

        End Sub

        ''' <summary>
        ''' Set constructor to pass current stfp id 
        ''' and the Users dictionary
        ''' </summary>
        ''' <param name="stfpId"></param>
        ''' <param name="users"></param>
        ''' <remarks></remarks>
        Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))

            ' A non-empty id and a non-null dictionary are used as given instead of asking
            ' LoginService.
            Me._stfpId = stfpId
            Me._users = users

        End Sub

#Region "Translator properties and methods"

        Private _stfpId As Guid
        ''' <summary>
        ''' Set a property to store the current user id
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Property StfpID As Guid
            Get
                Return _stfpId
            End Get
            Set(value As Guid)
                _stfpId = value
            End Set
        End Property


        ''' <summary>
        ''' Returns the current StfpID.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetStfpID() As Guid

            Dim stfpId As Guid = Guid.Empty

            ' For a Guid, Nothing converts to Guid.Empty, so both tests catch an id that was never
            ' supplied. In that case every call builds a new LoginService to get the id.
            If Me._stfpId.Equals(Nothing) OrElse Me._stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginService()
                stfpId = loginService.GetStfpID()
            Else
                stfpId = Me._stfpId
            End If

            Return stfpId

        End Function

        ''' <summary>
        ''' Users dictionary is used to transfer the user name from the
        ''' stfp id in the business object to the business entity
        ''' </summary>
        ''' <remarks></remarks>
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Returns the current user name
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetUserName(id As Guid) As String

            Dim userName As String = String.Empty

            ' If we haven't retrieved the dictionary of id/usernames, get it now.
            If Me._users Is Nothing Then
                Dim loginService As ILoginService = New LoginService()
                Me._users = loginService.GetUserNames()
            End If

            If Me._users IsNot Nothing AndAlso Me._users.ContainsKey(id) Then
                userName = _users.Item(id)
            End If

            Return userName

        End Function

#End Region


        ''' <summary>
        ''' Translate from a BloodWork Business Entity into a
        ''' BloodWork business object
        ''' </summary>
        ''' <param name="service"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cBloodWork) As TALMEBEX.Services.ClinicServices.BusinessObjects.BloodWork

            Dim translation As New TALMEBEX.Services.ClinicServices.BusinessObjects.BloodWork

            translation.isNew = value.isNew
            translation.isChanged = value.isChanged
            translation.ID = value.ID
            translation.Part_ID = value.Part_ID
            translation.Hemoglobin = value.Hemoglobin
            translation.Hematocrit = value.Hematocrit
            translation.NoTestPerformedCd = value.NoTestPerformedCd
            translation.LeadTestinLastYearCd = value.LeadTestinLastYearCd
            ' The saved universal time goes back untouched when its local form still equals the
            ' shown value, so an unedited time is not converted a second time. An edited value is
            ' sent as it stands.
            If value.RecordedDtAsSaved.ToLocalTime().Equals(value.RecordedDt) Then
                translation.RecordedDt = value.RecordedDtAsSaved
            Else
                translation.RecordedDt = value.RecordedDt
            End If
            translation.LeadLevelHighCd = value.LeadLevelHighCd
            translation.LeadLevel = value.LeadLevel
            translation.DeferredResultsIn = value.DeferredResultsIn
            translation.BloodWorkTakenIn = value.BloodWorkTakenIn
            translation.Notes = value.Notes
            translation.AltitudeCd = value.AltitudeCd
            translation.PacksPerDayCd = value.PacksPerDayCd

            ' The insert stamp is set only when the record is created. Existing records keep the
            ' stamp read from the service.
            If value.isNew Then
                translation.InsertStfpID = GetStfpID() ' Will always be the same as 'ModifyStfpId'.
            Else
                translation.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                translation.InsertDt = Date.UtcNow  ' Will always be the same as 'ModifyDt'.
            Else
                translation.InsertDt = value.InsertDt
            End If
            ' A new record is stamped as modified as well as inserted. A record flagged neither
            ' new nor changed keeps its stored modify stamp.
            If value.isChanged Or value.isNew Then
                translation.ModifyStfpID = GetStfpID()
            Else
                translation.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                translation.ModifyDt = Date.UtcNow
            Else
                translation.ModifyDt = value.ModifyDt
            End If
            If value.CollectionDt.HasValue Then
                ' Same rule for the optional collection time. A value entered where none was saved
                ' has no saved copy and goes out as entered. An empty value stays Nothing.
                If value.CollectionDtAsSaved.HasValue AndAlso value.CollectionDtAsSaved.Value.ToLocalTime().Equals(value.CollectionDt.Value) Then
                    translation.CollectionDt = value.CollectionDtAsSaved
                Else
                    translation.CollectionDt = value.CollectionDt
                End If
            Else
                translation.CollectionDt = value.CollectionDt
            End If

            Return translation

        End Function

        ''' <summary>
        ''' Translate from a BloodWork Business Object into a
        ''' BloodWork business entity
        ''' </summary>
        ''' <param name="service"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.BloodWork) As cBloodWork

            Dim translation As New cBloodWork

            ' Starting from an empty set means the original values hold only what this load
            ' supplied.
            translation.OriginalValues.Clear()

            translation.ID = value.ID
            translation.OriginalValues.Add("ID", value.ID)
            translation.Part_ID = value.Part_ID
            translation.OriginalValues.Add("Part_ID", value.Part_ID)
            translation.Hemoglobin = value.Hemoglobin
            translation.OriginalValues.Add("Hemoglobin", value.Hemoglobin)
            translation.Hematocrit = value.Hematocrit
            translation.OriginalValues.Add("Hematocrit", value.Hematocrit)
            translation.NoTestPerformedCd = value.NoTestPerformedCd
            translation.OriginalValues.Add("NoTestPerformedCd", value.NoTestPerformedCd)
            translation.LeadTestinLastYearCd = value.LeadTestinLastYearCd
            translation.OriginalValues.Add("LeadTestinLastYearCd", value.LeadTestinLastYearCd)
            translation.RecordedDt = value.RecordedDt.ToLocalTime()
            translation.RecordedDtAsSaved = value.RecordedDt
            ' The date part comes from the local value, not the raw service value. For example,
            ' 02:00 universal read at UTC-5 shows 21:00 locally on the previous day, and this
            ' date is that previous day too.
            translation.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
            ' The original is stored in local time to match the shown value, so change tracking
            ' compares like with like. The raw service value is kept in RecordedDtAsSaved for the
            ' save path.
            translation.OriginalValues.Add("RecordedDt", translation.RecordedDt)
            translation.LeadLevelHighCd = value.LeadLevelHighCd
            translation.OriginalValues.Add("LeadLevelHighCd", value.LeadLevelHighCd)
            translation.LeadLevel = value.LeadLevel
            translation.OriginalValues.Add("LeadLevel", value.LeadLevel)
            translation.DeferredResultsIn = value.DeferredResultsIn
            translation.OriginalValues.Add("DeferredResultsIn", value.DeferredResultsIn)
            translation.BloodWorkTakenIn = value.BloodWorkTakenIn
            translation.OriginalValues.Add("BloodWorkTakenIn", value.BloodWorkTakenIn)
            translation.Notes = value.Notes
            translation.OriginalValues.Add("Notes", value.Notes)
            translation.AltitudeCd = value.AltitudeCd
            translation.OriginalValues.Add("AltitudeCd", value.AltitudeCd)
            translation.PacksPerDayCd = value.PacksPerDayCd
            translation.OriginalValues.Add("PacksPerDayCd", value.PacksPerDayCd)
            translation.InsertStfpID = value.InsertStfpID
            translation.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            translation.InsertDt = value.InsertDt
            translation.OriginalValues.Add("InsertDt", value.InsertDt)
            ' Convert back to local time, because "date-only" formats get messed up when converted to UTC, due to timezone differences.
            translation.LocalInsertDt = value.InsertDt.ToLocalTime()
            translation.ModifyStfpID = value.ModifyStfpID
            translation.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Added ModifiedUserName logic to translation
            translation.ModifiedUserName = GetUserName(value.ModifyStfpID)
            translation.ModifyDt = value.ModifyDt
            translation.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' Make sure the UTC conversion doesn't go past midnight so that the date stays correct.
            translation.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            ' LocalModifiedDate can fall on a different day than ModifiedDate when the local
            ' offset crosses midnight. The "/" in the format prints the current culture's date
            ' separator.
            translation.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            translation.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")
            If value.CollectionDt.HasValue = True Then
                translation.CollectionDt = value.CollectionDt.Value.ToLocalTime()
                translation.CollectionDtAsSaved = value.CollectionDt
                translation.CollectionDtDate = value.CollectionDt.Value.ToLocalTime.Date
            Else
                translation.CollectionDt = value.CollectionDt
                translation.CollectionDtAsSaved = value.CollectionDt
                translation.CollectionDtDate = Nothing
            End If
            ' Stored after conversion, so the original is the local time, or Nothing when no
            ' collection time was saved.
            translation.OriginalValues.Add("CollectionDt", translation.CollectionDt)

            Return translation

        End Function

    End Class

End Namespace
