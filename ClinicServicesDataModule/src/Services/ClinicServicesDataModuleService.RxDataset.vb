Imports TALMEBEX.Infrastructure.Library.Authorization
Imports TALMEBEX.Infrastructure.Library.Extensions
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities

Namespace Services
    Partial Public Class ClinicServicesDataModuleService
        Implements ClinicServicesDataModule.Interface.Services.IClinicServicesDataModuleService, IDisposable

#Region "Constants"

#Region "File Name"

#End Region

#Region "Fields"

        'Used for displaying the # of recent families we want.

#End Region

#End Region

#Region "Public methods"


        ''' <summary>
        ''' Create the dataset
        ''' </summary>
        ''' <param name="foodChangeList">food change list for the food package</param>
        ''' <param name="containers">the containers that food change items should copied from</param>
        ''' <param name="categories">the list of food categories</param>
        ''' <param name="foodruleservice">the infrastructure food rule service </param>
        ''' <param name="pkgDS">the package data set</param>
        ''' <param name="level">food change level: package level(0), L1 level (1), L2 level (2) </param>
        ''' <remarks></remarks>
        Private Sub CreateParticipantRXDataset(ByVal foodChangeList As Infrastructure.Interface.BusinessEntities.ClientList(Of FoodRuleController.Interface.BusinessEntities.cFoodChange), _
                                              ByVal containers As Infrastructure.Interface.BusinessEntities.ClientList(Of FoodRuleController.Interface.BusinessEntities.cProdContainerReadOnly), _
                                              ByVal categories As Infrastructure.Interface.BusinessEntities.ClientList(Of FoodRuleController.Interface.BusinessEntities.cFoodCategoryReadOnly), _
                                              ByVal foodruleservice As FoodRuleController.Interface.Services.IFoodRuleService, _
                                              ByRef pkgDS As DataSet, ByVal level As Integer)
            'the index of the last column
            Dim lastFoodIndex As Integer = 0
            'the total columns in the data table
            Dim totalColumns As Integer = pkgDS.Tables(0).Columns.Count
            'the hash table to store the rows, so that the food change can copy from it
            Dim hrows As New Dictionary(Of Guid, DataRow)
            'the list to store all the 'F#' indexes
            Dim flist As New List(Of Integer)
            'Food Change package Flags
            Dim showMultiqtyFormulavariantsOnMiassuanceScreenFlag = False

            'get the food change package flags from the system parameter
            Dim systemParamterService As SystemParameterController.Interface.Services.ISystemParameterService = _
                _rootWorkItem.Services.Get(Of SystemParameterController.Interface.Services.ISystemParameterService)(True)
            ' Only the value "yes", in any letter case, turns the flag on. A missing parameter or
            ' a null value leaves it off.
            Dim systemParam As cSystemParameter = systemParamterService.GetSystemParameter("Food.FormulaMixedFIs")
            If systemParam IsNot Nothing AndAlso systemParam.CharacterValue IsNot Nothing Then
                showMultiqtyFormulavariantsOnMiassuanceScreenFlag = systemParam.CharacterValue.Equals("yes", StringComparison.CurrentCultureIgnoreCase)
            End If

            'load rows to hash table; retrieve lastFoodIndex and flist
            For Each mdr As DataRow In pkgDS.Tables(0).Rows
                ' Rows are found by the container ID in column 2. If two rows share one, food
                ' changes reach only the first.
                If Not hrows.ContainsKey(mdr(2)) Then
                    hrows.Add(mdr(2), mdr)
                End If

                If Not _isEBTState Then
                    ' Columns 12 and 6 are the voucher and package-level flags; only rows with
                    ' neither flag feed flist.
                    If Not mdr(12) AndAlso Not mdr(6) Then 'original row(food change record row)
                        Dim categoryId As Guid = mdr(0)
                        If categories Is Nothing Then
                            ' Loaded once on first need and reused for the rest of the method,
                            ' including for new rows.
                            categories = foodruleservice.GetFoodCategories(True, False)
                        End If
                        ' Formula rows contribute their F columns only when mixed formula variants
                        ' are allowed. Otherwise added formulas get a column of their own.
                        If Not IsCategoryAFormula(categoryId, categories) OrElse showMultiqtyFormulavariantsOnMiassuanceScreenFlag Then  'not a formula, or mixed formula variants are allowed
                            For fCol As Integer = 14 To totalColumns - 1
                                If Not mdr(fCol).Equals(DBNull.Value) Then
                                    If Not flist.Contains(fCol) Then
                                        flist.Add(fCol)
                                    End If
                                End If
                            Next
                            ' Ascending order makes the remainder of a spread quantity go to the
                            ' leftmost F columns.
                            flist = (From i In flist Order By i).ToList() 'sort the list on the F# - just in-case we ever get them returned in the wrong order.
                        End If
                    ElseIf mdr(6) Then  'a package level food change (either add or remove FI)
                        For indx As Integer = 14 To totalColumns - 1
                            If Not mdr(indx).Equals(DBNull.Value) Then
                                If lastFoodIndex < indx Then
                                    lastFoodIndex = indx
                                End If
                            End If
                        Next
                    End If
                Else  'ebt everything is allowed - revise accordingly.
                    ' In EBT state every row contributes the last column index, so flist repeats
                    ' that index once per row.
                    flist.Add(totalColumns - 1)
                End If
            Next

            'copy the rows from food change to the package 
            For Each fc As FoodRuleController.Interface.BusinessEntities.cFoodChange In foodChangeList

                Dim isExactMatch As Boolean = False
                Dim acti As DataRow = Nothing
                'hash food change records from the list and compare it.
                If hrows.ContainsKey(fc.PCon_ID) Then
                    isExactMatch = True
                    acti = hrows.Item(fc.PCon_ID)
                End If
                If isExactMatch Then  'update the existing row or remove it if the food is removed
                    Dim changeType As String = fc.ChangeTypeCd.Trim
                    If changeType = "CHNG" OrElse changeType = "ADD" Then    'update the package food change record
                        Dim currentQty As Decimal = acti(5)
                        Dim newQty As Decimal = fc.ChangeQt

                        'calculate the prorated value
                        If level = 2 Or level = 1 Then
                            If containers Is Nothing Then
                                containers = foodruleservice.GetContainers(True, False)
                            End If

                            Dim criteria As New Hashtable
                            criteria.Add("ID", fc.PCon_ID)
                            Dim bcont As FoodRuleController.Interface.BusinessEntities.cProdContainerReadOnly = containers.FindFirstInTheList(criteria)
                            If bcont IsNot Nothing Then
                                ' The prorate percentages multiply directly, so they are
                                ' fractions. 3 units with Prorate1Pct 0.5 give 1.5, which WHOL
                                ' rounds away from zero to 2 and HALF keeps as 1.5.
                                If _allowProration Then
                                    Select Case level
                                        Case 1
                                            newQty *= bcont.Prorate1Pct
                                        Case 2
                                            newQty *= bcont.Prorate2Pct
                                    End Select
                                End If

                                Dim product = foodruleservice.GetProduct(bcont.Prod_ID)
                                ' A container whose product is not found is rounded as whole
                                ' units.
                                Dim prodType As String = "WHOL"
                                If product IsNot Nothing Then
                                    prodType = product.DecimalBasedIssuanceCd
                                End If

                                Select Case prodType
                                    Case "WHOL"
                                        newQty = Math.Round(newQty, 0, MidpointRounding.AwayFromZero)
                                        ' A quantity that rounds to zero or below is raised to the
                                        ' smallest issuable unit, unless the container allows
                                        ' proration to zero. 0.4 under WHOL becomes 1.
                                        If newQty <= 0 And bcont.ProrateToZeroIn = False Then newQty = 1
                                    Case "HALF"
                                        ' Rounds to the nearest half: 1.3 doubles to 2.6, rounds
                                        ' to 3 and ends as 1.5.
                                        newQty = Math.Round(newQty * 2, 0, MidpointRounding.AwayFromZero) / 2
                                        If newQty <= 0 And bcont.ProrateToZeroIn = False Then newQty = 0.5
                                    Case "QRTR"
                                        newQty = Math.Round(newQty * 4, 0, MidpointRounding.AwayFromZero) / 4
                                        If newQty <= 0 And bcont.ProrateToZeroIn = False Then newQty = 0.25
                                    Case "TENS"
                                        newQty = Math.Round(newQty, 1, MidpointRounding.AwayFromZero)
                                        If newQty <= 0 And bcont.ProrateToZeroIn = False Then newQty = 0.1
                                    Case "HUND"
                                        newQty = Math.Round(newQty, 2, MidpointRounding.AwayFromZero)
                                        If newQty <= 0 And bcont.ProrateToZeroIn = False Then newQty = 0.01
                                    Case Else
                                        newQty = Math.Round(newQty, 0, MidpointRounding.AwayFromZero)
                                        If newQty <= 0 And bcont.ProrateToZeroIn = False Then newQty = 1
                                End Select
                            End If
                        End If
                        ' Decimal equality compares values, so 2.0 and 2 count as unchanged and
                        ' the row is left alone.
                        If Not newQty.Equals(currentQty) Then
                            If Not acti(12) OrElse _isEBTState Then
                                'Delete all new items, and re-enter
                                Dim fColumnVal As New List(Of Integer)
                                ' Only columns that already hold a value are reused. If none do,
                                ' the new quantity is not written anywhere.
                                For cIdx As Integer = 14 To totalColumns - 1
                                    If Not acti(cIdx).Equals(DBNull.Value) Then
                                        fColumnVal.Add(cIdx)
                                    End If
                                Next
                                ' Splits the quantity evenly over the columns this row already
                                ' fills and gives the remainder, one unit at a time, to the
                                ' leftmost ones. 7 over 3 columns gives 3, 2, 2.
                                If fColumnVal.Count > 1 Then    'the food change record is for a mixed formula setup.
                                    Dim qtyExt As Integer = Convert.ToInt64(newQty) \ fColumnVal.Count
                                    Dim qtyrem As Integer = newQty Mod fColumnVal.Count
                                    For Each i As Integer In fColumnVal
                                        acti(i) = qtyExt    'set each one with the same main qty
                                    Next
                                    Dim ci As Integer = 0
                                    Do While qtyrem > 0 'loop to assign the remainder to the first F columns
                                        acti(fColumnVal(ci)) += 1
                                        ci += 1
                                        qtyrem -= 1
                                    Loop
                                    'set the column value to null if it is zero.
                                    For Each i As Integer In fColumnVal
                                        ' Zero cells become null so the empty-column pass can drop
                                        ' a column left empty in every row. 2 over 3 columns gives
                                        ' 1, 1 and an empty third column.
                                        If Not acti(i).Equals(DBNull.Value) Then
                                            If acti(i) = 0 Then
                                                acti(i) = DBNull.Value
                                            End If
                                        End If
                                    Next
                                ElseIf fColumnVal.Count = 1 Then    'the food change record is for a single formula.
                                    acti(fColumnVal(0)) = newQty
                                End If
                            Else    'copy the columns from the food change item (primarily for L1 cases)
                                ' Voucher rows outside EBT hold one unit per F column, so the
                                ' difference is applied by adding or clearing columns.
                                ' Convert.ToInt32 rounds a half to the even neighbour.
                                Dim qtyDiff As Integer = Convert.ToInt32(newQty - currentQty)
                                If qtyDiff > 0 Then 'new quantity is higher.
                                    'had to use this to find the last column with a value, b/c the acti table contains 25 F columns 
                                    'but some have been trimmed by the query
                                    Dim lastFI As Integer = 0
                                    For cIdx As Integer = 14 To totalColumns - 1
                                        If Not acti(cIdx).Equals(DBNull.Value) Then
                                            lastFI = cIdx
                                        End If
                                    Next
                                    ' The Total expression names the F columns, and a DataTable
                                    ' will not remove a column an expression refers to. So the
                                    ' expression is cleared here and rebuilt from the remaining F
                                    ' columns at the end.
                                    pkgDS.Tables(0).Columns("Total").Expression = Nothing
                                    'add the columns to be added
                                    For colCount As Integer = 1 To qtyDiff
                                        ' The new columns are inserted directly after this row's
                                        ' last filled F column, each holding one unit; the columns
                                        ' after it move right and keep their values.
                                        Dim newCol As DataColumn = acti.Table.Columns.Add("NewF" & colCount.ToString, GetType(Byte))
                                        newCol.SetOrdinal(lastFI + colCount)
                                        acti(lastFI + colCount) = 1
                                    Next
                                    ' Column index n is named F(n - 13), so index 14 is F1. The
                                    ' names are set right to left so no name is taken twice.
                                    For colNum As Integer = acti.Table.Columns.Count - 1 To 14 Step -1
                                        acti.Table.Columns(colNum).ColumnName = "F" & (colNum - 13).ToString
                                    Next
                                    'increment it the flist by the amt diff.
                                    For fCount As Integer = flist.Count - 1 To 1 Step -1
                                        flist(fCount) += qtyDiff
                                    Next
                                    ' Refreshed so later rows and the empty-column pass scan the
                                    ' columns just added.
                                    totalColumns = acti.Table.Columns.Count
                                Else    'new quantity is lower.  Format of the food change record should still be the same.
                                    'remove the the necessary #of formula from the food change record as our farthest right value.
                                    For cDx As Integer = totalColumns - 1 To 14 Step -1
                                        If currentQty > newQty Then     'package has more qty
                                            If Not acti(cDx).Equals(DBNull.Value) Then
                                                acti(cDx) = DBNull.Value
                                                currentQty -= 1
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If  'end checking the qty to update the column value
                    ElseIf changeType = "REMV" Then
                        ' The row leaves the table. Its F columns are dropped in the empty-column
                        ' pass if no other row uses them.
                        pkgDS.Tables(0).Rows.Remove(acti)
                    End If
                Else        ' not an exact match, add to the package
                    Select Case fc.ChangeTypeCd.Trim
                        ' A change with no matching row is ignored.
                        Case "CHNG" 'not exact match but code came in as changed?  Why?  ERROR!
                        Case "ADD"              'added items (from excessive food or adding rx)
                            ' The new row is attached only at the end. If the container, product
                            ' or category is not found, it is discarded and the change is skipped.
                            acti = pkgDS.Tables(0).NewRow      'add a new row to the table and populate it.
                            If containers Is Nothing Then
                                containers = foodruleservice.GetContainers(True, False)
                            End If
                            Dim criteria As New Hashtable
                            criteria.Add("ID", fc.PCon_ID)
                            Dim bcont As FoodRuleController.Interface.BusinessEntities.cProdContainerReadOnly = containers.FindFirstInTheList(criteria)
                            If bcont IsNot Nothing Then
                                Dim prod As cProductReadOnly = foodruleservice.GetProduct(bcont.Prod_ID)
                                If prod IsNot Nothing Then
                                    criteria.Clear()
                                    criteria.Add("ID", prod.FC_ID)
                                    Dim bfc As cFoodCategoryReadOnly = categories.FindFirstInTheList(criteria)
                                    If bfc IsNot Nothing Then
                                        acti(0) = bfc.ID
                                        acti(1) = bfc.Name
                                        acti(2) = bcont.ID
                                        acti(3) = bcont.FIDc
                                        acti(4) = "ALL "
                                        acti(6) = False   'not a package level change
                                        acti(7) = bcont.DirectShipCandidateIn
                                        acti(8) = prod.UOMCd
                                        acti(9) = bcont.ContainerSizeCd
                                        acti(10) = Guid.Empty
                                        acti(11) = DBNull.Value
                                        If bfc.CashValueVoucherIn.HasValue Then
                                            acti(12) = bfc.CashValueVoucherIn.Value
                                        Else
                                            acti(12) = False
                                        End If
                                        ' Taken before the row is added, so it equals the number
                                        ' of existing rows: with 5 rows the key is 5.
                                        Dim changeKey As Long = pkgDS.Tables(0).Rows.Count
                                        acti(13) = changeKey

                                        ' Unlike the update path, an added row is prorated
                                        ' whenever proration is allowed, and it is always rounded.
                                        ' This includes level 0, where neither proration case
                                        ' applies.
                                        Dim qty As Decimal = fc.ChangeQt

                                        If _allowProration Then
                                            Select Case level
                                                Case 1
                                                    qty *= bcont.Prorate1Pct
                                                Case 2
                                                    qty *= bcont.Prorate2Pct
                                            End Select
                                        End If
                                        Dim prodType As String = prod.DecimalBasedIssuanceCd
                                        Select Case prodType
                                            Case "WHOL"
                                                qty = Math.Round(qty, 0, MidpointRounding.AwayFromZero)
                                                If qty <= 0 And bcont.ProrateToZeroIn = False Then qty = 1
                                            Case "HALF"
                                                qty = Math.Round(qty * 2, 0, MidpointRounding.AwayFromZero) / 2
                                                If qty <= 0 And bcont.ProrateToZeroIn = False Then qty = 0.5
                                            Case "QRTR"
                                                qty = Math.Round(qty * 4, 0, MidpointRounding.AwayFromZero) / 4
                                                If qty <= 0 And bcont.ProrateToZeroIn = False Then qty = 0.25
                                            Case "TENS"
                                                qty = Math.Round(qty, 1, MidpointRounding.AwayFromZero)
                                                If qty <= 0 And bcont.ProrateToZeroIn = False Then qty = 0.1
                                            Case "HUND"
                                                qty = Math.Round(qty, 2, MidpointRounding.AwayFromZero)
                                                If qty <= 0 And bcont.ProrateToZeroIn = False Then qty = 0.01
                                            Case Else
                                                qty = Math.Round(qty, 0, MidpointRounding.AwayFromZero)
                                                If qty <= 0 And bcont.ProrateToZeroIn = False Then qty = 1
                                        End Select
                                        If Not _isEBTState Then
                                            If acti(12) Then    'this is a cash value voucher
                                                pkgDS.Tables(0).Columns("Total").Expression = Nothing
                                                Dim firstFI As Integer = 14
                                                'change the column names in order to add the additional columns
                                                For colNum As Integer = acti.Table.Columns.Count - 1 To firstFI Step -1
                                                    acti.Table.Columns(colNum).ColumnName = "F" & (colNum + Convert.ToInt32(qty) - 13).ToString
                                                Next
                                                'add in the additional FI columns.
                                                For indx As Integer = 1 To Convert.ToInt32(qty)
                                                    acti.Table.Columns.Add("F" & indx.ToString, GetType(Byte))
                                                    ' This moves the new column to index 13 + indx, so
                                                    ' the voucher's columns take the first F positions
                                                    ' and every existing F column shifts right. With qty
                                                    ' 2 they land at 14 and 15.
                                                    acti.Table.Columns(acti.Table.Columns.Count - 1).SetOrdinal((firstFI - 1) + indx)
                                                    acti((firstFI - 1) + indx) = 1
                                                Next
                                                'increment it the flist by the right amount.
                                                For fCount As Integer = flist.Count - 1 To 1 Step -1
                                                    flist(fCount) += qty
                                                Next
                                                totalColumns = acti.Table.Columns.Count    'resets the totalCol number so true #s are checked in subsequent items
                                            Else
                                                'a formula or medical food category
                                                Dim isFormulaFood As Boolean = bfc.FormulaIn OrElse (bfc.MedicalFoodIn.HasValue AndAlso bfc.MedicalFoodIn.Value)
                                                ' Non-formula foods, or any food when mixed formula
                                                ' variants are allowed, are spread over the shared F
                                                ' columns collected from the existing rows. 5 over
                                                ' two columns gives 3 and 2.
                                                If (Not isFormulaFood OrElse showMultiqtyFormulavariantsOnMiassuanceScreenFlag) AndAlso flist.Count > 0 Then
                                                    'spread the qty across the existing F columns
                                                    Dim qtyExt As Integer = Convert.ToInt64(qty) \ flist.Count
                                                    Dim qtyrem As Integer = qty Mod flist.Count
                                                    For Each i As Integer In flist
                                                        acti(i) = qtyExt    'set each one with the same main qty
                                                    Next
                                                    Dim ci As Integer = 0
                                                    Do While qtyrem > 0 'loop to assign the remainder to the first F columns
                                                        acti(flist(ci)) += 1
                                                        ci += 1
                                                        qtyrem -= 1
                                                    Loop
                                                    For Each i As Integer In flist
                                                        'set the column value to null if it is zero
                                                        If Not acti(i).Equals(DBNull.Value) Then
                                                            If acti(i) = 0 Then
                                                                acti(i) = DBNull.Value
                                                            End If
                                                        End If
                                                    Next
                                                Else
                                                    ' Otherwise the row gets a new F column at the end
                                                    ' that holds the whole quantity. Only non-formula
                                                    ' rows, or all rows when mixed variants are allowed,
                                                    ' add that column to flist, so a formula otherwise
                                                    ' keeps its column to itself.
                                                    acti.Table.Columns.Add("F" & (totalColumns - 13).ToString, GetType(Byte))
                                                    totalColumns = acti.Table.Columns.Count    'resets the totalCol number so new F(n) is checked in
                                                    acti(totalColumns - 1) = qty
                                                    If Not isFormulaFood OrElse showMultiqtyFormulavariantsOnMiassuanceScreenFlag Then
                                                        flist.Add(totalColumns - 1)
                                                    End If
                                                End If
                                            End If
                                        Else    'update the qty on the 1st formula
                                            ' In EBT state every row added the last column index
                                            ' to flist, so the quantity goes into the last F
                                            ' column.
                                            acti(flist(0)) = qty
                                        End If
                                        'add the row to the DS
                                        pkgDS.Tables(0).Rows.Add(acti)
                                    End If  'if food category is retrieved
                                End If  'if product is retrieved
                            End If  'if bcont is retrieved
                        ' A removal with no matching row has nothing to remove.
                        Case "REMV"

                    End Select  'switch the change code
                End If  'exact match if
            Next        'loop FoodChange list from FoodRule
            ' -------- 2nd Phase - Check for columns that have no foods in them and remove them ---------------
            Dim columnsToDelete As New List(Of DataColumn)


            ' A column is removed only when it is empty in every remaining row. With no rows left,
            ' every F column goes.
            For j As Integer = 14 To totalColumns - 1
                Dim isEmptyFlag As Boolean = True
                For Each row As DataRow In pkgDS.Tables(0).Rows
                    If Not row(j).Equals(DBNull.Value) Then
                        isEmptyFlag = False
                        Exit For
                    End If
                Next
                If isEmptyFlag Then
                    columnsToDelete.Add(pkgDS.Tables(0).Columns(j))
                End If
            Next
            If columnsToDelete.Count > 0 Then
                ' Cleared for the same reason: the Total expression must not name a column that is
                ' being removed.
                pkgDS.Tables(0).Columns("Total").Expression = Nothing
                'delete the columns
                For Each col As DataColumn In columnsToDelete
                    pkgDS.Tables(0).Columns.Remove(col)
                    totalColumns -= 1
                Next
            End If
            'rename the columns
            Dim fiExp As String = String.Empty
            ' Renumbers the remaining F columns from F1 at index 14, closing the gaps left by
            ' removed columns. The caption is kept equal to the name.
            For [iF] As Integer = 14 To totalColumns - 1
                Dim colName = "F" & CStr([iF] - 13)
                pkgDS.Tables(0).Columns([iF]).Caption = colName
                pkgDS.Tables(0).Columns([iF]).ColumnName = colName
                ' This builds e.g. "ISNULL(F1, 0) + ISNULL(F2, 0)" so that empty cells count as
                ' zero in the Total. If no F column is left, the expression stays empty and Total
                ' is no longer computed.
                If fiExp.Equals(String.Empty) Then
                    fiExp = "ISNULL(" & colName & ", 0)"
                Else
                    fiExp &= " + ISNULL(" & colName & ", 0)"
                End If
            Next
            pkgDS.Tables(0).Columns("Total").Expression = fiExp
        End Sub

#End Region

    End Class
End Namespace
