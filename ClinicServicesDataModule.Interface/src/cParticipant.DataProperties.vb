' Holds the stored values of one participant record and the collections of records attached to it,
' exposed as overridable read-write properties that pass values straight to and from backing
' fields with no checks. The constructor is the only logic: it gives every collection its own
' empty ClientList and sets a few starting values, so code that reads a collection right after
' construction can add to it without testing for Nothing. Most attached record types come as two
' collections of the same element type, one ending in List and one in DeletedList, each started
' empty and each replaceable through its setter. Dates that carry an offset appear in groups of
' three properties that no code links, so callers must keep each group consistent themselves.
' Option Strict On makes narrowing conversions explicit, so assigning a Nullable(Of Boolean)
' property to a Boolean one fails at compile time.
Option Strict On
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Validators

Partial Public Class cParticipant
    Inherits TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject

    ''' <summary>
    ''' Runs before any property can be read, so each collection getter returns a live, empty list
    ''' rather than Nothing unless a caller later assigns Nothing through a setter. Every list is a
    ''' distinct New instance and no two fields share one, so adding an item to a live list leaves
    ''' its DeletedList partner unchanged. None of these assignments reads another field, so their
    ''' order has no effect on the result.
    ''' </summary>
    Public Sub New()
        ' The six Custom lists, from here to _weightGainWeeks, get no DeletedList partner in this
        ' constructor; they start empty like the rest.
        _heightAges = New ClientList(Of Custom.HeightAge)
        _weightAges = New ClientList(Of Custom.WeightAge)
        _head2PiRAges = New ClientList(Of Custom.Head2PiRAge)
        _bmiAges = New ClientList(Of Custom.BMIAge)
        _weightHeights = New ClientList(Of Custom.WeightHeight)
        _weightGainWeeks = New ClientList(Of Custom.WeightGainWeek)
        ' This filtered list is a separate instance from _cReturnedFormulaList further down,
        ' though both hold cReturnedFormula, so filling one never fills the other; items reach
        ' this one only by being added to it directly.
        _cFilteredReturnedFormulaList = New ClientList(Of cReturnedFormula)
        ' Holds InterviewEvaluation items and is separate from the per-category interview lists
        ' set up near the end, such as _cInterviewChildList.
        _cInterviewList = New ClientList(Of InterviewEvaluation)
        ' Starts empty with no DeletedList partner in this constructor, unlike the paired
        ' collections that follow.
        _allcertifications = New ClientList(Of cCertification)
        ' Date.Now is read once, in local time and with the time of day, so the value is fixed at
        ' the moment of construction and does not advance; an object kept alive past midnight
        ' still holds the earlier day.
        _asOfDate = Date.Now
        ' Starts as False, so the participant reads as not adjunctively eligible until other code
        ' assigns this field.
        _isAdjunctivelyEligible = False
        ' In Visual Basic, Nothing gives the field its type's default value, which is a null
        ' reference only when the field is a reference or nullable type.
        _sogiEnabled = Nothing
        ' From here to the end the collections come in pairs of the same element type, and each
        ' member of a pair gets its own new instance.
        _cApplicationList = New ClientList(Of cApplication)
        _cApplicationDeletedList = New ClientList(Of cApplication)
        _cBloodWorkList = New ClientList(Of cBloodWork)
        _cBloodWorkDeletedList = New ClientList(Of cBloodWork)
        _cRiskHeaderList = New ClientList(Of cRiskHeader)
        _cRiskHeaderDeletedList = New ClientList(Of cRiskHeader)
        _cParticipantViolationList = New ClientList(Of cParticipantViolation)
        _cParticipantViolationDeletedList = New ClientList(Of cParticipantViolation)
        _cParticipantTypeList = New ClientList(Of cParticipantType)
        _cParticipantTypeDeletedList = New ClientList(Of cParticipantType)
        _cCommentList = New ClientList(Of cComment)
        _cCommentDeletedList = New ClientList(Of cComment)
        _cParticipantRetrievalList = New ClientList(Of cParticipantRetrieval)
        _cParticipantRetrievalDeletedList = New ClientList(Of cParticipantRetrieval)
        _cParticipantRaceList = New ClientList(Of cParticipantRace)
        _cParticipantRaceDeletedList = New ClientList(Of cParticipantRace)
        _cParticipantWaitlistList = New ClientList(Of cParticipantWaitlist)
        _cParticipantWaitlistDeletedList = New ClientList(Of cParticipantWaitlist)
        _cParticipantIncFamilyList = New ClientList(Of cParticipantIncFamily)
        _cParticipantIncFamilyDeletedList = New ClientList(Of cParticipantIncFamily)
        _cFIList = New ClientList(Of cFI)
        _cFIDeletedList = New ClientList(Of cFI)
        _cParticipantCarePlanList = New ClientList(Of cParticipantCarePlan)
        _cParticipantCarePlanDeletedList = New ClientList(Of cParticipantCarePlan)
        _cPregnancyList = New ClientList(Of cPregnancy)
        _cPregnancyDeletedList = New ClientList(Of cPregnancy)
        _cCompletedNtrEdList = New ClientList(Of cCompletedNtrEd)
        _cCompletedNtrEdDeletedList = New ClientList(Of cCompletedNtrEd)
        _cFCPNutritionEducationList = New ClientList(Of cFCPNutritionEducation)
        _cFCPNutritionEducationDeletedList = New ClientList(Of cFCPNutritionEducation)
        _cParticipantBenefitRestrictionList = New ClientList(Of cParticipantBenefitRestriction)
        _cParticipantBenefitRestrictionDeletedList = New ClientList(Of cParticipantBenefitRestriction)
        _cParticipantHearingList = New ClientList(Of cParticipantHearing)
        _cParticipantHearingDeletedList = New ClientList(Of cParticipantHearing)
        _cParticipantReferralList = New ClientList(Of cParticipantReferral)
        _cParticipantReferralDeletedList = New ClientList(Of cParticipantReferral)
        _cParticipantRXList = New ClientList(Of cParticipantRX)
        _cParticipantRXDeletedList = New ClientList(Of cParticipantRX)
        _cParticipantSanctionList = New ClientList(Of cParticipantSanction)
        _cParticipantSanctionDeletedList = New ClientList(Of cParticipantSanction)
        _cSerializedInventoryItemHistoryList = New ClientList(Of cSerializedInventoryItemHistory)
        _cSerializedInventoryItemHistoryDeletedList = New ClientList(Of cSerializedInventoryItemHistory)
        _cAdjunctEligibilityList = New ClientList(Of cAdjunctEligibility)
        _cAdjunctEligibilityDeletedList = New ClientList(Of cAdjunctEligibility)
        _cParticipantIdentityList = New ClientList(Of cParticipantIdentity)
        _cParticipantIdentityDeletedList = New ClientList(Of cParticipantIdentity)
        ' Independent of _cFilteredReturnedFormulaList set at the top even though the element type
        ' is the same.
        _cReturnedFormulaList = New ClientList(Of cReturnedFormula)
        _cReturnedFormulaDeletedList = New ClientList(Of cReturnedFormula)
        _cParticipantEBTIssuanceList = New ClientList(Of cParticipantEBTIssuance)
        _cParticipantEBTIssuanceDeletedList = New ClientList(Of cParticipantEBTIssuance)
        _cParticipantSurveyList = New ClientList(Of cParticipantSurvey)
        _cParticipantSurveyDeletedList = New ClientList(Of cParticipantSurvey)
        _cFMCheckBookList = New ClientList(Of cFMCheckBook)
        _cFMCheckBookDeletedList = New ClientList(Of cFMCheckBook)
        _cAnthroList = New ClientList(Of cAnthro)
        _cAnthroDeletedList = New ClientList(Of cAnthro)
        _cInterviewChildList = New ClientList(Of cInterviewChild)
        _cInterviewChildDeletedList = New ClientList(Of cInterviewChild)
        _cInterviewInfantList = New ClientList(Of cInterviewInfant)
        _cInterviewInfantDeletedList = New ClientList(Of cInterviewInfant)
        _cInterviewPPBFList = New ClientList(Of cInterviewPPBF)
        _cInterviewPPBFDeletedList = New ClientList(Of cInterviewPPBF)
        _cInterviewPregnantList = New ClientList(Of cInterviewPregnant)
        _cInterviewPregnantDeletedList = New ClientList(Of cInterviewPregnant)
        _cParticipantScannedDocumentList = New ClientList(Of cParticipantScannedDocument)
        _cParticipantScannedDocumentDeletedList = New ClientList(Of cParticipantScannedDocument)
        ' Last pair set up. Any collection field added to the class needs a line in this
        ' constructor too, or it stays Nothing until something assigns it.
        _cBreastfeedingList = New ClientList(Of cBreastfeeding)
        _cBreastfeedingDeletedList = New ClientList(Of cBreastfeeding)
    End Sub

    ''' <summary>
    ''' Like every property in this class, Overridable, so a derived class can replace both
    ''' accessors; the versions here only return and store the field, with no validation, change
    ''' tracking or events.
    ''' </summary>
    Public Overridable Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As System.Guid)
            _ID = value
        End Set
    End Property
    ''' <summary>
    ''' A plain Guid rather than a nullable one, so it can never hold Nothing, unlike MomPart_ID
    ''' further down.
    ''' </summary>
    Public Overridable Property FMem_ID() As System.Guid
        Get
            Return _FMem_ID
        End Get
        Set(ByVal value As System.Guid)
            _FMem_ID = value
        End Set
    End Property
    ''' <summary>
    ''' Stored exactly as given, with no trimming, case change or check against a set of codes;
    ''' Nothing is kept as Nothing.
    ''' </summary>
    Public Overridable Property SexCd() As String
        Get
            Return _SexCd
        End Get
        Set(ByVal value As String)
            _SexCd = value
        End Set
    End Property
    ''' <summary>
    ''' Three states: True, False or no value. Reading .Value when HasValue is False throws
    ''' InvalidOperationException, so callers test HasValue or use GetValueOrDefault, which returns
    ''' False for the no-value case.
    ''' </summary>
    Public Overridable Property HispanicIn() As System.Nullable(Of Boolean)
        Get
            Return _HispanicIn
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            _HispanicIn = value
        End Set
    End Property
    ''' <summary>
    ''' A plain Boolean, so unlike HispanicIn it cannot record an unknown state. Setting it does not
    ''' touch FosterChildDt or FosterChildChangeDt; those keep their own values.
    ''' </summary>
    Public Overridable Property FosterChildIn() As Boolean
        Get
            Return _FosterChildIn
        End Get
        Set(ByVal value As Boolean)
            _FosterChildIn = value
        End Set
    End Property
    ''' <summary>
    ''' The setter accepts any string, including Nothing; no list of allowed values is checked here.
    ''' </summary>
    Public Overridable Property FIIssuanceCd() As String
        Get
            Return _FIIssuanceCd
        End Get
        Set(ByVal value As String)
            _FIIssuanceCd = value
        End Set
    End Property
    Public Overridable Property FMEligibleIn() As Boolean
        Get
            Return _FMEligibleIn
        End Get
        Set(ByVal value As Boolean)
            _FMEligibleIn = value
        End Set
    End Property
    ''' <summary>
    ''' Nullable, so a participant can carry no link at all. MomFullName is a separate field: it is
    ''' not looked up from this ID and is not cleared when this ID is set to Nothing.
    ''' </summary>
    Public Overridable Property MomPart_ID() As System.Nullable(Of System.Guid)
        Get
            Return _MomPart_ID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
            _MomPart_ID = value
        End Set
    End Property
    Public Overridable Property MomFullName() As String
        Get
            Return _MomFullName
        End Get
        Set(ByVal value As String)
            _MomFullName = value
        End Set
    End Property
    Public Overridable Property MiscarriageIn() As System.Nullable(Of Boolean)
        Get
            Return _MiscarriageIn
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            _MiscarriageIn = value
        End Set
    End Property
    ''' <summary>
    ''' InsertStfpID, InsertDt, ModifyStfpID and ModifyDt are plain storage; nothing here stamps
    ''' them, so each keeps whatever value was last assigned.
    ''' </summary>
    Public Overridable Property InsertStfpID() As System.Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As System.Guid)
            _InsertStfpID = value
        End Set
    End Property
    ''' <summary>
    ''' A Date, not a DateTimeOffset, so unlike the date groups further down it carries no offset
    ''' from UTC.
    ''' </summary>
    Public Overridable Property InsertDt() As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As Date)
            _InsertDt = value
        End Set
    End Property
    Public Overridable Property ModifyStfpID() As System.Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal value As System.Guid)
            _ModifyStfpID = value
        End Set
    End Property
    Public Overridable Property ModifyDt() As Date
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As Date)
            _ModifyDt = value
        End Set
    End Property
    ''' <summary>
    ''' Independent of ChildCertificationDt and its companions; setting this flag neither fills nor
    ''' clears those dates.
    ''' </summary>
    Public Overridable Property ChildCertificationIn() As System.Nullable(Of Boolean)
        Get
            Return _ChildCertificationIn
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            _ChildCertificationIn = value
        End Set
    End Property
    ''' <summary>
    ''' First of a three-property group: FosterChildDt, FosterChildDtAsSaved and FosterChildDtDate
    ''' are stored separately and none updates another. A value of 23:30 with offset -05:00 is 04:30
    ''' of the next day in UTC, so a calendar date taken from it depends on which offset the caller
    ''' converts to.
    ''' </summary>
    Public Overridable Property FosterChildDt() As System.Nullable(Of DateTimeOffset)
        Get
            Return _FosterChildDt
        End Get
        Set(ByVal value As System.Nullable(Of DateTimeOffset))
            _FosterChildDt = value
        End Set
    End Property
    ''' <summary>
    ''' Setting FosterChildDt does not change this property, so the two can differ until a caller
    ''' copies one into the other.
    ''' </summary>
    Public Overridable Property FosterChildDtAsSaved() As System.Nullable(Of DateTimeOffset)
        Get
            Return _FosterChildDtAsSaved
        End Get
        Set(ByVal value As System.Nullable(Of DateTimeOffset))
            _FosterChildDtAsSaved = value
        End Set
    End Property
    ''' <summary>
    ''' A Nullable(Of Date) with no offset and not derived from FosterChildDt, so a caller that sets
    ''' only the DateTimeOffset leaves this value as it was.
    ''' </summary>
    Public Overridable Property FosterChildDtDate() As System.Nullable(Of Date)
        Get
            Return _FosterChildDtDate
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            _FosterChildDtDate = value
        End Set
    End Property
    ''' <summary>
    ''' Second group of three with the same shape: FosterChildChangeDt, its AsSaved form and its
    ''' Date form are stored independently.
    ''' </summary>
    Public Overridable Property FosterChildChangeDt() As System.Nullable(Of DateTimeOffset)
        Get
            Return _FosterChildChangeDt
        End Get
        Set(ByVal value As System.Nullable(Of DateTimeOffset))
            _FosterChildChangeDt = value
        End Set
    End Property
    ''' <summary>
    ''' Not refreshed when FosterChildChangeDt is set; it keeps its previous value until assigned
    ''' directly.
    ''' </summary>
    Public Overridable Property FosterChildChangeDtAsSaved() As System.Nullable(Of DateTimeOffset)
        Get
            Return _FosterChildChangeDtAsSaved
        End Get
        Set(ByVal value As System.Nullable(Of DateTimeOffset))
            _FosterChildChangeDtAsSaved = value
        End Set
    End Property
    Public Overridable Property FosterChildChangeDtDate() As System.Nullable(Of Date)
        Get
            Return _FosterChildChangeDtDate
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            _FosterChildChangeDtDate = value
        End Set
    End Property
    ''' <summary>
    ''' Third group of three; ChildCertificationDt, ChildCertificationDtAsSaved and
    ''' ChildCertificationDtDate are set one by one with no link between them.
    ''' </summary>
    Public Overridable Property ChildCertificationDt() As System.Nullable(Of DateTimeOffset)
        Get
            Return _ChildCertificationDt
        End Get
        Set(ByVal value As System.Nullable(Of DateTimeOffset))
            _ChildCertificationDt = value
        End Set
    End Property
    Public Overridable Property ChildCertificationDtAsSaved() As System.Nullable(Of DateTimeOffset)
        Get
            Return _ChildCertificationDtAsSaved
        End Get
        Set(ByVal value As System.Nullable(Of DateTimeOffset))
            _ChildCertificationDtAsSaved = value
        End Set
    End Property
    Public Overridable Property ChildCertificationDtDate() As System.Nullable(Of Date)
        Get
            Return _ChildCertificationDtDate
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            _ChildCertificationDtDate = value
        End Set
    End Property
    ''' <summary>
    ''' Fourth group of three: ExpectedBirthDt and its AsSaved and Date forms. Nothing here reads it
    ''' from cPregnancyList entries or writes it back to them.
    ''' </summary>
    Public Overridable Property ExpectedBirthDt() As System.Nullable(Of DateTimeOffset)
        Get
            Return _ExpectedBirthDt
        End Get
        Set(ByVal value As System.Nullable(Of DateTimeOffset))
            _ExpectedBirthDt = value
        End Set
    End Property
    Public Overridable Property ExpectedBirthDtAsSaved() As System.Nullable(Of DateTimeOffset)
        Get
            Return _ExpectedBirthDtAsSaved
        End Get
        Set(ByVal value As System.Nullable(Of DateTimeOffset))
            _ExpectedBirthDtAsSaved = value
        End Set
    End Property
    ''' <summary>
    ''' Holds only a calendar date, so it keeps no offset; if it is filled from ExpectedBirthDt, the
    ''' calendar day taken depends on the offset chosen for the conversion.
    ''' </summary>
    Public Overridable Property ExpectedBirthDtDate() As System.Nullable(Of Date)
        Get
            Return _ExpectedBirthDtDate
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            _ExpectedBirthDtDate = value
        End Set
    End Property
    ''' <summary>
    ''' OtherGender, OrientationCd and OtherOrientation are independent strings; setting
    ''' OrientationCd neither requires nor clears OtherOrientation.
    ''' </summary>
    Public Overridable Property OtherGender() As String
        Get
            Return _OtherGender
        End Get
        Set(ByVal value As String)
            _OtherGender = value
        End Set
    End Property
    Public Overridable Property OrientationCd() As String
        Get
            Return _OrientationCd
        End Get
        Set(ByVal value As String)
            _OrientationCd = value
        End Set
    End Property
    Public Overridable Property OtherOrientation() As String
        Get
            Return _OtherOrientation
        End Get
        Set(ByVal value As String)
            _OtherOrientation = value
        End Set
    End Property
    ''' <summary>
    ''' Nullable like HispanicIn and not tied to it or to cParticipantRaceList; nothing here keeps
    ''' these values in step.
    ''' </summary>
    Public Overridable Property MENAIn() As System.Nullable(Of Boolean)
        Get
            Return _MENAIn
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            _MENAIn = value
        End Set
    End Property

    ''' <summary>
    ''' The setter replaces the whole list object instead of copying items in, so code still holding
    ''' the previous list keeps editing a list this participant no longer refers to. Nothing is
    ''' accepted, after which the getter returns Nothing.
    ''' </summary>
    Public Overridable Property cApplicationList() As ClientList(Of cApplication)
        Get
            Return _cApplicationList
        End Get
        Set(ByVal value As ClientList(Of cApplication))
            _cApplicationList = value
        End Set
    End Property

    ''' <summary>
    ''' A separate instance from cApplicationList from construction on; moving an application
    ''' between the two means removing it from one and adding it to the other, since no code here
    ''' does that.
    ''' </summary>
    Public Overridable Property cApplicationDeletedList() As ClientList(Of cApplication)
        Get
            Return _cApplicationDeletedList
        End Get
        Set(ByVal value As ClientList(Of cApplication))
            _cApplicationDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands back the stored instance itself, not a copy, so items added through it land
    ''' directly in this participant's list.
    ''' </summary>
    Public Overridable Property cBloodWorkList() As ClientList(Of cBloodWork)
        Get
            Return _cBloodWorkList
        End Get
        Set(ByVal value As ClientList(Of cBloodWork))
            _cBloodWorkList = value
        End Set
    End Property

    ''' <summary>
    ''' Starts empty, so a count of zero here is the normal state for a participant that has just
    ''' been constructed.
    ''' </summary>
    Public Overridable Property cBloodWorkDeletedList() As ClientList(Of cBloodWork)
        Get
            Return _cBloodWorkDeletedList
        End Get
        Set(ByVal value As ClientList(Of cBloodWork))
            _cBloodWorkDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this list to a new ClientList does not carry over items from the old one; callers
    ''' that swap lists must move any items themselves.
    ''' </summary>
    Public Overridable Property cRiskHeaderList() As ClientList(Of cRiskHeader)
        Get
            Return _cRiskHeaderList
        End Get
        Set(ByVal value As ClientList(Of cRiskHeader))
            _cRiskHeaderList = value
        End Set
    End Property

    Public Overridable Property cRiskHeaderDeletedList() As ClientList(Of cRiskHeader)
        Get
            Return _cRiskHeaderDeletedList
        End Get
        Set(ByVal value As ClientList(Of cRiskHeader))
            _cRiskHeaderDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as the other pairs: the getter returns the stored list and the setter stores
    ''' whatever list it is given.
    ''' </summary>
    Public Overridable Property cParticipantViolationList() As ClientList(Of cParticipantViolation)
        Get
            Return _cParticipantViolationList
        End Get
        Set(ByVal value As ClientList(Of cParticipantViolation))
            _cParticipantViolationList = value
        End Set
    End Property

    Public Overridable Property cParticipantViolationDeletedList() As ClientList(Of cParticipantViolation)
        Get
            Return _cParticipantViolationDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantViolation))
            _cParticipantViolationDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' The two setters accept any list, so both members of this pair could be pointed at the same
    ''' instance, after which an edit through one shows through the other.
    ''' </summary>
    Public Overridable Property cParticipantTypeList() As ClientList(Of cParticipantType)
        Get
            Return _cParticipantTypeList
        End Get
        Set(ByVal value As ClientList(Of cParticipantType))
            _cParticipantTypeList = value
        End Set
    End Property

    Public Overridable Property cParticipantTypeDeletedList() As ClientList(Of cParticipantType)
        Get
            Return _cParticipantTypeDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantType))
            _cParticipantTypeDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Comments are held as cComment objects in an ordinary list; no ordering or uniqueness is
    ''' enforced here, so the same item can be added twice.
    ''' </summary>
    Public Overridable Property cCommentList() As ClientList(Of cComment)
        Get
            Return _cCommentList
        End Get
        Set(ByVal value As ClientList(Of cComment))
            _cCommentList = value
        End Set
    End Property

    Public Overridable Property cCommentDeletedList() As ClientList(Of cComment)
        Get
            Return _cCommentDeletedList
        End Get
        Set(ByVal value As ClientList(Of cComment))
            _cCommentDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing here fills this list on read; it stays empty until items are added or a filled list
    ''' is assigned.
    ''' </summary>
    Public Overridable Property cParticipantRetrievalList() As ClientList(Of cParticipantRetrieval)
        Get
            Return _cParticipantRetrievalList
        End Get
        Set(ByVal value As ClientList(Of cParticipantRetrieval))
            _cParticipantRetrievalList = value
        End Set
    End Property

    Public Overridable Property cParticipantRetrievalDeletedList() As ClientList(Of cParticipantRetrieval)
        Get
            Return _cParticipantRetrievalDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantRetrieval))
            _cParticipantRetrievalDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Race entries live in this list while HispanicIn and MENAIn are separate flags; setting
    ''' either flag leaves this list unchanged.
    ''' </summary>
    Public Overridable Property cParticipantRaceList() As ClientList(Of cParticipantRace)
        Get
            Return _cParticipantRaceList
        End Get
        Set(ByVal value As ClientList(Of cParticipantRace))
            _cParticipantRaceList = value
        End Set
    End Property

    Public Overridable Property cParticipantRaceDeletedList() As ClientList(Of cParticipantRace)
        Get
            Return _cParticipantRaceDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantRace))
            _cParticipantRaceDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Same live and deleted pairing as above; both start empty.
    ''' </summary>
    Public Overridable Property cParticipantWaitlistList() As ClientList(Of cParticipantWaitlist)
        Get
            Return _cParticipantWaitlistList
        End Get
        Set(ByVal value As ClientList(Of cParticipantWaitlist))
            _cParticipantWaitlistList = value
        End Set
    End Property

    Public Overridable Property cParticipantWaitlistDeletedList() As ClientList(Of cParticipantWaitlist)
        Get
            Return _cParticipantWaitlistDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantWaitlist))
            _cParticipantWaitlistDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing here means later reads get Nothing, so code that adds to this list after
    ''' such an assignment fails with a NullReferenceException.
    ''' </summary>
    Public Overridable Property cParticipantIncFamilyList() As ClientList(Of cParticipantIncFamily)
        Get
            Return _cParticipantIncFamilyList
        End Get
        Set(ByVal value As ClientList(Of cParticipantIncFamily))
            _cParticipantIncFamilyList = value
        End Set
    End Property

    Public Overridable Property cParticipantIncFamilyDeletedList() As ClientList(Of cParticipantIncFamily)
        Get
            Return _cParticipantIncFamilyDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantIncFamily))
            _cParticipantIncFamilyDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Holds cFI items; this list is independent of FIIssuanceCd, which is not updated when items
    ''' are added or removed.
    ''' </summary>
    Public Overridable Property cFIList() As ClientList(Of cFI)
        Get
            Return _cFIList
        End Get
        Set(ByVal value As ClientList(Of cFI))
            _cFIList = value
        End Set
    End Property

    Public Overridable Property cFIDeletedList() As ClientList(Of cFI)
        Get
            Return _cFIDeletedList
        End Get
        Set(ByVal value As ClientList(Of cFI))
            _cFIDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Replaced wholesale by the setter, like every collection property in this class.
    ''' </summary>
    Public Overridable Property cParticipantCarePlanList() As ClientList(Of cParticipantCarePlan)
        Get
            Return _cParticipantCarePlanList
        End Get
        Set(ByVal value As ClientList(Of cParticipantCarePlan))
            _cParticipantCarePlanList = value
        End Set
    End Property

    Public Overridable Property cParticipantCarePlanDeletedList() As ClientList(Of cParticipantCarePlan)
        Get
            Return _cParticipantCarePlanDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantCarePlan))
            _cParticipantCarePlanDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' ExpectedBirthDt above is stored apart from these entries, so adding or changing a pregnancy
    ''' here does not change it.
    ''' </summary>
    Public Overridable Property cPregnancyList() As ClientList(Of cPregnancy)
        Get
            Return _cPregnancyList
        End Get
        Set(ByVal value As ClientList(Of cPregnancy))
            _cPregnancyList = value
        End Set
    End Property

    Public Overridable Property cPregnancyDeletedList() As ClientList(Of cPregnancy)
        Get
            Return _cPregnancyDeletedList
        End Get
        Set(ByVal value As ClientList(Of cPregnancy))
            _cPregnancyDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Shares the constructor's starting state: an empty, non-shared instance.
    ''' </summary>
    Public Overridable Property cCompletedNtrEdList() As ClientList(Of cCompletedNtrEd)
        Get
            Return _cCompletedNtrEdList
        End Get
        Set(ByVal value As ClientList(Of cCompletedNtrEd))
            _cCompletedNtrEdList = value
        End Set
    End Property

    Public Overridable Property cCompletedNtrEdDeletedList() As ClientList(Of cCompletedNtrEd)
        Get
            Return _cCompletedNtrEdDeletedList
        End Get
        Set(ByVal value As ClientList(Of cCompletedNtrEd))
            _cCompletedNtrEdDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of cCompletedNtrEdList; an item added to one does not appear in the other.
    ''' </summary>
    Public Overridable Property cFCPNutritionEducationList() As ClientList(Of cFCPNutritionEducation)
        Get
            Return _cFCPNutritionEducationList
        End Get
        Set(ByVal value As ClientList(Of cFCPNutritionEducation))
            _cFCPNutritionEducationList = value
        End Set
    End Property

    Public Overridable Property cFCPNutritionEducationDeletedList() As ClientList(Of cFCPNutritionEducation)
        Get
            Return _cFCPNutritionEducationDeletedList
        End Get
        Set(ByVal value As ClientList(Of cFCPNutritionEducation))
            _cFCPNutritionEducationDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same instance on every read until the setter replaces it.
    ''' </summary>
    Public Overridable Property cParticipantBenefitRestrictionList() As ClientList(Of cParticipantBenefitRestriction)
        Get
            Return _cParticipantBenefitRestrictionList
        End Get
        Set(ByVal value As ClientList(Of cParticipantBenefitRestriction))
            _cParticipantBenefitRestrictionList = value
        End Set
    End Property

    Public Overridable Property cParticipantBenefitRestrictionDeletedList() As ClientList(Of cParticipantBenefitRestriction)
        Get
            Return _cParticipantBenefitRestrictionDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantBenefitRestriction))
            _cParticipantBenefitRestrictionDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' No validation on assignment; any ClientList of this element type, or Nothing, is stored as
    ''' given.
    ''' </summary>
    Public Overridable Property cParticipantHearingList() As ClientList(Of cParticipantHearing)
        Get
            Return _cParticipantHearingList
        End Get
        Set(ByVal value As ClientList(Of cParticipantHearing))
            _cParticipantHearingList = value
        End Set
    End Property

    Public Overridable Property cParticipantHearingDeletedList() As ClientList(Of cParticipantHearing)
        Get
            Return _cParticipantHearingDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantHearing))
            _cParticipantHearingDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same pairing as the lists above.
    ''' </summary>
    Public Overridable Property cParticipantReferralList() As ClientList(Of cParticipantReferral)
        Get
            Return _cParticipantReferralList
        End Get
        Set(ByVal value As ClientList(Of cParticipantReferral))
            _cParticipantReferralList = value
        End Set
    End Property

    Public Overridable Property cParticipantReferralDeletedList() As ClientList(Of cParticipantReferral)
        Get
            Return _cParticipantReferralDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantReferral))
            _cParticipantReferralDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Starts empty; the getter does not create a list on demand, so the constructor is what keeps
    ''' it non-Nothing.
    ''' </summary>
    Public Overridable Property cParticipantRXList() As ClientList(Of cParticipantRX)
        Get
            Return _cParticipantRXList
        End Get
        Set(ByVal value As ClientList(Of cParticipantRX))
            _cParticipantRXList = value
        End Set
    End Property

    Public Overridable Property cParticipantRXDeletedList() As ClientList(Of cParticipantRX)
        Get
            Return _cParticipantRXDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantRX))
            _cParticipantRXDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Adding a sanction here changes no other property of this participant, such as FMEligibleIn.
    ''' </summary>
    Public Overridable Property cParticipantSanctionList() As ClientList(Of cParticipantSanction)
        Get
            Return _cParticipantSanctionList
        End Get
        Set(ByVal value As ClientList(Of cParticipantSanction))
            _cParticipantSanctionList = value
        End Set
    End Property

    Public Overridable Property cParticipantSanctionDeletedList() As ClientList(Of cParticipantSanction)
        Get
            Return _cParticipantSanctionDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantSanction))
            _cParticipantSanctionDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Element type cSerializedInventoryItemHistory; stored and returned like every other
    ''' collection here.
    ''' </summary>
    Public Overridable Property cSerializedInventoryItemHistoryList() As ClientList(Of cSerializedInventoryItemHistory)
        Get
            Return _cSerializedInventoryItemHistoryList
        End Get
        Set(ByVal value As ClientList(Of cSerializedInventoryItemHistory))
            _cSerializedInventoryItemHistoryList = value
        End Set
    End Property

    Public Overridable Property cSerializedInventoryItemHistoryDeletedList() As ClientList(Of cSerializedInventoryItemHistory)
        Get
            Return _cSerializedInventoryItemHistoryDeletedList
        End Get
        Set(ByVal value As ClientList(Of cSerializedInventoryItemHistory))
            _cSerializedInventoryItemHistoryDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' This list and the _isAdjunctivelyEligible field set in the constructor are separate; adding
    ''' entries here does not change that field.
    ''' </summary>
    Public Overridable Property cAdjunctEligibilityList() As ClientList(Of cAdjunctEligibility)
        Get
            Return _cAdjunctEligibilityList
        End Get
        Set(ByVal value As ClientList(Of cAdjunctEligibility))
            _cAdjunctEligibilityList = value
        End Set
    End Property

    Public Overridable Property cAdjunctEligibilityDeletedList() As ClientList(Of cAdjunctEligibility)
        Get
            Return _cAdjunctEligibilityDeletedList
        End Get
        Set(ByVal value As ClientList(Of cAdjunctEligibility))
            _cAdjunctEligibilityDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Same live and deleted pairing; each list is its own instance.
    ''' </summary>
    Public Overridable Property cParticipantIdentityList() As ClientList(Of cParticipantIdentity)
        Get
            Return _cParticipantIdentityList
        End Get
        Set(ByVal value As ClientList(Of cParticipantIdentity))
            _cParticipantIdentityList = value
        End Set
    End Property

    Public Overridable Property cParticipantIdentityDeletedList() As ClientList(Of cParticipantIdentity)
        Get
            Return _cParticipantIdentityDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantIdentity))
            _cParticipantIdentityDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Separate from the filtered returned-formula list created at the top of the constructor, so
    ''' the two can hold different items of the same type.
    ''' </summary>
    Public Overridable Property cReturnedFormulaList() As ClientList(Of cReturnedFormula)
        Get
            Return _cReturnedFormulaList
        End Get
        Set(ByVal value As ClientList(Of cReturnedFormula))
            _cReturnedFormulaList = value
        End Set
    End Property

    Public Overridable Property cReturnedFormulaDeletedList() As ClientList(Of cReturnedFormula)
        Get
            Return _cReturnedFormulaDeletedList
        End Get
        Set(ByVal value As ClientList(Of cReturnedFormula))
            _cReturnedFormulaDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored reference, so callers can add or remove items without calling
    ''' the setter.
    ''' </summary>
    Public Overridable Property cParticipantEBTIssuanceList() As ClientList(Of cParticipantEBTIssuance)
        Get
            Return _cParticipantEBTIssuanceList
        End Get
        Set(ByVal value As ClientList(Of cParticipantEBTIssuance))
            _cParticipantEBTIssuanceList = value
        End Set
    End Property

    Public Overridable Property cParticipantEBTIssuanceDeletedList() As ClientList(Of cParticipantEBTIssuance)
        Get
            Return _cParticipantEBTIssuanceDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantEBTIssuance))
            _cParticipantEBTIssuanceDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Starts empty and is only filled by callers or by assigning a filled list.
    ''' </summary>
    Public Overridable Property cParticipantSurveyList() As ClientList(Of cParticipantSurvey)
        Get
            Return _cParticipantSurveyList
        End Get
        Set(ByVal value As ClientList(Of cParticipantSurvey))
            _cParticipantSurveyList = value
        End Set
    End Property

    Public Overridable Property cParticipantSurveyDeletedList() As ClientList(Of cParticipantSurvey)
        Get
            Return _cParticipantSurveyDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantSurvey))
            _cParticipantSurveyDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' FMEligibleIn is a separate flag and is not set or cleared by changes to this list.
    ''' </summary>
    Public Overridable Property cFMCheckBookList() As ClientList(Of cFMCheckBook)
        Get
            Return _cFMCheckBookList
        End Get
        Set(ByVal value As ClientList(Of cFMCheckBook))
            _cFMCheckBookList = value
        End Set
    End Property

    Public Overridable Property cFMCheckBookDeletedList() As ClientList(Of cFMCheckBook)
        Get
            Return _cFMCheckBookDeletedList
        End Get
        Set(ByVal value As ClientList(Of cFMCheckBook))
            _cFMCheckBookDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from the Custom height, weight and BMI lists built in the constructor; nothing
    ''' here fills those lists from these entries.
    ''' </summary>
    Public Overridable Property cAnthroList() As ClientList(Of cAnthro)
        Get
            Return _cAnthroList
        End Get
        Set(ByVal value As ClientList(Of cAnthro))
            _cAnthroList = value
        End Set
    End Property

    Public Overridable Property cAnthroDeletedList() As ClientList(Of cAnthro)
        Get
            Return _cAnthroDeletedList
        End Get
        Set(ByVal value As ClientList(Of cAnthro))
            _cAnthroDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Separate from the InterviewEvaluation list in _cInterviewList; the two are filled
    ''' independently.
    ''' </summary>
    Public Overridable Property cInterviewChildList() As ClientList(Of cInterviewChild)
        Get
            Return _cInterviewChildList
        End Get
        Set(ByVal value As ClientList(Of cInterviewChild))
            _cInterviewChildList = value
        End Set
    End Property

    Public Overridable Property cInterviewChildDeletedList() As ClientList(Of cInterviewChild)
        Get
            Return _cInterviewChildDeletedList
        End Get
        Set(ByVal value As ClientList(Of cInterviewChild))
            _cInterviewChildDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Same shape as cInterviewChildList, with cInterviewInfant items.
    ''' </summary>
    Public Overridable Property cInterviewInfantList() As ClientList(Of cInterviewInfant)
        Get
            Return _cInterviewInfantList
        End Get
        Set(ByVal value As ClientList(Of cInterviewInfant))
            _cInterviewInfantList = value
        End Set
    End Property

    ''' <summary>
    ''' Last property in this part of the class; like its partner, it stores the given list
    ''' unchanged, including Nothing.
    ''' </summary>
    Public Overridable Property cInterviewInfantDeletedList() As ClientList(Of cInterviewInfant)
        Get
            Return _cInterviewInfantDeletedList
        End Get
        Set(ByVal value As ClientList(Of cInterviewInfant))
            _cInterviewInfantDeletedList = value
        End Set
    End Property

End Class
