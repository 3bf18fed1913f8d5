' Stand-in for the clinic web service: data contract of a benefit family, its members and family records.
Imports TALMEBEX.Services.Base.BusinessObjects

Namespace TALMEBEX.Services.ClinicServices.BusinessObjects

    Public Class BenefitFamily
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property FFFamilyID As Integer
        Public Property HomePhoneAreaCd As String
        Public Property HomePhoneNr As String
        Public Property EmailAddress As String
        Public Property DoNotCallIn As Boolean?
        Public Property DoNotMailIn As Boolean?
        Public Property AltPhoneAreaCd As String
        Public Property AltPhoneNr As String
        Public Property AltPhoneOwnerCd As String
        Public Property InvestigatorCd As String
        Public Property OutputLanguageCd As String
        Public Property MotherEducationCd As String
        Public Property SpokenLanguageCd As String
        Public Property Educator_ID As Guid?
        Public Property BFPC_ID As Guid?
        Public Property NeedInterpreterIn As Boolean
        Public Property RefOrg_ID As Guid?
        Public Property ReferralOther As String
        Public Property PreferredAppointmentTimeCd As String
        Public Property PreferredAppointmentDayCd As String
        Public Property PreferredStaffPerson As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property ReferredToWICCd As String
        Public Property OrganizationTypeCd As String
        Public Property HomePhoneTypeIn As Boolean?
        Public Property DoNotTextHomeIn As Boolean?
        Public Property AltPhoneTypeIn As Boolean?
        Public Property DoNotCallAlternateIn As Boolean?
        Public Property DoNotTextAlternateIn As Boolean?
        Public Property FamilyClinicList As FamilyClinic() = {}
        Public Property FamilyClinicDeletedList As FamilyClinic() = {}
        Public Property FamilyReferralList As FamilyReferral() = {}
        Public Property FamilyReferralDeletedList As FamilyReferral() = {}
        Public Property FamilyAddressList As FamilyAddress() = {}
        Public Property FamilyAddressDeletedList As FamilyAddress() = {}
        Public Property FamilyCarePlanList As FamilyCarePlan() = {}
        Public Property FamilyCarePlanDeletedList As FamilyCarePlan() = {}
        Public Property FamilyMemberList As FamilyMember() = {}
        Public Property FamilyMemberDeletedList As FamilyMember() = {}
        Public Property CustomerServiceList As CustomerService() = {}
        Public Property CustomerServiceDeletedList As CustomerService() = {}
        Public Property IncomeFamilyList As IncomeFamily() = {}
        Public Property IncomeFamilyDeletedList As IncomeFamily() = {}
        Public Property MotorVoterList As MotorVoter() = {}
        Public Property MotorVoterDeletedList As MotorVoter() = {}
        Public Property ResidencyList As Residency() = {}
        Public Property ResidencyDeletedList As Residency() = {}
        Public Property SignatureImageList As SignatureImage() = {}
        Public Property SignatureImageDeletedList As SignatureImage() = {}
        Public Property AppointmentHistoryReadOnlyList As AppointmentHistoryReadOnly() = {}
        Public Property AppointmentHistoryReadOnlyDeletedList As AppointmentHistoryReadOnly() = {}
        Public Property ScannedDocumentList As ScannedDocument() = {}
        Public Property ScannedDocumentDeletedList As ScannedDocument() = {}
    End Class

    Public Class FamilyClinic
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Cln_ID As Guid
        Public Property BFam_ID As Guid
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property EffectiveDt As DateTimeOffset
        Public Property EndDt As DateTimeOffset?
    End Class

    Public Class FamilyReferral
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property BFam_ID As Guid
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

    Public Class FamilyAddress
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property AttentionNm As String
        Public Property StreetAddrLine1 As String
        Public Property StreetAddrLine2 As String
        Public Property Apartment As String
        Public Property POBox As String
        Public Property City As String
        Public Property State As String
        Public Property ZipCode As String
        Public Property ZipPlus4 As String
        Public Property CountyNm As String
        Public Property BFam_ID As Guid
        Public Property AddressTypeCd As String
        Public Property HomelessIn As Boolean
        Public Property MigrantIn As Boolean
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property RefugeeIn As Boolean
        Public Property EffectiveDt As DateTimeOffset
        Public Property EndDt As DateTimeOffset?
    End Class

    Public Class FamilyCarePlan
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property BFam_ID As Guid
        Public Property Subjective As String
        Public Property Objective As String
        Public Property Assessment As String
        Public Property Topics As String
        Public Property Pamphlets As String
        Public Property Goal1 As String
        Public Property Goal2 As String
        Public Property Goal3 As String
        Public Property PlanTx As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property Referrals As String
        Public Property RecordedDt As DateTimeOffset
        Public Property CEUserSupplied As String
    End Class

    Public Class FamilyMember
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property FFMemberID As Integer
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property LastNameSuffix As String
        Public Property ParentGuardianIn As Boolean
        Public Property ParentGuardian2In As Boolean
        Public Property ProxyIn As Boolean
        Public Property SpecialNeeds As String
        Public Property BFam_ID As Guid
        Public Property OldMemberID As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property BirthDt As DateTimeOffset?
        Public Property HideReasonCd As String
        Public Property HIEID As String
        Public Property ParticipantList As Participant() = {}
        Public Property ParticipantDeletedList As Participant() = {}
        Public Property FMAliasList As FMAlias() = {}
        Public Property FMAliasDeletedList As FMAlias() = {}
        Public Property ProxyEndorserApprovalList As ProxyEndorserApproval() = {}
        Public Property ProxyEndorserApprovalDeletedList As ProxyEndorserApproval() = {}
    End Class

    Public Class FMAlias
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property FMem_ID As Guid
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property LastNameSuffix As String
        Public Property Status As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property RecordedDt As DateTimeOffset?
    End Class

    Public Class ProxyEndorserApproval
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property FMem_ID As Guid
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property MemberTypeCd As String
        Public Property BeginDt As DateTimeOffset
        Public Property EndDt As DateTimeOffset?
    End Class

    Public Class CustomerService
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property BFam_ID As Guid
        Public Property RecordedDt As DateTimeOffset
        Public Property ServiceTypeCd As String
        Public Property Description As String
        Public Property CivilRightsIn As Boolean
        Public Property Resolution As String
        Public Property ReferredToCd As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property ClosedDt As DateTimeOffset?
    End Class

    Public Class MotorVoter
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property BFam_ID As Guid
        Public Property RegisteredIn As Boolean?
        Public Property FormCompletedIn As Boolean?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property RecordedDt As DateTimeOffset
    End Class

    Public Class Residency
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property BFam_ID As Guid
        Public Property ProofOfAddressCd As String
        Public Property AffidavitReasonCd As String
        Public Property SI_ID As Guid?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property RecordedDt As DateTimeOffset
    End Class

    Public Class SignatureImage
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property BFam_ID As Guid
        Public Property CapturedImage As Byte()
        Public Property SPP_ID As Guid?
        Public Property UserText As String
        Public Property NoSignatureReasonCd As String
        Public Property PersonType As String
        Public Property FMem_ID As Guid?
        Public Property ProofofIdentityCd As String
        Public Property InsertStfpId As Guid
        Public Property InsertDt As Date
        Public Property CaptureDt As DateTimeOffset?
    End Class

    Public Class ScannedDocument
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property BFam_ID As Guid?
        Public Property Description As String
        Public Property ScannedDtTm As DateTimeOffset
        Public Property DocumentImage As Byte()
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property Vend_ID As Guid?
        Public Property Part_Id As Guid?
        Public Property FileExtension As String
    End Class

    Public Class Appointment
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property BFam_ID As Guid
        Public Property Cln_ID As Guid
        Public Property StartTime As DateTimeOffset
        Public Property AppointmentTypeCd As String
        Public Property AppointmentStatusCd As String
        Public Property AppointmentParticipantList As AppointmentParticipant() = {}
        Public Property AppointmentParticipantDeletedList As AppointmentParticipant() = {}
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class AppointmentParticipant
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property APT_Id As Guid
        Public Property Part_ID As Guid
        Public Property AppointmentTypeCd As String
        Public Property AppointmentStatusCd As String
        Public Property ExceedProcStandardIn As Boolean?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyDt As Date
        Public Property ModifyStfpId As Guid
    End Class

    Public Class AppointmentHistoryReadOnly
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property FFMemberID As Integer
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property LastNameSuffix As String
        Public Property ParticipantTypeCd As String
        Public Property AppointmentTypeCd As String
        Public Property AppointmentStatusCd As String
        Public Property RescheduledReason As String
        Public Property DisplayText As String
        Public Property Cln_ID As Guid
        Public Property AutoDialResult As String
        Public Property AutoDialPhoneNr As String
        Public Property AutoDialResponse As String
        Public Property BFam_ID As Guid
        Public Property Part_ID As Guid
        Public Property WICAppointmentTypeCd As String
        Public Property StartTime As DateTimeOffset
        Public Property AutoDialFileDt As DateTimeOffset?
        Public Property AppointmentParticipantAppointmentTypeCd As String
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

End Namespace
