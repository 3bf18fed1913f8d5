' Participant business entity, serializable and marked for self-validation, that holds a client's
' own codes, flags and dates together with many child collections, each paired with a same-typed
' "Deleted" list. Birth-date data is not stored here but read and written through the family
' member supplied at construction. The derived read-only properties combine the participant type
' category, the birth date and system or code-table lookups to decide which demographic questions
' apply, whether gestational-age data shows in headers, and whether a prescription is allowed. The
' SOGI switch is read from a system parameter once per instance and then cached.
Imports TALMEBEX
Imports System.ComponentModel
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators


<Serializable()>
<HasSelfValidation()>
Partial Public Class cParticipant
    Inherits TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject

    Private Const NOT_APPLICABLE As String = "NA"

    ''' <summary>
    ''' Set by every constructor and never replaced in the shown code; BirthDt, BirthDtDate and
    ''' BirthDtAsSaved dereference it, so a participant built with Nothing throws when any of them
    ''' is read.
    ''' </summary>
    Private _familyMember As cFamilyMember
    Private _AdjustedAge As String
    Private _AdjustedAgeval As Boolean
    Private _heightAges As New ClientList(Of HeightAge)
    Private _weightAges As New ClientList(Of WeightAge)
    Private _head2PiRAges As New ClientList(Of Head2PiRAge)
    Private _bmiAges As New ClientList(Of BMIAge)
    Private _weightHeights As New ClientList(Of WeightHeight)
    Private _weightGainWeeks As New ClientList(Of WeightGainWeek)
    Private _isInterpreterNeeded As Boolean
    Private _AppointmentHistory As ClientList(Of cAppointmentHistoryReadOnly)
    Private _familyClinicId As Guid
    Private _clinicId As Guid
    Private _selectedForCopying As Boolean
    Private _cFilteredReturnedFormulaList As New ClientList(Of cReturnedFormula)
    Private _infweightages As ClientList(Of WeightAge)
    Private _infHeightAge As ClientList(Of HeightAge)
    Private _infWeightHeight As ClientList(Of WeightHeight)
    Private _infHeadcirc As ClientList(Of Head2PiRAge)
    Private _childWtAge As ClientList(Of WeightAge)
    Private _childHtAge As ClientList(Of HeightAge)
    Private _childwtht As ClientList(Of WeightHeight)
    Private _childBMI As ClientList(Of BMIAge)
    Private _cInterviewList As New ClientList(Of InterviewEvaluation)
    Private _allcertifications As New ClientList(Of cCertification)
    Private _bfLevelCd As String
    Private _isEbt As Boolean
    Private _noFoodBenefits As Boolean
    ''' <summary>
    ''' Evaluated when the object is constructed, so it holds the creation moment and does not move
    ''' forward on later reads.
    ''' </summary>
    Private _asOfDate As Date = Date.Now
    Private _isAdjunctivelyEligible As Boolean = False
    Private _foodRuleService As FoodRuleController.Interface.Services.IFoodRuleService
    Private _displaycategory As String
    Private _multiples As Boolean
    Private _includePending As Boolean
    Private _totalPartINCount As Integer
    Private _previousMilestoneFoodPackageRX As cParticipantRX
    ''' <summary>
    ''' Tri-state cache for SOGIEnabled: Nothing means the system parameter has not been read yet,
    ''' and True or False is the remembered answer.
    ''' </summary>
    Private _sogiEnabled? As Boolean = Nothing
    Private _ID As Guid
    Private _FMem_ID As Guid
    Private _SexCd As String
    Private _HispanicIn As Boolean?
    Private _FosterChildIn As Boolean
    Private _FIIssuanceCd As String
    Private _FMEligibleIn As Boolean
    Private _MomPart_ID As Guid?
    Private _MomFullName As String
    Private _MiscarriageIn As Boolean?
    Private _InsertStfpID As Guid
    Private _InsertDt As Date
    Private _ModifyStfpID As Guid
    Private _ModifyDt As Date
    Private _ChildCertificationIn As Boolean?
    Private _FosterChildDt As DateTimeOffset?
    Private _FosterChildDtAsSaved As DateTimeOffset?
    Private _FosterChildDtDate As Date?
    Private _FosterChildChangeDt As DateTimeOffset?
    Private _FosterChildChangeDtAsSaved As DateTimeOffset?
    Private _FosterChildChangeDtDate As Date?
    Private _ChildCertificationDt As DateTimeOffset?
    Private _ChildCertificationDtAsSaved As DateTimeOffset?
    Private _ChildCertificationDtDate As Date?
    Private _ExpectedBirthDt As DateTimeOffset?
    Private _ExpectedBirthDtAsSaved As DateTimeOffset?
    Private _ExpectedBirthDtDate As Date?
    Private _OtherGender As String
    Private _OrientationCd As String
    Private _OtherOrientation As String
    Private _MENAIn As Boolean?
    ''' <summary>
    ''' Every child collection below starts empty and has a companion list of the same element type
    ''' whose name ends in DeletedList; the two are kept as separate instances.
    ''' </summary>
    Private _cApplicationList As New ClientList(Of cApplication)
    Private _cApplicationDeletedList As New ClientList(Of cApplication)
    Private _cBloodWorkList As New ClientList(Of cBloodWork)
    Private _cBloodWorkDeletedList As New ClientList(Of cBloodWork)
    Private _cRiskHeaderList As New ClientList(Of cRiskHeader)
    Private _cRiskHeaderDeletedList As New ClientList(Of cRiskHeader)
    Private _cParticipantViolationList As New ClientList(Of cParticipantViolation)
    Private _cParticipantViolationDeletedList As New ClientList(Of cParticipantViolation)
    Private _cParticipantTypeList As New ClientList(Of cParticipantType)
    Private _cParticipantTypeDeletedList As New ClientList(Of cParticipantType)
    Private _cCommentList As New ClientList(Of cComment)
    Private _cCommentDeletedList As New ClientList(Of cComment)
    Private _cParticipantRetrievalList As New ClientList(Of cParticipantRetrieval)
    Private _cParticipantRetrievalDeletedList As New ClientList(Of cParticipantRetrieval)
    Private _cParticipantRaceList As New ClientList(Of cParticipantRace)
    Private _cParticipantRaceDeletedList As New ClientList(Of cParticipantRace)
    Private _cParticipantWaitlistList As New ClientList(Of cParticipantWaitlist)
    Private _cParticipantWaitlistDeletedList As New ClientList(Of cParticipantWaitlist)
    Private _cParticipantIncFamilyList As New ClientList(Of cParticipantIncFamily)
    Private _cParticipantIncFamilyDeletedList As New ClientList(Of cParticipantIncFamily)
    Private _cFIList As New ClientList(Of cFI)
    Private _cFIDeletedList As New ClientList(Of cFI)
    Private _cParticipantCarePlanList As New ClientList(Of cParticipantCarePlan)
    Private _cParticipantCarePlanDeletedList As New ClientList(Of cParticipantCarePlan)
    Private _cPregnancyList As New ClientList(Of cPregnancy)
    Private _cPregnancyDeletedList As New ClientList(Of cPregnancy)
    Private _cCompletedNtrEdList As New ClientList(Of cCompletedNtrEd)
    Private _cCompletedNtrEdDeletedList As New ClientList(Of cCompletedNtrEd)
    Private _cFCPNutritionEducationList As New ClientList(Of cFCPNutritionEducation)
    Private _cFCPNutritionEducationDeletedList As New ClientList(Of cFCPNutritionEducation)
    Private _cParticipantBenefitRestrictionList As New ClientList(Of cParticipantBenefitRestriction)
    Private _cParticipantBenefitRestrictionDeletedList As New ClientList(Of cParticipantBenefitRestriction)
    Private _cParticipantHearingList As New ClientList(Of cParticipantHearing)
    Private _cParticipantHearingDeletedList As New ClientList(Of cParticipantHearing)
    Private _cParticipantReferralList As New ClientList(Of cParticipantReferral)
    Private _cParticipantReferralDeletedList As New ClientList(Of cParticipantReferral)
    Private _cParticipantRXList As New ClientList(Of cParticipantRX)
    Private _cParticipantRXDeletedList As New ClientList(Of cParticipantRX)
    Private _cParticipantSanctionList As New ClientList(Of cParticipantSanction)
    Private _cParticipantSanctionDeletedList As New ClientList(Of cParticipantSanction)
    Private _cSerializedInventoryItemHistoryList As New ClientList(Of cSerializedInventoryItemHistory)
    Private _cSerializedInventoryItemHistoryDeletedList As New ClientList(Of cSerializedInventoryItemHistory)
    Private _cAdjunctEligibilityList As New ClientList(Of cAdjunctEligibility)
    Private _cAdjunctEligibilityDeletedList As New ClientList(Of cAdjunctEligibility)
    Private _cParticipantIdentityList As New ClientList(Of cParticipantIdentity)
    Private _cParticipantIdentityDeletedList As New ClientList(Of cParticipantIdentity)
    Private _cReturnedFormulaList As New ClientList(Of cReturnedFormula)
    Private _cReturnedFormulaDeletedList As New ClientList(Of cReturnedFormula)
    Private _cParticipantEBTIssuanceList As New ClientList(Of cParticipantEBTIssuance)
    Private _cParticipantEBTIssuanceDeletedList As New ClientList(Of cParticipantEBTIssuance)
    Private _cParticipantSurveyList As New ClientList(Of cParticipantSurvey)
    Private _cParticipantSurveyDeletedList As New ClientList(Of cParticipantSurvey)
    Private _cFMCheckBookList As New ClientList(Of cFMCheckBook)
    Private _cFMCheckBookDeletedList As New ClientList(Of cFMCheckBook)
    Private _cAnthroList As New ClientList(Of cAnthro)
    Private _cAnthroDeletedList As New ClientList(Of cAnthro)
    Private _cInterviewChildList As New ClientList(Of cInterviewChild)
    Private _cInterviewChildDeletedList As New ClientList(Of cInterviewChild)
    Private _cInterviewInfantList As New ClientList(Of cInterviewInfant)
    Private _cInterviewInfantDeletedList As New ClientList(Of cInterviewInfant)
    Private _cInterviewPPBFList As New ClientList(Of cInterviewPPBF)
    Private _cInterviewPPBFDeletedList As New ClientList(Of cInterviewPPBF)
    Private _cInterviewPregnantList As New ClientList(Of cInterviewPregnant)
    Private _cInterviewPregnantDeletedList As New ClientList(Of cInterviewPregnant)
    Private _cParticipantScannedDocumentList As New ClientList(Of cParticipantScannedDocument)
    Private _cParticipantScannedDocumentDeletedList As New ClientList(Of cParticipantScannedDocument)
    Private _cBreastfeedingList As New ClientList(Of cBreastfeeding)
    Private _cBreastfeedingDeletedList As New ClientList(Of cBreastfeeding)

    ''' <summary>
    ''' Only stores the family member reference; the participant's own ID and family-member key keep
    ''' their default values.
    ''' </summary>
    Public Sub New(ByVal familyMember As cFamilyMember)
        _familyMember = familyMember
    End Sub

    ''' <summary>
    ''' Chains to the single-argument constructor first, so the family member is stored before the
    ''' new keys are derived from it.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal familyMember As cFamilyMember)
        Me.New(familyMember)

        ' For a new record a fresh Guid becomes this participant's ID and _FMem_ID copies the
        ' family member's ID; when isNew is False both keys are left at their defaults, and
        ' passing Nothing with isNew True fails on familyMember.ID.
        If isNew Then
            _ID = Guid.NewGuid
            _FMem_ID = familyMember.ID
        End If
    End Sub

#Region "Properties"

    Public ReadOnly Property SOGIEnabled As Boolean
        Get
            ' The parameter service is called only on the first read; later reads return the
            ' cached value, so a change to the ClinicServices.SOGI parameter is not seen by an
            ' existing instance.
            If _sogiEnabled Is Nothing Then
                Dim parameter = (New SystemParameterController.Services.SystemParameterService).GetSystemParameter("ClinicServices.SOGI")
                ' The setting counts as enabled only when the parameter's character value matches
                ' "YES" through IsEqual; any other value caches False.
                _sogiEnabled = parameter.CharacterValue.IsEqual("YES")
            End If
            Return _sogiEnabled.Value
        End Get
    End Property

    ''' <summary>
    ''' Plain stored dependency with no default: it stays Nothing until a caller assigns it, and
    ''' being Overridable lets a subclass supply its own.
    ''' </summary>
    Public Overridable Property FoodRuleService As FoodRuleController.Interface.Services.IFoodRuleService
        Get
            Return _foodRuleService
        End Get
        Set(ByVal value As FoodRuleController.Interface.Services.IFoodRuleService)
            _foodRuleService = value
        End Set
    End Property

    ''' <summary>
    ''' Descriptors of tracked properties, whose Name keys their OriginalValues entries.
    ''' </summary>
    Public Shared ReadOnly BirthDtProperty As System.Reflection.PropertyInfo = GetType(cParticipant).GetProperty("BirthDt")
    Public Shared ReadOnly ExpectedBirthDtProperty As System.Reflection.PropertyInfo = GetType(cParticipant).GetProperty("ExpectedBirthDt")

    ' these properties are delegated to the family member
    Public Property BirthDt() As DateTimeOffset?
        Get
            ' Getter and setter pass straight through, so the participant and its family member
            ' share one birth date and a write here is a write to the family member.
            Return _familyMember.BirthDt
        End Get
        Set(ByVal value As DateTimeOffset?)
            _familyMember.BirthDt = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only pass-through to the family member's date-only form of the birth date.
    ''' </summary>
    Public ReadOnly Property BirthDtDate() As Date?
        Get
            Return _familyMember.BirthDtDate
        End Get

    End Property

    ''' <summary>
    ''' Read-only pass-through to the family member's saved birth date, which SexOtherNeeded and
    ''' OrientationNeeded prefer over the current value.
    ''' </summary>
    Public ReadOnly Property BirthDtAsSaved() As DateTimeOffset?
        Get
            Return _familyMember.BirthDtAsSaved
        End Get

    End Property

    Public Property NoFoodBenefits As Boolean
        Get
            Return _noFoodBenefits
        End Get
        Set(ByVal value As Boolean)
            _noFoodBenefits = value
        End Set
    End Property

    Public Property SexCode As String
        Get
            Return _SexCd
        End Get
        Set(ByVal value As String)
            ' Assigning any code other than "O" discards free-text OtherGender, so other-gender
            ' text cannot outlive the code that allows it; reassigning "O" keeps the existing
            ' text.
            _SexCd = value
            If Not _SexCd.IsEqual("O") AndAlso Not String.IsNullOrWhiteSpace(_OtherGender) Then
                _OtherGender = Nothing
            End If
        End Set
    End Property

    Public Property OrientationCode As String
        Get
            Return _OrientationCd
        End Get
        Set(ByVal value As String)
            ' Same pattern as SexCode: any orientation other than "SOME" clears OtherOrientation,
            ' while "SOME" leaves it in place.
            _OrientationCd = value
            If Not _OrientationCd.IsEqual("SOME") AndAlso Not String.IsNullOrWhiteSpace(_OtherOrientation) Then
                _OtherOrientation = Nothing
            End If
        End Set
    End Property

    Public ReadOnly Property SexOtherNeeded As Boolean
        Get
            Dim category As String = CurrentParticipantType?.Category
            ' The saved birth date wins; the current BirthDt is used only when nothing has been
            ' saved yet.
            Dim birthDate As Date? = BirthDtAsSaved.GetDateOnly()
            If Not birthDate.HasValue Then
                birthDate = BirthDt.GetDateOnly()
            End If
            ' Passes when no birth date is known or the participant is older than five years: born
            ' six years ago, AddYears(5) lands a year ago, before today, so it passes; born
            ' exactly five years ago today, AddYears(5) equals today, which is not earlier, so it
            ' fails.
            If Not birthDate.HasValue OrElse birthDate.Value.AddYears(5) < Date.Now.Date Then
                If Not category.IsEqual("I") AndAlso Not category.IsEqual("C") Then
                    ' Categories "I" and "C" never need the field; for others the answer comes
                    ' from the first participant in the family member's list having sex code "O",
                    ' not from this instance's own code.
                    Return FamilyMember.cParticipantList(0).SexCd.IsEqual("O")
                End If
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property OrientationOtherNeeded As Boolean
        Get
            ' True exactly for the "SOME" code, the same value for which the OrientationCode
            ' setter keeps OtherOrientation.
            Return OrientationCd.IsEqual("SOME")
        End Get
    End Property

    Public ReadOnly Property OrientationNeeded As Boolean
        Get
            Dim category As String = CurrentParticipantType?.Category
            Dim birthDate As Date? = BirthDtAsSaved.GetDateOnly()
            If Not birthDate.HasValue Then
                birthDate = BirthDt.GetDateOnly()
            End If
            ' Uses the same age gate as SexOtherNeeded: unknown birth date, or five years old
            ' counted strictly past today.
            If Not birthDate.HasValue OrElse birthDate.Value.AddYears(5) < Date.Now.Date Then
                ' Any category other than "I" or "C" needs orientation, regardless of sex code;
                ' failing either the age gate or the category check falls through to False.
                If Not category.IsEqual("I") Then
                    Return Not category.IsEqual("C")
                End If
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property DisplayGAAInHeaders As Boolean
        Get
            ' Starts False and is only ever set True, so a missing birth anthro record or an unset
            ' PrematureIn flag yields False.
            Dim display As Boolean
            If CurrentBirthAnthro IsNot Nothing Then
                If CurrentBirthAnthro.PrematureIn.HasValue Then
                    ' All of these must hold: premature recorded as True, under 24 months, and
                    ' infant or child; a premature participant aged 24 months or more gets False.
                    If CurrentBirthAnthro.PrematureIn.Value AndAlso IsUnder24MonthsOld Then
                        If IsInfant OrElse IsChild Then
                            display = True
                        End If
                    End If
                End If
            End If
            Return display
        End Get
    End Property

    Public ReadOnly Property isAllowedRxIn As Boolean
        Get
            Dim allowed As Boolean = True
            Dim codeService As New CodeController.Services.CodeService
            ' The participant's breastfeeding description is compared with the code-table 34
            ' descriptions for "EXCL" and "PRIM", so a match on either blocks the prescription;
            ' because Or does not short-circuit, both lookups run on every read, and the
            ' comparison is by description text rather than by code.
            If BreastfeedingDescription = codeService.GetCodeDescription(34, "EXCL") Or BreastfeedingDescription = codeService.GetCodeDescription(34, "PRIM") Then
                allowed = False
            End If
            Return allowed
        End Get
    End Property

    ''' <summary>
    ''' Overridable; the setter swaps the whole list instance, so code holding the previous list no
    ''' longer sees what this property returns.
    ''' </summary>
    Public Overridable Property InterviewList As ClientList(Of InterviewEvaluation)
        Get
            Return _cInterviewList
        End Get
        Set(ByVal value As ClientList(Of InterviewEvaluation))
            _cInterviewList = value
        End Set
    End Property

    Public Overridable ReadOnly Property InitialCertificationStartDate As String
        Get
            Dim startDate As String = String.Empty
            ' The result depends on the order SortedCertificationList produces: its last entry's
            ' StartDtstring is returned.
            Dim certifications As ClientList(Of cCertification) = SortedCertificationList
            ' With no certifications the property returns an empty string rather than Nothing.
            If certifications.Count > 0 Then
                startDate = certifications.Last().StartDtstring
            End If
            Return startDate
        End Get
    End Property

#End Region

End Class
