' Loads benefit families from the clinic service into this data module and keeps a participant
' prescription's food packages and the family's food-item list in step. Each loader registers
' entity translators, fetches a service entity, translates it into the client entity, then removes
' the translators, reporting progress through DisplayStatus. ProrateAndParseRxDataset fills the
' two-third and one-third packages, either by prorating copies of the given dataset or from a
' profile's named model. Unless only prorating, it then rebuilds the family's new food items from
' all three packages. Most members read or replace the shared _benefitFamilyDatasetEntity and its
' companion entities, so loads replace the state that later calls depend on.
Imports System.Collections.Generic
Imports System.Linq
Imports TALMEBEX.ClinicProxyService
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.FoodRuleController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports System.Windows.Forms
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Infrastructure.Interface
Imports ClinicServices = TALMEBEX.Services.ClinicServices
Namespace Services
    Partial Public Class ClinicServicesDataModuleService
        Implements IClinicServicesDataModuleService, IDisposable

#Region "Fields"


#End Region

#Region "IClinicServicesDataModuleService Implementation"

#Region "New ClinicServicesDataModuleService Interface"
        ''' <summary>
        ''' modelName must not be Nothing, because Trim is called on it before the empty test. With
        ''' a blank name both partial packages come from prorating copies of rxDataset. With a named
        ''' model, the packages come from the matching profile model, or from prorating if no model
        ''' matches.
        ''' </summary>
        Public Sub ProrateAndParseRxDataset(ByVal rx As cParticipantRX, ByVal rxDataset As DataSet, ByVal modelName As String, ByVal prorateOnly As Boolean) Implements IClinicServicesDataModuleService.ProrateAndParseRxDataset
            Dim foodRuleService As IFoodRuleService = _rootWorkItem.Services.Get(Of IFoodRuleService)(True)
            ' Without a model name, an existing package that has rows is kept only when
            ' prorateOnly is True. When prorateOnly is False, both packages are always rebuilt
            ' from rxDataset.
            If String.IsNullOrEmpty(modelName.Trim()) = True Then


                Dim rx3 As FoodBenefitsProration
                Dim proratedRX3 As FoodBenefitsProration


                'Was the rx previously fully prorated with a model rx?  If so, then we need
                'to provide the FoodBenefitsProration object with a fractional adjustment
                ' option because it is able to obtain the model info from the repository.
                If Not rx.TwoThirdRxFoodPackage Is Nothing AndAlso rx.TwoThirdRxFoodPackage.Tables(0).Rows.Count > 0 AndAlso prorateOnly = True Then
                Else
                    ' DataSet.Copy copies structure and data, so prorating the copy leaves
                    ' rxDataset untouched for the one-third package built next.
                    rx.TwoThirdRxFoodPackage = rxDataset.Copy
                    ' The proration object takes 2 here for the two-third package and 1 below for
                    ' the one-third package.
                    rx3 = New FoodBenefitsProration(CShort(2), foodRuleService)
                    ProrateRxDataset(rx3, rx.TwoThirdRxFoodPackage)
                End If

                If Not rx.OneThirdRxFoodPackage Is Nothing AndAlso rx.OneThirdRxFoodPackage.Tables(0).Rows.Count > 0 AndAlso prorateOnly = True Then
                Else
                    rx.OneThirdRxFoodPackage = rxDataset.Copy
                    proratedRX3 = New FoodBenefitsProration(CShort(1), foodRuleService)
                    ProrateRxDataset(proratedRX3, rx.OneThirdRxFoodPackage)
                End If
            Else

                ' PPro_ID must have a value here, because .Value on an empty nullable throws.
                Dim guidProfileID As Guid = rx.PPro_ID.Value
                Dim modelcollections As ClientList(Of cModelForProfile) = foodRuleService.GetModelRxsForProfile(guidProfileID, True, False)
                Dim table As Hashtable = New Hashtable
                table.Add("Name", modelName)
                ' The profile's model Rx list is searched for the entry whose Name equals
                ' modelName. Nothing means no match and falls back to prorating.
                Dim ModelforProfile As cModelForProfile = modelcollections.FindFirstInTheList(table)


                If ModelforProfile Is Nothing Then

                    Dim rx3 As FoodBenefitsProration
                    Dim proratedRX3 As FoodBenefitsProration


                    'Was the rx previously fully prorated with a model rx?  If so, then we need
                    'to provide the FoodBenefitsProration object with a fractional adjustment
                    ' option because it is able to obtain the model info from the repository.
                    If Not rx.TwoThirdRxFoodPackage Is Nothing AndAlso rx.TwoThirdRxFoodPackage.Tables(0).Rows.Count > 0 Then
                    Else
                        rx.TwoThirdRxFoodPackage = rxDataset.Copy
                        rx3 = New FoodBenefitsProration(CShort(2), foodRuleService)
                        ProrateRxDataset(rx3, rx.TwoThirdRxFoodPackage)
                    End If

                    If Not rx.OneThirdRxFoodPackage Is Nothing AndAlso rx.OneThirdRxFoodPackage.Tables(0).Rows.Count > 0 Then
                    Else
                        rx.OneThirdRxFoodPackage = rxDataset.Copy
                        proratedRX3 = New FoodBenefitsProration(CShort(1), foodRuleService)
                        ProrateRxDataset(proratedRX3, rx.OneThirdRxFoodPackage)
                    End If

                Else

                    ' When a model matches, each package is only filled in if it is missing or
                    ' empty. It is filled by assigning the model's dataset itself, not a prorated
                    ' copy.
                    If Not rx.TwoThirdRxFoodPackage Is Nothing AndAlso rx.TwoThirdRxFoodPackage.Tables(0).Rows.Count > 0 Then
                    Else
                        rx.TwoThirdRxFoodPackage = ModelforProfile.TwoThirdRxDataset

                    End If

                    If Not rx.OneThirdRxFoodPackage Is Nothing AndAlso rx.OneThirdRxFoodPackage.Tables(0).Rows.Count > 0 Then
                    Else
                        rx.OneThirdRxFoodPackage = ModelforProfile.OneThirdRxDataset
                    End If
                End If

            End If
            ' The full path first removes the family's food items that are flagged isNew and tied
            ' to each state Rx and its state FI. The three packages are then parsed again, so
            ' re-running does not leave duplicate new items.
            If prorateOnly = False Then
                Dim fiFoodItems As ClientList(Of cFIFoodItem) = Nothing

                If Not rx.StateRx Is Nothing Then
                    If Not rx.StateFIList Is Nothing Then
                        Dim srxid As Guid = rx.StateRx.ID
                        For Each sFI As cStateFI In rx.StateFIList
                            Dim filters As Hashtable = New Hashtable
                            filters.Add("SRX_ID", srxid)
                            filters.Add("SFI_ID", sFI.ID)
                            filters.Add("isNew", True)
                            ' The filter matches on SRX_ID, SFI_ID and isNew together. For
                            ' example, state Rx A with FIs X and Y triggers two searches, each
                            ' removing only A's new items for that FI.
                            fiFoodItems = Me._benefitFamilyDatasetEntity.cFIFoodItemList.FindIntheList(filters)
                            For Each tempitem As cFIFoodItem In fiFoodItems

                                Me._benefitFamilyDatasetEntity.cFIFoodItemList.Remove(tempitem)

                            Next
                        Next


                    End If

                End If

                If Not rx.TwoThirdStateRx Is Nothing Then
                    If Not rx.TwoThirdStateFIList Is Nothing Then
                        Dim srxid2 As Guid = rx.TwoThirdStateRx.ID
                        For Each sFI As cStateFI In rx.TwoThirdStateFIList
                            Dim filters As Hashtable = New Hashtable
                            filters.Add("SRX_ID", srxid2)
                            filters.Add("SFI_ID", sFI.ID)
                            filters.Add("isNew", True)
                            fiFoodItems = Me._benefitFamilyDatasetEntity.cFIFoodItemList.FindIntheList(filters)
                            For Each tempitem As cFIFoodItem In fiFoodItems

                                Me._benefitFamilyDatasetEntity.cFIFoodItemList.Remove(tempitem)

                            Next
                        Next
                    End If

                End If

                If Not rx.OnethirdStateRx Is Nothing Then
                    If Not rx.OneThirdStateFIList Is Nothing Then
                        Dim srxid1 As Guid = rx.OnethirdStateRx.ID
                        For Each sFI As cStateFI In rx.OneThirdStateFIList
                            Dim filters As Hashtable = New Hashtable
                            filters.Add("SRX_ID", srxid1)
                            filters.Add("SFI_ID", sFI.ID)
                            filters.Add("isNew", True)
                            fiFoodItems = Me._benefitFamilyDatasetEntity.cFIFoodItemList.FindIntheList(filters)
                            For Each tempitem As cFIFoodItem In fiFoodItems

                                Me._benefitFamilyDatasetEntity.cFIFoodItemList.Remove(tempitem)

                            Next
                        Next
                    End If

                End If

                ' After the loops, fiFoodItems holds the result of the last search, if any ran. It
                ' is emptied and reused as the output buffer; otherwise a new buffer is made.
                If Not fiFoodItems Is Nothing Then
                    fiFoodItems.Clear()
                Else
                    fiFoodItems = New ClientList(Of cFIFoodItem)
                End If

                ' ParseRXFoodPackageDataset is called even when the state Rx is Nothing, but its
                ' output is only added to the family list when a state Rx exists.
                rx.ParseRXFoodPackageDataset(rx.StateRx, rx.StateFIList, rx.RxFoodPackage, fiFoodItems, foodRuleService)


                If Not rx.StateRx Is Nothing Then
                    rx.SRx_ID = rx.StateRx.ID
                    Me._benefitFamilyDatasetEntity.cFIFoodItemList.AddRange(fiFoodItems)
                End If
                ' The buffer is cleared between packages so each AddRange adds only the items
                ' parsed from that one package.
                fiFoodItems.Clear()
                rx.ParseRXFoodPackageDataset(rx.TwoThirdStateRx, rx.TwoThirdStateFIList, rx.TwoThirdRxFoodPackage, fiFoodItems, foodRuleService)
                If Not rx.TwoThirdStateRx Is Nothing Then
                    rx.SRX2_ID = rx.TwoThirdStateRx.ID
                    Me._benefitFamilyDatasetEntity.cFIFoodItemList.AddRange(fiFoodItems)
                End If
                fiFoodItems.Clear()

                rx.ParseRXFoodPackageDataset(rx.OnethirdStateRx, rx.OneThirdStateFIList, rx.OneThirdRxFoodPackage, fiFoodItems, foodRuleService)
                If Not rx.OnethirdStateRx Is Nothing Then
                    rx.SRx1_ID = rx.OnethirdStateRx.ID
                    Me._benefitFamilyDatasetEntity.cFIFoodItemList.AddRange(fiFoodItems)
                End If
            End If

        End Sub


        ''' <summary>
        ''' Sums the formula or medical-food volume in the full food package, one package row at a
        ''' time. Every row that is kept must have an ItemID matching a container of its category,
        ''' and that container's product must have a known food category. Otherwise the lookups
        ''' below return Nothing and the member access throws.
        ''' </summary>
        Public Function DetermineAmountOfFormulaInPackage(rx As cParticipantRX) As Decimal Implements IClinicServicesDataModuleService.DetermineAmountOfFormulaInPackage
            Dim foodRuleService As IFoodRuleService = Me._rootWorkItem.Services.Get(Of IFoodRuleService)()
            Dim total As Decimal = 0
            For Each row As DataRow In rx.RxFoodPackage.Tables(0).Rows
                ' The deleted-state test comes first, so the short-circuiting OrElse never reads
                ' fields of a deleted DataRow, which DataRow refuses to read.
                If row.RowState = DataRowState.Deleted OrElse Object.Equals(row("CategoryID"), DBNull.Value) OrElse Object.Equals(row("ItemID"), DBNull.Value) Then Continue For
                If Guid.Empty.Equals(row("CategoryID")) OrElse Guid.Empty.Equals(row("ItemID")) Then
                    Continue For
                End If

                Dim categoryID As Guid = row("CategoryID")
                ' Containers are fetched per category and then narrowed to the row's ItemID. The
                ' product and food-category lookups follow from that container.
                Dim prodcontainers As ClientList(Of cProdContainerReadOnly) = foodRuleService.GetContainers(categoryID, False, False)
                Dim hashtable As Hashtable = New Hashtable
                hashtable.Add("ID", row("ItemID"))
                Dim cprodcontainer As cProdContainerReadOnly = prodcontainers.FindFirstInTheList(hashtable)
                Dim cproduct As cProductReadOnly = foodRuleService.GetProduct(cprodcontainer.Prod_ID)
                Dim foodcategories As ClientList(Of cFoodCategoryReadOnly) = foodRuleService.GetFoodCategories(False, False)
                hashtable.Clear()
                hashtable.Add("ID", cproduct.FC_ID)
                Dim foodcategory As cFoodCategoryReadOnly = foodcategories.FindFirstInTheList(hashtable)
                ' A row counts only if its category is marked as formula or as medical food. A
                ' MedicalFoodIn of Nothing counts as not medical food.
                If foodcategory.FormulaIn = False AndAlso (foodcategory.MedicalFoodIn Is Nothing OrElse foodcategory.MedicalFoodIn = False) Then
                    Continue For
                End If
                Dim sizeamount As Decimal = 0
                ' The prepared size is preferred, and the units per container are used only when
                ' no prepared size is set.
                If cprodcontainer.PreparedSizeNr.HasValue Then
                    sizeamount = cprodcontainer.PreparedSizeNr.Value

                Else
                    sizeamount = cprodcontainer.UnitsPerContainerNr
                End If
                ' The row's Total is a count of containers. For example, a prepared size of 13
                ' with a Total of 9 adds 117. With no prepared size, 2 units per container and a
                ' Total of 3 add 6.
                total += sizeamount * row("Total")

            Next
            Return total
        End Function

        ''' <summary>
        ''' Publishes the message on the global StatusUpdate topic, so any subscriber in the
        ''' application can show it.
        ''' </summary>
        Public Sub DisplayStatus(ByVal statusMessage As String) Implements IClinicServicesDataModuleService.DisplayStatus
            Dim statusArgs As EventArgs(Of String) = New EventArgs(Of String)(statusMessage)
            Me._rootWorkItem.EventTopics("StatusUpdate").Fire(Me, statusArgs, Nothing, PublicationScope.Global)
            ' DoEvents lets the UI repaint the status text before the caller's long synchronous
            ' work continues on the same thread.
            Application.DoEvents()

        End Sub


        ''' <summary>
        ''' Raises OnRefreshFamily so subscribers can reload their view of the current family. No
        ''' data is touched here.
        ''' </summary>
        Public Sub RefreshFamily() Implements IClinicServicesDataModuleService.RefreshFamily
            RaiseEvent OnRefreshFamily(Me, New EventArgs)

        End Sub

        Public Function GetScannedDocument(ByVal id As Guid) As Byte() Implements IClinicServicesDataModuleService.GetScannedDocument
            Dim scannedDoc As ClinicServices.BusinessObjects.ScannedDocumentDatasetEntity = Me._service.GetScannedDocument(id)
            ' Returns the first document's image when the service returns any document, and
            ' Nothing when the list is empty.
            If scannedDoc.ScannedDocumentList.Count > 0 Then
                Return scannedDoc.ScannedDocumentList(0).DocumentImage
            End If
            Return Nothing
        End Function
#End Region

#End Region

        ''' <summary>
        ''' Returns a translated light family for the caller without storing it. The loaded family
        ''' and the recent list are left as they are.
        ''' </summary>
        Public Function GetLightBenefitFamily(id As Guid) As cLightBenefitFamilyDatasetEntity Implements IClinicServicesDataModuleService.GetLightBenefitFamily
            RaiseEvent BeforeProcess(Me, New EventArgs)
            DisplayStatus("Loading Light Version of Benefit Family...")
            ' The light translators are registered only for this call and removed after
            ' translation, so they cannot affect other loads.
            Dim entityTrnslators As List(Of IEntityTranslator) = RegisterLightBenefitFamilyEntityTranslators()


            Dim benefitFamilyDatasetEntity As ClinicServices.BusinessObjects.LightBenefitFamilyDatasetEntity = Me._service.GetLightBenefitFamily(id, False)
            Dim tempBenefitFamilyDatasetEntity As cLightBenefitFamilyDatasetEntity = Me._translator.Translate(Of cLightBenefitFamilyDatasetEntity)(benefitFamilyDatasetEntity)
            RemoveEntityTranslators(entityTrnslators)
            DisplayStatus("Ready")
            RaiseEvent AfterProcess(Me, New EventArgs)
            Return tempBenefitFamilyDatasetEntity
        End Function


        ''' <summary>
        ''' Full load by family ID that replaces the module's current family. The certification
        ''' snapshot, manual FI and EBT card entities are reset to new empty instances, so nothing
        ''' from the previous family carries over.
        ''' </summary>
        Public Sub GetBenefitFamily(ByVal id As Guid) Implements IClinicServicesDataModuleService.GetBenefitFamily

            RaiseEvent BeforeProcess(Me, New EventArgs)
            DisplayStatus("Loading Benefit Family...")
            ' Existing family data is cleared before the service call, so the old family does not
            ' remain in place while the new one loads.
            ClearBenefitFamilyData()

            Dim entityTrnslators As List(Of IEntityTranslator) = RegisterEntityTranslators()


            Dim benefitFamilyDatasetEntity As ClinicServices.BusinessObjects.BenefitFamilyDatasetEntity = Me._service.GetBenefitFamilyById(id, _isEBTState, False, _isFarmersMarketState)

            Me._benefitFamilyDatasetEntity = Me._translator.Translate(Of cBenefitFamilyDatasetEntity)(benefitFamilyDatasetEntity)
            _certificationSnapshotDatasetEntity = New cCertificationSnapshotDataSetEntity
            _manualFIDataSetEntity = New cManualFIDataSetEntity
            _EBTCardDataSetEntity = New cEBTCardDataSetEntity

            ' A found family is added to the recently read list. If none comes back, any stale
            ' entry with this ID is removed from that list instead.
            If Not BenefitFamily Is Nothing Then
                AddToRecentlyReadFamilies()
            Else
                Dim table As Hashtable = New Hashtable
                table.Add("BenefitFamilyId", id)
                If Not Me._recentlyReadFamilies Is Nothing Then _recentlyReadFamilies.Remove(Me._recentlyReadFamilies.FindFirstInTheList(table))


            End If
            ' Initialization runs before BenefitFamilyDatasetEntityLoaded is raised, so
            ' subscribers see prepared data.
            InitializeBenefitFamilyData()

            RaiseEvent BenefitFamilyDatasetEntityLoaded(Me, New EventArgs)

            RemoveEntityTranslators(entityTrnslators)

            DisplayStatus("Ready")

            RaiseEvent AfterProcess(Me, New EventArgs)

        End Sub
        ''' <summary>
        ''' Loads by the numeric family ID. Unlike the Guid overload, it raises no BeforeProcess or
        ''' AfterProcess and does not call ClearBenefitFamilyData. It adds to the recent list
        ''' without checking whether a family was found.
        ''' </summary>
        Public Sub GetBenefitFamily(ByVal FFFamilyId As Integer) Implements IClinicServicesDataModuleService.GetBenefitFamily
            DisplayStatus("Loading Benefit Family...")

            Dim entityTrnslators As List(Of IEntityTranslator) = RegisterEntityTranslators()


            Dim benefitFamilyDatasetEntity As ClinicServices.BusinessObjects.BenefitFamilyDatasetEntity = Me._service.GetBenefitFamilyByFFFamilyId(FFFamilyId, _isEBTState, False, _isFarmersMarketState)

            Me._benefitFamilyDatasetEntity = Me._translator.Translate(Of cBenefitFamilyDatasetEntity)(benefitFamilyDatasetEntity)
            _certificationSnapshotDatasetEntity = New cCertificationSnapshotDataSetEntity
            _manualFIDataSetEntity = New cManualFIDataSetEntity
            _EBTCardDataSetEntity = New cEBTCardDataSetEntity
            AddToRecentlyReadFamilies()
            InitializeBenefitFamilyData()

            RaiseEvent BenefitFamilyDatasetEntityLoaded(Me, New EventArgs)

            RemoveEntityTranslators(entityTrnslators)

            DisplayStatus("Ready")
        End Sub

        ''' <summary>
        ''' Same load as the numeric overload, but it neither updates the recently read list nor
        ''' raises BenefitFamilyDatasetEntityLoaded. The family is replaced and initialized without
        ''' notifying subscribers.
        ''' </summary>
        Public Sub GetBenefitFamilyForCardActivities(ByVal FFFamilyId As Integer) Implements IClinicServicesDataModuleService.GetBenefitFamilyForCardActivities
            DisplayStatus("Loading Benefit Family...")

            Dim entityTrnslators As List(Of IEntityTranslator) = RegisterEntityTranslators()


            Dim benefitFamilyDatasetEntity As ClinicServices.BusinessObjects.BenefitFamilyDatasetEntity = Me._service.GetBenefitFamilyByFFFamilyId(FFFamilyId, _isEBTState, False, _isFarmersMarketState)

            Me._benefitFamilyDatasetEntity = Me._translator.Translate(Of cBenefitFamilyDatasetEntity)(benefitFamilyDatasetEntity)
            _certificationSnapshotDatasetEntity = New cCertificationSnapshotDataSetEntity
            _manualFIDataSetEntity = New cManualFIDataSetEntity
            _EBTCardDataSetEntity = New cEBTCardDataSetEntity

            InitializeBenefitFamilyData()

            RemoveEntityTranslators(entityTrnslators)

            DisplayStatus("Ready")
        End Sub

        ''' <summary>
        ''' Returns a translated family without changing the module's current family, its companion
        ''' entities or the status bar. The caller owns the result.
        ''' </summary>
        Public Function GetBenefitFamilyForEBTCardOperations(ByVal FFFamilyId As Integer) As cBenefitFamilyDatasetEntity Implements IClinicServicesDataModuleService.GetBenefitFamilyForEBTCardOperations
            Dim entityTrnslators As List(Of IEntityTranslator) = RegisterEntityTranslators()


            Dim benefitFamilyDatasetEntity As ClinicServices.BusinessObjects.BenefitFamilyDatasetEntity = Me._service.GetBenefitFamilyByFFFamilyId(FFFamilyId, _isEBTState, False, _isFarmersMarketState)

            Dim translatedFamily As cBenefitFamilyDatasetEntity = Me._translator.Translate(Of cBenefitFamilyDatasetEntity)(benefitFamilyDatasetEntity)
            RemoveEntityTranslators(entityTrnslators)
            Return translatedFamily
        End Function


        ''' <summary>
        ''' Loads a family as a transfer target and sets _hasAccessOnlyToTransferFamily, which stays
        ''' True after this call. It does not run InitializeBenefitFamilyData or raise the loaded
        ''' event.
        ''' </summary>
        Public Sub GetBenefitFamilyToTransfer(ByVal id As Guid) Implements IClinicServicesDataModuleService.GetBenefitFamilyToTransfer
            RaiseEvent BeforeProcess(Me, New EventArgs)
            DisplayStatus("Loading Transfer Family...")

            Dim entityTrnslators As List(Of IEntityTranslator) = RegisterEntityTranslators()

            Dim benefitFamilyDatasetEntity As ClinicServices.BusinessObjects.BenefitFamilyDatasetEntity = Me._service.GetBenefitFamilyById(id, _isEBTState, False, _isFarmersMarketState)

            Me._benefitFamilyDatasetEntity = Me._translator.Translate(Of cBenefitFamilyDatasetEntity)(benefitFamilyDatasetEntity)
            _certificationSnapshotDatasetEntity = New cCertificationSnapshotDataSetEntity
            _manualFIDataSetEntity = New cManualFIDataSetEntity
            _EBTCardDataSetEntity = New cEBTCardDataSetEntity
            _hasAccessOnlyToTransferFamily = True
            ' Each participant member's first participant is linked back to its family member.
            ' This assumes every member flagged IsParticipant has at least one participant, since
            ' index 0 is read directly.
            For Each familyMember As cFamilyMember In Me.BenefitFamily.cFamilyMemberList
                If familyMember.IsParticipant = True Then
                    familyMember.cParticipantList(0).FamilyMember = familyMember
                End If
            Next

            RemoveEntityTranslators(entityTrnslators)

            DisplayStatus("Ready")
            RaiseEvent AfterProcess(Me, New EventArgs)
        End Sub

    End Class

End Namespace
