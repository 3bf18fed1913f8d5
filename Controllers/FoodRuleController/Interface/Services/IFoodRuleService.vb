Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities

Namespace FoodRuleController.Interface.Services

    ''' <summary>
    ''' Food package reference data: participant profiles with their food changes and model Rxs, food categories,
    ''' products, containers, food rules, and infant formula amounts by age and breastfeeding type.
    ''' In the (activeOnly, reload) flag pairs, activeOnly keeps only rows active and in effect today (for a new
    ''' Rx; an existing Rx reads with False so that ended rows are still found), and reload rereads the data first.
    ''' Lists are new on each call, so a caller may change or clear them; the items in them are shared.
    ''' </summary>
    Public Interface IFoodRuleService

        Function GetContainers(ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cProdContainerReadOnly)
        ''' <summary>The containers of the products of one food category.</summary>
        Function GetContainers(ByVal foodCategoryId As Guid, ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cProdContainerReadOnly)
        Function GetFoodCategories(ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cFoodCategoryReadOnly)
        ''' <summary>The product, or Nothing when unknown.</summary>
        Function GetProduct(ByVal productId As Guid) As cProductReadOnly
        Function GetProducts(ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cProductReadOnly)
        ''' <summary>The profile, whatever its status, or Nothing when unknown.</summary>
        Function GetParticipantProfile(ByVal profileId As Guid) As cPProfileReadOnly
        ''' <summary>
        ''' The active profile that fits: same type and breastfeeding level code, an age inside its bounds (no age
        ''' fits only a profile without bounds), and the special diet and multiples flags, a special diet or
        ''' multiples profile taken first and the plain one when there is none. Nothing when none fits.
        ''' </summary>
        Function GetParticipantProfile(ByVal participantTypeCd As String, ByVal bfLevelCd As String, ByVal specialDietIn As Boolean, ByVal multiples As Boolean, ByVal ageMonths As Nullable(Of Byte)) As cPProfileReadOnly
        Function GetParticipantProfiles(ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cPProfileReadOnly)
        ''' <summary>The food rules of a profile in effect on a date.</summary>
        Function GetFoodRulesForProfile(ByVal profileId As Guid, ByVal asOfDate As Date) As ClientList(Of cFoodRuleForProfile)
        ''' <summary>The model Rxs of a profile, their package datasets built anew on each call.</summary>
        Function GetModelRxsForProfile(ByVal profileId As Guid, ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cModelForProfile)
        ''' <summary>The items (UPCs) behind a container with their rebate rates.</summary>
        Function GetDetailProducts(ByVal containerId As Guid, ByVal activeOnly As Boolean, ByVal reload As Boolean) As ClientList(Of cDetailProductReadOnly)
        ''' <summary>
        ''' The monthly maximum of reconstituted fluid ounces of a formula type (POWD, CONC, RTF) at an age for a
        ''' breastfeeding type (1 fully formula fed, 2 partially breastfed); 0 when there is none.
        ''' </summary>
        Function GetFormulaMaxForBFType(ByVal ageMonths As Short, ByVal formulaTypeCd As String, ByVal bfType As Integer) As Double
        ''' <summary>
        ''' Where a monthly amount of formula (reconstituted fluid ounces of the given formula type) lies for an
        ''' infant of the given age: within the partially breastfed maximum, out of it but under the fully formula
        ''' fed amount, or at the fully formula fed amount.
        ''' </summary>
        Function IsWICFormulaLevelWithinRange(ByVal ageMonths As Short, ByVal formulaLevel As String, ByVal ounces As Short) As FormulaFeedingRange

    End Interface

    ''' <summary>
    ''' Where a monthly amount of infant formula lies (see IsWICFormulaLevelWithinRange).
    ''' </summary>
    Public Enum FormulaFeedingRange
        Within = 0
        OutSide = 1
        FullFormula = 2
    End Enum

    ''' <summary>
    ''' The same ranges under the names the mother's breastfeeding level rule compares with: WithinNormal is
    ''' Within, BelowNormal is OutSide.
    ''' </summary>
    Public Enum Status
        WithinNormal = FormulaFeedingRange.Within
        BelowNormal = FormulaFeedingRange.OutSide
    End Enum

End Namespace
