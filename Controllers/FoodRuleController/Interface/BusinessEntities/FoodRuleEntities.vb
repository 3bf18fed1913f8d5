Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace FoodRuleController.Interface.BusinessEntities

    ''' <summary>
    ''' A participant profile: the food package of one participant type, breastfeeding level, age band in months
    ''' (no bounds for women) and special diet or multiples case, with its food changes and model Rxs.
    ''' Status "A" is active, "D" deactivated.
    ''' </summary>
    <Serializable()>
    Public Class cPProfileReadOnly
        Inherits cWICBusinessObject
        Public Property ID As Guid
        Public Property ParticipantTypeCd As String
        Public Property BFLevelCd As String
        Public Property MinAgeMoNr As Nullable(Of Integer)
        Public Property MaxAgeMoNr As Nullable(Of Integer)
        Public Property SpecialDietIn As Boolean
        Public Property MultiplesIn As Boolean
        Public Property CombineAverageIn As Boolean
        Public Property FoodPackageSwitchIn As Boolean
        Public Property Status As String
        ''' <summary>
        ''' Changes to the previous package when a participant moves into this profile.
        ''' </summary>
        Public Property cFoodChangeList As New ClientList(Of cFoodChange)
        Public Property cModelForProfileList As New ClientList(Of cModelForProfile)
    End Class

    ''' <summary>
    ''' One change to a package container: ADD, CHNG (ChangeQt is the new full-package quantity) or REMV.
    ''' </summary>
    <Serializable()>
    Public Class cFoodChange
        Inherits cWICBusinessObject
        Public Property PCon_ID As Guid
        Public Property ChangeQt As Decimal
        Public Property ChangeTypeCd As String
    End Class

    ''' <summary>
    ''' A model Rx of a profile with its full, two-thirds and one-third package datasets, laid out as the Rx
    ''' food package (table FoodItems: CategoryID, CategoryDescription, ItemID, ItemDescription, Month, Total,
    ''' Direct, CanDirect, UOM, ContainerSizeCd, MedDocID, MedDocNr, CVV, ContainerDuplicationNr, F1).
    ''' </summary>
    <Serializable()>
    Public Class cModelForProfile
        Inherits cWICBusinessObject
        Public Property ProfileID As Guid
        Public Property Name As String
        Public Property DefaultModelIn As Boolean
        Public Property FullRxDataset As DataSet
        Public Property TwoThirdRxDataset As DataSet
        Public Property OneThirdRxDataset As DataSet
    End Class

    ''' <summary>
    ''' A food category. Formula, exempt infant formula and medical food categories carry their flag.
    ''' </summary>
    <Serializable()>
    Public Class cFoodCategoryReadOnly
        Inherits cWICBusinessObject
        Public Property ID As Guid
        Public Property Name As String
        Public Property CategoryNr As Byte
        Public Property FormulaIn As Boolean
        Public Property MedicalFoodIn As Nullable(Of Boolean)
        Public Property ExemptInfantFormulaIn As Nullable(Of Boolean)
        Public Property CashValueVoucherIn As Nullable(Of Boolean)
        Public Property EffectiveDtAsSaved As Date
        Public Property EndDtAsSaved As Date
    End Class

    ''' <summary>
    ''' A product (subcategory) of a food category. UOMCd: empty for ounces, "p" for dollars, else the unit.
    ''' </summary>
    <Serializable()>
    Public Class cProductReadOnly
        Inherits cWICBusinessObject
        Public Property ID As Guid
        Public Property FC_ID As Guid
        Public Property Name As String
        Public Property FormulaTypeCd As String
        Public Property UOMCd As String
        Public Property DecimalBasedIssuanceCd As String
        Public Property InfantFoodIn As Boolean
        Public Property MinimumIssuanceNr As Decimal
        Public Property MultiplierIssuanceNr As Nullable(Of Decimal)
        Public Property SubCategoryNr As Short
        ''' <summary>
        ''' The subcategory number (three digits) and the product name, e.g. "001 Eggs".
        ''' </summary>
        Public Property SubCategoryDisplayNumberAndName As String
        Public Property EffectiveDtAsSaved As Date
        Public Property EndDtAsSaved As Date
        Public Property cProdContainerReadOnlyList As New ClientList(Of cProdContainerReadOnly)
        Public Property cFRProdReadOnlyList As New ClientList(Of cFRProdReadOnly)
    End Class

    ''' <summary>
    ''' A container of a product: the unit issued. UnitsPerContainerNr is in the product unit; PreparedSizeNr,
    ''' when set (formula), is the reconstituted fluid ounces. The prorate fractions give the 1/3 and 2/3 amounts.
    ''' </summary>
    <Serializable()>
    Public Class cProdContainerReadOnly
        Inherits cWICBusinessObject
        Public Property ID As Guid
        Public Property Prod_ID As Guid
        Public Property FIDc As String
        Public Property UnitsPerContainerNr As Decimal
        Public Property PreparedSizeNr As Nullable(Of Decimal)
        Public Property Prorate1Pct As Decimal
        Public Property Prorate2Pct As Decimal
        Public Property ProrateToZeroIn As Boolean
        Public Property AllowWithInfantIn As Boolean
        Public Property CombineAverageIn As Boolean
        Public Property DirectShipCandidateIn As Boolean
        Public Property ContainerSizeCd As String
        Public Property Status As String
        Public Property EffectiveDtAsSaved As Date
        Public Property EndDtAsSaved As Date
        Public Property cFIRebateRateROList As New ClientList(Of cFIRebateRateRO)
    End Class

    ''' <summary>
    ''' A food rule of a profile: the most a month's package (full, 2/3, 1/3) may hold of its foods, in the rule
    ''' unit (container units times the product's nutritional equivalent).
    ''' </summary>
    <Serializable()>
    Public Class cFoodRuleForProfile
        Inherits cWICBusinessObject
        Public Property FoodRuleID As Guid
        Public Property Name As String
        Public Property MaxConstraintNr As Decimal
        Public Property Partial2ConstraintNr As Decimal
        Public Property Partial1ConstraintNr As Decimal
        Public Property cFoodInFoodRuleList As New ClientList(Of cFoodInFoodRule)
    End Class

    ''' <summary>
    ''' A container a food rule covers.
    ''' </summary>
    <Serializable()>
    Public Class cFoodInFoodRule
        Inherits cWICBusinessObject
        Public Property ContainerID As Guid
    End Class

    ''' <summary>
    ''' How many rule units one unit of a product counts for in the food rule FDR_ID.
    ''' </summary>
    <Serializable()>
    Public Class cFRProdReadOnly
        Inherits cWICBusinessObject
        Public Property FDR_ID As Guid
        Public Property NutritionalEqNr As Decimal
    End Class

    ''' <summary>
    ''' The item (UPC) behind a container, with the rebate rates it carries; the end date is exclusive.
    ''' </summary>
    <Serializable()>
    Public Class cDetailProductReadOnly
        Inherits cWICBusinessObject
        Public Property EffectiveDt As Date
        Public Property EndDt As Date
        Public Property cUPCRebateRateROList As New ClientList(Of cUPCRebateRateRO)
    End Class

    ''' <summary>
    ''' A rebate rate period of a container (contract formula); no end date means open.
    ''' </summary>
    <Serializable()>
    Public Class cFIRebateRateRO
        Inherits cWICBusinessObject
        Public Property EffectiveDt As Nullable(Of Date)
        Public Property EndDt As Nullable(Of Date)
    End Class

    ''' <summary>
    ''' A rebate rate period of a detail product (UPC); no end date means open.
    ''' </summary>
    <Serializable()>
    Public Class cUPCRebateRateRO
        Inherits cWICBusinessObject
        Public Property EffectiveDt As Nullable(Of Date)
        Public Property EndDt As Nullable(Of Date)
    End Class

End Namespace
