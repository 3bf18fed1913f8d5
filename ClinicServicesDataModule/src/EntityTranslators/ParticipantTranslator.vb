' Converts a participant between the client-side cParticipant and the service-side Participant
' object, in both directions, together with its many child collections. Going out,
' BusinessToService stamps the insert and modify audit fields from the isNew and isChanged flags.
' It decides, for each of four optional dates, whether to resend the stored value or the edited
' one, and passes every live and deleted child list to the translator service. Coming in,
' ServiceToBusiness copies the fields and records them in OriginalValues. It also derives
' local-time and display values, resolves the modifier's name, and wraps each translated child
' array in a ClientList. The staff id and the id-to-name dictionary may come from the constructor;
' otherwise GetStfpID asks LoginService on every call and GetUserName loads the dictionary once
' per instance.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
''' <summary>
''' The two protected overrides hold all the translation code; the base mapper pairs cParticipant
''' with the service Participant type. The fields below hold no entity data, only the staff id and
''' user names that feed audit stamping and display, so whatever this instance has loaded is reused
''' by every later translation it performs.
''' </summary>
Public Class ParticipantTranslator
    Inherits EntityMapperTranslator(Of cParticipant, TALMEBEX.Services.ClinicServices.BusinessObjects.Participant)

#Region " Properties "

    ''' <summary>
    ''' Staff id written into the insert and modify stamps. Guid.Empty, the default for a Guid
    ''' field, means no id was supplied and makes GetStfpID look one up instead.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Changing this after construction affects only stamps made by later BusinessToService calls;
    ''' setting it back to Guid.Empty restores the lookup through LoginService.
    ''' </summary>
    Public Overridable Property StfpID() As Guid
        Get
            Return _stfpId
        End Get
        Set(ByVal Value As Guid)
            _stfpId = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps a staff Guid to the name shown as ModifiedUserName. It stays Nothing until the
    ''' constructor supplies it or GetUserName first loads it, and from then on every lookup on this
    ''' instance uses that same dictionary.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)

#End Region
#Region " Constructors "

    ''' <summary>
    ''' Leaves the staff id at Guid.Empty and the name dictionary at Nothing, so the first stamp and
    ''' the first name lookup each go through LoginService.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Lets a caller that already knows the current staff id and the user names skip the login
    ''' lookups. Passing Guid.Empty or Nothing for either argument falls back to the lookup for that
    ''' value only.
    ''' </summary>
    Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
        _stfpId = stfpId
        ' The dictionary is kept by reference, not copied, and this class only reads from it, so
        ' entries the caller adds later are seen by later lookups.
        _users = users
    End Sub

#End Region

#Region " Helper Functions "

    ''' <summary>
    ''' Returns the staff id to stamp: the stored one when set, otherwise the answer from a freshly
    ''' created LoginService. The looked-up id is not saved into _stfpId, so each call without a
    ''' stored id makes a new lookup; a new participant in BusinessToService triggers two, one for
    ''' the insert stamp and one for the modify stamp.
    ''' </summary>
    Private Function GetStfpID() As Guid

        Dim _loginSvc As ILoginService
        Dim _result As Guid = Guid.Empty

        ' Guid is a structure, so the field can never be a null reference; whichever way the first
        ' test binds, an id equal to Guid.Empty is what sends control to the lookup.
        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then

            ' Whatever LoginService.GetStfpID returns is used as it stands; an empty id from it
            ' would go into the stamps unchanged.
            _loginSvc = New LoginController.Services.LoginService()
            _result = _loginSvc.GetStfpID()
        Else
            ' A stored id is returned without contacting LoginService, which is how the
            ' two-argument constructor keeps saves from making login lookups.
            _result = _stfpId
        End If
        Return _result
    End Function

    ''' <summary>
    ''' Returns the display name for a staff id, or an empty string when no name is known. Within
    ''' this class it is called only from ServiceToBusiness, so the first load happens on the first
    ''' incoming translation of an instance built without names; later calls only do a key lookup.
    ''' </summary>
    Private Function GetUserName(ByVal id As Guid) As String

        Dim _result As String = String.Empty
        ' If GetUserNames itself returns Nothing, the field stays Nothing and the next call asks
        ' LoginService again.
        If _users Is Nothing Then
            Dim _loginSvc As ILoginService = New LoginController.Services.LoginService()
            _users = _loginSvc.GetUserNames
        End If
        ' Guards both a dictionary still Nothing after the load and an id with no entry. Example:
        ' a record whose ModifyStfpID is Guid.Empty, with no Guid.Empty key in the dictionary,
        ' yields an empty name instead of a KeyNotFoundException from the indexer.
        If Not _users Is Nothing AndAlso _users.ContainsKey(id) Then
            _result = _users(id)
        End If
        Return _result
    End Function

#End Region
#Region " Translator Methods "

    ''' <summary>
    ''' Builds a new service Participant from a client cParticipant. Scalars are copied, audit
    ''' stamps are set from the change flags, each of four optional dates is chosen between its
    ''' stored and edited form, and each child collection is handed to the same translator service,
    ''' which converts the elements to their service types.
    ''' </summary>
    Protected Overrides Function BusinessToService( _
        ByVal service As IEntityTranslatorService, _
        ByVal value As cParticipant) As TALMEBEX.Services.ClinicServices.BusinessObjects.Participant

        Dim _result As New TALMEBEX.Services.ClinicServices.BusinessObjects.Participant()

        ' The flags are copied unchanged; this method reads them again below to decide the audit
        ' stamps.
        _result.isNew = value.isNew
        _result.isChanged = value.isChanged

        ' These scalars pass straight through; none of them depends on the change flags.
        _result.ID = value.ID
        _result.FMem_ID = value.FMem_ID
        _result.SexCd = value.SexCd
        _result.HispanicIn = value.HispanicIn
        _result.FosterChildIn = value.FosterChildIn
        _result.FIIssuanceCd = value.FIIssuanceCd
        _result.FMEligibleIn = value.FMEligibleIn
        _result.MomPart_ID = value.MomPart_ID
        _result.MomFullName = value.MomFullName
        _result.MiscarriageIn = value.MiscarriageIn

        ' Insert stamp: only a new participant gets the current staff id; an existing one keeps
        ' the id it was loaded with, so saving edits never rewrites the creator.
        If value.isNew Then
            _result.InsertStfpID = GetStfpID()
        Else
            ' For an existing record the creator's id comes from the client object, which
            ' ServiceToBusiness filled from the service value.
            _result.InsertStfpID = value.InsertStfpID
        End If

        ' Example: a new participant saved at 14:30:00 UTC gets InsertDt 14:30:00 whatever the
        ' machine's zone, because UtcNow is used, not Now; an existing one sends back its loaded
        ' InsertDt.
        If value.isNew Then
            _result.InsertDt = Date.UtcNow
        Else
            _result.InsertDt = value.InsertDt
        End If

        ' Modify stamp: new or changed participants get the current staff id, untouched ones
        ' resend what was loaded. Or does not short-circuit, but both operands are plain flags.
        ' Example: isNew False and isChanged False copies ModifyStfpID; isNew True and isChanged
        ' False still stamps.
        If value.isChanged Or value.isNew Then
            _result.ModifyStfpID = GetStfpID()
        Else
            _result.ModifyStfpID = value.ModifyStfpID
        End If

        ' Each UtcNow read is separate, so on a new participant InsertDt and ModifyDt can differ
        ' by the few ticks between the two reads.
        If value.isChanged Or value.isNew Then
            _result.ModifyDt = Date.UtcNow
        Else
            ' An untouched record sends its loaded ModifyDt back in the UTC form it arrived in,
            ' since ServiceToBusiness stores ModifyDt without conversion.
            _result.ModifyDt = value.ModifyDt
        End If

        _result.ChildCertificationIn = value.ChildCertificationIn
        ' Decides which form of the date to send. If the edited value equals the stored value
        ' converted to local time, the date was not touched and the stored value goes back exactly
        ' as loaded; if both are Nothing, Nothing goes back. Otherwise the edited value is sent as
        ' it stands, with no conversion back to UTC. Example, five hours behind UTC: stored 03:00,
        ' edited 22:00 the day before, match, 03:00 is sent; edited moved two days later, no
        ' match, that local value is sent; edited cleared, no match, Nothing is sent.
        If (Not value.FosterChildDt Is Nothing AndAlso Not value.FosterChildDtAsSaved Is Nothing AndAlso value.FosterChildDtAsSaved.Value.ToLocalTime.Equals(value.FosterChildDt.Value)) OrElse (value.FosterChildDt Is Nothing AndAlso value.FosterChildDtAsSaved Is Nothing) Then
            _result.FosterChildDt = value.FosterChildDtAsSaved
        Else
            ' Reached when the date was changed, newly entered or cleared; the edited local value,
            ' or Nothing, is what the service receives.
            _result.FosterChildDt = value.FosterChildDt
        End If
        ' Same rule for the change date. The match uses DateTime equality, which compares ticks
        ' and ignores Kind, so it depends only on ToLocalTime giving the same local clock value
        ' now as it did when the record was loaded.
        If (Not value.FosterChildChangeDt Is Nothing AndAlso Not value.FosterChildChangeDtAsSaved Is Nothing AndAlso value.FosterChildChangeDtAsSaved.Value.ToLocalTime.Equals(value.FosterChildChangeDt.Value)) OrElse (value.FosterChildChangeDt Is Nothing AndAlso value.FosterChildChangeDtAsSaved Is Nothing) Then
            _result.FosterChildChangeDt = value.FosterChildChangeDtAsSaved
        Else
            _result.FosterChildChangeDt = value.FosterChildChangeDt
        End If
        ' Same rule for the certification date; a date entered on a record that had none fails the
        ' match and goes out as the edited local value.
        If (Not value.ChildCertificationDt Is Nothing AndAlso Not value.ChildCertificationDtAsSaved Is Nothing AndAlso value.ChildCertificationDtAsSaved.Value.ToLocalTime.Equals(value.ChildCertificationDt.Value)) OrElse (value.ChildCertificationDt Is Nothing AndAlso value.ChildCertificationDtAsSaved Is Nothing) Then
            _result.ChildCertificationDt = value.ChildCertificationDtAsSaved
        Else
            _result.ChildCertificationDt = value.ChildCertificationDt
        End If
        ' Same rule for the expected birth date; the date-only form that ServiceToBusiness also
        ' fills is not read anywhere in this method.
        If (Not value.ExpectedBirthDt Is Nothing AndAlso Not value.ExpectedBirthDtAsSaved Is Nothing AndAlso value.ExpectedBirthDtAsSaved.Value.ToLocalTime.Equals(value.ExpectedBirthDt.Value)) OrElse (value.ExpectedBirthDt Is Nothing AndAlso value.ExpectedBirthDtAsSaved Is Nothing) Then
            _result.ExpectedBirthDt = value.ExpectedBirthDtAsSaved
        Else
            _result.ExpectedBirthDt = value.ExpectedBirthDt
        End If

        ' Copied without any conversion, matching how ServiceToBusiness loads them.
        _result.OtherGender = value.OtherGender
        _result.OrientationCd = value.OrientationCd
        _result.OtherOrientation = value.OtherOrientation
        _result.MENAIn = value.MENAIn

        ' Every child collection crosses as an array: ToArray snapshots the client list, and
        ' service.Translate returns an array of the service type. Calling ToArray on a list left
        ' as Nothing raises an exception, so a cParticipant must carry every list, empty ones
        ' included, before it can be translated.
        _result.ApplicationList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.Application())(value.cApplicationList.ToArray())
        ' Deleted children travel in a list of their own beside the live list of the same type, so
        ' removals reach the service object as data and not only by absence from the live list.
        _result.ApplicationDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.Application())(value.cApplicationDeletedList.ToArray())

        _result.BloodWorkList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.BloodWork())(value.cBloodWorkList.ToArray())
        _result.BloodWorkDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.BloodWork())(value.cBloodWorkDeletedList.ToArray())


        _result.RiskHeaderList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.RiskHeader())(value.cRiskHeaderList.ToArray())
        _result.RiskHeaderDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.RiskHeader())(value.cRiskHeaderDeletedList.ToArray())


        _result.ParticipantViolationList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantViolation())(value.cParticipantViolationList.ToArray())
        _result.ParticipantViolationDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantViolation())(value.cParticipantViolationDeletedList.ToArray())

        _result.ParticipantTypeList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantType())(value.cParticipantTypeList.ToArray())
        _result.ParticipantTypeDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantType())(value.cParticipantTypeDeletedList.ToArray())

        _result.CommentList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.Comment())(value.cCommentList.ToArray())
        _result.CommentDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.Comment())(value.cCommentDeletedList.ToArray())

        _result.ParticipantRetrievalList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRetrieval())(value.cParticipantRetrievalList.ToArray())
        _result.ParticipantRetrievalDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRetrieval())(value.cParticipantRetrievalDeletedList.ToArray())
        _result.ParticipantRaceList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRace())(value.cParticipantRaceList.ToArray())
        _result.ParticipantRaceDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRace())(value.cParticipantRaceDeletedList.ToArray())


        _result.ParticipantWaitlistList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantWaitlist())(value.cParticipantWaitlistList.ToArray())
        _result.ParticipantWaitlistDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantWaitlist())(value.cParticipantWaitlistDeletedList.ToArray())

        _result.ParticipantIncFamilyList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantIncFamily())(value.cParticipantIncFamilyList.ToArray())
        _result.ParticipantIncFamilyDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantIncFamily())(value.cParticipantIncFamilyDeletedList.ToArray())

        _result.FIList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.FI())(value.cFIList.ToArray())
        _result.FIDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.FI())(value.cFIDeletedList.ToArray())

        _result.ParticipantCarePlanList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantCarePlan())(value.cParticipantCarePlanList.ToArray())
        _result.ParticipantCarePlanDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantCarePlan())(value.cParticipantCarePlanDeletedList.ToArray())

        _result.PregnancyList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.Pregnancy())(value.cPregnancyList.ToArray())
        _result.PregnancyDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.Pregnancy())(value.cPregnancyDeletedList.ToArray())

        _result.CompletedNtrEdList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.CompletedNtrEd())(value.cCompletedNtrEdList.ToArray())
        _result.CompletedNtrEdDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.CompletedNtrEd())(value.cCompletedNtrEdDeletedList.ToArray())

        _result.FCPNutritionEducationList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.FCPNutritionEducation())(value.cFCPNutritionEducationList.ToArray())
        _result.FCPNutritionEducationDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.FCPNutritionEducation())(value.cFCPNutritionEducationDeletedList.ToArray())
        _result.ParticipantBenefitRestrictionList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantBenefitRestriction())(value.cParticipantBenefitRestrictionList.ToArray())
        ' The line continuation inside the Of clause changes only layout; this pair is translated
        ' exactly like the others.
        _result.ParticipantBenefitRestrictionDeletedList = service.Translate( _
            Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantBenefitRestriction())(value.cParticipantBenefitRestrictionDeletedList.ToArray())

        _result.ParticipantHearingList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantHearing())(value.cParticipantHearingList.ToArray())
        _result.ParticipantHearingDeletedList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantHearing())(value.cParticipantHearingDeletedList.ToArray())

        _result.ParticipantReferralList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantReferral())(value.cParticipantReferralList.ToArray())
        _result.ParticipantReferralDeletedList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantReferral())(value.cParticipantReferralDeletedList.ToArray())

        _result.ParticipantRXList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRX())(value.cParticipantRXList.ToArray())
        _result.ParticipantRXDeletedList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantRX())(value.cParticipantRXDeletedList.ToArray())

        _result.ParticipantSanctionList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantSanction())(value.cParticipantSanctionList.ToArray())
        _result.ParticipantSanctionDeletedList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantSanction())(value.cParticipantSanctionDeletedList.ToArray())

        _result.SerializedInventoryItemHistoryList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.SerializedInventoryItemHistory())(value.cSerializedInventoryItemHistoryList.ToArray())
        _result.SerializedInventoryItemHistoryDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.SerializedInventoryItemHistory())(value.cSerializedInventoryItemHistoryDeletedList.ToArray())

        _result.AdjunctEligibilityList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.AdjunctEligibility())(value.cAdjunctEligibilityList.ToArray())
        _result.AdjunctEligibilityDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.AdjunctEligibility())(value.cAdjunctEligibilityDeletedList.ToArray())

        _result.ParticipantIdentityList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantIdentity())(value.cParticipantIdentityList.ToArray())
        _result.ParticipantIdentityDeletedList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantIdentity())(value.cParticipantIdentityDeletedList.ToArray())

        _result.ReturnedFormulaList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ReturnedFormula())(value.cReturnedFormulaList.ToArray())
        _result.ReturnedFormulaDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ReturnedFormula())(value.cReturnedFormulaDeletedList.ToArray())

        _result.ParticipantEBTIssuanceList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantEBTIssuance())(value.cParticipantEBTIssuanceList.ToArray())
        _result.ParticipantEBTIssuanceDeletedList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantEBTIssuance())(value.cParticipantEBTIssuanceDeletedList.ToArray())

        _result.ParticipantSurveyList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantSurvey())(value.cParticipantSurveyList.ToArray())
        _result.ParticipantSurveyDeletedList = _
            service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantSurvey())(value.cParticipantSurveyDeletedList.ToArray())

        _result.FMCheckBookList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.FMCheckBook())(value.cFMCheckBookList.ToArray())
        _result.FMCheckBookDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.FMCheckBook())(value.cFMCheckBookDeletedList.ToArray())

        _result.AnthroList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.Anthro())(value.cAnthroList.ToArray())
        _result.AnthroDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.Anthro())(value.cAnthroDeletedList.ToArray())

        _result.InterviewChildList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewChild())(value.cInterviewChildList.ToArray())
        _result.InterviewChildDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewChild())(value.cInterviewChildDeletedList.ToArray())

        _result.InterviewInfantList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewInfant())(value.cInterviewInfantList.ToArray())
        _result.InterviewInfantDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewInfant())(value.cInterviewInfantDeletedList.ToArray())

        _result.InterviewPPBFList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewPPBF())(value.cInterviewPPBFList.ToArray())
        _result.InterviewPPBFDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewPPBF())(value.cInterviewPPBFDeletedList.ToArray())

        _result.InterviewPregnantList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewPregnant())(value.cInterviewPregnantList.ToArray())
        _result.InterviewPregnantDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewPregnant())(value.cInterviewPregnantDeletedList.ToArray())

        _result.ParticipantScannedDocumentList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantScannedDocument())(value.cParticipantScannedDocumentList.ToArray())
        _result.ParticipantScannedDocumentDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantScannedDocument())(value.cParticipantScannedDocumentDeletedList.ToArray())

        _result.BreastfeedingList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.Breastfeeding())(value.cBreastfeedingList.ToArray())
        _result.BreastfeedingDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.Breastfeeding())(value.cBreastfeedingDeletedList.ToArray())

        ' Returns a new object on each call; the incoming cParticipant is only read, so its flags,
        ' dates and lists are the same after translation as before.
        Return _result
    End Function

    ''' <summary>
    ''' Builds a new cParticipant from a service Participant. Each scalar is copied and also
    ''' recorded in OriginalValues under its property name, giving the client object a snapshot of
    ''' the loaded state. Derived display values are added beside the raw ones, four optional dates
    ''' are split into edited, stored and date-only forms, and each child array is translated and
    ''' wrapped in a new ClientList. isNew and isChanged are not assigned, so the result keeps
    ''' whatever the cParticipant constructor sets.
    ''' </summary>
    Protected Overrides Function ServiceToBusiness( _
        ByVal service As IEntityTranslatorService, _
        ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.Participant) As cParticipant

        ' Built from scratch on every call, so nothing from an earlier translation carries over
        ' into this object.
        Dim _result As New cParticipant()

        ' Clears the snapshot before any Add so it holds only entries written by this method, each
        ' key added once.
        _result.OriginalValues.Clear()

        _result.ID = value.ID
        ' Keys are spelled exactly as the property names; a renamed property needs its key renamed
        ' too wherever the snapshot is compared with the live values by name.
        _result.OriginalValues.Add("ID", value.ID)
        _result.FMem_ID = value.FMem_ID
        _result.OriginalValues.Add("FMem_ID", value.FMem_ID)
        _result.SexCd = value.SexCd
        _result.OriginalValues.Add("SexCd", value.SexCd)
        _result.HispanicIn = value.HispanicIn
        _result.OriginalValues.Add("HispanicIn", value.HispanicIn)
        _result.FosterChildIn = value.FosterChildIn
        _result.OriginalValues.Add("FosterChildIn", value.FosterChildIn)
        _result.FIIssuanceCd = value.FIIssuanceCd
        _result.OriginalValues.Add("FIIssuanceCd", value.FIIssuanceCd)
        _result.FMEligibleIn = value.FMEligibleIn
        _result.OriginalValues.Add("FMEligibleIn", value.FMEligibleIn)
        _result.MomPart_ID = value.MomPart_ID
        _result.OriginalValues.Add("MomPart_ID", value.MomPart_ID)
        _result.MomFullName = value.MomFullName
        _result.OriginalValues.Add("MomFullName", value.MomFullName)
        _result.MiscarriageIn = value.MiscarriageIn
        _result.OriginalValues.Add("MiscarriageIn", value.MiscarriageIn)
        ' Audit fields are copied untouched in their UTC form, which is what lets
        ' BusinessToService resend them as loaded for an unchanged record.
        _result.InsertStfpID = value.InsertStfpID
        _result.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
        _result.InsertDt = value.InsertDt
        _result.OriginalValues.Add("InsertDt", value.InsertDt)
        ' LocalInsertDt is a display copy and is not recorded in the snapshot. ToLocalTime treats
        ' a value whose Kind is Unspecified as UTC and returns one already marked Local unchanged.
        _result.LocalInsertDt = value.InsertDt.ToLocalTime
        _result.ModifyStfpID = value.ModifyStfpID
        _result.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
        ' Resolves the last modifier's name; on an instance built without names this first call
        ' loads the whole dictionary from LoginService. An unknown id gives an empty string.
        _result.ModifiedUserName = GetUserName(value.ModifyStfpID)
        _result.ModifyDt = value.ModifyDt
        _result.OriginalValues.Add("ModifyDt", value.ModifyDt)
        ' ModifiedDate is formatted from the UTC value and LocalModifiedDate from the local one,
        ' so they can name different days. Example: ModifyDt 02:00 UTC on March 5, five hours
        ' behind UTC, gives ModifiedDate 03/05/… and LocalModifiedDt 21:00 on March 4, so
        ' LocalModifiedDate reads 03/04/….
        _result.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
        _result.LocalModifiedDt = value.ModifyDt.ToLocalTime
        ' A slash in a custom format stands for the current culture's date separator, so these
        ' strings can show a different separator under another culture.
        _result.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
        _result.ChildCertificationIn = value.ChildCertificationIn
        _result.OriginalValues.Add("ChildCertificationIn", value.ChildCertificationIn)
        ' One stored date fills three fields. The edited field gets local time for display and
        ' editing. AsSaved keeps the stored value untouched, so BusinessToService can spot an
        ' unchanged date and send it back exactly. The Date field takes the calendar day of the
        ' local value, not of the stored one. Example: a stored 03:00 on a machine five hours
        ' behind UTC gives an edited value of 22:00 on the day before, and the Date field holds
        ' that day before too.
        If value.FosterChildDt.HasValue Then
            _result.FosterChildDt = value.FosterChildDt.Value.ToLocalTime()
            _result.FosterChildDtAsSaved = value.FosterChildDt
            _result.FosterChildDtDate = value.FosterChildDt.Value.ToLocalTime.Date
        Else
            ' Without a stored value all three forms are empty; the date-only field is set to
            ' Nothing explicitly, not left at the new object's default.
            _result.FosterChildDt = value.FosterChildDt
            _result.FosterChildDtAsSaved = value.FosterChildDt
            _result.FosterChildDtDate = Nothing
        End If
        ' Unlike the scalar entries, the snapshot for each of the four dates records the
        ' local-time edited value, not the UTC value received, so comparing FosterChildDt with its
        ' snapshot compares local with local.
        _result.OriginalValues.Add("FosterChildDt", _result.FosterChildDt)

        ' The change date is split the same way; BusinessToService pairs FosterChildChangeDt with
        ' FosterChildChangeDtAsSaved when sending it back.
        If value.FosterChildChangeDt.HasValue Then
            _result.FosterChildChangeDt = value.FosterChildChangeDt.Value.ToLocalTime()
            _result.FosterChildChangeDtAsSaved = value.FosterChildChangeDt
            _result.FosterChildChangeDtDate = value.FosterChildChangeDt.Value.ToLocalTime.Date
        Else
            _result.FosterChildChangeDt = value.FosterChildChangeDt
            _result.FosterChildChangeDtAsSaved = value.FosterChildChangeDt
            _result.FosterChildChangeDtDate = Nothing
        End If
        _result.OriginalValues.Add("FosterChildChangeDt", _result.FosterChildChangeDt)

        ' Same split for the certification date, matched on the way out by the
        ' ChildCertificationDt test in BusinessToService.
        If value.ChildCertificationDt.HasValue Then
            _result.ChildCertificationDt = value.ChildCertificationDt.Value.ToLocalTime()
            _result.ChildCertificationDtAsSaved = value.ChildCertificationDt
            _result.ChildCertificationDtDate = value.ChildCertificationDt.Value.ToLocalTime.Date
        Else
            _result.ChildCertificationDt = value.ChildCertificationDt
            _result.ChildCertificationDtAsSaved = value.ChildCertificationDt
            _result.ChildCertificationDtDate = Nothing
        End If
        _result.OriginalValues.Add("ChildCertificationDt", _result.ChildCertificationDt)

        ' Same split for the expected birth date; ExpectedBirthDtDate is filled only here and
        ' BusinessToService never reads it.
        If value.ExpectedBirthDt.HasValue Then
            _result.ExpectedBirthDt = value.ExpectedBirthDt.Value.ToLocalTime()
            _result.ExpectedBirthDtAsSaved = value.ExpectedBirthDt
            _result.ExpectedBirthDtDate = value.ExpectedBirthDt.Value.ToLocalTime.Date
        Else
            _result.ExpectedBirthDt = value.ExpectedBirthDt
            _result.ExpectedBirthDtAsSaved = value.ExpectedBirthDt
            _result.ExpectedBirthDtDate = Nothing
        End If
        _result.OriginalValues.Add("ExpectedBirthDt", _result.ExpectedBirthDt)


        ' Copied and recorded as received, with no local-time handling.
        _result.OtherGender = value.OtherGender
        _result.OriginalValues.Add("OtherGender", value.OtherGender)
        _result.OrientationCd = value.OrientationCd
        _result.OriginalValues.Add("OrientationCd", value.OrientationCd)
        _result.OtherOrientation = value.OtherOrientation
        _result.OriginalValues.Add("OtherOrientation", value.OtherOrientation)
        _result.MENAIn = value.MENAIn
        _result.OriginalValues.Add("MENAIn", value.MENAIn)

        ' Each service array goes through service.Translate to the client element type and is then
        ' wrapped in a new ClientList, so the client object holds fresh list objects, not the
        ' translated arrays themselves.
        _result.cApplicationList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cApplication)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cApplication())(value.ApplicationList))
        ' Loading also carries the deleted lists, so deletions already pending on the service
        ' object come back to the client and are sent again by BusinessToService.
        _result.cApplicationDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cApplication)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cApplication())(value.ApplicationDeletedList))


        _result.cBloodWorkList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cBloodWork)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cBloodWork())(value.BloodWorkList))
        _result.cBloodWorkDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cBloodWork)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cBloodWork())(value.BloodWorkDeletedList))


        _result.cRiskHeaderList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cRiskHeader)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cRiskHeader())(value.RiskHeaderList))
        _result.cRiskHeaderDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cRiskHeader)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cRiskHeader())(value.RiskHeaderDeletedList))


        _result.cParticipantViolationList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantViolation)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantViolation())(value.ParticipantViolationList))
        _result.cParticipantViolationDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantViolation)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantViolation())(value.ParticipantViolationDeletedList))

        _result.cParticipantTypeList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantType)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantType())(value.ParticipantTypeList))
        _result.cParticipantTypeDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantType)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantType())(value.ParticipantTypeDeletedList))


        _result.cCommentList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cComment)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cComment())(value.CommentList))
        _result.cCommentDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cComment)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cComment())(value.CommentDeletedList))

        _result.cParticipantRetrievalList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRetrieval)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRetrieval())(value.ParticipantRetrievalList))
        _result.cParticipantRetrievalDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRetrieval)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRetrieval())(value.ParticipantRetrievalDeletedList))

        _result.cParticipantRaceList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRace)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRace())(value.ParticipantRaceList))
        _result.cParticipantRaceDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRace)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRace())(value.ParticipantRaceDeletedList))


        _result.cParticipantWaitlistList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantWaitlist)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantWaitlist())(value.ParticipantWaitlistList))
        _result.cParticipantWaitlistDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantWaitlist)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantWaitlist())(value.ParticipantWaitlistDeletedList))

        _result.cParticipantIncFamilyList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantIncFamily)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantIncFamily())(value.ParticipantIncFamilyList))
        _result.cParticipantIncFamilyDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantIncFamily)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantIncFamily())(value.ParticipantIncFamilyDeletedList))

        _result.cFIList = _
             New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFI)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFI())(value.FIList))
        _result.cFIDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFI)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFI())(value.FIDeletedList))

        _result.cParticipantCarePlanList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantCarePlan)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantCarePlan())(value.ParticipantCarePlanList))
        _result.cParticipantCarePlanDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantCarePlan)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantCarePlan())(value.ParticipantCarePlanDeletedList))

        _result.cPregnancyList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy())(value.PregnancyList))
        _result.cPregnancyDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cPregnancy())(value.PregnancyDeletedList))

        _result.cCompletedNtrEdList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cCompletedNtrEd)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cCompletedNtrEd())(value.CompletedNtrEdList))
        _result.cCompletedNtrEdDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cCompletedNtrEd)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cCompletedNtrEd())(value.CompletedNtrEdDeletedList))

        _result.cFCPNutritionEducationList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFCPNutritionEducation)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFCPNutritionEducation())(value.FCPNutritionEducationList))
        _result.cFCPNutritionEducationDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFCPNutritionEducation)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFCPNutritionEducation())(value.FCPNutritionEducationDeletedList))
        ' These pairs mirror BusinessToService pair for pair, live list then deleted list, in the
        ' same order; a new child collection needs a line here and a line there, or it is dropped
        ' in one direction.
        _result.cParticipantBenefitRestrictionList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList( _
                Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantBenefitRestriction)( _
                service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantBenefitRestriction())( _
                value.ParticipantBenefitRestrictionList))
        _result.cParticipantBenefitRestrictionDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList( _
                Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantBenefitRestriction)( _
                service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantBenefitRestriction())( _
                value.ParticipantBenefitRestrictionDeletedList))

        _result.cParticipantHearingList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList( _
                Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantHearing)( _
                service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantHearing())( _
                value.ParticipantHearingList))
        _result.cParticipantHearingDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList( _
                Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantHearing)( _
                service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantHearing())( _
                value.ParticipantHearingDeletedList))

        _result.cParticipantReferralList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList( _
                Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantReferral)( _
                service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantReferral())( _
                value.ParticipantReferralList))
        _result.cParticipantReferralDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList( _
                Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantReferral)( _
                service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantReferral())( _
                value.ParticipantReferralDeletedList))

        _result.cParticipantRXList = _
               New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList( _
                   Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRX)( _
                   service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRX())( _
                   value.ParticipantRXList))
        _result.cParticipantRXDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList( _
                Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRX)( _
                service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantRX())( _
                value.ParticipantRXDeletedList))

        _result.cParticipantSanctionList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList( _
                Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantSanction)( _
                service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantSanction())( _
                value.ParticipantSanctionList))
        _result.cParticipantSanctionDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList( _
                Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantSanction)( _
                service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantSanction())( _
                value.ParticipantSanctionDeletedList))

        _result.cSerializedInventoryItemHistoryList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSerializedInventoryItemHistory)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSerializedInventoryItemHistory())(value.SerializedInventoryItemHistoryList))
        _result.cSerializedInventoryItemHistoryDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSerializedInventoryItemHistory)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cSerializedInventoryItemHistory())(value.SerializedInventoryItemHistoryDeletedList))
        _result.cAdjunctEligibilityList = _
           New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAdjunctEligibility)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAdjunctEligibility())(value.AdjunctEligibilityList))
        _result.cAdjunctEligibilityDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAdjunctEligibility)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAdjunctEligibility())(value.AdjunctEligibilityDeletedList))

        _result.cParticipantIdentityList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantIdentity)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantIdentity())(value.ParticipantIdentityList))
        _result.cParticipantIdentityDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantIdentity)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantIdentity())(value.ParticipantIdentityDeletedList))

        _result.cReturnedFormulaList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cReturnedFormula)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cReturnedFormula())(value.ReturnedFormulaList))
        _result.cReturnedFormulaDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cReturnedFormula)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cReturnedFormula())(value.ReturnedFormulaDeletedList))

        _result.cParticipantEBTIssuanceList = _
           New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantEBTIssuance)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantEBTIssuance())(value.ParticipantEBTIssuanceList))
        _result.cParticipantEBTIssuanceDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantEBTIssuance)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantEBTIssuance())(value.ParticipantEBTIssuanceDeletedList))

        _result.cParticipantSurveyList = _
           New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantSurvey)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantSurvey())(value.ParticipantSurveyList))
        _result.cParticipantSurveyDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantSurvey)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantSurvey())(value.ParticipantSurveyDeletedList))

        _result.cFMCheckBookList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFMCheckBook)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFMCheckBook())(value.FMCheckBookList))
        _result.cFMCheckBookDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFMCheckBook)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFMCheckBook())(value.FMCheckBookDeletedList))

        _result.cAnthroList = _
           New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAnthro)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAnthro())(value.AnthroList))
        _result.cAnthroDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAnthro)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cAnthro())(value.AnthroDeletedList))

        _result.cInterviewChildList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewChild)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewChild())(value.InterviewChildList))
        _result.cInterviewChildDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewChild)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewChild())(value.InterviewChildDeletedList))

        _result.cInterviewInfantList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewInfant)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewInfant())(value.InterviewInfantList))
        _result.cInterviewInfantDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewInfant)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewInfant())(value.InterviewInfantDeletedList))

        _result.cInterviewPPBFList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPPBF)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPPBF())(value.InterviewPPBFList))
        _result.cInterviewPPBFDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPPBF)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPPBF())(value.InterviewPPBFDeletedList))


        _result.cInterviewPregnantList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPregnant)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPregnant())(value.InterviewPregnantList))
        _result.cInterviewPregnantDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPregnant)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPregnant())(value.InterviewPregnantDeletedList))

        _result.cParticipantScannedDocumentList = _
         New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantScannedDocument)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantScannedDocument())(value.ParticipantScannedDocumentList))
        _result.cParticipantScannedDocumentDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantScannedDocument)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantScannedDocument())(value.ParticipantScannedDocumentDeletedList))

        _result.cBreastfeedingList = _
                New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cBreastfeeding)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cBreastfeeding())(value.BreastfeedingList))
        _result.cBreastfeedingDeletedList = _
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cBreastfeeding)(service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cBreastfeeding())(value.BreastfeedingDeletedList))

        ' Returns the new client object with its snapshot filled; the service Participant is only
        ' read.
        Return _result
    End Function

#End Region

End Class

End Namespace
