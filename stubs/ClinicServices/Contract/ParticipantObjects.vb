' Stand-in for the clinic web service: data contract of a participant and its records.
Imports TALMEBEX.Services.Base.BusinessObjects

Namespace TALMEBEX.Services.ClinicServices.BusinessObjects

    ''' <summary>
    ''' Plain data classes that inherit WICBusinessObject and hold only auto-properties, with no
    ''' methods, validation or derived values. Participant is the root and holds each kind of child
    ''' record in paired array properties, a List and a matching DeletedList. Some children nest
    ''' further the same way: Application holds ParticipantStatus and Certification, Certification
    ''' holds CertificationTermination, and RiskHeader, CompletedNtrEd, ParticipantIdentity and
    ''' ParticipantSurvey hold their own detail records. Each array starts as an empty array rather
    ''' than Nothing, so a newly built object can be looped over without a null check until a caller
    ''' assigns Nothing.
    ''' </summary>
    Public Class Participant
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property FMem_ID As Guid
        Public Property SexCd As String
        Public Property HispanicIn As Boolean?
        Public Property FosterChildIn As Boolean
        Public Property FIIssuanceCd As String
        Public Property FMEligibleIn As Boolean
        Public Property MomPart_ID As Guid?
        Public Property MomFullName As String
        Public Property MiscarriageIn As Boolean?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property ChildCertificationIn As Boolean?
        Public Property FosterChildDt As DateTimeOffset?
        Public Property FosterChildChangeDt As DateTimeOffset?
        Public Property ChildCertificationDt As DateTimeOffset?
        Public Property ExpectedBirthDt As DateTimeOffset?
        Public Property OtherGender As String
        Public Property OrientationCd As String
        Public Property OtherOrientation As String
        Public Property MENAIn As Boolean?
        Public Property ApplicationList As Application() = {}
        Public Property ApplicationDeletedList As Application() = {}
        Public Property BloodWorkList As BloodWork() = {}
        Public Property BloodWorkDeletedList As BloodWork() = {}
        Public Property RiskHeaderList As RiskHeader() = {}
        Public Property RiskHeaderDeletedList As RiskHeader() = {}
        Public Property ParticipantViolationList As ParticipantViolation() = {}
        Public Property ParticipantViolationDeletedList As ParticipantViolation() = {}
        Public Property ParticipantTypeList As ParticipantType() = {}
        Public Property ParticipantTypeDeletedList As ParticipantType() = {}
        Public Property CommentList As Comment() = {}
        Public Property CommentDeletedList As Comment() = {}
        Public Property ParticipantRetrievalList As ParticipantRetrieval() = {}
        Public Property ParticipantRetrievalDeletedList As ParticipantRetrieval() = {}
        Public Property ParticipantRaceList As ParticipantRace() = {}
        Public Property ParticipantRaceDeletedList As ParticipantRace() = {}
        Public Property ParticipantWaitlistList As ParticipantWaitlist() = {}
        Public Property ParticipantWaitlistDeletedList As ParticipantWaitlist() = {}
        Public Property ParticipantIncFamilyList As ParticipantIncFamily() = {}
        Public Property ParticipantIncFamilyDeletedList As ParticipantIncFamily() = {}
        Public Property FIList As FI() = {}
        Public Property FIDeletedList As FI() = {}
        Public Property ParticipantCarePlanList As ParticipantCarePlan() = {}
        Public Property ParticipantCarePlanDeletedList As ParticipantCarePlan() = {}
        Public Property PregnancyList As Pregnancy() = {}
        Public Property PregnancyDeletedList As Pregnancy() = {}
        Public Property CompletedNtrEdList As CompletedNtrEd() = {}
        Public Property CompletedNtrEdDeletedList As CompletedNtrEd() = {}
        Public Property FCPNutritionEducationList As FCPNutritionEducation() = {}
        Public Property FCPNutritionEducationDeletedList As FCPNutritionEducation() = {}
        Public Property ParticipantBenefitRestrictionList As ParticipantBenefitRestriction() = {}
        Public Property ParticipantBenefitRestrictionDeletedList As ParticipantBenefitRestriction() = {}
        Public Property ParticipantHearingList As ParticipantHearing() = {}
        Public Property ParticipantHearingDeletedList As ParticipantHearing() = {}
        Public Property ParticipantReferralList As ParticipantReferral() = {}
        Public Property ParticipantReferralDeletedList As ParticipantReferral() = {}
        Public Property ParticipantRXList As ParticipantRx() = {}
        Public Property ParticipantRXDeletedList As ParticipantRx() = {}
        Public Property ParticipantSanctionList As ParticipantSanction() = {}
        Public Property ParticipantSanctionDeletedList As ParticipantSanction() = {}
        Public Property SerializedInventoryItemHistoryList As SerializedInventoryItemHistory() = {}
        Public Property SerializedInventoryItemHistoryDeletedList As SerializedInventoryItemHistory() = {}
        Public Property AdjunctEligibilityList As AdjunctEligibility() = {}
        Public Property AdjunctEligibilityDeletedList As AdjunctEligibility() = {}
        Public Property ParticipantIdentityList As ParticipantIdentity() = {}
        Public Property ParticipantIdentityDeletedList As ParticipantIdentity() = {}
        Public Property ReturnedFormulaList As ReturnedFormula() = {}
        Public Property ReturnedFormulaDeletedList As ReturnedFormula() = {}
        Public Property ParticipantEBTIssuanceList As ParticipantEBTIssuance() = {}
        Public Property ParticipantEBTIssuanceDeletedList As ParticipantEBTIssuance() = {}
        Public Property ParticipantSurveyList As ParticipantSurvey() = {}
        Public Property ParticipantSurveyDeletedList As ParticipantSurvey() = {}
        Public Property FMCheckBookList As FMCheckBook() = {}
        Public Property FMCheckBookDeletedList As FMCheckBook() = {}
        Public Property AnthroList As Anthro() = {}
        Public Property AnthroDeletedList As Anthro() = {}
        Public Property InterviewChildList As InterviewChild() = {}
        Public Property InterviewChildDeletedList As InterviewChild() = {}
        Public Property InterviewInfantList As InterviewInfant() = {}
        Public Property InterviewInfantDeletedList As InterviewInfant() = {}
        Public Property InterviewPPBFList As InterviewPPBF() = {}
        Public Property InterviewPPBFDeletedList As InterviewPPBF() = {}
        Public Property InterviewPregnantList As InterviewPregnant() = {}
        Public Property InterviewPregnantDeletedList As InterviewPregnant() = {}
        Public Property ParticipantScannedDocumentList As ParticipantScannedDocument() = {}
        Public Property ParticipantScannedDocumentDeletedList As ParticipantScannedDocument() = {}
        Public Property BreastfeedingList As Breastfeeding() = {}
        Public Property BreastfeedingDeletedList As Breastfeeding() = {}
    End Class

    Public Class Application
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property ApplicationTypeCd As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property ApplicationDt As DateTimeOffset
        Public Property VOCLastCertBegDt As DateTimeOffset?
        Public Property VOCLastCertEndDt As DateTimeOffset?
        Public Property VOCBenefitStartDt As DateTimeOffset?
        Public Property VOCBenefitEndDt As DateTimeOffset?
        Public Property ApplicationEndDt As DateTimeOffset?
        Public Property ParticipantStatusList As ParticipantStatus() = {}
        Public Property ParticipantStatusDeletedList As ParticipantStatus() = {}
        Public Property CertificationList As Certification() = {}
        Public Property CertificationDeletedList As Certification() = {}
    End Class

    Public Class ParticipantStatus
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property App_ID As Guid
        Public Property WICStatusCd As String
        Public Property ChangeReasonCd As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property RecordedDt As DateTimeOffset
    End Class

    Public Class Certification
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property StartDt As DateTimeOffset
        Public Property CategoricalEligibilityEndDt As DateTimeOffset
        Public Property ApplicationTypeCd As String
        Public Property App_ID As Guid
        Public Property SI_ID As Guid?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property CertificationEndDt As DateTimeOffset
        Public Property OriginalCEDt As DateTimeOffset
        Public Property CertificationTerminationList As CertificationTermination() = {}
        Public Property CertificationTerminationDeletedList As CertificationTermination() = {}
    End Class

    Public Class CertificationTermination
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Cert_ID As Guid
        Public Property CertTermReasonCd As String
        Public Property RecordedDt As DateTimeOffset
        Public Property EffectiveDt As DateTimeOffset
        Public Property Stfp_ID As Guid?
        Public Property ReinstateReasonCd As String
        Public Property ReinstateDt As DateTimeOffset?
        Public Property ReinstateStfpID As Guid?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class BloodWork
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property Hemoglobin As Decimal?
        Public Property Hematocrit As Decimal?
        Public Property NoTestPerformedCd As String
        Public Property LeadTestinLastYearCd As String
        Public Property RecordedDt As DateTimeOffset
        Public Property LeadLevelHighCd As String
        Public Property LeadLevel As Decimal?
        Public Property DeferredResultsIn As Boolean
        Public Property BloodWorkTakenIn As Boolean
        Public Property Notes As String
        Public Property AltitudeCd As String
        Public Property PacksPerDayCd As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property CollectionDt As DateTimeOffset?
    End Class

    Public Class RiskHeader
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property HighRiskIn As Boolean
        Public Property Part_ID As Guid
        Public Property MoreAssessmentIn As Boolean
        Public Property HRResolvedIn As Boolean
        Public Property HRResolvedStfpID As Guid?
        Public Property Cert_ID As Guid?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property RecordedDt As DateTimeOffset
        Public Property HRResolvedDt As DateTimeOffset?
        Public Property UpdateDt As Date?
        Public Property UpdateStfpID As Guid?
        Public Property RiskDetList As RiskDet() = {}
        Public Property RiskDetDeletedList As RiskDet() = {}
    End Class

    Public Class RiskDet
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property ParticipantRiskCd As String
        Public Property ParticipantRiskPrtyNr As Short?
        Public Property ManuallyEnteredIn As Boolean
        Public Property RskH_ID As Guid
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property CopiedFromPreviousIn As Boolean?
    End Class

    Public Class ParticipantViolation
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property ViolationTypeCd As String
        Public Property Details As String
        Public Property SI_ID As Guid?
        Public Property ViolationDt As DateTimeOffset
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class ParticipantType
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property ParticipantTypeCD As String
        Public Property RecordedDt As DateTimeOffset
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class Comment
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property CommentText As String
        Public Property AlertIn As Boolean
        Public Property EffectiveDt As DateTimeOffset
        Public Property StaffFullNm As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property AlertExpireDt As DateTimeOffset?
    End Class

    Public Class ParticipantRetrieval
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property FFFamilyID As Integer
        Public Property FFClinicID As Integer
        Public Property FFLocalAgencyID As Short
        Public Property PGFullName As String
        Public Property EBTCardNr As Decimal?
        Public Property EndDt As DateTimeOffset
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class ParticipantRace
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property RaceCd As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class ParticipantWaitlist
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property ExpectedPriorityNr As Byte
        Public Property EffectiveDt As DateTimeOffset
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class ParticipantIncFamily
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property IncF_ID As Guid
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class ParticipantCarePlan
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property SSystemSupplied As String
        Public Property SUserSupplied As String
        Public Property OSystemSupplied As String
        Public Property OUserSupplied As String
        Public Property ASystemSupplied As String
        Public Property AUserSupplied As String
        Public Property PUserSupplied As String
        Public Property Goal1 As String
        Public Property Goal2 As String
        Public Property Goal3 As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property CounselingPoint As String
        Public Property Pamphlet As String
        Public Property Referral As String
        Public Property RecordedDt As DateTimeOffset
        Public Property CEUserSupplied As String
    End Class

    Public Class CompletedNtrEd
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property HighRiskFollowUpIn As Boolean
        Public Property RefusedIn As Boolean
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property LA_ID As Guid
        Public Property RecordedDt As DateTimeOffset
        Public Property ParticipantCounselingPointList As ParticipantCounselingPoint() = {}
        Public Property ParticipantCounselingPointDeletedList As ParticipantCounselingPoint() = {}
        Public Property ParticipantPamphletList As ParticipantPamphlet() = {}
        Public Property ParticipantPamphletDeletedList As ParticipantPamphlet() = {}
    End Class

    Public Class ParticipantCounselingPoint
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property CNE_ID As Guid
        Public Property NECP_ID As Guid
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class ParticipantPamphlet
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property CNE_ID As Guid
        Public Property NEP_ID As Guid
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class FCPNutritionEducation
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property FCP_ID As Guid
        Public Property Part_ID As Guid
        Public Property ParticipantTypeCd As String
        Public Property InsertDt As Date
        Public Property InsertStfpID As Guid
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class ParticipantBenefitRestriction
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property NoFoodIn As Boolean
        Public Property Comment As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class ParticipantHearing
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property Description As String
        Public Property HearingTypeCd As String
        Public Property OutcomeTypeCd As String
        Public Property OutcomeDescription As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property AppealDt As DateTimeOffset
        Public Property HearingDt As DateTimeOffset?
        Public Property ClosedDt As DateTimeOffset?
        Public Property OutcomeDt As DateTimeOffset?
    End Class

    Public Class ParticipantReferral
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property Org_ID As Guid?
        Public Property FollowupCd As String
        Public Property TypeCd As String
        Public Property SI_ID As Guid?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property RecordedDt As DateTimeOffset
    End Class

    Public Class ParticipantSanction
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property SanctionTypeCd As String
        Public Property ClaimRequestedIn As Boolean
        Public Property SI_ID As Guid?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property StartDt As DateTimeOffset
        Public Property EndDt As DateTimeOffset
    End Class

    Public Class SerializedInventoryItemHistory
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property RecordedDt As DateTimeOffset
        Public Property SII_ID As Guid
        Public Property Part_ID As Guid?
        Public Property Comment As String
        Public Property TransactionTypeCd As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property DueDt As DateTimeOffset?
    End Class

    Public Class AdjunctEligibility
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property IncD_ID As Guid
        Public Property Part_ID As Guid
        Public Property TANFIn As Boolean
        Public Property FoodStampIn As Boolean
        Public Property MedicalAssistanceIn As Boolean
        Public Property MedicalAssistanceID As String
        Public Property ProofOfAdjunctEligCd As String
        Public Property StateProgramIn As Boolean?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class ParticipantIdentity
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property ProofOfIdentityCd As String
        Public Property AffiidavitReasonCd As String
        Public Property PhysicallySeenCd As String
        Public Property MedicalReasonCd As String
        Public Property SI_ID As Guid?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property ConfirmationDt As DateTimeOffset?
        Public Property RecordedDt As DateTimeOffset
        Public Property UseHIECd As String
        Public Property ParticipantProgramList As ParticipantProgram() = {}
        Public Property ParticipantProgramDeletedList As ParticipantProgram() = {}
    End Class

    Public Class ParticipantProgram
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property PI_ID As Guid
        Public Property Prog_ID As Guid
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class ParticipantSurvey
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Sur_ID As Guid
        Public Property Part_ID As Guid
        Public Property DeclinedIn As Boolean
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property CollectedDt As DateTimeOffset?
        Public Property ParticipantResponseList As ParticipantResponse() = {}
        Public Property ParticipantResponseDeletedList As ParticipantResponse() = {}
    End Class

    Public Class ParticipantResponse
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property PSur_ID As Guid
        Public Property Ans_ID As Guid
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class Anthro
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property HeightInches As Decimal?
        Public Property WeightLBS As Decimal?
        Public Property CircumferenceInches As Decimal?
        Public Property BirthMeasureIn As Boolean
        Public Property InaccurateHeightRsnCd As String
        Public Property InaccurateWeightRsnCd As String
        Public Property BirthMeasureUnknIn As Boolean
        Public Property PrematureIn As Boolean?
        Public Property LGAIn As Boolean?
        Public Property InadequateWeightGainIn As Boolean?
        Public Property ExcessiveWeightGainIn As Boolean?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property RecordedDt As DateTimeOffset
        Public Property CollectedDt As DateTimeOffset?
        Public Property WeeksGestationNr As Decimal?
        Public Property DiagnosedWeeksGestationNr As Decimal?
    End Class

    Public Class Breastfeeding
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property RecordedDt As DateTimeOffset
        Public Property FromBF As Boolean?
        Public Property BreastMilkOtherCd As String
        Public Property BreastMilkOtherIn As Boolean?
        Public Property FormulaAmountCd As String
        Public Property OtherIntroducedWeekNr As Short?
        Public Property OtherFoodIntroducedWeekNr As Short?
        Public Property OtherIntroducedRegWeekNr As Short?
        Public Property FormulaIntroducedWeekNr As Short?
        Public Property FormulaIntroducedRegWeekNr As Short?
        Public Property BFTermRsnCd As String
        Public Property BFActionCd As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property BFTermWeekNr As Short?
    End Class

    Public Class ParticipantScannedDocument
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Description As String
        Public Property DocumentImage As Byte()
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property ScannedDtTm As DateTimeOffset
        Public Property BFam_ID As Guid?
        Public Property Part_Id As Guid?
        Public Property FileExtension As String
        Public Property Vend_ID As Guid?
    End Class

End Namespace
