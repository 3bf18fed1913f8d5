' Stand-in for the clinic web service: data contract of food package Rxs, state Rxs and FIs, food instruments and checks.
Imports TALMEBEX.Services.Base.BusinessObjects

Namespace TALMEBEX.Services.ClinicServices.BusinessObjects

    Public Class ParticipantRx
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property SRx_ID As Guid
        Public Property Name As String
        Public Property PPro_ID As Guid?
        Public Property SpecialDietIn As Boolean
        Public Property VerifiedIn As Boolean
        Public Property DuplicateIn As Boolean
        Public Property EditableIn As Boolean
        Public Property LockUseofPkgIn As Boolean
        Public Property Comment As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property CreateDt As Date?
        Public Property CreateStfpId As Guid?
        Public Property UpdateStfpId As Guid?
        Public Property UpdateDt As Date?
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property SRx1_ID As Guid?
        Public Property SRX2_ID As Guid?
        Public Property SelfReportingIn As Boolean
        Public Property SelfReportingDetail As String
        Public Property TailoredStfpID As Guid?
        Public Property EffectiveEndDt As DateTimeOffset?
        Public Property EffectiveBegDt As DateTimeOffset
        Public Property TailoredDt As DateTimeOffset?
        Public Property OriginalSRx_ID As Guid?
        Public Property OriginalSRx1_ID As Guid?
        Public Property OriginalSRX2_ID As Guid?
        Public Property MedicalDocumentationList As MedicalDocumentation() = {}
        Public Property MedicalDocumentationDeletedList As MedicalDocumentation() = {}
        Public Property ParticipantRxProdContainerList As ParticipantRxProdContainer() = {}
        Public Property ParticipantRxProdContainerDeletedList As ParticipantRxProdContainer() = {}
    End Class

    Public Class ParticipantRxProdContainer
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property PRx_ID As Guid
        Public Property PCon_ID As Guid
        Public Property MedDoc_ID As Guid?
        Public Property OddEvenCd As String
        Public Property DirectShipIn As Boolean?
        Public Property ContainerDuplicationNr As Long?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class MedicalDocumentation
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property DocumentationIDNr As Byte?
        Public Property PRx_ID As Guid
        Public Property ReligiousNeedIn As Boolean
        Public Property MedicalDocumentationIn As Boolean
        Public Property MedicalDiagCd As String
        Public Property MedicalDetail As String
        Public Property ApprovedByNm As String
        Public Property PrescribingAuthNm As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property EffectiveDt As DateTimeOffset
        Public Property SpclForRenewDt As DateTimeOffset?
    End Class

    Public Class FI
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property FI_Nr As String
        Public Property Cln_ID As Guid
        Public Property SFI_ID As Guid
        Public Property Vend_ID As Guid?
        Public Property Part_ID As Guid?
        Public Property Stfp_ID As Guid
        Public Property RedemptionAmt As Decimal?
        Public Property NotToExceedAmt As Decimal?
        Public Property AvgPriceAmt As Decimal?
        Public Property VoidReasonCd As String
        Public Property ReissuedFIIn As Boolean
        Public Property ComplianceBuyIn As Boolean
        Public Property BankExtractIn As Boolean
        Public Property BankExtractCtr As Short
        Public Property OriginalFINr As String
        Public Property MailedIn As Boolean
        Public Property BankRejectCd As String
        Public Property BankRejectAmt As Decimal?
        Public Property DBSource As String
        Public Property ReissuedToVendorIn As Boolean
        Public Property CheckMailedRsnCd As String
        Public Property FISeqNr As Byte
        Public Property ProrationOverrideCd As String
        Public Property ProrationCd As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property DirectShipIn As Boolean
        Public Property PRX_ID As Guid?
        Public Property CashValueVoucherIn As Boolean
        Public Property CreateDt As DateTimeOffset?
        Public Property ExpirationDt As DateTimeOffset?
        Public Property FirstUseDt As DateTimeOffset?
        Public Property LastUseDt As DateTimeOffset?
        Public Property RedemptionDt As DateTimeOffset?
        Public Property VoidDt As DateTimeOffset?
        Public Property BankExtractDt As DateTimeOffset?
        Public Property BankRejectDt As DateTimeOffset?
        Public Property BankPayRequestDt As DateTimeOffset?
        Public Property RebateProcDt As DateTimeOffset?
        Public Property ProrationReissueOverrideCd As String
        Public Property FIPeerGroupPriceList As FIPeerGroupPrice() = {}
        Public Property FIPeerGroupPriceDeletedList As FIPeerGroupPrice() = {}
        Public Property MFIGroupingList As MFIGrouping() = {}
        Public Property MFIGroupingDeletedList As MFIGrouping() = {}
    End Class

    Public Class FIPeerGroupPrice
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property FI_ID As Guid
        Public Property PG_ID As Guid
        Public Property NotToExceedAmt As Decimal?
        Public Property AvgPriceAmt As Decimal?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
    End Class

    Public Class MFIGrouping
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property FI_ID As Guid?
        Public Property MRx_ID As Guid?
        Public Property GroupID As Guid?
        Public Property SequenceNR As Byte?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class StateRx
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property SRxContentsList As SRxContents() = {}
        Public Property SRxContentsDeletedList As SRxContents() = {}
    End Class

    Public Class SRxContents
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property SRx_ID As Guid
        Public Property SFI_ID As Guid
        Public Property FISeqNr As Byte
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class StateFI
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property ReportingFINr As Integer
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property SFIContentsList As SFIContents() = {}
        Public Property SFIContentsDeletedList As SFIContents() = {}
    End Class

    Public Class SFIContents
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property PCon_ID As Guid
        Public Property SFI_ID As Guid
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ItemQt As Decimal
    End Class

    Public Class FIFoodItem
        Inherits WICBusinessObject
        Public Property SRX_ID As Guid?
        Public Property FoodCategoryID As Guid
        Public Property CategoryNr As Byte
        Public Property CategoryName As String
        Public Property SubcategoryNr As Short
        Public Property SubCategoryName As String
        Public Property UOMCd As String
        Public Property ContainerID As Guid
        Public Property FIDc As String
        Public Property DirectShipCandidateIn As Boolean
        Public Property ContainerSizeCd As String
        Public Property Status As String
        Public Property SFI_ID As Guid
        Public Property FISeqNr As Byte
        Public Property ItemQt As Decimal
    End Class

    Public Class SFIFoodItem
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property PCon_ID As Guid
        Public Property ItemQt As Decimal
    End Class

    Public Class ProductContainer
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property ItemQt As Short
        Public Property FIDc As String
        Public Property OPCon_ID As Guid?
    End Class

    Public Class ReturnedFormula
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property PCon_ID As Guid
        Public Property Quantity As Short
        Public Property Stfp_ID As Guid
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ReturnDt As DateTimeOffset
        Public Property FirstUseDt As DateTimeOffset
        Public Property LastUseDt As DateTimeOffset
    End Class

    Public Class ParticipantEBTIssuance
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Cln_ID As Guid
        Public Property SFI_ID As Guid
        Public Property Part_ID As Guid?
        Public Property PRx_ID As Guid
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ProrationCd As String
        Public Property CreateDt As DateTimeOffset?
        Public Property FirstUseDt As DateTimeOffset?
        Public Property LastUseDt As DateTimeOffset?
        Public Property EBTIssueTypeCd As String
        Public Property ParticipantEBTIssueFoodList As ParticipantEBTIssueFood() = {}
        Public Property ParticipantEBTIssueFoodDeletedList As ParticipantEBTIssueFood() = {}
    End Class

    Public Class ParticipantEBTIssueFood
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property PEBTI_ID As Guid
        Public Property Quantity As Decimal
        Public Property PCon_ID As Guid?
        Public Property FirstUseDt As DateTimeOffset?
        Public Property LastUseDt As DateTimeOffset?
        Public Property DirectShipIn As Boolean
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class FMCheckBook
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property Part_ID As Guid
        Public Property FMGS_ID As Guid
        Public Property DeclinedIn As Boolean
        Public Property DeclinedRsnCd As String
        Public Property FirstCheckNr As Integer
        Public Property LastCheckNr As Integer
        Public Property TotalAmt As Decimal
        Public Property DBSource As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property RecordedDt As DateTimeOffset
        Public Property FMCheckBookDetailList As FMCheckBookDetail() = {}
        Public Property FMCheckBookDetailDeletedList As FMCheckBookDetail() = {}
    End Class

    Public Class FMCheckBookDetail
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property FMCB_ID As Guid
        Public Property CheckNr As Integer
        Public Property RedemptionAm As Decimal
        Public Property BankExtractIn As Boolean
        Public Property BankExtractCtr As Integer
        Public Property BankRejectCd As String
        Public Property BankRejectAmt As Decimal
        Public Property FMVendorID As String
        Public Property LostStolenIn As Boolean
        Public Property VoidIn As Boolean
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property RedemptionDt As DateTimeOffset?
        Public Property BankExtractDt As DateTimeOffset?
        Public Property BankRejectDt As DateTimeOffset?
    End Class

End Namespace
