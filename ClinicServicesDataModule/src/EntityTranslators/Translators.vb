' Two translators convert EBT issuance records and their food lines between client entities and
' service BusinessObjects, in both directions. Going to the service, records marked new get the
' acting staff id and the current UTC time as their insert stamp, and existing records keep the
' values they were loaded with. Each date is sent as its loaded value unless the local value no
' longer matches it. Going to the client, UTC dates are converted to local time, the loaded values
' are kept in AsSaved fields, and simple values are recorded in OriginalValues. The issuance
' translator converts its two food collections through the service's Translate call rather than
' building them itself.
Option Explicit On
Option Strict On
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Services.ClinicServices
Imports TALMEBEX.Services.ClinicServices.Enumerations
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators

#Region " EntityTranslators "

    '------------------------------------------------
    'Translator:  ParticipantEBTIssuanceTranslator
    '------------------------------------------------
    Public Class ParticipantEBTIssuanceTranslator
        Inherits EntityMapperTranslator(Of cParticipantEBTIssuance, BusinessObjects.ParticipantEBTIssuance)

        ''' <summary>
        ''' Staff id used to stamp new records. Guid.Empty means GetStfpID asks a LoginService each
        ''' time it is needed.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Map from user id to name. If it is Nothing, GetUserName fills it from LoginService on
        ''' first use and keeps it for later calls on this instance.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

#Region " Constructors "

        ''' <summary>
        ''' Leaves _stfpId as Guid.Empty and _users as Nothing, so both are looked up through
        ''' LoginService when first needed.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Lets the caller supply the staff id and name map up front. Passing Guid.Empty or Nothing
        ''' still falls back to the LoginService lookup.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Can replace the staff id after construction. Setting Guid.Empty makes GetStfpID go back
        ''' to the login lookup.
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

#Region " Private Methods "

        ''' <summary>
        ''' Guid is a value type, so Nothing here is Guid.Empty and both tests check the same thing.
        ''' A looked-up id is only returned and never stored, so each call with no id set creates a
        ''' new LoginService.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim stfpId As Guid = Guid.Empty
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginService()
                stfpId = loginService.GetStfpID()
            Else
                stfpId = _stfpId
            End If
            Return stfpId
        End Function
        ''' <summary>
        ''' Returns an empty string when the id is not in the map, or when the login service returns
        ''' no map. In that last case _users stays Nothing and the next call tries the lookup again.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim user As String = String.Empty
            If _users Is Nothing Then
                Dim loginService As ILoginService = New LoginService()
                _users = loginService.GetUserNames()
            End If
            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                user = _users(id)
            End If
            Return user
        End Function

#End Region

#Region " Protected Methods "

        ''' <summary>
        ''' Builds the service entity that is sent for saving. The isNew flag decides whether the
        ''' insert stamp is freshly created or carried over from the loaded record.
        ''' </summary>
        Protected Overrides Function BusinessToService(
                        ByVal service As IEntityTranslatorService,
                        ByVal value As cParticipantEBTIssuance) _
            As BusinessObjects.ParticipantEBTIssuance

            Dim serviceEntity As New BusinessObjects.ParticipantEBTIssuance

            'Translate Simple BusinessObjects.ParticipantEBTIssuance properties
            serviceEntity.isNew = value.isNew
            serviceEntity.isChanged = value.isChanged

            'Copy Basic Properties 
            serviceEntity.ID = value.ID
            serviceEntity.Cln_ID = value.Cln_ID
            serviceEntity.SFI_ID = value.SFI_ID
            serviceEntity.Part_ID = value.Part_ID
            serviceEntity.PRx_ID = value.PRx_ID
            ' New records get the acting staff id, and existing ones keep the id they were loaded
            ' with, so saving an edit never changes who inserted the row.
            If value.isNew Then
                serviceEntity.InsertStfpID = GetStfpID()
            Else
                serviceEntity.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                ' The insert time is taken in UTC. ServiceToBusiness only converts it to local
                ' time for the separate LocalInsertDt field.
                serviceEntity.InsertDt = Date.UtcNow()
            Else
                serviceEntity.InsertDt = value.InsertDt
            End If
            ' Each of the three dates that follow sends the loaded AsSaved value when that value,
            ' converted to local time, still equals the current one. Otherwise it sends the edited
            ' local value. For example, at UTC-5 a loaded 14:00 UTC is shown as 09:00. If it is
            ' left at 09:00, 14:00 UTC is sent back unchanged. If it is edited to 10:00, the 10:00
            ' local value is sent.
            serviceEntity.ProrationCd = value.ProrationCd
            'If possible save the original create date to avoid any time zone presentation issues.
            serviceEntity.CreateDt = If(value.CreateDt.HasValue AndAlso value.CreateDtAsSaved.HasValue AndAlso value.CreateDtAsSaved.Value.ToLocalTime.Equals(value.CreateDt.Value), value.CreateDtAsSaved, value.CreateDt)
            'If possible save the original FirstUse date to avoid any time zone presentation issues.
            serviceEntity.FirstUseDt = If(value.FirstUseDt.HasValue AndAlso value.FirstUseDtAsSaved.HasValue AndAlso value.FirstUseDtAsSaved.Value.ToLocalTime.Equals(value.FirstUseDt.Value), value.FirstUseDtAsSaved, value.FirstUseDt)
            'If possible save the original LastUse date to avoid any time zone presentation issues.
            serviceEntity.LastUseDt = If(value.LastUseDt.HasValue AndAlso value.LastUseDtAsSaved.HasValue AndAlso value.LastUseDtAsSaved.Value.ToLocalTime.Equals(value.LastUseDt.Value), value.LastUseDtAsSaved, value.LastUseDt)
            serviceEntity.EBTIssueTypeCd = value.EBTIssueTypeCd

            'Copy Collection Properties 
            serviceEntity.ParticipantEBTIssueFoodList = service.Translate(Of BusinessObjects.ParticipantEBTIssueFood())(value.cParticipantEBTIssueFoodList.ToArray)
            ' Both the current and the deleted food lists go through the service's Translate as
            ' arrays. Each food entity's own insert stamp is therefore set by its own isNew flag.
            serviceEntity.ParticipantEBTIssueFoodDeletedList = service.Translate(Of BusinessObjects.ParticipantEBTIssueFood())(value.cParticipantEBTIssueFoodDeletedList.ToArray)

            Return serviceEntity
        End Function

        ''' <summary>
        ''' Builds the client entity from a loaded service entity. Dates become local for display,
        ''' and the loaded UTC values are kept beside them so BusinessToService can tell whether
        ''' they were edited.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(
                        ByVal service As IEntityTranslatorService,
                        ByVal value As BusinessObjects.ParticipantEBTIssuance) _
            As cParticipantEBTIssuance

            Dim businessEntity As New cParticipantEBTIssuance
            ' Clearing first means OriginalValues holds only the values from this load, each keyed
            ' by its property name.
            businessEntity.OriginalValues.Clear()

            'Translate Simple BusinessObject Properties 
            businessEntity.ID = value.ID
            businessEntity.OriginalValues.Add("ID", value.ID)
            businessEntity.Cln_ID = value.Cln_ID
            businessEntity.OriginalValues.Add("Cln_ID", value.Cln_ID)
            businessEntity.SFI_ID = value.SFI_ID
            businessEntity.OriginalValues.Add("SFI_ID", value.SFI_ID)
            businessEntity.Part_ID = value.Part_ID
            businessEntity.OriginalValues.Add("Part_ID", value.Part_ID)
            businessEntity.PRx_ID = value.PRx_ID
            businessEntity.OriginalValues.Add("PRx_ID", value.PRx_ID)
            businessEntity.InsertStfpID = value.InsertStfpID
            businessEntity.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            businessEntity.InsertDt = value.InsertDt
            businessEntity.OriginalValues.Add("InsertDt", value.InsertDt)
            ' InsertDt itself stays as loaded, and only this display copy is converted. That lets
            ' BusinessToService send InsertDt back unchanged for existing records.
            businessEntity.LocalInsertDt = value.InsertDt.ToLocalTime()
            businessEntity.ProrationCd = value.ProrationCd
            businessEntity.OriginalValues.Add("ProrationCd", value.ProrationCd)
            ' The local CreateDt and the loaded CreateDtAsSaved form the pair that
            ' BusinessToService compares. A loaded 14:00 UTC at UTC-5 gives CreateDt 09:00 and
            ' CreateDtAsSaved 14:00.
            If value.CreateDt.HasValue Then
                businessEntity.CreateDt = value.CreateDt.Value.ToLocalTime
                'If possible save the original create date to avoid any time zone presentation issues.
                businessEntity.CreateDtAsSaved = value.CreateDt
                ' The date part is taken from the loaded value after local conversion, so it
                ' matches the shown local date. Example at UTC-5: 02:00 on a
                ' given day is shown as 21:00 the day before, and this holds that day before.
                businessEntity.CreateDtDate = value.CreateDt.Value.ToLocalTime.Date
            Else
                ' With no create date, the date, its saved copy and its date part are all Nothing.
                ' BusinessToService then sends Nothing, because its HasValue test fails.
                businessEntity.CreateDt = value.CreateDt
                businessEntity.CreateDtAsSaved = value.CreateDt
                businessEntity.CreateDtDate = Nothing
            End If
            ' The recorded original is the local-converted value, not the loaded UTC one.
            ' InsertDt, by contrast, is recorded exactly as loaded.
            businessEntity.OriginalValues.Add("CreateDt", businessEntity.CreateDt)
            ' Same pattern as CreateDt: a local display value, the loaded value in
            ' FirstUseDtAsSaved, and a date part taken after conversion to local time.
            If value.FirstUseDt.HasValue Then
                businessEntity.FirstUseDt = value.FirstUseDt.Value.ToLocalTime
                'If possible save the original FirstUse date to avoid any time zone presentation issues.
                businessEntity.FirstUseDtAsSaved = value.FirstUseDt
                businessEntity.FirstUseDtDate = value.FirstUseDt.Value.ToLocalTime.Date
            Else
                businessEntity.FirstUseDt = value.FirstUseDt
                businessEntity.FirstUseDtAsSaved = value.FirstUseDt
                businessEntity.FirstUseDtDate = Nothing
            End If
            ' The original is recorded as the local value, matching what is shown.
            businessEntity.OriginalValues.Add("FirstUseDt", businessEntity.FirstUseDt)
            ' Same local, saved and date-part pattern for LastUseDt, including Nothing in all
            ' three when there is no value.
            If value.LastUseDt.HasValue Then
                businessEntity.LastUseDt = value.LastUseDt.Value.ToLocalTime
                'If possible save the original LastUse date to avoid any time zone presentation issues.
                businessEntity.LastUseDtAsSaved = value.LastUseDt
                businessEntity.LastUseDtDate = value.LastUseDt.Value.ToLocalTime.Date
            Else
                businessEntity.LastUseDt = value.LastUseDt
                businessEntity.LastUseDtAsSaved = value.LastUseDt
                businessEntity.LastUseDtDate = Nothing
            End If
            businessEntity.OriginalValues.Add("LastUseDt", businessEntity.LastUseDt)
            businessEntity.EBTIssueTypeCd = value.EBTIssueTypeCd
            businessEntity.OriginalValues.Add("EBTIssueTypeCd", value.EBTIssueTypeCd)

            'Translate Collection Properties
            Dim participantEBTIssueFoods = service.Translate(Of cParticipantEBTIssueFood())(value.ParticipantEBTIssueFoodList)
            ' The translated food array is wrapped in a ClientList, the list type
            ' BusinessToService later turns back into an array.
            businessEntity.cParticipantEBTIssueFoodList = New ClientList(Of cParticipantEBTIssueFood)(participantEBTIssueFoods)
            Dim participantEBTIssueFoodDeleteds = service.Translate(Of cParticipantEBTIssueFood())(value.ParticipantEBTIssueFoodDeletedList)
            ' Deleted food lines are loaded into their own list, kept apart from the current ones.
            businessEntity.cParticipantEBTIssueFoodDeletedList = New ClientList(Of cParticipantEBTIssueFood)(participantEBTIssueFoodDeleteds)

            Return businessEntity
        End Function

#End Region

    End Class

    '------------------------------------------------
    'Translator:  ParticipantEBTIssueFoodTranslator
    '------------------------------------------------
    Public Class ParticipantEBTIssueFoodTranslator
        Inherits EntityMapperTranslator(Of cParticipantEBTIssueFood, BusinessObjects.ParticipantEBTIssueFood)

        ''' <summary>
        ''' Staff id for stamping new food lines. Guid.Empty means it is looked up through
        ''' LoginService, as in the issuance translator.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Lazily filled id-to-name map, with the same rules as the issuance translator's map.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Supplying the id and names avoids the LoginService lookups. Guid.Empty or Nothing still
        ''' fall back to them.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub

#End Region

#Region " Public Methods "

        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property
#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Each call with no id set asks a new LoginService, and the result is not kept in _stfpId.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim stfpId As Guid = Guid.Empty
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginService()
                stfpId = loginService.GetStfpID()
            Else
                stfpId = _stfpId
            End If
            Return stfpId
        End Function
        ''' <summary>
        ''' An unknown id, or a missing map, gives an empty string rather than an error.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim user As String = String.Empty
            If _users Is Nothing Then
                Dim loginService As ILoginService = New LoginService()
                _users = loginService.GetUserNames()
            End If
            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                user = _users(id)
            End If
            Return user
        End Function

#End Region

#Region " Protected Methods "

        ''' <summary>
        ''' Food lines carry no collections, so only simple values, dates and the insert stamp are
        ''' copied.
        ''' </summary>
        Protected Overrides Function BusinessToService(
                        ByVal service As IEntityTranslatorService,
                        ByVal value As cParticipantEBTIssueFood) _
            As BusinessObjects.ParticipantEBTIssueFood

            Dim serviceEntity As New BusinessObjects.ParticipantEBTIssueFood

            'Translate Simple BusinessObjects.ParticipantEBTIssueFood properties
            serviceEntity.isNew = value.isNew
            serviceEntity.isChanged = value.isChanged

            'Copy Basic Properties 
            serviceEntity.ID = value.ID
            serviceEntity.PEBTI_ID = value.PEBTI_ID
            serviceEntity.Quantity = value.Quantity
            serviceEntity.PCon_ID = value.PCon_ID
            'If possible save the original FirstUse date to avoid any time zone presentation issues.
            serviceEntity.FirstUseDt = If(value.FirstUseDt.HasValue AndAlso value.FirstUseDtAsSaved.HasValue AndAlso value.FirstUseDtAsSaved.Value.ToLocalTime.Equals(value.FirstUseDt.Value), value.FirstUseDtAsSaved, value.FirstUseDt)
            'If possible save the original LastUse date to avoid any time zone presentation issues.
            serviceEntity.LastUseDt = If(value.LastUseDt.HasValue AndAlso value.LastUseDtAsSaved.HasValue AndAlso value.LastUseDtAsSaved.Value.ToLocalTime.Equals(value.LastUseDt.Value), value.LastUseDtAsSaved, value.LastUseDt)
            ' DirectShipIn is passed straight through, with no conversion.
            serviceEntity.DirectShipIn = value.DirectShipIn
            ' The insert stamp is set only for new lines. A line loaded earlier keeps its original
            ' staff id and UTC insert time.
            If value.isNew Then
                serviceEntity.InsertStfpID = GetStfpID()
            Else
                serviceEntity.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                serviceEntity.InsertDt = Date.UtcNow()
            Else
                serviceEntity.InsertDt = value.InsertDt
            End If

            Return serviceEntity
        End Function

        ''' <summary>
        ''' Builds the client food line, with local display dates, the loaded UTC values kept in
        ''' AsSaved fields, and originals keyed by property name.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(
                        ByVal service As IEntityTranslatorService,
                        ByVal value As BusinessObjects.ParticipantEBTIssueFood) _
            As cParticipantEBTIssueFood

            Dim businessEntity As New cParticipantEBTIssueFood
            ' Clearing first means OriginalValues holds only this load's values.
            businessEntity.OriginalValues.Clear()

            'Translate Simple BusinessObject Properties 
            businessEntity.ID = value.ID
            businessEntity.OriginalValues.Add("ID", value.ID)
            businessEntity.PEBTI_ID = value.PEBTI_ID
            businessEntity.OriginalValues.Add("PEBTI_ID", value.PEBTI_ID)
            businessEntity.Quantity = value.Quantity
            businessEntity.OriginalValues.Add("Quantity", value.Quantity)
            businessEntity.PCon_ID = value.PCon_ID
            businessEntity.OriginalValues.Add("PCon_ID", value.PCon_ID)
            ' For example, a loaded FirstUseDt of 03:00 UTC at UTC-5 becomes 22:00 the previous
            ' day in local time. FirstUseDtAsSaved keeps 03:00 UTC.
            If value.FirstUseDt.HasValue Then
                businessEntity.FirstUseDt = value.FirstUseDt.Value.ToLocalTime
                'If possible save the original FirstUse date to avoid any time zone presentation issues.
                businessEntity.FirstUseDtAsSaved = value.FirstUseDt
                ' The date part is taken from the local value, not the loaded one, so it
                ' matches the shown date.
                businessEntity.FirstUseDtDate = value.FirstUseDt.Value.ToLocalTime.Date
            Else
                businessEntity.FirstUseDt = value.FirstUseDt
                businessEntity.FirstUseDtAsSaved = value.FirstUseDt
                businessEntity.FirstUseDtDate = Nothing
            End If
            ' The recorded original is the local value, not the loaded one.
            businessEntity.OriginalValues.Add("FirstUseDt", businessEntity.FirstUseDt)
            ' Same pattern for LastUseDt. All three fields are Nothing when no value was loaded.
            If value.LastUseDt.HasValue Then
                businessEntity.LastUseDt = value.LastUseDt.Value.ToLocalTime
                'If possible save the original LastUse date to avoid any time zone presentation issues.
                businessEntity.LastUseDtAsSaved = value.LastUseDt
                businessEntity.LastUseDtDate = value.LastUseDt.Value.ToLocalTime.Date
            Else
                businessEntity.LastUseDt = value.LastUseDt
                businessEntity.LastUseDtAsSaved = value.LastUseDt
                businessEntity.LastUseDtDate = Nothing
            End If
            businessEntity.OriginalValues.Add("LastUseDt", businessEntity.LastUseDt)
            businessEntity.DirectShipIn = value.DirectShipIn
            businessEntity.OriginalValues.Add("DirectShipIn", value.DirectShipIn)
            ' The insert stamp is read back as loaded, so BusinessToService can return it
            ' unchanged for an existing line.
            businessEntity.InsertStfpID = value.InsertStfpID
            businessEntity.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            businessEntity.InsertDt = value.InsertDt
            businessEntity.OriginalValues.Add("InsertDt", value.InsertDt)
            ' Only this display copy is converted to local time. InsertDt and its recorded
            ' original stay as loaded.
            businessEntity.LocalInsertDt = value.InsertDt.ToLocalTime()

            Return businessEntity
        End Function

#End Region

    End Class


#End Region

End Namespace
