' Checks a participant's prescription food package before issuance. It verifies medical
' documentation dates against the first use date, compares direct-ship flags with related
' participants' current packages, checks quantity steps for decimal-based products, and sorts
' formula items into contract and non-contract. Most checks first expand RxFoodPackage into food
' items through ParseRXFoodPackageDataset. Container, product and food category lookups go through
' _foodRuleService. Failed checks append Alert entries whose code and text come from the error
' message service. The formula properties recompute the shared _bHas… flags on every read, so
' reading them is never just a field access.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.WICBCDMValidationHelper
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities

Partial Public Class cParticipantRX
    Inherits cWICBusinessObject

    ''' <summary>
    ''' Returns False as soon as any distinct documentation date linked from a food item is earlier
    ''' than the first use date. It returns True when there is no medical documentation, no item
    ''' references a record, or no referenced record has a date.
    ''' </summary>
    Public Function VerifyMedicalDocumentation(Optional firstUseDt As DateTime? = Nothing) As Boolean

        Dim verify As Boolean = True

        If Me.cMedicalDocumentationList.Count > 0 Then

            Dim lstFoodItems As New ClientList(Of cFIFoodItem)()

            ' The first two arguments are passed as Nothing; only the package dataset and the food
            ' rule service feed the item list.
            ParseRXFoodPackageDataset(Nothing, Nothing, Me.RxFoodPackage, lstFoodItems, _foodRuleService)

            Dim lstDocumentationDates As New List(Of Date)

            For Each fi As cFIFoodItem In lstFoodItems

                If fi.MedDocID <> Guid.Empty Then

                    ' Finds the documentation record the item points to and takes its renewal date
                    ' without the time part.
                    Dim documentationDate = Me.cMedicalDocumentationList.Find(Function(d) d.ID = fi.MedDocID).SpclForRenewDtToUse.GetDateOnly
                    ' A record without a date adds nothing to the list and so cannot fail the
                    ' check.
                    If (Not documentationDate.Equals(Nothing)) Then

                        ' Duplicates are dropped so each distinct date is compared once.
                        If Not lstDocumentationDates.Contains(documentationDate.Value) Then
                            lstDocumentationDates.Add(documentationDate.Value)
                        End If

                    End If

                End If

            Next

            If lstDocumentationDates.Count > 0 Then

                Dim firstUseDate As DateTime
                ' A supplied value equal to the default DateTime counts as absent, so the
                ' package's own effective begin date is used instead.
                If firstUseDt.HasValue AndAlso firstUseDt.Value <> Nothing Then
                    firstUseDate = firstUseDt.Value.Date
                Else
                    ' If the begin date equals the minimum value, firstUseDate keeps its default.
                    ' No documentation date is then earlier, and the check passes.
                    If (Not Me.EffectiveBegDtToUse.Date = DateTimeOffset.MinValue) Then
                        firstUseDate = Me.EffectiveBegDtToUse.Date
                    End If
                End If

                For Each medDocDate As Date In lstDocumentationDates

                    ' The comparison is strict: a documentation date equal to the first use date
                    ' passes, while one a day earlier returns False immediately.
                    If medDocDate < firstUseDate Then
                        Return False
                    End If

                Next

            End If

        End If

        ' verify is never changed, so reaching this line always means True.
        Return verify

    End Function

    'UAT-2163:rename the function
    Private Function VerifyFoodPackageForDirectShip(ByRef part As cParticipant, ByRef alerts As ClientList(Of Alert), ByVal parts As ClientList(Of cParticipant), firstUseDt As Date, lastUseDt As Date) As Boolean

        ' Compares this package's active food items with the current packages of related
        ' participants. It returns False and appends exactly one alert at the first DirectShipIn
        ' mismatch. An inactive participant returns True without any comparison.
        Dim isFoodPkgVerified As Boolean = True
        If part.IsActiveStatus Then

            Dim errorMsgService As ErrorMessageController.Interface.Services.IErrorMessageService = New TALMEBEX.ErrorMessageController.Services.ErrorMessageService()

            Dim guidError As System.Guid

            ' The new alert reuses the EntityId of the last alert already in the list, so it
            ' groups with that entry. With no alerts it gets Guid.Empty.
            If alerts.Count > 0 Then
                guidError = alerts.Last.EntityId
            Else
                guidError = Guid.Empty
            End If

            Dim currentPart As cParticipant = part

            Dim lstFoodItems As New ClientList(Of cFIFoodItem)()

            ParseRXFoodPackageDataset(Nothing, Nothing, Me.RxFoodPackage, lstFoodItems, _foodRuleService)

            ' Only items whose product, category and container pass IsFoodActive for this package
            ' and the use window take part in the comparison.
            lstFoodItems = New ClientList(Of cFIFoodItem)(lstFoodItems.FindAll(Function(foodItem) IsFoodActive(Me, foodItem, firstUseDt, lastUseDt)))

            ' Only the participant's first income-family row is used for the matching below.
            Dim partIncFam As cParticipantIncFamily = part.cParticipantIncFamilyList.First

            ' A candidate must share an income-family row with this participant. An unsaved
            ' row matches on participant ID and income family, and a saved row matches on row ID
            ' and participant ID. Distinct drops a participant matched through several rows.
            Dim lstParticipants As List(Of cParticipant) = (From compPart In parts
                                                            Where Not (compPart.MomPart_ID = currentPart.MomPart_ID AndAlso
                                                                       compPart.MomPart_ID <> Guid.Empty AndAlso
                                                                       compPart.FMem_ID <> currentPart.FMem_ID) AndAlso
                                                                  compPart.MomPart_ID <> currentPart.ID AndAlso
                                                                  compPart.IsActiveStatus
                                                            From compIncFam In compPart.cParticipantIncFamilyList
                                                            Where If(compIncFam.IsNew,
                                                                     compIncFam.Part_ID = currentPart.ID AndAlso compIncFam.IncF_ID = partIncFam.IncF_ID,
                                                                     compIncFam.ID = partIncFam.ID AndAlso compIncFam.Part_ID = partIncFam.Part_ID)
                                                            Select compPart Distinct).ToList()

            ' Before the income-family match, the query drops candidates that share this
            ' participant's MomPart_ID under a different FMem_ID (when that ID is set). It also
            ' drops candidates whose MomPart_ID is this participant and candidates that are not
            ' active.
            For Each cParent As cParticipant In lstParticipants

                ' The related participant's latest current package (its live list holds no
                ' deleted ones) starting on or before firstUseDt is used. A participant with no
                ' such package is skipped.
                Dim currentPackage As cParticipantRX = (From package In cParent.cParticipantRXList
                                                        Where package.IsThisCurrentRx AndAlso package.EffectiveBegDtToUse.Date <= firstUseDt
                                                        Order By package.EffectiveBegDtToUse
                                                        Select package).LastOrDefault()

                If currentPackage IsNot Nothing Then

                    Dim lstCurrentParentFI As New ClientList(Of cFIFoodItem)

                    With currentPackage
                        ' The related package is parsed from its own dataset. Its items are not
                        ' filtered by IsFoodActive, so a match may be an item that is inactive
                        ' there.
                        .ParseRXFoodPackageDataset(Nothing, Nothing, .RxFoodPackage, lstCurrentParentFI, _foodRuleService)
                    End With

                    For Each fi As cFIFoodItem In lstFoodItems  'loop through participants food package current FIs

                        ' Items pair up on category, container and subcategory. Only the
                        ' first match is compared, and an unmatched item is ignored.
                        Dim replicatedFI As cFIFoodItem = (From food In lstCurrentParentFI
                                                           Where food.FoodCategoryID = fi.FoodCategoryID AndAlso
                                                                 food.ContainerID = fi.ContainerID AndAlso
                                                                 food.SubcategoryNr = fi.SubcategoryNr
                                                           Select food).FirstOrDefault()

                        If replicatedFI IsNot Nothing Then

                            'start of uat-2287: checks the direct ship logic and add alert if mismatch is there for at least one fi
                            If replicatedFI.DirectShipIn <> fi.DirectShipIn Then
                                ' One mismatching item fails the whole check. Exit For leaves the
                                ' item loop, and the check after the item loop then leaves the
                                ' participant loop.
                                isFoodPkgVerified = False
                                'add alert and exit
                                Dim foodTypeAlert As Alert = New Alert()
                                foodTypeAlert.EntityId = guidError
                                foodTypeAlert.Title = AlertVerificationTitle

                                ' The alert's public code and description come straight from the
                                ' stored error message, with no placeholders filled.
                                Dim errorMessage As ErrorMessageController.Interface.BusinessEntities.cErrorMessage = errorMsgService.GetErrorMessage(4848)
                                foodTypeAlert.Number = errorMessage.PublicErrorCd.ToString()
                                foodTypeAlert.Description = errorMessage.PublicErrorDc
                                alerts.Add(foodTypeAlert)
                                Exit For
                            End If
                            'end of uat-2287

                        End If

                    Next

                End If

                ' Stops scanning further related participants once a mismatch has been recorded,
                ' so at most one alert is added per call.
                If Not isFoodPkgVerified Then
                    Exit For
                End If

            Next

        End If

        Return isFoodPkgVerified

    End Function

    ''' <summary>
    ''' Returns True only when the item's product, food category and container are all in effect on
    ''' the package's begin date and over the whole firstUseDt to lastUseDt window. The container is
    ''' found in its category's container list, the product from the container, and the category
    ''' from the product's FC_ID.
    ''' </summary>
    Private Function IsFoodActive(package As cParticipantRX, foodItem As cFIFoodItem, firstUseDt As Date, lastUseDt As Date) As Boolean

        Dim isInactive As Boolean = False

        Dim conatinerList As ClientList(Of FoodRuleController.Interface.BusinessEntities.cProdContainerReadOnly) = _foodRuleService.GetContainers(foodItem.FoodCategoryID, False, False)

        Dim container As FoodRuleController.Interface.BusinessEntities.cProdContainerReadOnly
        Dim searchHash As Hashtable = New Hashtable()

        ' FindFirstInTheList matches on property names given as hashtable keys, here the container
        ' ID.
        searchHash.Add("ID", foodItem.ContainerID)
        container = conatinerList.FindFirstInTheList(searchHash)

        Dim productRO As FoodRuleController.Interface.BusinessEntities.cProductReadOnly = _foodRuleService.GetProduct(container.Prod_ID)

        Dim foodCatList As ClientList(Of FoodRuleController.Interface.BusinessEntities.cFoodCategoryReadOnly) = _foodRuleService.GetFoodCategories(False, False)

        ' The same hashtable is cleared and reused for the category lookup.
        searchHash.Clear()

        searchHash.Add("ID", productRO.FC_ID)

        Dim foodCatRO As FoodRuleController.Interface.BusinessEntities.cFoodCategoryReadOnly = foodCatList.FindFirstInTheList(searchHash)

        ' UAT-4413, adding resolved JIRA comment changes
        If productRO.EffectiveDtAsSaved.Date > package.EffectiveBegDtToUse.Date OrElse
            productRO.EndDtAsSaved.Date < package.EffectiveBegDtToUse.Date OrElse
            foodCatRO.EffectiveDtAsSaved.Date > package.EffectiveBegDtToUse.Date OrElse
            foodCatRO.EndDtAsSaved.Date < package.EffectiveBegDtToUse.Date OrElse
            container.EffectiveDtAsSaved.Date > package.EffectiveBegDtToUse.Date OrElse
            container.EndDtAsSaved.Date < package.EffectiveBegDtToUse.Date Then
            isInactive = True
        End If

        ' Each record must start on or before firstUseDt and end on or after lastUseDt. A product
        ' that ends one day before lastUseDt makes the item inactive even if it was valid when the
        ' package began.
        If productRO.EffectiveDtAsSaved.Date > firstUseDt OrElse
            productRO.EndDtAsSaved.Date < lastUseDt OrElse
            foodCatRO.EffectiveDtAsSaved.Date > firstUseDt OrElse
            foodCatRO.EndDtAsSaved.Date < lastUseDt OrElse
            container.EffectiveDtAsSaved.Date > firstUseDt OrElse
            container.EndDtAsSaved.Date < lastUseDt Then
            isInactive = True
        End If

        ' Either failed test marks the item inactive; both must pass to return True.
        Return Not isInactive

    End Function

    ''' <summary>
    ''' Checks that qty is a whole multiple of the step named by the product's
    ''' DecimalBasedIssuanceCd. On failure it adds one alert tied to groupingID and returns False.
    ''' Any code not listed returns True with no alert. Each alert formats the same error message
    ''' with three values: the container description with level and "Qty", the quantity, and the
    ''' step name.
    ''' </summary>
    Private Function VerifyDecimalBasedIssuance(qty As Decimal, level As String, cntnr As FoodRuleController.Interface.BusinessEntities.cProdContainerReadOnly, prod As FoodRuleController.Interface.BusinessEntities.cProductReadOnly, ByRef alerts As ClientList(Of Alert), groupingID As System.Guid, errorMsgService As ErrorMessageController.Interface.Services.IErrorMessageService) As Boolean

        Dim isFoodPkgVerified As Boolean = True

        Select Case prod.DecimalBasedIssuanceCd

            Case "QRTR"

                ' Quarters are checked by scaling by four and comparing the two-decimal result
                ' with the whole-number result. For example, 1.25 gives 5.00 against 5 and passes,
                ' while 1.3 gives 5.20 against 5 and fails.
                Dim narrativeError As Decimal = Math.Round(qty * 4, 2)

                Dim narrativeError2 As Decimal = Math.Round(qty * 4, 0)

                If (narrativeError <> narrativeError2) Then

                    isFoodPkgVerified = False

                    Dim foodTypeAlert As Alert = New Alert()

                    Dim errorMessage As ErrorMessageController.Interface.BusinessEntities.cErrorMessage = errorMsgService.GetErrorMessage(31043)

                    foodTypeAlert.Number = errorMessage.PublicErrorCd.ToString()

                    foodTypeAlert.EntityId = groupingID

                    foodTypeAlert.Title = AlertVerificationTitle

                    Dim sparms As List(Of String) = New List(Of String)

                    sparms.Add(cntnr.FIDc.ToString() + " " + level + " Qty")

                    ' Two decimals are shown here so quarter values such as 1.25 display fully;
                    ' the other cases use one decimal.
                    sparms.Add(qty.ToString("##0.00"))

                    sparms.Add("Quarter")

                    ' The three values fill the placeholders in the stored message text in order.
                    Dim errorDetail As String = String.Format(errorMessage.PublicErrorDc, sparms.ToArray())

                    foodTypeAlert.Description = errorDetail

                    alerts.Add(foodTypeAlert)

                End If

            Case "HALF"

                ' Halves are checked by doubling and comparing to one decimal. For example, 1.5
                ' gives 3.0 against 3 and passes, while 1.2 gives 2.4 against 2 and fails.
                Dim narrativeError As Decimal = Math.Round(qty * 2, 1)

                Dim narrativeError2 As Decimal = Math.Round(qty * 2, 0)

                If (narrativeError <> narrativeError2) Then

                    isFoodPkgVerified = False

                    Dim foodTypeAlert As Alert = New Alert()

                    Dim errorMessage As ErrorMessageController.Interface.BusinessEntities.cErrorMessage = errorMsgService.GetErrorMessage(31043)

                    foodTypeAlert.Number = errorMessage.PublicErrorCd.ToString()

                    foodTypeAlert.EntityId = groupingID

                    foodTypeAlert.Title = AlertVerificationTitle

                    Dim sparms As List(Of String) = New List(Of String)

                    sparms.Add(cntnr.FIDc.ToString() + " " + level + " Qty")

                    sparms.Add(qty.ToString("##0.0"))

                    sparms.Add("Half")

                    Dim errorDetail As String = String.Format(errorMessage.PublicErrorDc, sparms.ToArray())

                    foodTypeAlert.Description = errorDetail

                    alerts.Add(foodTypeAlert)

                End If

            Case "TENS"

                ' Tenths pass only when rounding to one decimal leaves qty unchanged. For example,
                ' 1.2 passes, while 1.25 rounds to 1.2 and fails.
                Dim narrativeError As Decimal = Math.Round(qty, 1)

                Dim narrativeError2 As Decimal = qty

                If (narrativeError <> narrativeError2) Then

                    isFoodPkgVerified = False

                    Dim foodTypeAlert As Alert = New Alert()

                    Dim errorMessage As ErrorMessageController.Interface.BusinessEntities.cErrorMessage = errorMsgService.GetErrorMessage(31043)

                    foodTypeAlert.Number = errorMessage.PublicErrorCd.ToString()

                    foodTypeAlert.EntityId = groupingID

                    foodTypeAlert.Title = AlertVerificationTitle

                    Dim sparms As List(Of String) = New List(Of String)

                    sparms.Add(cntnr.FIDc.ToString() + " " + level + " Qty")

                    sparms.Add(qty.ToString("##0.0"))

                    sparms.Add("Tenth")

                    Dim errorDetail As String = String.Format(errorMessage.PublicErrorDc, sparms.ToArray())

                    foodTypeAlert.Description = errorDetail

                    alerts.Add(foodTypeAlert)


                End If

            Case "WHOL"

                ' Whole units pass only when qty has no fractional part. For example, 2.5 rounds
                ' to 2, differs from 2.5, and fails.
                Dim narrativeError As Decimal = Math.Round(qty, 0)

                Dim narrativeError2 As Decimal = qty

                If (narrativeError <> narrativeError2) Then

                    isFoodPkgVerified = False

                    Dim foodTypeAlert As Alert = New Alert()

                    Dim errorMessage As ErrorMessageController.Interface.BusinessEntities.cErrorMessage = errorMsgService.GetErrorMessage(31043)

                    foodTypeAlert.Number = errorMessage.PublicErrorCd.ToString()

                    foodTypeAlert.EntityId = groupingID

                    foodTypeAlert.Title = AlertVerificationTitle

                    Dim sparms As List(Of String) = New List(Of String)

                    sparms.Add(cntnr.FIDc.ToString() + " " + level + " Qty")

                    sparms.Add(qty.ToString("##0.0"))

                    sparms.Add("Whole")

                    Dim errorDetail As String = String.Format(errorMessage.PublicErrorDc, sparms.ToArray())

                    foodTypeAlert.Description = errorDetail

                    alerts.Add(foodTypeAlert)

                End If

        End Select

        Return isFoodPkgVerified

    End Function

    ''' <summary>
    ''' Each read reruns DetermineAnyFormula before returning the field, so the value reflects the
    ''' package as it is now.
    ''' </summary>
    Public ReadOnly Property HasFormula() As Boolean
        Get
            DetermineAnyFormula()
            Return _bHasFormula
        End Get
    End Property

    ''' <summary>
    ''' Each read reruns FormulaCheck, and the contract and non-contract properties both read flags
    ''' set by that latest run.
    ''' </summary>
    Public ReadOnly Property HasContractFormula() As Boolean
        Get
            FormulaCheck()
            Return _bHasContractFormula
        End Get
    End Property

    Public ReadOnly Property HasNonContractFormula() As Boolean
        Get
            FormulaCheck()
            Return _bHasNonContractFormula
        End Get
    End Property

    Private Sub FormulaCheck()

        ' The FI routine is used when FIDeliveryMethod returns True; otherwise the EBT routine
        ' sets the flags.
        If FIDeliveryMethod() Then
            DetermineContractFormulaFI()
        Else
            DetermineContractFormulaEBT()
        End If

    End Sub

    ''' <summary>
    ''' Resets all three flags, then walks the package rows. Any formula or medical food item sets
    ''' _bHasFormula. An item whose rebate covers the package's begin date or IssuanceEffDate counts
    ''' as contract; otherwise it sets non-contract and clears contract. Non-contract wins: once it
    ''' is set, the next row returns immediately.
    ''' </summary>
    Public Sub DetermineContractFormulaFI()

        _bHasFormula = False
        _bHasContractFormula = False
        _bHasNonContractFormula = False

        For Each nextRow As DataRow In RxFoodPackage.Tables(0).Rows

            ' Once any item is non-contract, later rows cannot change the result, so scanning
            ' stops with contract already False.
            If _bHasNonContractFormula Then
                Return
            End If

            ' Deleted rows and rows missing a category or item are ignored.
            If Not nextRow.RowState = DataRowState.Deleted AndAlso
                    Not (DBNull.Value.Equals(nextRow("CategoryID")) OrElse
                                DBNull.Value.Equals(nextRow("ItemID"))) Then

                Dim prodCatID As Guid = Guid.Empty
                If Not prodCatID.Equals(nextRow("CategoryID")) Then
                    Dim fiID As Guid = Guid.Empty
                    If Not fiID.Equals(nextRow("ItemID")) Then

                        ' Resolves the row's container, then its product, then its food category,
                        ' in the same way IsFoodActive does.
                        Dim fi As cProdContainerReadOnly = _foodRuleService.GetContainers(nextRow.Item("CategoryID"), False, False).FindFirstInTheList(New Hashtable From {{"ID", nextRow("ItemID")}})
                        Dim product As cProductReadOnly = _foodRuleService.GetProduct(fi.Prod_ID)
                        Dim fc As cFoodCategoryReadOnly = _foodRuleService.GetFoodCategories(False, False).FindFirstInTheList(New Hashtable From {{"ID", product.FC_ID}})

                        ' Items that are neither formula nor medical food are skipped. A null
                        ' MedicalFoodIn counts as not medical food.
                        If Not fc.FormulaIn Then
                            If fc.MedicalFoodIn Is Nothing OrElse Not fc.MedicalFoodIn.Value Then
                                Continue For
                            End If
                        End If

                        _bHasFormula = True

                        ' With no rebate rate found for the container, the item counts as
                        ' non-contract.
                        Dim rebate As cFIRebateRateRO = CurrentFIRebate(fi)

                        If Not rebate Is Nothing Then
                            'MR retrieves NULL value for EndDt from database
                            'just update the EndDt to song code's lifetime when FI is non-expired
                            If rebate.EndDt.HasValue Then

                                ' A dated rebate counts as contract when its range includes
                                ' _EffectiveBegDt or, if set, IssuanceEffDate.
                                If (rebate.EffectiveDt.Value.Date <= _EffectiveBegDt.Date AndAlso
                                    rebate.EndDt.Value.Date >= _EffectiveBegDt.Date) OrElse (
                                          Not Me.IssuanceEffDate Is Nothing AndAlso
                                                rebate.EffectiveDt.Value.Date <= Me.IssuanceEffDate AndAlso
                                                rebate.EndDt.Value.Date >= Me.IssuanceEffDate) Then

                                    ' Contract can only be True here while no earlier row was
                                    ' non-contract, because such a row would already have ended
                                    ' the scan.
                                    _bHasContractFormula = True

                                    Continue For

                                End If

                                _bHasNonContractFormula = True

                                _bHasContractFormula = False

                            Else

                                ' An open-ended rebate only needs to start on or before either of
                                ' the two dates.
                                If rebate.EffectiveDt.Value.Date <= _EffectiveBegDt.Date OrElse (
                                         Not Me.IssuanceEffDate Is Nothing AndAlso rebate.EffectiveDt.Value.Date <= Me.IssuanceEffDate) Then

                                    _bHasContractFormula = True

                                    Continue For


                                End If

                                _bHasNonContractFormula = True

                                _bHasContractFormula = False
                            End If

                        Else
                            ' The missing rebate marks the item non-contract, and the next row
                            ' ends the scan.
                            _bHasNonContractFormula = True
                            _bHasContractFormula = False
                        End If
                    End If
                End If
            End If
        Next

    End Sub

End Class
