Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports TALMEBEX.FoodRuleController.[Interface].Services
Imports TALMEBEX.FoodRuleController.[Interface].BusinessEntities

Namespace Custom
''' <summary>
''' Splits each food's monthly quantity across FIs when only part of the package is issued. Only
''' package amounts 1 and 2 are prorated. Each food's FisForItem list is read both by position and
''' by _fiSeqNumber - 1, so both must line up.
''' </summary>
Public Class FoodBenefitsProration

#Region "Member Variables"

    Private _pkgAmt As Short
    Private _proratedNumberOfFIs As Byte
    Private _foodItems As New ClientList(Of FoodBenefitsProrationItem)
    Private _mixedFIInds As New List(Of Boolean)

    Private _foodRuleService As IFoodRuleService
    Private _allContainers As ClientList(Of cProdContainerReadOnly)

#End Region

#Region "Public Properties"

    Public Overridable Property FoodRuleService() As IFoodRuleService
        Get
            Return _foodRuleService
        End Get
        Set(ByVal value As IFoodRuleService)
            _foodRuleService = value
        End Set
    End Property

    ''' <summary>
    ''' Loaded on first use and then cached for the life of this instance. The service must already
    ''' be set, which the parameterless constructor does not do.
    ''' </summary>
    Protected ReadOnly Property AllContainers() As ClientList(Of cProdContainerReadOnly)
        Get
            If _allContainers Is Nothing Then
                _allContainers = _foodRuleService.GetContainers(False, False)
            End If

            Return _allContainers
        End Get
    End Property

    Public ReadOnly Property ProratedNumberOfFIs() As Byte
        Get
            Return _proratedNumberOfFIs
        End Get
    End Property

    Public Property FoodItems() As ClientList(Of FoodBenefitsProrationItem)
        Get
            Return _foodItems
        End Get
        Set(ByVal value As ClientList(Of FoodBenefitsProrationItem))
            _foodItems = value
        End Set
    End Property

    Protected Property MixedFIInds() As List(Of Boolean)
        Get
            Return _mixedFIInds
        End Get
        Set(ByVal value As List(Of Boolean))
            _mixedFIInds = value
        End Set
    End Property

#End Region

#Region "Public Methods"

    Public Sub New()

    End Sub
    Public Sub New(ByVal pkgAmt As Short, ByRef foodRuleService As IFoodRuleService)
        _pkgAmt = pkgAmt
        _foodRuleService = foodRuleService
    End Sub

    ''' <summary>
    ''' Returns the new item's index so the caller can fill its FisForItem. If the container is not
    ''' found, the item gets whole-number issuance, rates of 0.667 and 0.333, and no prorate to
    ''' zero. If the container is found but its product is not, the container's rates are kept and
    ''' issuance is whole-number.
    ''' </summary>
    Public Function PopulateProrationFoodItem(ByVal containerID As Guid, ByVal fiQty As Decimal, ByVal direct As Boolean, ByVal cvv As Boolean) As Integer
        Dim foodItem As New FoodBenefitsProrationItem
        Dim container As cProdContainerReadOnly
        Dim product As cProductReadOnly
        Dim criteria As Hashtable

        foodItem.TotalQtyIn = fiQty
        foodItem.DirectShip = direct
        foodItem.ContainerID = containerID

        criteria = New Hashtable

        criteria.Add("ID", containerID)
        container = AllContainers.FindFirstInTheList(criteria)
        product = Nothing
        If container IsNot Nothing Then
            product = _foodRuleService.GetProduct(container.Prod_ID)
        End If
        If product IsNot Nothing Then
            foodItem.DecimalIssuanceCode = product.DecimalBasedIssuanceCd
        Else
            foodItem.DecimalIssuanceCode = "WHOL"
        End If

        If container IsNot Nothing Then
            foodItem.ProrateToZeroIn = container.ProrateToZeroIn
            foodItem.Prorate2Pct = container.Prorate2Pct
            foodItem.Prorate1Pct = container.Prorate1Pct
        Else
            foodItem.ProrateToZeroIn = False
            foodItem.Prorate2Pct = 0.667D
            foodItem.Prorate1Pct = 0.333D
        End If

        foodItem.CashValueVoucher = cvv

        _foodItems.Add(foodItem)
        Return _foodItems.IndexOf(foodItem)

    End Function

    ''' <summary>
    ''' Returns False and leaves every item unchanged when the package amount is not 1 or 2.
    ''' </summary>
    Public Function Prorate(ByVal mixedDirect As Boolean) As Boolean
        Dim success As Boolean = True

        If _pkgAmt = 2 _
           OrElse _pkgAmt = 1 Then
            ProrateForTailoredPkg(success, mixedDirect)
        Else
            success = False
        End If

        Return success

    End Function

    ''' <summary>
    ''' Prorates only the first food item, so at least one item must have been added. When mixable
    ''' is False, a food spread over several FIs is not split.
    ''' </summary>
    Public Function ProrateSingleRow(ByVal mixable As Boolean) As Boolean
        Dim success As Boolean = True

        If _pkgAmt = 2 _
           OrElse _pkgAmt = 1 Then
            ProrateForTailoredSingleFood(success, mixable)
        Else
            success = False
        End If

        Return success

    End Function

#End Region

#Region "Protected Methods"

    Protected Function GetProduct(ByVal productID As Guid) As cProductReadOnly
        Return _foodRuleService.GetProduct(productID)
    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Fills _qtyOut for every item. Non-mixed foods go into packed slots from 0 upward:
    ''' cash-value-voucher foods first, then direct-ship foods, then the rest. Mixed foods share the
    ''' slots after those.
    ''' </summary>
    Private Sub ProrateForTailoredPkg(ByRef success As Boolean, ByVal mixedDirect As Boolean)
        Dim allFICount As Byte = 0
        Dim foodItem As FoodBenefitsProrationItem
        Dim containerQtyFIs As Byte
        Dim proratedAllFIs As Byte
        Dim mixedFIs As Byte
        Dim noMixedFIs As Byte
        Dim x As Byte
        Dim firstFIForProd As Hashtable
        Dim totalDistinctProds As Integer
        Dim firstFIForProdIndex As Integer
        Dim itemNumber As Integer
        Dim foodItemQtyOUt As Integer
        Dim proxProd As Integer

        ' Every item is taken to have as many FIs as the first one. With no items, no indicators
        ' are added and nothing is prorated.
        If _foodItems.Count > 0 Then allFICount = _foodItems(0).FisForItem.Count

        'first, add needed mixed FI indicators for all food items
        For x = 1 To allFICount Step 1
            _mixedFIInds.Add(False)
        Next

        'next, iterate through all food items to look for containers with 
        'more than 1 FI
        For Each foodItem In _foodItems
            ' FirstFIIndex starts at -1 and is set only once, from the first FI with quantity. It
            ' is zero-based.
            containerQtyFIs = 0
            For Each FI As FoodBenefitsProrationItem.FIForItem In foodItem.FisForItem
                If FI._qtyIn > 0 Then
                    containerQtyFIs = containerQtyFIs + 1
                    If foodItem.FirstFIIndex < 0 Then
                        foodItem.FirstFIIndex = FI._fiSeqNumber - 1
                    End If
                End If
            Next

            'if more than 1 FI, then this is a mixed food item
            If containerQtyFIs > 1 Then
                foodItem.MixedFood = True

                foodItem.SplitFIs = True

                For Each FI As FoodBenefitsProrationItem.FIForItem In foodItem.FisForItem

                    'also, turn on indicator for each FI that gets split
                    If FI._qtyIn > 0 Then
                        _mixedFIInds.Item(FI._fiSeqNumber - 1) = True
                    End If
                Next
            End If
        Next

        'next, re-iterate through all food items to look for other food items that 
        'have a fi that is being used to mix containers
        For Each foodItem In _foodItems
            ' Must run after every split FI has been flagged. A food on one flagged FI becomes
            ' mixed but not split, so all of its quantity goes to a single slot.
            For Each FI As FoodBenefitsProrationItem.FIForItem In foodItem.FisForItem
                If FI._qtyIn > 0 _
                   AndAlso _mixedFIInds.Item(FI._fiSeqNumber - 1) = True Then
                    foodItem.MixedFood = True
                    Exit For
                End If
            Next
        Next

        'next, compute total number of FIs to prorate compute FIs for the  mixed 
        'containers
        mixedFIs = 0
        ' Worked example: 4 FIs, 2 of them flagged, package amount 2. The 2 * 2 / 3 = 1.33 mixed
        ' FIs become 1, and the 2 unflagged FIs are added, so the result is 3.
        proratedAllFIs = ProratedFIs(allFICount, _mixedFIInds, mixedFIs)

        'next compute FIs for non-mixed containers
        noMixedFIs = proratedAllFIs - mixedFIs


        'compute food items for non-mixed containers for cvv
        firstFIForProd = New Hashtable
        ' Starting at -1 gives the first distinct FirstFIIndex slot 0. Foods that share a
        ' FirstFIIndex share a slot, so the output is packed from the front no matter which FI
        ' each food started on.
        totalDistinctProds = -1
        firstFIForProdIndex = 0
        For Each foodItem In _foodItems
            If foodItem.FirstFIIndex >= 0 AndAlso Not foodItem.MixedFood AndAlso foodItem.CashValueVoucher Then

                'determine which prod this food item is associated with.  Prods can be selected
                'in any order.  so need to find first occurance of each prod independent
                'of item index within fis for item
                If firstFIForProd.Contains(foodItem.FirstFIIndex) Then
                    firstFIForProdIndex = CType(firstFIForProd(foodItem.FirstFIIndex), Integer)
                Else
                    totalDistinctProds = totalDistinctProds + 1
                    firstFIForProdIndex = totalDistinctProds
                    firstFIForProd.Add(foodItem.FirstFIIndex, firstFIForProdIndex)
                End If

                foodItem.TotalQtyOut = foodItem.ProratedQty(foodItem.TotalQtyIn, _pkgAmt)
                ' FIForItem is a structure, so the list hands back a copy. The changed copy must
                ' be written back or the quantity is lost.
                Dim tmpFII As New FoodBenefitsProrationItem.FIForItem
                tmpFII = foodItem.FisForItem(firstFIForProdIndex)
                tmpFII._qtyOut = foodItem.TotalQtyOut
                foodItem.FisForItem(firstFIForProdIndex) = tmpFII
            End If
        Next

        'compute food items for non-mixed containers for ds
        For Each foodItem In _foodItems
            If foodItem.FirstFIIndex >= 0 AndAlso Not foodItem.MixedFood AndAlso foodItem.DirectShip Then

                'determine which prod this food item is associated with.  Prods can be selected
                'in any order.  so need to find first occurance of each prod independent
                'of item index within fis for item
                If firstFIForProd.Contains(foodItem.FirstFIIndex) Then
                    firstFIForProdIndex = CType(firstFIForProd(foodItem.FirstFIIndex), Integer)
                Else
                    totalDistinctProds = totalDistinctProds + 1
                    firstFIForProdIndex = totalDistinctProds
                    firstFIForProd.Add(foodItem.FirstFIIndex, firstFIForProdIndex)
                End If

                foodItem.TotalQtyOut = foodItem.ProratedQty(foodItem.TotalQtyIn, _pkgAmt)
                Dim tmpFII As New FoodBenefitsProrationItem.FIForItem
                tmpFII = foodItem.FisForItem(firstFIForProdIndex)
                tmpFII._qtyOut = foodItem.TotalQtyOut
                foodItem.FisForItem(firstFIForProdIndex) = tmpFII
            End If
        Next

        'compute food items for non-mixed containers for neither cvv nor ds
        For Each foodItem In _foodItems
            If foodItem.FirstFIIndex >= 0 AndAlso Not foodItem.MixedFood AndAlso Not foodItem.CashValueVoucher And Not foodItem.DirectShip Then

                'determine which prod this food item is associated with.  Prods can be selected
                'in any order.  so need to find first occurance of each prod independent
                'of item index within fis for item
                If firstFIForProd.Contains(foodItem.FirstFIIndex) Then
                    firstFIForProdIndex = CType(firstFIForProd(foodItem.FirstFIIndex), Integer)
                Else
                    totalDistinctProds = totalDistinctProds + 1
                    firstFIForProdIndex = totalDistinctProds
                    firstFIForProd.Add(foodItem.FirstFIIndex, firstFIForProdIndex)
                End If

                foodItem.TotalQtyOut = foodItem.ProratedQty(foodItem.TotalQtyIn, _pkgAmt)
                Dim tmpFII As New FoodBenefitsProrationItem.FIForItem
                tmpFII = foodItem.FisForItem(firstFIForProdIndex)
                tmpFII._qtyOut = foodItem.TotalQtyOut
                foodItem.FisForItem(firstFIForProdIndex) = tmpFII
            End If
        Next


        ' The counter now equals the number of packed slots used, which makes it the first free
        ' slot for mixed foods.
        totalDistinctProds = totalDistinctProds + 1

        'now prorate the mixed food items
        For Each foodItem In _foodItems
            If foodItem.MixedFood Then
                foodItem.TotalQtyOut = foodItem.ProratedQty(foodItem.TotalQtyIn, _pkgAmt)

                ' The quantity is converted to Integer here, so the loop below hands out whole
                ' units only.
                foodItemQtyOUt = foodItem.TotalQtyOut
                If foodItem.SplitFIs Then
                    ' A split food is spread from the first free slot up to the last prorated FI,
                    ' and gets at least one slot. Example: first free slot 1, 3 prorated FIs,
                    ' quantity 5: slot 1 gets 3 and slot 2 gets 2.
                    proxProd = proratedAllFIs - 1
                    If proxProd < totalDistinctProds Then
                        proxProd = totalDistinctProds
                    End If
                Else
                    proxProd = totalDistinctProds
                End If

                ' Each pass adds one unit to each slot in turn and wraps until the quantity runs
                ' out.
                Do While foodItemQtyOUt > 0
                    For itemNumber = totalDistinctProds To proxProd Step 1
                        Dim tmpFII As New FoodBenefitsProrationItem.FIForItem
                        tmpFII = foodItem.FisForItem(itemNumber)
                        tmpFII._qtyOut += 1
                        foodItem.FisForItem(itemNumber) = tmpFII
                        foodItemQtyOUt -= 1
                        If foodItemQtyOUt <= 0 Then Exit Do
                    Next
                Loop
            End If
        Next

        _proratedNumberOfFIs = proratedAllFIs

    End Sub

    ''' <summary>
    ''' Single-item form of ProrateForTailoredPkg. A non-mixed quantity goes to the food's own
    ''' FirstFIIndex rather than a packed slot, and a split starts from that index.
    ''' </summary>
    Private Sub ProrateForTailoredSingleFood(ByRef success As Boolean, ByVal mixable As Boolean)
        Dim allFICount As Byte = 0
        Dim foodItem As FoodBenefitsProrationItem
        Dim containerQtyFIs As Byte
        Dim proratedAllFIs As Byte
        Dim mixedFIs As Byte
        Dim noMixedFIs As Byte
        Dim x As Byte
        Dim firstFIIndex As Integer
        Dim itemNumber As Integer
        Dim foodItemQtyOUt As Integer
        Dim foodItemNo As Integer
        Dim tmpFI As New FoodBenefitsProrationItem.FIForItem


        If _foodItems.Count > 0 Then allFICount = _foodItems(0).FisForItem.Count

        'first, add needed mixed FI indicators for all food items
        For x = 1 To allFICount Step 1
            _mixedFIInds.Add(False)
        Next

        'we assume there is 1 and only 1 food item
        foodItem = _foodItems(0)
        containerQtyFIs = 0
        For Each FI As FoodBenefitsProrationItem.FIForItem In foodItem.FisForItem
            If FI._qtyIn > 0 Then
                containerQtyFIs = containerQtyFIs + 1
                If foodItem.FirstFIIndex < 0 Then
                    foodItem.FirstFIIndex = FI._fiSeqNumber - 1
                End If
            End If
        Next


        'if more than 1 FI, then this is a mixed food item
        If containerQtyFIs > 1 And mixable Then
            foodItem.MixedFood = True

            foodItem.SplitFIs = True

            For Each FI As FoodBenefitsProrationItem.FIForItem In foodItem.FisForItem

                'also, turn on indicator for each FI that gets split
                If FI._qtyIn > 0 Then
                    _mixedFIInds.Item(FI._fiSeqNumber - 1) = True
                End If
            Next
        End If

        'iterate the food items to look for other food items that 
        'have a fis that is being used to mix containers
        For Each FI As FoodBenefitsProrationItem.FIForItem In foodItem.FisForItem
            If FI._qtyIn > 0 _
               AndAlso _mixedFIInds.Item(FI._fiSeqNumber - 1) = True Then
                foodItem.MixedFood = True
                Exit For
            End If
        Next

        'next, compute total number of FIs to prorate compute FIs for the  mixed 
        'containers
        mixedFIs = 0
        proratedAllFIs = ProratedFIs(allFICount, _mixedFIInds, mixedFIs)

        'next compute FIs for non-mixed containers
        noMixedFIs = proratedAllFIs - mixedFIs


        'now compute food items for non-mixed containers for cvv 
        foodItem = _foodItems(0)
        firstFIIndex = foodItem.FirstFIIndex
        If firstFIIndex >= 0 Then
            If Not foodItem.MixedFood AndAlso foodItem.CashValueVoucher Then

                foodItem.TotalQtyOut = foodItem.ProratedQty(foodItem.TotalQtyIn, _pkgAmt)
                tmpFI = foodItem.FisForItem(firstFIIndex)
                tmpFI._qtyOut = foodItem.TotalQtyOut
                foodItem.FisForItem(firstFIIndex) = tmpFI
            End If
        End If

        'compute food items for non-mixed containers for ds
        foodItem = _foodItems(0)
        firstFIIndex = foodItem.FirstFIIndex
        If firstFIIndex >= 0 Then
            If Not foodItem.MixedFood AndAlso foodItem.DirectShip Then

                foodItem.TotalQtyOut = foodItem.ProratedQty(foodItem.TotalQtyIn, _pkgAmt)
                tmpFI = foodItem.FisForItem(firstFIIndex)
                tmpFI._qtyOut = foodItem.TotalQtyOut
                foodItem.FisForItem(firstFIIndex) = tmpFI
            End If
        End If

        'compute food items for non-mixed containers for neither cvv nor ds
        foodItem = _foodItems(0)
        firstFIIndex = foodItem.FirstFIIndex
        If firstFIIndex >= 0 Then
            If Not foodItem.MixedFood AndAlso Not foodItem.CashValueVoucher And Not foodItem.DirectShip Then

                foodItem.TotalQtyOut = foodItem.ProratedQty(foodItem.TotalQtyIn, _pkgAmt)
                tmpFI = foodItem.FisForItem(firstFIIndex)
                tmpFI._qtyOut = foodItem.TotalQtyOut
                foodItem.FisForItem(firstFIIndex) = tmpFI
            End If
        End If

        'now prorate the mixed food item(s)
        If foodItem.MixedFood Then
            firstFIIndex = foodItem.FirstFIIndex
            foodItem.TotalQtyOut = foodItem.ProratedQty(foodItem.TotalQtyIn, _pkgAmt)

            foodItemQtyOUt = foodItem.TotalQtyOut
            If foodItem.SplitFIs Then
                ' Spreads from FirstFIIndex to the last prorated FI. When FirstFIIndex lies past
                ' that, the whole quantity goes to FirstFIIndex.
                foodItemNo = proratedAllFIs - 1
                If foodItemNo < firstFIIndex Then
                    foodItemNo = firstFIIndex
                End If
            Else
                foodItemNo = firstFIIndex
            End If

            Do While foodItemQtyOUt > 0
                For itemNumber = firstFIIndex To foodItemNo Step 1
                    tmpFI = foodItem.FisForItem(itemNumber)
                    tmpFI._qtyOut += 1
                    foodItem.FisForItem(itemNumber) = tmpFI
                    foodItemQtyOUt -= 1
                    If foodItemQtyOUt <= 0 Then Exit Do
                Next
            Loop
        End If


        _proratedNumberOfFIs = proratedAllFIs


    End Sub

    ''' <summary>
    ''' Returns the unflagged FI count plus the prorated count of flagged FIs. The flagged part is
    ''' also returned through mixedFIsOut.
    ''' </summary>
    Private Function ProratedFIs(ByVal allFICount As Byte, ByVal mixedInds As List(Of Boolean), ByRef mixedFIsOut As Byte) As Byte
        Dim nonMixedFIs As Byte
        Dim mixedFIs As Byte
        Dim mixedFIIndicator As Boolean

        mixedFIs = 0
        For Each mixedFIIndicator In mixedInds
            If mixedFIIndicator Then
                mixedFIs = mixedFIs + 1
            End If
        Next
        ' Byte arithmetic is overflow-checked, so the flags set to True must not outnumber
        ' allFICount.
        nonMixedFIs = allFICount - mixedFIs
        ' The division gives a Double that is rounded to the nearest Byte, halves going to even.
        ' Examples: 2 * 1 / 3 = 0.67 becomes 1; 5 * 1 / 3 = 1.67 becomes 2.
        mixedFIsOut = (mixedFIs * _pkgAmt) / 3

        ' At least one FI is kept while any FI is flagged. Example: 1 * 1 / 3 = 0.33 would
        ' otherwise give 0.
        If mixedFIs > 0 AndAlso mixedFIsOut = 0 Then
            mixedFIsOut = 1   ' see note 8. Prepare Food Benefits Balance->>steps 3.Compute FIs For All Items 
        End If

        Return nonMixedFIs + mixedFIsOut
    End Function

#End Region

End Class
End Namespace
