' Converts family-member records between the business entity (cFamilyMember) and the service
' entity (FamilyMember), in both directions, through the base mapper. On save, BusinessToService
' stamps the insert and modify audit fields with the current user id and UtcNow. That id comes
' from the constructor or StfpID, or from a LoginService call when unset. On load,
' ServiceToBusiness copies each scalar, records it in OriginalValues, and derives local-time and
' formatted display fields. It also resolves the modifier's name from a user dictionary that is
' loaded lazily once. The birth date's raw stored value is kept so a later save can send it back
' unchanged; child lists go through service.Translate.
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
    Public Class FamilyMemberTranslator
        Inherits EntityMapperTranslator(Of cFamilyMember, FamilyMember)

        ''' <summary>
        ''' Guid.Empty means no user id was supplied; GetStfpID then asks a LoginService each time
        ''' it is called.
        ''' </summary>
        Private _stfpId As Guid

        ''' <summary>
        ''' Map of user id to display name; Nothing makes the first GetUserName call load it from
        ''' LoginService, while an empty dictionary is kept and never reloaded.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Supplying both values up front lets translations stamp audit fields and resolve names
        ''' without creating a LoginService.
        ''' </summary>
        Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' A User Id Set on the translator, usually to avoid roundtrips to the db.
        ''' </summary>
        ''' <value></value>
        ''' <returns>System.Guid</returns>
        Public Overridable Property StfpID() As System.Guid
            Set(ByVal value As System.Guid)
                _stfpId = value
            End Set
            Get
                Return _stfpId
            End Get
        End Property

#End Region

        ''' <summary>
        ''' New System.Guid() equals Guid.Empty, so both tests check the same unset state; the
        ''' fetched id is returned but not stored in _stfpId.
        ''' </summary>
        Private Function GetStfpID() As System.Guid
            Dim id As Guid = Guid.Empty
            If _stfpId.Equals(New System.Guid()) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginService
                id = loginService.GetStfpID()
            Else
                id = _stfpId
            End If
            Return id
        End Function

        ''' <summary>
        ''' Returns String.Empty when the id is not in the map; if LoginService returns Nothing,
        ''' _users stays Nothing and the next call tries the load again.
        ''' </summary>
        Private Function GetUserName(id As System.Guid) As String
            Dim userName As String = String.Empty
            If Me._users Is Nothing Then
                Dim loginService As ILoginService = New LoginService
                Me._users = loginService.GetUserNames()
            End If
            If Me._users IsNot Nothing AndAlso Me._users.ContainsKey(id) Then
                userName = Me._users(id)
            End If
            Return userName
        End Function

        ''' <summary>
        ''' Writes Business values to Service entity.  Performs translation of basic datatypes.
        ''' </summary>
        ''' <param name="service">Service to use to translate named entities. Must implement 
        ''' <see cref="IEntityTranslatorService"/></param>
        ''' <param name="value">Business entity to translate from.</param>
        ''' <returns>New instance of the service entity.</returns>
        ''' <remarks>If Overridden, replaces base behavior entirely.  NonSerialized properties not translated.</remarks>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cFamilyMember) As FamilyMember
            Dim sv As New FamilyMember
            sv.isNew = value.isNew
            sv.isChanged = value.isChanged

            sv.ID = value.ID
            sv.FFMemberID = value.FFMemberID
            sv.FirstName = value.FirstName
            sv.MiddleName = value.MiddleName
            sv.LastName = value.LastName
            sv.LastNameSuffix = value.LastNameSuffix
            sv.ParentGuardianIn = value.ParentGuardianIn
            sv.ParentGuardian2In = value.ParentGuardian2In
            sv.ProxyIn = value.ProxyIn
            sv.SpecialNeeds = value.SpecialNeeds
            sv.BFam_ID = value.BFam_ID
            sv.OldMemberID = value.OldMemberID
            ' Only new records take the current user and UtcNow as their insert stamp; existing
            ' records carry their loaded insert values through unchanged.
            If value.isNew Then
                sv.InsertStfpID = GetStfpID()
            Else
                sv.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                sv.InsertDt = System.DateTime.UtcNow
            Else
                sv.InsertDt = value.InsertDt
            End If
            ' Modify stamps are refreshed for new or changed records; unchanged records keep the
            ' values they were loaded with.
            If value.isChanged Or value.isNew Then
                sv.ModifyStfpID = GetStfpID()
            Else
                sv.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                sv.ModifyDt = System.DateTime.UtcNow
            Else
                sv.ModifyDt = value.ModifyDt
            End If
            ' AndAlso binds tighter than OrElse, so this reads as (both dates set and the local
            ' form of BirthDtAsSaved equals BirthDt) OrElse (both Nothing). For example, with a
            ' UTC-5 zone, a stored midnight value loads as 19:00 of the previous day; if the user
            ' leaves it, the comparison matches and the raw stored midnight is sent back,
            ' otherwise the edited BirthDt is sent.
            If value.BirthDt.HasValue AndAlso value.BirthDtAsSaved.HasValue AndAlso value.BirthDtAsSaved.Value.ToLocalTime.Equals(value.BirthDt.Value) _
                                       OrElse (Not value.BirthDt.HasValue AndAlso Not value.BirthDtAsSaved.HasValue) Then
                sv.BirthDt = value.BirthDtAsSaved
            Else
                sv.BirthDt = value.BirthDt
            End If
            sv.HideReasonCd = value.HideReasonCd
            sv.HIEID = value.HIEID

            ' Each active list and its deleted list are translated separately into their own
            ' service arrays through the shared translator service.
            sv.ParticipantList = service.Translate(Of Participant())(value.cParticipantList.ToArray())
            sv.ParticipantDeletedList = service.Translate(Of Participant())(value.cParticipantDeletedList.ToArray())

            sv.FMAliasList = service.Translate(Of FMAlias())(value.cFMAliasList.ToArray())
            sv.FMAliasDeletedList = service.Translate(Of FMAlias())(value.cFMAliasDeletedList.ToArray())

            sv.ProxyEndorserApprovalList = service.Translate(Of ProxyEndorserApproval())(value.cProxyEndorserApprovalList.ToArray())
            sv.ProxyEndorserApprovalDeletedList = service.Translate(Of ProxyEndorserApproval())(value.cProxyEndorserApprovalDeletedList.ToArray())
            Return sv
        End Function

        ''' <summary>
        ''' Writes Service values to Business entity.  Performs translation of basic datatypes.
        ''' </summary>
        ''' <param name="service">Service to use to translate named entities. Must implement 
        ''' <see cref="IEntityTranslatorService"/></param>
        ''' <param name="value">Service entity to translate from.</param>
        ''' <returns>New instance of the Business entity. </returns>
        ''' <remarks>If Overridden, replaces base behavior entirely.  NonSerialized properties not translated.</remarks>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As FamilyMember) As cFamilyMember
            ' OriginalValues is cleared first, then each scalar is added by property name as it is
            ' assigned, so the snapshot holds exactly the values loaded here.
            Dim dr As New cFamilyMember

            dr.OriginalValues.Clear()
            dr.ID = value.ID
            dr.OriginalValues.Add("ID", value.ID)
            dr.FFMemberID = value.FFMemberID
            dr.OriginalValues.Add("FFMemberID", value.FFMemberID)
            dr.FirstName = value.FirstName
            dr.OriginalValues.Add("FirstName", value.FirstName)
            dr.MiddleName = value.MiddleName
            dr.OriginalValues.Add("MiddleName", value.MiddleName)
            dr.LastName = value.LastName
            dr.OriginalValues.Add("LastName", value.LastName)
            dr.LastNameSuffix = value.LastNameSuffix
            dr.OriginalValues.Add("LastNameSuffix", value.LastNameSuffix)
            dr.ParentGuardianIn = value.ParentGuardianIn
            dr.OriginalValues.Add("ParentGuardianIn", value.ParentGuardianIn)
            dr.ParentGuardian2In = value.ParentGuardian2In
            dr.OriginalValues.Add("ParentGuardian2In", value.ParentGuardian2In)
            dr.ProxyIn = value.ProxyIn
            dr.OriginalValues.Add("ProxyIn", value.ProxyIn)
            dr.SpecialNeeds = value.SpecialNeeds
            dr.OriginalValues.Add("SpecialNeeds", value.SpecialNeeds)
            dr.BFam_ID = value.BFam_ID
            dr.OriginalValues.Add("BFam_ID", value.BFam_ID)
            dr.OldMemberID = value.OldMemberID
            dr.OriginalValues.Add("OldMemberID", value.OldMemberID)
            dr.InsertStfpID = value.InsertStfpID
            dr.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            dr.InsertDt = value.InsertDt
            dr.OriginalValues.Add("InsertDt", value.InsertDt)
            ' LocalInsertDt uses ToLocalTime, which treats an Unspecified Kind as UTC, while
            ' InsertDt keeps the service value as is.
            dr.LocalInsertDt = value.InsertDt.ToLocalTime
            dr.ModifyStfpID = value.ModifyStfpID
            dr.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Looks up the last modifier's name; an unknown id gives an empty string rather than
            ' an error.
            dr.ModifiedUserName = GetUserName(value.ModifyStfpID)
            dr.ModifyDt = value.ModifyDt
            dr.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate formats the raw ModifyDt, while LocalModifiedDate formats the local
            ' time, so they can show different days. For example, 02:00 UTC on day 10 in a UTC-5
            ' zone gives day 10 here and day 9 below. The "/" in the pattern is the current
            ' culture's date separator.
            dr.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            dr.LocalModifiedDt = value.ModifyDt.ToLocalTime
            dr.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
            ' ToLocalTime treats an Unspecified value as UTC. BirthDtAsSaved keeps the raw value
            ' for the comparison in BusinessToService. BirthDtDate is taken from the local value, so
            ' its day matches BirthDt's.
            If value.BirthDt IsNot Nothing Then
                dr.BirthDt = value.BirthDt.Value.ToLocalTime
                dr.BirthDtAsSaved = value.BirthDt.Value
                dr.BirthDtDate = value.BirthDt.Value.ToLocalTime.Date
            Else
                dr.BirthDt = value.BirthDt
                dr.BirthDtAsSaved = value.BirthDt
                dr.BirthDtDate = Nothing
            End If
            ' Unlike the other entries, this records the converted local BirthDt rather than the
            ' raw service value, so it matches what dr.BirthDt holds.
            dr.OriginalValues.Add("BirthDt", dr.BirthDt)
            dr.HideReasonCd = value.HideReasonCd
            dr.OriginalValues.Add("HideReasonCd", value.HideReasonCd)
            dr.HIEID = value.HIEID
            dr.OriginalValues.Add("HIEID", value.HIEID)

            ' Each translated array is wrapped in a new ClientList. The deleted lists come back as
            ' separate collections, alongside the active ones.
            Dim tmp As cParticipant() = service.Translate(Of cParticipant())(value.ParticipantList)
            dr.cParticipantList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipant)(tmp)
            Dim tmpDeletedCollection As cParticipant() = service.Translate(Of cParticipant())(value.ParticipantDeletedList)
            dr.cParticipantDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipant)(tmpDeletedCollection)

            Dim [Alias] As cFMAlias() = service.Translate(Of cFMAlias())(value.FMAliasList)
            dr.cFMAliasList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cFMAlias)([Alias])
            Dim AliastmpDeletedCollection As cFMAlias() = service.Translate(Of cFMAlias())(value.FMAliasDeletedList)
            dr.cFMAliasDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cFMAlias)(AliastmpDeletedCollection)

            Dim ProxyEndorserApproval As cProxyEndorserApproval() = service.Translate(Of cProxyEndorserApproval())(value.ProxyEndorserApprovalList)
            dr.cProxyEndorserApprovalList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cProxyEndorserApproval)(ProxyEndorserApproval)
            Dim ProxyEndorserApprovaltmpDeletedCollection As cProxyEndorserApproval() = service.Translate(Of cProxyEndorserApproval())(value.ProxyEndorserApprovalDeletedList)
            dr.cProxyEndorserApprovalDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cProxyEndorserApproval)(ProxyEndorserApprovaltmpDeletedCollection)

            Return dr
        End Function

    End Class

End Namespace
