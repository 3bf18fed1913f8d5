#Region " Imports Statements "

Imports TALMEBEX.Infrastructure.Interface
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

Imports TALMEBEX.ClinicServicesDataModule.Interface.WICDal
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services.DataModules
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.Services.CommandProcessing
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services.Security

Imports TALMEBEX.ClinicServicesDataModule.Interface.Ports
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports TALMEBEX.FoodRuleController.Interface.Services


#End Region


''' <summary>
''' Used to store the current participant rx, food instrument (df1/df2) and sfi data cFInstrumentData.
''' Variables with s at the beginning are those existing in the database
''' </summary>
Partial Public Class cParticipantRX
    Inherits cWICBusinessObject

    ''' <summary>
    ''' Depth-first search over positions thisKey to lastKey, taking one alternative per
    ''' position, for a choice whose weighted quantity sum equals duplicationNr. It returns as
    ''' soon as the sum matches. Otherwise it returns the sum of the last path tried, so callers
    ''' must compare the result with duplicationNr themselves. Every key from thisKey to lastKey
    ''' must exist in foodItems, or the lookup throws KeyNotFoundException.
    ''' </summary>
    Public Function ComputeContainerDuplicationNr(ByVal thisKey As Byte, ByVal lastKey As Byte,
                                                  ByVal duplicationNr As Int16, ByVal computedNr As Int16,
                                                  ByVal foodItems As Dictionary(Of Byte, Dictionary(Of Byte, cFIFoodItem)),
                                                  ByVal combination As Dictionary(Of Byte, cFIFoodItem)) As Int16
        ' Past lastKey the sum is final and is returned unchanged to the level above.
        If thisKey <= lastKey Then
            Dim fooList As Dictionary(Of Byte, cFIFoodItem) = foodItems(thisKey)
            Dim previousComputedNr As Int16 = computedNr
            If fooList.Count > 0 Then
                For Each key As Byte In fooList.Keys
                    Dim skipOnContinue As Boolean = False
                    computedNr = previousComputedNr 'reset the number. As the first positiuon may not qualify as a container (due to 
                    'alternatives above it) it needs to start with this number, so that repetitions for this position are counted correctly!
                    Dim fooItem As cFIFoodItem = fooList(key)
                    ' A Nothing entry adds nothing to the sum but still lets the search go on
                    ' to the next position.
                    If fooItem IsNot Nothing Then
                        ' Items flagged PartOfCombination are already used by an earlier
                        ' container and are not tried again. If every alternative at a
                        ' position is skipped, the positions after it are not visited on this
                        ' path.
                        If (Not fooItem.PartOfCombination) Then
                            If combination.ContainsKey(thisKey) Then
                                ' combination is overwritten per position and never rolled
                                ' back, so it only describes a real match when the returned
                                ' value equals duplicationNr.
                                combination(thisKey) = fooItem
                            Else
                                combination.Add(thisKey, fooItem)
                            End If
                            ' Each chosen alternative adds ItemQt times its position number,
                            ' so the sum reflects which quantity sits where. For example, 2 at
                            ' position 1 and 3 at position 2 give 0 + 2*1 + 3*2 = 8. CShort
                            ' rounds the total to Int16.
                            computedNr = CShort(CDec(computedNr) + (fooItem.ItemQt * thisKey))
                        Else
                            skipOnContinue = True 'this will continue with the next one. So if the fi group has one item already in a combination, so must be all of the group (that's the philosophy of the program. It won't treat different group items differently (ie, once one gets in the combination, so will be all, no matter how many)
                        End If
                    End If
                    If Not skipOnContinue Then
                        computedNr = ComputeContainerDuplicationNr(CByte(thisKey + 1), lastKey, duplicationNr, computedNr, foodItems, combination)
                        If computedNr = duplicationNr Then
                            Return computedNr
                        End If
                    End If
                Next
            Else
                ' An empty position contributes zero, and the search moves straight on.
                computedNr = ComputeContainerDuplicationNr(CByte(thisKey + 1), lastKey, duplicationNr, computedNr, foodItems, combination)
            End If
        End If
        Return computedNr
    End Function

    ''' <summary>
    ''' Maps the category (subctageory) and the containerID of a foodItem and possibly the 
    ''' </summary>
    ''' <param name="container">If the container object is need make sure it is rightfully populated. No attempt is made to fill this object here, just the foodItem object.</param>
    Private Sub AssignProdContainerDataToFoodItem(foodItem As cFIFoodItem, container As cParticipantRXProdContainer)
        ' An OddEvenCd already on the item wins over the container's.
        If String.IsNullOrWhiteSpace(foodItem.OddEvenCd) Then
            foodItem.OddEvenCd = container.OddEvenCd
        End If
        foodItem.DirectShipIn = container.DirectShipIn
        Dim hashParams As New Hashtable
        hashParams.Add("ID", container.MedDoc_ID)
        ' Looks up the medical document by container.MedDoc_ID in cMedicalDocumentationList.
        Dim meddoc As cMedicalDocumentation = Me.cMedicalDocumentationList.FindFirstInTheList(hashParams)
        foodItem.ContainerDuplicationNr = container.ContainerDuplicationNr
        If meddoc IsNot Nothing Then
            foodItem.DocumentationIDNr = meddoc.DocumentationIDNr
            foodItem.MedDocID = meddoc.ID
        Else 'compatibility mode for any rx that were computed before we added this feature of containers.
            foodItem.DocumentationIDNr = New System.Nullable(Of Byte)(CByte(0))
            foodItem.MedDocID = Guid.Empty
        End If
    End Sub

    ''' <summary>
    ''' Builds the F column names from the distinct FISeqNr values, e.g. 3 gives "F3", sorted
    ''' ascending. It passes no table, so creatingDataset must be False here or dt.NewRow throws
    ''' NullReferenceException.
    ''' </summary>
    Public Function PopulateFoodItemProdContainerFields(ByVal foodItems As ClientList(Of cFIFoodItem), ByVal pkgAmt As Byte, ByVal creatingDataset As Boolean) As ClientList(Of cFIFoodItem)
        Dim fiSeqNrs As SortedList(Of Byte, String) = New SortedList(Of Byte, String)
        For Each item As cFIFoodItem In foodItems
            If Not fiSeqNrs.ContainsKey(item.FISeqNr) Then
                Dim fNr As String = "F" & item.FISeqNr.ToString()
                fiSeqNrs.Add(item.FISeqNr, fNr)
            End If
        Next
        Return PopulateFoodItemProdContainerFields(Nothing, fiSeqNrs, foodItems, pkgAmt, creatingDataset)
    End Function

    ''' <remarks>
    ''' This function populates the containerid and categoryid associated with each foodItem (based on the container
    ''' Most likely all the articles (FoodItems) contained in a container would be from a same subcategory, but it mau not be the case. If that is the case, then:
    ''' 1. if the articles belong to the same subcategory (category?) won't care, container will cover . 
    ''' 2. If the articles do not belong to the same category, the first article only will be assigned to the container and the rest will belong to the container as an unique "very common food".
    ''' </remarks>
    Public Function PopulateFoodItemProdContainerFields(ByVal dt As DataTable, ByVal fiSeqNrs As SortedList(Of Byte, String),
                                                        ByVal foodItems As ClientList(Of cFIFoodItem), ByVal pkgAmt As Byte,
                                                        ByVal creatingDataset As Boolean) As ClientList(Of cFIFoodItem)
        Dim containerList As New List(Of Guid)
        Dim combinedFoodItems As New ClientList(Of cFIFoodItem)
        'Note that the enumeration of this list will be different from one to another. In the dictionary below the elements will be stored based on this different list enumeration and NOT in the fiSeqNrs enumeration order anymore
        Dim htContainerCombinations As New Hashtable 'will hold (per fiSeqNr) a list of articles the header points to.

        'get the groupings for the fiSeqNrs (which basically means, for each fiSeqNr, the order "F<fiSeqNr> in the table  
        For Each foodItem As cFIFoodItem In foodItems
            Dim containerID As Guid = foodItem.ContainerID
            ' Each container ID is handled once, on the first food item that carries it. Later
            ' items with the same ID are only changed as neighbours of that one.
            If Not containerList.Contains(containerID) Then
                containerList.Add(containerID)
                Dim containers = From cont In Me.cParticipantRxProdContainerList Where cont.PCon_ID = containerID
                ' A LINQ query is never Nothing; the Count test alone decides whether this
                ' container ID has product containers in this rx.
                If containers IsNot Nothing AndAlso containers.Count > 0 Then 'if it is a container. It DOES NOT verify containerQuantity multiple items is equal to quantity of containers (regarding when the container goes into a combination) Config will have to take care of that.
                    If containers.Count = 1 Then
                        AssignProdContainerDataToFoodItem(foodItem, containers(0))
                        ' With creatingDataset True, dt must have the columns
                        ' CreateDataRowForContainer writes plus one "F<n>" column per key of
                        ' fiSeqNrs.
                        If creatingDataset Then
                            Dim newDrNum As DataRow = dt.NewRow()
                            CreateDataRowForContainer(newDrNum, foodItem)
                            ' The items of this container in every state FI, this one
                            ' included, put their quantities into their own F columns on this
                            ' one row. Every position above zero must be a key of fiSeqNrs, or
                            ' the lookup throws.
                            Dim FINeighbors = From FIs In foodItems Where FIs.ContainerID = foodItem.ContainerID
                            If FINeighbors IsNot Nothing Then
                                For Each fIneighbor As cFIFoodItem In FINeighbors
                                    If fIneighbor.FISeqNr > 0 Then
                                        Dim Fnr As String = fiSeqNrs(fIneighbor.FISeqNr)
                                        If fIneighbor.ItemQt > 0 Then
                                            newDrNum(Fnr) = fIneighbor.ItemQt
                                        Else
                                            newDrNum(Fnr) = DBNull.Value
                                        End If
                                    Else 'else we will put the value in those places manually (config page should have left corresponding text fields enabled for key in
                                    End If
                                Next
                            Else
                                'if not then all of this row will be left enabled for key in
                            End If
                            dt.Rows.Add(newDrNum)
                        Else
                            ' Without a dataset, the neighbours at other positions take the
                            ' month code and direct-ship flag just assigned to this item.
                            Dim FINeighbors = From FIs In foodItems Where FIs.SFI_ID = foodItem.SFI_ID And FIs.ContainerID <> foodItem.ContainerID
                            For Each fIneighbor As cFIFoodItem In FINeighbors
                                If fIneighbor.FISeqNr > 0 AndAlso fIneighbor.FISeqNr <> foodItem.FISeqNr Then
                                    fIneighbor.OddEvenCd = foodItem.OddEvenCd
                                    fIneighbor.DirectShipIn = foodItem.DirectShipIn
                                End If
                            Next
                        End If
                    Else 'so the article quantity is a multiple of a quantity of containers. In this scenario, there could be more than one article per posiiton in the form, too!
                        Dim FINeighbors = From FIs In foodItems Where FIs.SFI_ID = foodItem.SFI_ID
                        If FINeighbors IsNot Nothing Then
                            Dim newFoodItems As New ClientList(Of cFIFoodItem)
                            For Each fIneighbor As cFIFoodItem In FINeighbors
                                ' Items already used by a combination are replaced by clones
                                ' with no quantity, month code or document, so they can be
                                ' matched again. These clones are not in foodItems and reach
                                ' the caller only through the returned list.
                                If fIneighbor.PartOfCombination Then
                                    Dim newFoodItemObj As cFIFoodItem = fIneighbor.CloneMe
                                    newFoodItemObj.PartOfCombination = False
                                    newFoodItemObj.OddEvenCd = String.Empty
                                    newFoodItemObj.ContainerDuplicationNr = 0L
                                    newFoodItemObj.MedDocID = Guid.Empty
                                    newFoodItemObj.ItemQt = 0
                                    newFoodItems.Add(newFoodItemObj)
                                    combinedFoodItems.Add(newFoodItemObj)
                                Else
                                    newFoodItems.Add(fIneighbor)
                                End If
                            Next
                            Dim fiItems As New Dictionary(Of Byte, Dictionary(Of Byte, cFIFoodItem))
                            Dim firstFINr As Byte = 0
                            Dim lastFiNr As Byte = 0
                            For Each fichnr As Byte In fiSeqNrs.Keys
                                If firstFINr = 0 Then
                                    firstFINr = fichnr
                                End If
                                Dim foodItemsForPosition = From fi In newFoodItems Where fi.FISeqNr = fichnr
                                Dim fiItemsForPosition As New Dictionary(Of Byte, cFIFoodItem)
                                Dim idx As Integer = 0
                                For Each fi As cFIFoodItem In foodItemsForPosition
                                    fiItemsForPosition.Add(CByte(idx), fi)
                                    idx += 1
                                Next
                                ' A position is padded to one entry per container with blank
                                ' clones of its first item, so the search has an alternative
                                ' for each container. The padding clones are not added to the
                                ' returned list. Positions with no items stay empty.
                                If fiItemsForPosition.Count < containers.Count AndAlso fiItemsForPosition.Count > 0 Then 'fill with copies, so at least there will be enough articles here to fill containers. Forced to make copies due to computing requirements further on.
                                    For i As Byte = CByte(fiItemsForPosition.Count) To CByte(containers.Count - 1)
                                        Dim fiCopy = fiItemsForPosition(CByte(0)).CloneMe
                                        fiCopy.PartOfCombination = False 'force this. Combination will be computed upon now based on containerDuplication computation
                                        fiCopy.OddEvenCd = String.Empty
                                        fiCopy.ContainerDuplicationNr = 0L
                                        fiCopy.MedDocID = Guid.Empty
                                        fiCopy.ItemQt = 0
                                        fiItemsForPosition.Add(i, fiCopy)
                                    Next
                                End If
                                fiItems.Add(fichnr, fiItemsForPosition)
                                lastFiNr = fichnr
                            Next

                            ' Containers are matched in list order. Items taken by one
                            ' container are flagged PartOfCombination and skipped by the
                            ' searches for later ones, so this order decides which container
                            ' gets which item.
                            For Each container As cParticipantRXProdContainer In containers
                                Dim possibleCombination As New Dictionary(Of Byte, cFIFoodItem)
                                Dim containerPos As Int16 = 0
                                If container.ContainerDuplicationNr IsNot Nothing Then
                                    ' ContainerDuplicationNr packs one 16-bit target per
                                    ' package amount. pkgAmt 3 reads bits 0-15, 2 reads bits
                                    ' 16-31 and 1 reads bits 32-47. For &H000300020001 the
                                    ' targets are 3, 2 and 1 for pkgAmt 1, 2 and 3. The low
                                    ' bit in the pkgAmt 1 mask is shifted out and has no
                                    ' effect. Any other pkgAmt, or a Nothing value, leaves the
                                    ' target at 0.
                                    Select Case pkgAmt
                                        Case 3
                                            containerPos = CShort(container.ContainerDuplicationNr.Value And &HFFFFL)
                                        Case 2
                                            containerPos = CShort((container.ContainerDuplicationNr.Value And &HFFFF0000L) >> 16)
                                        Case 1
                                            containerPos = CShort((container.ContainerDuplicationNr.Value And &HFFFF00000001L) >> 32)
                                        Case Else
                                            'n/a
                                    End Select
                                End If
                                Dim computedContainerPos As Int16 = 0
                                computedContainerPos = ComputeContainerDuplicationNr(firstFINr, lastFiNr, containerPos, computedContainerPos, fiItems, possibleCombination)
                                ' Only an exact match means the container fits.
                                ' possibleCombination then holds the chosen item for each
                                ' matched position.
                                If computedContainerPos = containerPos Then 'this container is usable with this food.
                                    'add it here and count it as a combination position
                                    For Each fiSeqNrVal As Byte In possibleCombination.Keys
                                        AssignProdContainerDataToFoodItem(possibleCombination(fiSeqNrVal), container)
                                    Next
                                    ' The row takes its descriptive fields from the lowest
                                    ' matched position, and every matched position gets its
                                    ' quantity. Non-positive quantities become blank cells.
                                    If creatingDataset Then
                                        Dim newDrNum As DataRow = dt.NewRow()
                                        Dim bRowCreated As Boolean = False
                                        For Each fiSeqNrVal As Byte In fiSeqNrs.Keys
                                            If possibleCombination.ContainsKey(fiSeqNrVal) Then
                                                If Not bRowCreated Then
                                                    CreateDataRowForContainer(newDrNum, possibleCombination(fiSeqNrVal))
                                                    bRowCreated = True
                                                End If
                                                Dim foodItemForSeqNwe As cFIFoodItem = possibleCombination(fiSeqNrVal)
                                                Dim serField As String = fiSeqNrs(fiSeqNrVal)
                                                If foodItemForSeqNwe IsNot Nothing Then
                                                    foodItemForSeqNwe.PartOfCombination = True
                                                    If foodItemForSeqNwe.ItemQt > 0 Then
                                                        newDrNum(serField) = foodItemForSeqNwe.ItemQt
                                                    Else
                                                        newDrNum(serField) = DBNull.Value
                                                    End If
                                                Else
                                                    newDrNum(serField) = DBNull.Value
                                                End If

                                            End If
                                        Next
                                        dt.Rows.Add(newDrNum)
                                    Else
                                        For Each fiSeqNrVal As Byte In fiSeqNrs.Keys
                                            If possibleCombination.ContainsKey(fiSeqNrVal) Then
                                                Dim foodItemForSeqNwe As cFIFoodItem = possibleCombination(fiSeqNrVal)
                                                If String.IsNullOrWhiteSpace(foodItemForSeqNwe.OddEvenCd) Then
                                                    foodItemForSeqNwe.OddEvenCd = container.OddEvenCd
                                                End If
                                                foodItemForSeqNwe.DirectShipIn = container.DirectShipIn
                                                foodItemForSeqNwe.PartOfCombination = True
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    End If
                Else
                    'if none retrieved then put as uncontained food.
                    Dim FINeighbors = From FIs In foodItems Where FIs.SFI_ID = foodItem.SFI_ID ' get the neighbors of this fi, which will diagonally be occupied by other items. We will then enumerate them and if possible move them over.
                    ' With no product container, every item of the state FI loses its
                    ' container data and all of them share one row built from the first.
                    ' Positions missing from fiSeqNrs get no cell.
                    Dim dataRowCreated As Boolean = False
                    Dim newDrNum As DataRow = Nothing
                    For Each fiLoop As cFIFoodItem In FINeighbors
                        With fiLoop
                            .DocumentationIDNr = Nothing
                            .MedDocID = Guid.Empty
                            .DirectShipIn = Nothing
                            ' Four characters, matching the width Month is padded to in
                            ' CreateDataRowForContainer.
                            .OddEvenCd = "ALL "
                            .ContainerDuplicationNr = Nothing
                            If creatingDataset Then
                                If Not dataRowCreated Then
                                    newDrNum = dt.NewRow()
                                    CreateDataRowForContainer(newDrNum, fiLoop)
                                    dataRowCreated = True
                                End If
                                If .FISeqNr > 0 AndAlso fiSeqNrs.ContainsKey(.FISeqNr) Then
                                    Dim serField As String = fiSeqNrs(.FISeqNr)
                                    If fiLoop.ItemQt > 0 Then
                                        newDrNum(serField) = .ItemQt
                                    Else
                                        newDrNum(serField) = DBNull.Value
                                    End If
                                End If
                            End If
                        End With
                    Next
                    If newDrNum IsNot Nothing Then
                        dt.Rows.Add(newDrNum)
                    End If
                End If
            End If
        Next
        Return combinedFoodItems
    End Function

    ''' <summary>
    ''' True it this dataset associates with this product was modified by the UI, False otherwise.
    ''' </summary>
    Public Property DataSetChanged() As Boolean
        Get
            Return Me._bDatasetChanged
        End Get
        Set(ByVal value As Boolean)
            Me._bDatasetChanged = value
        End Set
    End Property


    ''' <summary>
    ''' Pasrse the rxDataset (well it is a datatable really) into the sRx (state rx + all contents (both state rx and state fis) + fooditems) object and statefilist
    ''' </summary>
    Public Sub ParseRXFoodPackageDataset(ByRef sRX As cStateRx, ByRef stateFIList As ClientList(Of cStateFI), rxDataset As DataSet, ByVal foodItems As ClientList(Of cFIFoodItem), foodRuleService As IFoodRuleService)
        Dim categoryList As ClientList(Of cFoodCategoryReadOnly) = foodRuleService.GetFoodCategories(False, False)
        Dim containerList As ClientList(Of cProdContainerReadOnly) = foodRuleService.GetContainers(False, False)
        ' An empty first table leaves sRX, stateFIList and foodItems untouched, not even
        ' cleared.
        If rxDataset.Tables(0).Rows.Count > 0 Then
            If sRX Is Nothing Then
                sRX = New cStateRx
                sRX.ID = Guid.NewGuid
                sRX.InsertDt = Date.UtcNow
                sRX.InsertStfpID = GetUserID
            Else
                sRX.cSRxContentsList.Clear()
            End If
            If stateFIList Is Nothing Then
                stateFIList = New ClientList(Of cStateFI)
            Else
                stateFIList.Clear()
            End If
            'parse current ds
            For Each col As DataColumn In rxDataset.Tables(0).Columns
                ' Every column starting with "F" is a position, and the rest of its name must
                ' parse as an Int16, e.g. "F12" gives 12. Convert.ToInt16 throws on anything
                ' else, so no other column may start with "F".
                If col.ColumnName.StartsWith("F") Then
                    Dim fiSeqNr As Integer = Convert.ToInt16(col.ColumnName.Substring(1, col.ColumnName.Length - 1))
                    Dim Fcontent As New cSRxContents
                    Fcontent.ID = Guid.NewGuid
                    Fcontent.SRx_ID = sRX.ID
                    Fcontent.FISeqNr = CByte(fiSeqNr)
                    Fcontent.InsertDt = Date.UtcNow
                    Fcontent.InsertStfpID = GetUserID
                    sRX.cSRxContentsList.Add(Fcontent)
                    ' A state FI is created for every F column, even when no row has a
                    ' quantity in it, which leaves its contents list empty.
                    Dim SFi As New cStateFI
                    SFi.ID = Guid.NewGuid
                    SFi.ReportingFINr = 0
                    SFi.InsertDt = Date.UtcNow
                    SFi.InsertStfpID = GetUserID
                    stateFIList.Add(SFi)
                    Fcontent.SFI_ID = SFi.ID
                    For Each contentRow As DataRow In rxDataset.Tables(0).Rows
                        ' RowState is tested first because reading a field of a deleted row
                        ' throws. Blank and non-positive cells make no content.
                        If contentRow.RowState <> DataRowState.Deleted AndAlso Not (DBNull.Value.Equals(contentRow(col.ColumnName))) AndAlso contentRow(col.ColumnName) > 0 Then
                            Dim sfiCont As New cSFIContents
                            sfiCont.ID = Guid.NewGuid
                            sfiCont.SFI_ID = SFi.ID
                            sfiCont.PCon_ID = CType(contentRow("ItemID"), Guid)
                            sfiCont.ItemQt = CDec(contentRow(col.ColumnName))
                            sfiCont.InsertDt = Date.UtcNow
                            sfiCont.InsertStfpID = GetUserID
                            SFi.cSFIContentsList.Add(sfiCont)
                            Dim newFoodItem As New cFIFoodItem
                            With newFoodItem
                                .SRX_ID = sRX.ID
                                ' These ordinal reads depend on the table's column order;
                                ' adding or reordering columns changes what they read.
                                .FoodCategoryID = CType(contentRow(0), Guid)
                                .ContainerID = CType(contentRow(2), Guid)
                                .FIDc = CType(contentRow(3), String)
                                .UOMCd = CType(contentRow(8), String)
                                .DirectShipCandidateIn = CType(contentRow(7), Boolean)
                                .ContainerSizeCd = CType(contentRow(9), String)
                                .SFI_ID = SFi.ID
                                .FISeqNr = CByte(fiSeqNr)
                                .ItemQt = CDec(contentRow(col.ColumnName))
                                .OddEvenCd = CStr(contentRow(4))
                                .DirectShipIn = CType(contentRow(6), Boolean?)
                                .MedDocID = CType(contentRow(10), Guid)
                                Dim hash As New Hashtable
                                hash.Add("ID", .FoodCategoryID)
                                Dim category As cFoodCategoryReadOnly = categoryList.FindFirstInTheList(hash)
                                If category IsNot Nothing Then
                                    .CategoryNr = category.CategoryNr
                                    .CategoryName = category.Name
                                End If
                                hash.Clear()
                                hash.Add("ID", .ContainerID)
                                Dim container As cProdContainerReadOnly = containerList.FindFirstInTheList(hash)
                                If container IsNot Nothing Then
                                    .Status = container.Status
                                    Dim product As cProductReadOnly = foodRuleService.GetProduct(container.Prod_ID)
                                    .SubcategoryNr = product.SubCategoryNr
                                    .SubCategoryName = product.Name
                                End If
                            End With
                            ' Parsed items are appended; the caller's list is not cleared
                            ' first.
                            foodItems.Add(newFoodItem)
                        End If
                    Next
                End If
            Next

        End If
    End Sub


    ''' <summary>
    ''' Sets the value of the 13 fields, first of them being category or rather subcategory id/c and the other 12 being the sequence number/word
    ''' </summary>
    ''' <param name="dr">The new row to be populated</param>
    ''' <param name="foodItem">the fooditem to be placed in the row</param>
    ''' <remarks>14th field is the CVV if the category selected is a CVV, regardless of the article (from category, cvv, etc).  Nulelable so it prints blank for null.
    ''' Last field is the docIDNr of the medical document associated with the container
    ''' </remarks>
    Private Sub CreateDataRowForContainer(ByVal dr As DataRow, ByVal foodItem As cFIFoodItem)
        dr("CategoryID") = foodItem.FoodCategoryID
        dr("CategoryDescription") = String.Empty

        dr("ItemID") = foodItem.ContainerID
        dr("ItemDescription") = foodItem.FIDc
        dr("UOM") = foodItem.UOMCd
        dr("ContainerSizeCd") = foodItem.ContainerSizeCd
        ' A missing duplication number is stored as 0.
        If foodItem.ContainerDuplicationNr Is Nothing Then
            dr("ContainerDuplicationNr") = 0
        Else
            dr("ContainerDuplicationNr") = foodItem.ContainerDuplicationNr.Value
        End If
        ' _categories must be set before rows are built. An unknown category or a Nothing
        ' voucher flag writes False.
        Dim cvvCategory As cFoodCategoryReadOnly = (From category In _categories Where category.ID = foodItem.FoodCategoryID).FirstOrDefault
        If cvvCategory IsNot Nothing Then
            If cvvCategory.CashValueVoucherIn IsNot Nothing Then
                dr("CVV") = cvvCategory.CashValueVoucherIn
            Else
                dr("CVV") = False
            End If
        Else
            dr("CVV") = False
        End If
        dr("MedDocID") = foodItem.MedDocID
        dr("MedDocNr") = foodItem.DocumentationIDNr
        If foodItem.DirectShipIn IsNot Nothing Then
            dr("Direct") = foodItem.DirectShipIn
        Else
            dr("Direct") = False
        End If
        ' OddEvenCd must not be Nothing; a three-character code is stored with one trailing
        ' space.
        dr("Month") = foodItem.OddEvenCd.PadRight(4)
        dr("CanDirect") = foodItem.DirectShipCandidateIn
    End Sub


End Class
