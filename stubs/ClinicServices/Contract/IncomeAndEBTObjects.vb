' Stand-in for the clinic web service: data contract of income families (economic units), EBT cards and issuances.
Imports TALMEBEX.Services.Base.BusinessObjects

Namespace TALMEBEX.Services.ClinicServices.BusinessObjects

    ''' <summary>
    ''' Plain data classes that inherit WICBusinessObject and carry only auto-properties, with no
    ''' methods or checks of their own. A parent holds its children in paired array properties, a
    ''' List and a DeletedList, nesting IncomeFamily over EBTCard over EBTIssuance over
    ''' EBTIssuedFood. Each such array starts as an empty array rather than Nothing, so a fresh
    ''' object can be looped over without a null check until a caller assigns Nothing.
    ''' </summary>
    Public Class IncomeFamily
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property BFam_ID As Guid
        Public Property Description As String
        Public Property InsertStfpId As Guid
        Public Property InsertDt As Date
        Public Property EconomicUnitNr As Long
        Public Property CardNr As Decimal
        Public Property TransferAvailDtTm As DateTimeOffset?
        Public Property TransferFirstUseDt As DateTimeOffset?
        Public Property TransferLastUseDt As DateTimeOffset?
        Public Property EffectiveDt As DateTimeOffset
        Public Property EndDt As DateTimeOffset?
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property IncomeDetermList As IncomeDeterm() = {}
        Public Property IncomeDetermDeletedList As IncomeDeterm() = {}
        Public Property EBTCardList As EBTCard() = {}
        Public Property EBTCardDeletedList As EBTCard() = {}
        Public Property EUIssuanceRemovedList As EUIssuanceRemoved() = {}
        Public Property EUIssuanceRemovedDeletedList As EUIssuanceRemoved() = {}
        Public Property EBTUndistributedFoodList As EBTUndistributedFood() = {}
        Public Property EBTUndistributedFoodDeletedList As EBTUndistributedFood() = {}
    End Class

    Public Class IncomeDeterm
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property HouseholdSizeNr As Short?
        Public Property TotalYearlyIncomeAmt As Decimal?
        Public Property IncF_ID As Guid
        Public Property SI_ID As Guid?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property AffidavitReasonCd As String
        Public Property RecordedDt As DateTimeOffset
        Public Property DetermPeriodCd As String
        Public Property DetermPeriodAmt As Decimal?
        Public Property IncomeDetermDetailList As IncomeDetermDetail() = {}
        Public Property IncomeDetermDetailDeletedList As IncomeDetermDetail() = {}
    End Class

    Public Class IncomeDetermDetail
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property IncD_ID As Guid
        Public Property IncomeSourceCd As String
        Public Property IncomeAmt As Decimal?
        Public Property DetermMethodCd As String
        Public Property DetermPeriodCd As String
        Public Property Notes As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyDt As Date
        Public Property ModifyStfpId As Guid
    End Class

    Public Class EUIssuanceRemoved
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property IncF_ID As Guid
        Public Property SFI_ID As Guid
        Public Property Part_ID As Guid?
        Public Property PRx_ID As Guid?
        Public Property CreateDt As DateTimeOffset?
        Public Property FirstUseDt As DateTimeOffset?
        Public Property LastUseDt As DateTimeOffset?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class EBTUndistributedFood
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property IncF_ID As Guid
        Public Property PCon_ID As Guid
        Public Property Quantity As Decimal
        Public Property FirstUseDt As DateTimeOffset
        Public Property InsertDt As Date
        Public Property InsertStfpID As Guid
        Public Property ModifyDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ReturnedQty As Decimal
    End Class

    Public Class EBTCard
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property CardNr As Decimal
        Public Property IncF_ID As Guid?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property EBTIssuanceList As EBTIssuance() = {}
        Public Property EBTIssuanceDeletedList As EBTIssuance() = {}
        Public Property EBTCardTransactionList As EBTCardTransaction() = {}
        Public Property EBTCardTransactionDeletedList As EBTCardTransaction() = {}
        Public Property EBTAdjustmentTransactionList As EBTAdjustmentTransaction() = {}
        Public Property EBTAdjustmentTransactionDeletedList As EBTAdjustmentTransaction() = {}
        Public Property ARFD4List As ARFD4() = {}
        Public Property ARFD4DeletedList As ARFD4() = {}
        Public Property EBTRemoteIssuanceList As EBTRemoteIssuance() = {}
        Public Property EBTRemoteIssuanceDeletedList As EBTRemoteIssuance() = {}
    End Class

    Public Class EBTIssuance
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property EBTC_ID As Guid
        Public Property IssueDt As DateTimeOffset
        Public Property ProrationOverrideCd As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property EBTMailedReasonCd As String
        Public Property OfflineLoadIn As Boolean
        Public Property EBTIssueTypeCd As String
        Public Property ProrationReissueOverrideCd As String
        Public Property SendDt As DateTimeOffset?
        Public Property SendFileNm As String
        Public Property ReadCardContentsXML As String
        Public Property EBTIssuedFoodList As EBTIssuedFood() = {}
        Public Property EBTIssuedFoodDeletedList As EBTIssuedFood() = {}
        Public Property EBTUniqueIssuanceList As EBTUniqueIssuance() = {}
        Public Property EBTUniqueIssuanceDeletedList As EBTUniqueIssuance() = {}
    End Class

    Public Class EBTIssuedFood
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property EBTI_ID As Guid
        Public Property PCon_ID As Guid?
        Public Property DirectShipIn As Boolean
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property Quantity As Decimal
        Public Property FirstUseDt As DateTimeOffset
        Public Property LastUseDt As DateTimeOffset
    End Class

    Public Class EBTUniqueIssuance
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property EBTI_ID As Guid
        Public Property FirstUseDt As DateTimeOffset
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property UniqueIssuanceNR As Long
    End Class

    Public Class EBTCardTransaction
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property EBTC_ID As Guid?
        Public Property EBTTransactionTypeCd As String
        Public Property HotCardReasonCd As String
        Public Property LA_ID As Guid?
        Public Property Cln_ID As Guid?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property ModifyStfpID As Guid
        Public Property ModifyDt As Date
        Public Property HotCardEffectiveDt As DateTimeOffset?
        Public Property TransactionDt As DateTimeOffset?
        Public Property SendDt As DateTimeOffset?
        Public Property SendFileNm As String
    End Class

    Public Class EBTAdjustmentTransaction
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property EBTC_ID As Guid?
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property TransTypeCd As String
        Public Property TransactionDt As DateTimeOffset?
        Public Property SendDt As DateTimeOffset?
        Public Property SendFileNm As String
        Public Property ReadCardContentsXML As String
        Public Property ManAdjReasonCd As String
        Public Property ManAdjReason As String
        Public Property InitiatingUserID As String
        Public Property WorkstationID As String
        Public Property EBTAdjustmentFoodList As EBTAdjustmentFood() = {}
        Public Property EBTAdjustmentFoodDeletedList As EBTAdjustmentFood() = {}
        Public Property UniqueNr As Integer
    End Class

    Public Class EBTAdjustmentFood
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property EBTA_ID As Guid?
        Public Property PCon_ID As Guid?
        Public Property InsertStfpID As Guid
        Public Property FirstUseDt As DateTimeOffset?
        Public Property LastUseDt As DateTimeOffset?
        Public Property Quantity As Decimal?
        Public Property InsertDt As Date
    End Class

    Public Class EBTRemoteIssuance
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property EBTC_ID As Guid
        Public Property Vend_ID As Guid?
        Public Property RemoteRefNr As Integer
        Public Property StatusCd As String
        Public Property AvailFileNm As String
        Public Property LoadFileNm As String
        Public Property EBTIssueTypeCd As String
        Public Property ProrationOverrideCd As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property IssueDt As DateTimeOffset
        Public Property SentAvailableDt As DateTimeOffset?
        Public Property CancelDt As DateTimeOffset?
        Public Property ProrationReissueOverrideCd As String
        Public Property EBTRemoteIssuedFoodList As EBTRemoteIssuedFood() = {}
        Public Property EBTRemoteIssuedFoodDeletedList As EBTRemoteIssuedFood() = {}
    End Class

    Public Class EBTRemoteIssuedFood
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property EBTRI_ID As Guid
        Public Property RecordTypeCd As String
        Public Property Quantity As Decimal
        Public Property PCon_ID As Guid?
        Public Property DirectShipIn As Boolean
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
        Public Property FirstUseDt As DateTimeOffset
        Public Property LastUseDt As DateTimeOffset
    End Class

    Public Class ARFD4
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property EBTC_ID As Guid
        Public Property StatusCd As String
        Public Property SendDt As DateTimeOffset?
        Public Property SendFileNm As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

    Public Class ARFE2
        Inherits WICBusinessObject
        Public Property ID As Guid
        Public Property EBTC_ID As Guid
        Public Property StatusCd As String
        Public Property SendDt As DateTimeOffset?
        Public Property SendFileNm As String
        Public Property InsertStfpID As Guid
        Public Property InsertDt As Date
    End Class

End Namespace
