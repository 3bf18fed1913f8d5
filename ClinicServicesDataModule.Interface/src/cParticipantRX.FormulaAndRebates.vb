' Adds formula and rebate checks to the prescription, plus two cFIFoodItem comparers, a filtered
' medical-documentation list and a participant-profile lookup. The package scans (PkgIsAllFormula,
' DetermineContractFormulaEBT, DetermineAnyFormula) share one path over the rows of
' RxFoodPackage's first table: skip deleted rows and rows whose CategoryID or ItemID is DBNull or
' Guid.Empty, find the container by ItemID among the category's containers from _foodRuleService,
' then fetch its product and that product's food category. The two Determine subs return nothing
' and report only through the _bHasFormula, _bHasContractFormula and _bHasNonContractFormula
' fields, so callers must read those fields after the call. Rebate selection is measured against
' IssuanceEffDate when it has a value and against EffectiveBegDt otherwise, while GetProfileAsOf
' needs IssuanceEffDate to be set.
Imports System.ComponentModel
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.Infrastructure.Interface.Validation.Validators
Imports TALMEBEX.ClinicServicesDataModule.Interface.Lookups
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports TALMEBEX.FoodRuleController.Interface.Services
Imports TALMEBEX.SystemParametersController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.DataTier

Partial Public Class cParticipantRX
    Inherits cWICBusinessObject

#Region "Properties"

#Region "Lists"

    ''' <summary>
    ''' Each child type has a live list and a separate deleted list; all four are created with the
    ''' object, so none is Nothing when the object is built.
    ''' </summary>
    Private _cMedicalDocumentationList As New ClientList(Of cMedicalDocumentation)
    Private _cMedicalDocumentationDeletedList As New ClientList(Of cMedicalDocumentation)
    Private _cParticipantRxProdContainerList As New ClientList(Of cParticipantRXProdContainer)
    Private _cParticipantRxProdContainerDeletedList As New ClientList(Of cParticipantRXProdContainer)

#End Region

    Public Overridable Property ID As Guid

    Public Overridable Property Part_ID As Guid

    Public Overridable Property SRx_ID As Guid

    Public Overridable Property Name As String

    Public Overridable Property PPro_ID As Guid?

    Public Overridable Property SpecialDietIn As Boolean

    Public Overridable Property VerifiedIn As Boolean

    Public Overridable Property DuplicateIn As Boolean

    Public Overridable Property EditableIn As Boolean

    Public Overridable Property LockUseofPkgIn As Boolean

    Public Overridable Property Comment As String

    Public Overridable Property InsertStfpID As Guid

    Public Overridable Property InsertDt As DateTime

    Public Overridable Property ModifyStfpID As Guid

    Public Overridable Property ModifyDt As DateTime

    Public Overridable Property SRx1_ID As Guid?

    Public Overridable Property SRX2_ID As Guid?

    Public Overridable Property SelfReportingIn As Boolean

    Public Overridable Property SelfReportingDetail As String

    Public Overridable Property TailoredStfpID As Guid?

    Public Overridable Property EffectiveEndDt As DateTimeOffset?

    Public Overridable Property EffectiveEndDtAsSaved As DateTimeOffset?

    Public Overridable Property EffectiveEndDtDate As DateTime?

    ''' <summary>
    ''' EffectiveBegDt is the reference date for rebate selection when IssuanceEffDate has no value,
    ''' and it is always the date DetermineContractFormulaEBT uses to decide whether a detail
    ''' product is active.
    ''' </summary>
    Public Overridable Property EffectiveBegDt As DateTimeOffset

    Public Overridable Property EffectiveBegDtAsSaved As DateTimeOffset

    Public Overridable Property EffectiveBegDtDate As DateTime

    Public Overridable Property TailoredDt As DateTimeOffset?

#End Region

#Region "Nested Types"

#End Region

#Region "Event Procedures"

#End Region

#Region "Functions"

    ''' <summary>
    ''' Picks the FI rebate whose window covers the reference date: IssuanceEffDate if set,
    ''' otherwise EffectiveBegDt, with only the day part compared. A rebate with no EndDt is
    ''' open-ended, and a rebate with no EffectiveDt is never chosen. If several rebates qualify,
    ''' the last one in list order wins because each match overwrites the previous one. Returns
    ''' Nothing when none match.
    ''' </summary>
    Private Function CurrentFIRebate(ByRef ProdContainer As cProdContainerReadOnly) As cFIRebateRateRO
        Dim currentRebate As cFIRebateRateRO = Nothing

        For Each rebate As cFIRebateRateRO In ProdContainer.cFIRebateRateROList
            If rebate.EffectiveDt.HasValue Then
                ' The two blocks below are mutually exclusive, so only one reference date is ever
                ' applied to each rebate.
                If Not IssuanceEffDate.HasValue Then
                    If rebate.EffectiveDt.Value.Date <= EffectiveBegDt.Date Then
                        If Not rebate.EndDt.HasValue OrElse rebate.EndDt.Value.Date >= EffectiveBegDt.Date Then
                            currentRebate = rebate
                        End If
                    End If
                End If
                If IssuanceEffDate.HasValue Then
                    If rebate.EffectiveDt.Value.Date <= IssuanceEffDate Then
                        If Not rebate.EndDt.HasValue OrElse rebate.EndDt.Value.Date >= IssuanceEffDate Then
                            currentRebate = rebate
                        End If
                    End If
                End If
            End If
        Next

        Return currentRebate
    End Function

    ''' <summary>
    ''' Comparison delegate that puts Nothing before any item, then orders by CategoryNr and, on a
    ''' tie, by FIDc using the &gt; operator. For example, items with CategoryNr 2 and 3 return -1
    ''' regardless of FIDc.
    ''' </summary>
    Public Function CompareCategoryNrandProductDesc(ByVal x As cFIFoodItem, ByVal y As cFIFoodItem) As Integer
        Dim result As Integer

        If x Is Nothing Then
            If y Is Nothing Then
                result = 0
            Else
                result = -1
            End If
        ElseIf y Is Nothing Then
            result = 1
        Else
            Dim xCategoryGreater As Boolean = x.CategoryNr > y.CategoryNr
            Dim yCategoryGreater As Boolean = y.CategoryNr > x.CategoryNr
            If xCategoryGreater Then
                result = 1
            ElseIf yCategoryGreater Then
                result = -1
            Else
                Dim xDescGreater As Boolean = x.FIDc > y.FIDc
                Dim yDescGreater As Boolean = y.FIDc > x.FIDc
                If xDescGreater Then
                    result = 1
                ElseIf yDescGreater Then
                    result = -1
                Else
                    result = 0
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same null-first ordering as CompareCategoryNrandProductDesc, but it breaks a CategoryNr tie
    ''' on SubcategoryNr. Returns 0 only when both numbers match or both items are Nothing.
    ''' </summary>
    Public Function CompareCategoryNrandSubCategoryNr(ByVal x As cFIFoodItem, ByVal y As cFIFoodItem) As Integer
        Dim result As Integer

        If x Is Nothing Then
            If y Is Nothing Then
                result = 0
            Else
                result = -1
            End If
        ElseIf y Is Nothing Then
            result = 1
        Else
            Dim xCategoryGreater As Boolean = x.CategoryNr > y.CategoryNr
            Dim yCategoryGreater As Boolean = y.CategoryNr > x.CategoryNr
            If xCategoryGreater Then
                result = 1
            ElseIf yCategoryGreater Then
                result = -1
            Else
                Dim xSubcategoryGreater As Boolean = x.SubcategoryNr > y.SubcategoryNr
                Dim ySubcategoryGreater As Boolean = y.SubcategoryNr > x.SubcategoryNr
                If xSubcategoryGreater Then
                    result = 1
                ElseIf ySubcategoryGreater Then
                    result = -1
                Else
                    result = 0
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same selection rule as CurrentFIRebate, applied to a detail product's UPC rebates: the last
    ''' rebate in list order whose EffectiveDt to EndDt window contains the reference date, or
    ''' Nothing if none does.
    ''' </summary>
    Private Function CurrentUPCRebate(ByRef DetailProd As cDetailProductReadOnly) As cUPCRebateRateRO
        Dim currentRebate As cUPCRebateRateRO = Nothing

        For Each rebate As cUPCRebateRateRO In DetailProd.cUPCRebateRateROList
            If rebate.EffectiveDt.HasValue Then
                If Not IssuanceEffDate.HasValue Then
                    If rebate.EffectiveDt.Value.Date <= EffectiveBegDt.Date Then
                        If Not rebate.EndDt.HasValue OrElse rebate.EndDt.Value.Date >= EffectiveBegDt.Date Then
                            currentRebate = rebate
                        End If
                    End If
                End If
                If IssuanceEffDate.HasValue Then
                    If rebate.EffectiveDt.Value.Date <= IssuanceEffDate Then
                        If Not rebate.EndDt.HasValue OrElse rebate.EndDt.Value.Date >= IssuanceEffDate Then
                            currentRebate = rebate
                        End If
                    End If
                End If
            End If
        Next

        Return currentRebate
    End Function

    ''' <summary>
    ''' Returns False when PPro_ID is unset or the food rule service finds no profile for it;
    ''' otherwise the profile overload decides.
    ''' </summary>
    Public Function InfantGetsSupplementalFormula() As Boolean
        Dim result As Boolean = False
        Dim profileID As Guid = Guid.Empty

        If PPro_ID.HasValue Then
            profileID = PPro_ID.Value
            Dim profile As cPProfileReadOnly = _foodRuleService.GetParticipantProfile(profileID)
            If profile IsNot Nothing Then
                result = InfantGetsSupplementalFormula(profile)
            End If
        End If

        Return result
    End Function

    Public Function InfantGetsSupplementalFormula(ByVal profile As cPProfileReadOnly) As Boolean
        Dim result As Boolean = False

        ' Both age bounds must be present and lie within 6 to 12 months. For example, a profile
        ' with MinAgeMoNr 6 and no MaxAgeMoNr fails. Each half guards its own HasValue, so the
        ' non-short-circuit And is still evaluated without touching an empty value.
        If (profile.MinAgeMoNr.HasValue AndAlso profile.MinAgeMoNr.Value >= 6) And (profile.MaxAgeMoNr.HasValue AndAlso profile.MaxAgeMoNr.Value <= 12) Then
            Dim bfLevel As String = profile.BFLevelCd
            ' The package scan runs only when the code is "PART", because AndAlso skips it
            ' otherwise.
            If bfLevel = "PART" AndAlso PkgIsAllFormula() Then
                result = True
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Starts True and turns False at the first countable row whose food category has none of
    ''' MedicalFoodIn, ExemptInfantFormulaIn or FormulaIn set. A package with no countable rows
    ''' therefore counts as all formula.
    ''' </summary>
    Public Function PkgIsAllFormula() As Boolean
        Dim result As Boolean = True

        For Each row As DataRow In RxFoodPackage.Tables(0).Rows
            If row.RowState <> DataRowState.Deleted AndAlso Not DBNull.Value.Equals(row("CategoryID")) AndAlso Not DBNull.Value.Equals(row("ItemID")) Then
                If Not Guid.Empty.Equals(row("CategoryID")) Then
                    If Not Guid.Empty.Equals(row("ItemID")) Then
                        ' The container is matched by ItemID within the category's containers, and
                        ' the category is matched through the product's FC_ID. Both lookups assume
                        ' a match is found, because their results are dereferenced directly.
                        Dim containers As ClientList(Of cProdContainerReadOnly) = _foodRuleService.GetContainers(CType(row("CategoryID"), Guid), False, False)
                        Dim container As cProdContainerReadOnly
                        Dim search As New Hashtable
                        search.Add("ID", row("ItemID"))
                        container = containers.FindFirstInTheList(search)
                        Dim product As cProductReadOnly = _foodRuleService.GetProduct(container.Prod_ID)
                        Dim categories As ClientList(Of cFoodCategoryReadOnly) = _foodRuleService.GetFoodCategories(False, False)
                        search.Clear()
                        search.Add("ID", product.FC_ID)
                        Dim category As cFoodCategoryReadOnly = categories.FindFirstInTheList(search)

                        If Not (category.MedicalFoodIn.HasValue AndAlso category.MedicalFoodIn.Value) AndAlso
                           Not (category.ExemptInfantFormulaIn.HasValue AndAlso category.ExemptInfantFormulaIn.Value) AndAlso
                           Not category.FormulaIn Then
                            result = False
                            Exit For
                        End If
                    End If
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Sorts cMedicalDocumentationList ascending by DocumentationIDNr and keeps only entries whose
    ''' number is set and greater than zero, so entries with no number, 0 or a negative number are
    ''' dropped.
    ''' </summary>
    Public Function DocumentIDNrList(ByVal withBlank As Boolean) As ClientList(Of cMedicalDocumentation)
        Dim docList As ClientList(Of cMedicalDocumentation)
        Dim sortedList As ClientList(Of cMedicalDocumentation) = cMedicalDocumentationList
        sortedList.SortList("DocumentationIDNr", ListSortDirection.Ascending)
        docList = New ClientList(Of cMedicalDocumentation)

        For Each doc As cMedicalDocumentation In sortedList
            If doc.DocumentationIDNr.HasValue AndAlso doc.DocumentationIDNr.Value > 0 Then
                docList.Add(doc)
            End If
        Next

        ' The blank entry, with an empty ID and no number, goes in at index 0 so that it leads the
        ' otherwise sorted list.
        If withBlank Then
            Dim blankDoc As New cMedicalDocumentation
            blankDoc.ID = Guid.Empty
            blankDoc.DocumentationIDNr = Nothing
            If docList Is Nothing Then
                docList = New ClientList(Of cMedicalDocumentation)
            End If
            docList.Insert(0, blankDoc)
        End If

        Return docList
    End Function

    ''' <summary>
    ''' Builds the food-rule profile key from the participant's state as of IssuanceEffDate, which
    ''' must have a value or .Value throws. Returns Nothing when no participant type can be found.
    ''' </summary>
    Public Function GetProfileAsOf(ByVal part As cParticipant) As cPProfileReadOnly
        Dim endOfMonth As DateTime
        Dim lastDay As Integer
        Dim bfLevel As String
        Dim partType As cParticipantType
        Dim partTypeCd As String
        Dim ageInMonths As Integer
        Dim ageMonths As Byte?

        ' endOfMonth is the last day of IssuanceEffDate's month. For example, a 30-day month gives
        ' the 30th, and that date bounds the period passed to GetBFLevel.
        lastDay = DateTime.DaysInMonth(IssuanceEffDate.Value.Year, IssuanceEffDate.Value.Month)
        endOfMonth = New DateTime(IssuanceEffDate.Value.Year, IssuanceEffDate.Value.Month, lastDay).Date

        bfLevel = part.GetBFLevel(IssuanceEffDate.Value, endOfMonth)
        partType = part.GetLatestParticipantType(IssuanceEffDate.Value)
        ' If no type exists on IssuanceEffDate and that date is already past, the lookup is
        ' retried as of today. A future IssuanceEffDate gets no retry.
        If partType Is Nothing Then
            If IssuanceEffDate.Value < DateTime.Now.Date Then
                partType = part.GetLatestParticipantType(DateTime.Now.Date)
            End If
        End If
        If partType Is Nothing Then
            Return Nothing
        End If

        ' A "P" participant with a blank level is looked up under "NOBF", so the blank level is
        ' never sent for that type.
        If partType.ParticipantTypeCD.Trim() = "P" AndAlso bfLevel.Trim() = String.Empty Then
            bfLevel = "NOBF"
        End If

        partTypeCd = partType.ParticipantTypeCD.Trim()
        ageInMonths = part.CalculateAgeInMonths(part.BirthDtDate, IssuanceEffDate.Value)
        ageMonths = Nothing
        ' Ages over 60 months are passed as no age. Ages up to 60 fit in a Byte, so CByte cannot
        ' overflow.
        If ageInMonths > 60 Then
            ageMonths = Nothing
        Else
            ageMonths = CByte(ageInMonths)
            ' An "I" participant aged 12 months or more is looked up as "C" with a blank level.
            ' For example, a 13-month-old with type "I" queries profile "C", "", 13.
            If partType.ParticipantTypeCD.Trim() = "I" AndAlso ageMonths >= 12 Then
                partTypeCd = "C"
                bfLevel = String.Empty
            End If
        End If

        Return _foodRuleService.GetParticipantProfile(partTypeCd, bfLevel, SpecialDietIn, part.Multiples, ageMonths)
    End Function

#End Region

#Region "Sub Procedures"

    ''' <summary>
    ''' Resets the three flags and then classifies every formula or medical-food item in the
    ''' package. ExemptInfantFormulaIn is not considered here, unlike in PkgIsAllFormula. At the end
    ''' the contract and non-contract flags are never both True: any failing detail product sets
    ''' non-contract and clears contract.
    ''' </summary>
    Public Sub DetermineContractFormulaEBT()
        _bHasFormula = False
        _bHasContractFormula = False
        _bHasNonContractFormula = False

        For Each row As DataRow In RxFoodPackage.Tables(0).Rows
            ' Once any item is non-contract, the rest of the package is skipped, since nothing
            ' later can clear that flag.
            If _bHasNonContractFormula Then
                Exit Sub
            End If
            If row.RowState <> DataRowState.Deleted AndAlso Not DBNull.Value.Equals(row("CategoryID")) AndAlso Not DBNull.Value.Equals(row("ItemID")) Then
                If Not Guid.Empty.Equals(row("CategoryID")) Then
                    If Not Guid.Empty.Equals(row("ItemID")) Then
                        Dim containers As ClientList(Of cProdContainerReadOnly) = _foodRuleService.GetContainers(CType(row("CategoryID"), Guid), False, False)
                        Dim container As cProdContainerReadOnly
                        Dim search As New Hashtable
                        search.Add("ID", row("ItemID"))
                        container = containers.FindFirstInTheList(search)
                        Dim product As cProductReadOnly = _foodRuleService.GetProduct(container.Prod_ID)
                        Dim categories As ClientList(Of cFoodCategoryReadOnly) = _foodRuleService.GetFoodCategories(False, False)
                        search.Clear()
                        search.Add("ID", product.FC_ID)
                        Dim category As cFoodCategoryReadOnly = categories.FindFirstInTheList(search)
                        Dim detailProducts As ClientList(Of cDetailProductReadOnly) = _foodRuleService.GetDetailProducts(container.ID, False, False)

                        If category.FormulaIn OrElse (category.MedicalFoodIn.HasValue AndAlso category.MedicalFoodIn.Value) Then
                            _bHasFormula = True

                            For Each detailProduct As cDetailProductReadOnly In detailProducts
                                Dim upcRebate As cUPCRebateRateRO
                                ' Only detail products active on EffectiveBegDt are checked:
                                ' EffectiveDt on or before it and EndDt strictly after it. A
                                ' product whose EndDt equals EffectiveBegDt is ignored.
                                If detailProduct.EffectiveDt.Date <= EffectiveBegDt.Date AndAlso detailProduct.EndDt.Date > EffectiveBegDt.Date Then
                                    upcRebate = CurrentUPCRebate(detailProduct)
                                    ' An active detail product with no current UPC rebate makes
                                    ' the item non-contract. Exit For leaves only this inner loop,
                                    ' and the check at the top of the outer loop then ends the sub
                                    ' on the next row.
                                    If upcRebate Is Nothing Then
                                        _bHasNonContractFormula = True
                                        _bHasContractFormula = False
                                        Exit For
                                    End If

                                    If upcRebate.EndDt.HasValue Then
                                        ' The rebate passes if its window covers either
                                        ' EffectiveBegDt (_EffectiveBegDt is the auto-property's
                                        ' backing field) or IssuanceEffDate. For example, a rebate
                                        ' ending the day before EffectiveBegDt still passes when
                                        ' IssuanceEffDate falls inside its window.
                                        If (upcRebate.EffectiveDt.Value.Date <= _EffectiveBegDt.Date AndAlso upcRebate.EndDt.Value.Date >= _EffectiveBegDt.Date) OrElse
                                           (IssuanceEffDate.HasValue AndAlso upcRebate.EffectiveDt.Value.Date <= IssuanceEffDate AndAlso upcRebate.EndDt.Value.Date >= IssuanceEffDate) Then
                                            _bHasContractFormula = True
                                        Else
                                            _bHasNonContractFormula = True
                                            _bHasContractFormula = False
                                            Exit For
                                        End If
                                    Else
                                        ' An open-ended rebate needs only to have started by one
                                        ' of the two dates.
                                        If upcRebate.EffectiveDt.Value.Date <= _EffectiveBegDt.Date OrElse
                                           (IssuanceEffDate.HasValue AndAlso upcRebate.EffectiveDt.Value.Date <= IssuanceEffDate) Then
                                            _bHasContractFormula = True
                                        Else
                                            _bHasNonContractFormula = True
                                            _bHasContractFormula = False
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next

                            ' A container with no detail products at all counts as non-contract. A
                            ' container whose detail products are all inactive on EffectiveBegDt
                            ' leaves both flags as they were.
                            If detailProducts.Count = 0 Then
                                _bHasNonContractFormula = True
                                _bHasContractFormula = False
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets only _bHasFormula, leaving the contract flags untouched, and scans every row without
    ''' stopping early. A category counts as formula if FormulaIn or MedicalFoodIn is set.
    ''' </summary>
    Public Sub DetermineAnyFormula()
        _bHasFormula = False

        For Each row As DataRow In RxFoodPackage.Tables(0).Rows
            If row.RowState <> DataRowState.Deleted AndAlso Not DBNull.Value.Equals(row("CategoryID")) AndAlso Not DBNull.Value.Equals(row("ItemID")) Then
                If Not Guid.Empty.Equals(row("CategoryID")) Then
                    If Not Guid.Empty.Equals(row("ItemID")) Then
                        Dim containers As ClientList(Of cProdContainerReadOnly) = _foodRuleService.GetContainers(CType(row("CategoryID"), Guid), False, False)
                        Dim container As cProdContainerReadOnly
                        Dim search As New Hashtable
                        search.Add("ID", row("ItemID"))
                        container = containers.FindFirstInTheList(search)
                        Dim product As cProductReadOnly = _foodRuleService.GetProduct(container.Prod_ID)
                        Dim categories As ClientList(Of cFoodCategoryReadOnly) = _foodRuleService.GetFoodCategories(False, False)
                        search.Clear()
                        search.Add("ID", product.FC_ID)
                        Dim category As cFoodCategoryReadOnly = categories.FindFirstInTheList(search)

                        If category.FormulaIn OrElse (category.MedicalFoodIn.HasValue AndAlso category.MedicalFoodIn.Value) Then
                            _bHasFormula = True
                        End If
                    End If
                End If
            End If
        Next
    End Sub

#End Region

End Class
