' Stand-in for the clinic web service: data contract of pregnancy, breastfeeding support and nutrition interviews.
Imports TALMEBEX.Services.Base.BusinessObjects

Namespace TALMEBEX.Services.ClinicServices.BusinessObjects

    ''' <summary>
    ''' Declares plain data classes that imitate the clinic service's pregnancy and interview
    ''' contract, with only auto-properties and no logic, validation or behaviour of their own. Each
    ''' class inherits WICBusinessObject. Each array property starts as an empty array rather than
    ''' Nothing, and each child array is paired with a second array of the same element type whose
    ''' name ends in Deleted. Child classes carry Guid properties named after their owner (Preg_ID,
    ''' BP_ID, BFPCC_ID, IC_ID, II_ID, IPPBF_ID, IP_ID), but nothing here sets them, fills the
    ''' arrays from them or checks that they match.
    ''' </summary>
    Public Class Pregnancy
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property PrepregnancyWtLB As Decimal?
        Public Property WeightGain As Decimal?
        Public Property MultifetalIn As Boolean
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property NoLiveBirthIn As Boolean?
        Public Property EffectiveDt As DateTimeOffset
        Public Property LastMenstrualPeriod As DateTimeOffset?
        Public Property ExpectedDeliveryDt As DateTimeOffset?
        Public Property ActualDeliveryDt As DateTimeOffset?
        Public Property BFPCNextContactDt As DateTimeOffset?
        Public Property BFPCExitDt As DateTimeOffset?
        Public Property ExpectedBabyNr As Byte?
        Public Property ActualBabyNr As Byte?
        Public Property BFPCContactList As BFPCContact() = {}
        Public Property BFPCContactDeletedList As BFPCContact() = {}
        Public Property BreastPumpList As BreastPump() = {}
        Public Property BreastPumpDeletedList As BreastPump() = {}
        Public Property InfantBornList As InfantBorn() = {}
        Public Property InfantBornDeletedList As InfantBorn() = {}
    End Class

    Public Class BFPCContact
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Preg_ID As Guid
        Public Property ContactTypeCd As String
        Public Property BFPC_ID As Guid
        Public Property Notes As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property RecordedDt As DateTimeOffset
        Public Property ContactDt As DateTimeOffset
        Public Property BFPCDocumentationList As BFPCDocumentation() = {}
        Public Property BFPCDocumentationDeletedList As BFPCDocumentation() = {}
    End Class

    Public Class BFPCDocumentation
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property BFPCC_ID As Guid
        Public Property BFPCT_ID As Guid
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class BreastPump
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Preg_ID As Guid
        Public Property RecordedDt As DateTimeOffset
        Public Property SIIHIssued_ID As Guid?
        Public Property IssueReasonCd As String
        Public Property SI_ID As Guid?
        Public Property SIIHDisposition_ID As Guid?
        Public Property ProofofIdentityCd As String
        Public Property Contact1 As String
        Public Property Contact2 As String
        Public Property Contact3 As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property BFSupplyList As BFSupply() = {}
        Public Property BFSupplyDeletedList As BFSupply() = {}
    End Class

    Public Class BFSupply
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property BP_ID As Guid
        Public Property NSIT_ID As Guid?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class InfantBorn
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Preg_ID As Guid
        Public Property InfantFullName As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class InterviewChild
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property BFActionCd As String
        Public Property BFTermWeekNr As Short?
        Public Property BFTermRsnCd As String
        Public Property BFEverIn As Boolean?
        Public Property NutritionPracticesTextbox1 As String
        Public Property NutritionPracticesTextbox2 As String
        Public Property HealthMedicalTextbox1 As String
        Public Property MedicalConditionIn As Boolean?
        Public Property MomCurrentWeightLBS As Short?
        Public Property MomHeightInches As Byte?
        Public Property DadWeightLBS As Short?
        Public Property DadHeightInches As Byte?
        Public Property ShotRecordDiscussIn As Boolean?
        Public Property ShotRecordViewIn As Boolean?
        Public Property DtaPNr As Byte?
        Public Property OralHealthTextbox1 As String
        Public Property LifeStyleTextbox1 As String
        Public Property TVHourNr As Byte?
        Public Property HouseholdSmokeIn As Boolean?
        Public Property SocialEnvironmentTextbox1 As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property RecordedDt As DateTimeOffset
        Public Property DentistIn As Boolean?
        Public Property HealthCareProviderIn As Boolean?
        Public Property HealthCareProvider As String
        Public Property OtherIntroducedWeekNr As Short?
        Public Property OtherIntroducedRegWeekNr As Short?
        Public Property FormulaIntroducedWeekNr As Short?
        Public Property NoHCPIn As Boolean?
        Public Property FromBF As Boolean?
        Public Property BreastMilkOtherCd As String
        Public Property BreastMilkOtherIn As Boolean?
        Public Property VitaminsIn As Boolean?
        Public Property OtherFoodIntroducedWeekNr As Short?
        Public Property FormulaAmountCd As String
        Public Property FormulaIntroducedRegWeekNr As Short?
        Public Property ChildInterviewRiskList As ChildInterviewRisk() = {}
        Public Property ChildInterviewRiskDeletedList As ChildInterviewRisk() = {}
    End Class

    Public Class ChildInterviewRisk
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property IC_ID As Guid
        Public Property PRC_ID As Guid
        Public Property RiskCd As String
        Public Property RiskList As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class InterviewInfant
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property NutritionPracticesTextbox2 As String
        Public Property BFActionCd As String
        Public Property BFTermWeekNr As Short?
        Public Property BFTermRsnCd As String
        Public Property BFEverIn As Boolean?
        Public Property NutritionPracticesTextbox1 As String
        Public Property HealthMedicalTextbox1 As String
        Public Property MedicalConditionIn As Boolean?
        Public Property MomPrePregWeightLBS As Short?
        Public Property MomCurrentWeightLBS As Short?
        Public Property MomHeightInches As Byte?
        Public Property DadWeightLBS As Short?
        Public Property DadHeightInches As Byte?
        Public Property ShotRecordDiscussIn As Boolean?
        Public Property ShotRecordViewIn As Boolean?
        Public Property DtaPNr As Byte?
        Public Property OralHealthTextbox1 As String
        Public Property LifeStyleTextbox1 As String
        Public Property HouseholdSmokeIn As Boolean?
        Public Property MomOnWICIn As Boolean?
        Public Property MomEligibleWICIn As Boolean?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property RecordedDt As DateTimeOffset
        Public Property BreastMilkOtherCd As String
        Public Property FormulaAmountCd As String
        Public Property HealthCareProviderIn As Boolean?
        Public Property HealthCareProvider As String
        Public Property LifeStyleTextBox2 As String
        Public Property NoHCPIn As Boolean?
        Public Property FromBF As Boolean?
        Public Property BreastMilkOtherIn As Boolean?
        Public Property VitaminsIn As Boolean?
        Public Property OtherIntroducedWeekNr As Short?
        Public Property FormulaIntroducedWeekNr As Short?
        Public Property OtherIntroducedRegWeekNr As Short?
        Public Property FormulaIntroducedRegWeekNr As Short?
        Public Property OtherFoodIntroducedWeekNr As Short?
        Public Property NutritionPracticesTextbox3 As String
        Public Property NutritionPracticesTextbox4 As String
        Public Property InfantInterviewRiskList As InfantInterviewRisk() = {}
        Public Property InfantInterviewRiskDeletedList As InfantInterviewRisk() = {}
    End Class

    Public Class InfantInterviewRisk
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property II_ID As Guid
        Public Property PRC_ID As Guid
        Public Property RiskCd As String
        Public Property RiskList As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class InterviewPPBF
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property BFSupportTextbox1 As String
        Public Property BFSupportTextbox2 As String
        Public Property BFSupportTextbox3 As String
        Public Property WorkIn As Boolean?
        Public Property BFSupportTextbox4 As String
        Public Property HealthMedicalTextbox1 As String
        Public Property BFPCInterestIn As Boolean?
        Public Property HealthMedicalTextbox2 As String
        Public Property MedicalConditionIn As Boolean?
        Public Property FirstPregnancyIn As Boolean?
        Public Property PreviousPregnancyNr As Byte?
        Public Property PreviousLiveBirthNr As Byte?
        Public Property Pregnancy20WeekNr As Byte?
        Public Property ComplicationsIn As Boolean?
        Public Property HealthMedicalTextbox3 As String
        Public Property NutritionPracticesTextbox1 As String
        Public Property NutritionPracticesTextbox2 As String
        Public Property NutritionPracticesTextbox3 As String
        Public Property NutritionPracticesTextbox4 As String
        Public Property CigarettesPerDayBeforeNr As Byte?
        Public Property CigarettesPerDayDuringNr As Byte?
        Public Property CigarettesPerDayNowNr As Byte?
        Public Property HouseholdSmokeIn As Boolean?
        Public Property DrinksPerWeekBeforeNr As Byte?
        Public Property DrinksPerWeekDuringNr As Byte?
        Public Property DrinkingNowIn As Boolean?
        Public Property DrinksPerWeekNowNr As Byte?
        Public Property LifeStyleTextbox1 As String
        Public Property SocialEnvironmentTextbox1 As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property ParticipantTypeCd As String
        Public Property RecordedDt As DateTimeOffset
        Public Property HealthCareProviderIn As Boolean?
        Public Property HealthCareProvider As String
        Public Property NoHCPIn As Boolean?
        Public Property DrinksPerDayNowNr As Byte?
        Public Property BingeDrinkingIn As Boolean?
        Public Property TobaccoUseIn As Boolean?
        Public Property PPBFInterviewRiskList As PPBFInterviewRisk() = {}
        Public Property PPBFInterviewRiskDeletedList As PPBFInterviewRisk() = {}
    End Class

    Public Class PPBFInterviewRisk
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property IPPBF_ID As Guid
        Public Property PRC_ID As Guid
        Public Property RiskCd As String
        Public Property RiskList As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class InterviewPregnant
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property HealthMedicalTextbox1 As String
        Public Property FirstPregnancyIn As Boolean?
        Public Property PreviousPregnancyNr As Byte?
        Public Property PreviousLiveBirthNr As Byte?
        Public Property Pregnancy20WeekNr As Byte?
        Public Property PregnancyFeelingCd As String
        Public Property FeelingNoAnswerCd As String
        Public Property PrenatalCareBeganIn As Boolean?
        Public Property CareAfter13WeekIn As Boolean?
        Public Property MedicalConditionIn As Boolean?
        Public Property HealthMedicalTextbox2 As String
        Public Property NutritionPracticesTextbox1 As String
        Public Property VitaminBeforeCd As String
        Public Property VitaminNowCd As String
        Public Property HerbNowCd As String
        Public Property NutritionPracticesTextbox2 As String
        Public Property CigarettesPerDayBeforeNr As Byte?
        Public Property CigarettesPerDayNowNr As Byte?
        Public Property HouseholdSmokeIn As Boolean?
        Public Property DrinksPerWeekBeforeNr As Byte?
        Public Property DrinkingNowIn As Boolean?
        Public Property DrinksPerWeekNowNr As Byte?
        Public Property LifeStyleTextbox1 As String
        Public Property BFPreparationTextbox1 As String
        Public Property BFInterestIn As Boolean?
        Public Property BFPreviousIn As Boolean?
        Public Property BFMonthNr As Byte?
        Public Property BFTermReasonCd As String
        Public Property BFPreparationTextbox2 As String
        Public Property BFPCInterestIn As Boolean?
        Public Property SocialEnvironmentTextbox1 As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property LastPregnancyEndDt As DateTimeOffset?
        Public Property ExclusiveBFIn As Boolean?
        Public Property RecordedDt As DateTimeOffset
        Public Property HealthCareProviderIn As Boolean?
        Public Property HealthCareProvider As String
        Public Property NoHCPIn As Boolean?
        Public Property BFPreparationTextbox3 As String
        Public Property TobaccoUseIn As Boolean?
        Public Property PregnantInterviewRiskList As PregnantInterviewRisk() = {}
        Public Property PregnantInterviewRiskDeletedList As PregnantInterviewRisk() = {}
    End Class

    Public Class PregnantInterviewRisk
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property IP_ID As Guid
        Public Property PRC_ID As Guid
        Public Property RiskCd As String
        Public Property RiskList As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

End Namespace
