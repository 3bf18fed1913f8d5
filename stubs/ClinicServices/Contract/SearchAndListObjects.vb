' Stand-in for the clinic web service: data contract of snapshots, lookups, search results and update requests.
Imports TALMEBEX.Services.Base.BusinessObjects

Namespace TALMEBEX.Services.ClinicServices.BusinessObjects

    ''' <summary>
    ''' Declares flat data classes that imitate the clinic service's snapshot, lookup, search-result
    ''' and update-request contract, holding only auto-properties and no logic. Each class inherits
    ''' WICBusinessObject. No class here has a collection property or a reference to another class
    ''' in this file. Classes relate only through shared Guid or integer properties such as BFam_ID,
    ''' Part_ID, Cln_ID and FFMemberID, which nothing here sets or checks. Many values are Nullable,
    ''' so a caller reading them has to handle the case where no value was set.
    ''' </summary>
    Public Class CertificationSnapshot
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property FMem_ID As Guid?
        Public Property AnthCollectedDt As DateTimeOffset?
        Public Property HeightInches As Decimal?
        Public Property BirthHeightInches As Decimal?
        Public Property BirthWeightLBS As Decimal?
        Public Property AnthRecordedDt As DateTimeOffset?
        Public Property WeightLBS As Decimal?
        Public Property AnthStfpID As Guid?
        Public Property ApplicationDt As DateTimeOffset?
        Public Property ApplicationTypeCd As String
        Public Property VOCLastCertBegDt As DateTimeOffset?
        Public Property VOCLastCertEndDt As DateTimeOffset?
        Public Property CollectionDt As DateTimeOffset?
        Public Property Hematocrit As Decimal?
        Public Property Hemoglobin As Decimal?
        Public Property NoTestPerformedCd As String
        Public Property BWStfpID As Guid?
        Public Property BWRecordedDt As DateTimeOffset?
        Public Property BFEverIn As Boolean?
        Public Property BFNowIn As Boolean?
        Public Property BFActionCd As String
        Public Property CategoricalEligibilityEndDt As DateTimeOffset?
        Public Property CertificationEndDt As DateTimeOffset?
        Public Property CertStfpID As Guid?
        Public Property CertificationStartDt As DateTimeOffset?
        Public Property CertTypeCd As String
        Public Property CertificationCategoryCd As String
        Public Property City As String
        Public Property CountyNm As String
        Public Property FAddEffectiveDt As DateTimeOffset?
        Public Property State As String
        Public Property StreetAddrLine1 As String
        Public Property ZipCode As String
        Public Property FFMemberID As Integer?
        Public Property FirstName As String
        Public Property LastName As String
        Public Property PGFirstName As String
        Public Property PGLastName As String
        Public Property IncomeFamilyDesc As String
        Public Property TotalYearlyIncomeAmt As Decimal?
        Public Property HouseholdSizeNr As Decimal?
        Public Property ProofOfAddressCd As String
        Public Property IncDetailRecordedDt As DateTimeOffset?
        Public Property ProofOfIncCd As String
        Public Property IncStfpID As Guid?
        Public Property ApplyIn As Boolean?
        Public Property RegisterIn As Boolean?
        Public Property MVRecordedDt As DateTimeOffset?
        Public Property FIIssuanceCd As String
        Public Property HispanicIn As Boolean?
        Public Property SexCd As String
        Public Property FoodStampIn As Boolean?
        Public Property MedicalAssistanceIn As Boolean?
        Public Property MedicalAssistanceID As String
        Public Property EligStfpID As Guid?
        Public Property ParticipantTypeCd As String
        Public Property PTypRecordedDt As DateTimeOffset?
        Public Property PhysicallySeenCd As String
        Public Property ProofOfAdjunctEligCd As String
        Public Property ProofOfIdentityCd As String
        Public Property IDStfpID As Guid?
        Public Property EligRecordedDt As DateTimeOffset?
        Public Property TANFIn As Boolean?
        Public Property ActualDeliveryDt As DateTimeOffset?
        Public Property PregEffectiveDt As DateTimeOffset?
        Public Property ExpectedDeliveryDt As DateTimeOffset?
        Public Property PrepregnancyWtLB As Decimal?
        Public Property PregnancyWeightGain As Decimal?
        Public Property RiskRecordedDt As DateTimeOffset?
        Public Property Risks As String
        Public Property HighRiskIn As Boolean?
        Public Property Priority As Decimal?
        Public Property Races As String
        Public Property ModelRxName As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ResidencyRecordedDt As DateTimeOffset?
        Public Property BFRecordedDt As DateTimeOffset?
        Public Property LastMenstrualPeriod As DateTimeOffset?
        Public Property BirthDt As DateTimeOffset?
        Public Property GestationalAgeAdjustmentWeek As Integer?
    End Class

    Public Class LightFamilyMember
        Inherits WICBusinessObject
        Public Property Name As String
        Public Property proxyin As Boolean
        Public Property parentguardianIn As Boolean
        Public Property parentguardian2In As Boolean
        Public Property ID As Guid
    End Class

    Public Class BenefitsAvailable
        Inherits WICBusinessObject
        Public Property EconomicUnitNr As Long?
        Public Property EconomicUnitName As String
        Public Property FFclinicId As Short?
        Public Property FFlocalAgencyID As Short?
        Public Property HomePhoneAreaCd As String
        Public Property HomePhoneNumber As String
        Public Property ActiveCardNumber As Decimal?
        Public Property DoNotCallIn As Boolean?
        Public Property DoNotMailIn As Boolean?
    End Class

    Public Class StatewideList
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property FFMemberID As Integer
        Public Property FFFamilyID As Integer?
        Public Property FFClinicID As Integer?
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property LastNameSuffix As String
        Public Property ParticipantTypeCd As String
        Public Property WICStatusCd As String
        Public Property SexCd As String
        Public Property ApplicationTypeCd As String
        Public Property ZipCode As String
        Public Property HomePhoneAreaCd As String
        Public Property HomePhoneNr As String
        Public Property FIIssuanceCd As String
        Public Property PGFirstName As String
        Public Property PGMiddleName As String
        Public Property PGLastName As String
        Public Property PGLastNameSuffix As String
        Public Property PGFFMemberID As Integer?
        Public Property FFLocalAgencyID As Short?
        Public Property EBTCardNr As Decimal?
        Public Property InsertDt As Date
        Public Property RecordedDt As DateTimeOffset?
        Public Property FirstUseDt As DateTimeOffset?
        Public Property LastUseDt As DateTimeOffset?
        Public Property CertificationEndDt As DateTimeOffset?
        Public Property CategoricalEligibilityEndDt As DateTimeOffset?
        Public Property BirthDt As DateTimeOffset?
    End Class

    Public Class BFPCCaseloadSearch
        Inherits WICBusinessObject
        Public Property lastnamesuffix As String
        Public Property EDD As DateTimeOffset?
        Public Property BFPCExitDt As DateTimeOffset?
        Public Property FFFamilyID As Integer
        Public Property homephoneareacd As String
        Public Property homephonenr As String
        Public Property streetaddrline1 As String
        Public Property apartment As String
        Public Property POBox As String
        Public Property Zipcode As String
        Public Property Zipplus4 As String
        Public Property Birthdt As Date?
        Public Property donotcallin As Boolean?
        Public Property FFclinicId As Integer?
        Public Property FFLocalAgencyID As Short?
        Public Property Firstname As String
        Public Property Lastname As String
        Public Property Middlename As String
        Public Property FFmemberID As Integer?
        Public Property Firstname1 As String
        Public Property Lastname1 As String
        Public Property BFinterestin As Boolean?
        Public Property BFPreviousin As Boolean?
        Public Property BFPCInterestin As Boolean?
        Public Property Participanttypecd As String
        Public Property BFPCNextcontactDt As DateTimeOffset?
        Public Property wicstatuscd As String
        Public Property streetaddrline2 As String
        Public Property Spokenlanguagecd As String
        Public Property InvestigatorCd As String
        Public Property BFam_ID As Guid
    End Class

    Public Class DualParticipantSearch
        Inherits WICBusinessObject
        Public Property ParticipantTypeCd As String
        Public Property FamilyID As Guid
        Public Property FFFamilyID As Integer?
        Public Property FamilyMemberID As Guid
        Public Property FFMemberID As Integer?
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property LastNameSuffix As String
        Public Property EndorserName As String
        Public Property BirthDt As Date?
        Public Property WICStatusCd As String
    End Class

    Public Class WaitingListSearch
        Inherits WICBusinessObject
        Public Property BfamId As Guid?
        Public Property PartID As Guid?
        Public Property FFFamilyID As Integer?
        Public Property FFclinicId As Integer?
        Public Property FFLocalAgencyID As Integer?
        Public Property FFmemberID As Integer?
        Public Property Firstname As String
        Public Property Lastname As String
        Public Property Middlename As String
        Public Property Lastnamesuffix As String
        Public Property Participanttypecd As String
        Public Property Priority As Integer?
        Public Property EffectiveDt As DateTimeOffset?
        Public Property EndDate As DateTimeOffset?
        Public Property DeceasedIn As Boolean?
        Public Property OverageIn As Boolean?
        Public Property ResultCount As Integer?
        Public Property BFam_InvestigatorCd As String
        Public Property VOC As String
    End Class

    Public Class ClinicRosterFamily
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Cln_ID As Guid
        Public Property FFFamilyID As Integer?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class ClinicRosterMember
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Cln_ID As Guid
        Public Property FFMemberID As Integer
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class WaitingListUpdateParticipant
        Inherits WICBusinessObject
        Public Property Action As String
        Public Property Part_ID As Guid
    End Class

    Public Class BFPCAssignment
        Inherits WICBusinessObject
        Public Property BFam_ID As Guid
        Public Property BFPC_ID As Guid?
    End Class

End Namespace
