Imports System.Collections.Generic
Imports System.Data
Imports System.Text
Imports System.Windows.Forms

Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.Utility
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.CacheConfigController.Interface.Services
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.ProfileFallbackController.Interface
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.SystemParameterController.Interface
Imports TALMEBEX.GrowthDataController.Interface
Imports TALMEBEX.LoginController.Interface
Imports TALMEBEX.FoodRuleController.Interface

Namespace Services
    Partial Public Class ClinicServicesDataModuleService
        Implements IClinicServicesDataModuleService
        Implements IDisposable

#Region "Private Variables"

#End Region

#Region "Event(s)"
#End Region

#Region "Public Method(s)"
        Public Sub SaveBenefitFamily() Implements IClinicServicesDataModuleService.SaveBenefitFamily
            If UpdateSerializedInventoryItem() Then
                ' The two vbCrLf arguments fill the {0} and {1} placeholders of message 10503.
                ' Returning here means nothing is saved and the status text is left unchanged.
                MessageBox.Show(String.Format(_rootWorkItem.Services.Get(Of IErrorMessageService)(True).GetErrorMessage(10503).PublicErrorDc, vbCrLf, vbCrLf), "Data Integrity Isssue", MessageBoxButtons.OK)
                Exit Sub
            End If

            CheckAndUpdateParticipantData()
            UpdateAppointmentStatus()
            UpdateFamilyBFPC()
            RemoveNewSFIFoodItems()

            If Not Me.IsBreastfeedingPanelActive Then
                RemoveBreastfeedingRecords()
            End If

            Dim isNew As Boolean
            ' The ID is captured before the entity is cleared and replaced, because both reload
            ' branches need it after the in-memory data is gone.
            Dim currentFamilyId As Guid = Me.BenefitFamily.ID


            If Me._benefitFamilyDatasetEntity.CheckIfSaveNeeded() Then

                ' When RemoveUnchanged returns True, the save is skipped and the family is
                ' reloaded from the server by ID.
                If Not Me._benefitFamilyDatasetEntity.RemoveUnchanged() Then

                    DisplayStatus("Saving Benefit Family...")
                    If Me.BenefitFamily IsNot Nothing Then
                        ' isNew is read before the save replaces the entity. If no save runs it
                        ' stays False, so the OnUpdateEBA checks below treat the family as
                        ' existing.
                        isNew = Me.BenefitFamily.isNew

                        Me.ParseParticipantsRX()

                        'Saving Data
                        If Me._isEBTState Then
                            ' Index 0 assumes the dataset holds at least one benefit family.
                            If Me._benefitFamilyDatasetEntity.cBenefitFamilyList(0).cIncomeFamilyList.Count > 0 Then
                                If Me._EBTCardDataSetEntity IsNot Nothing Then
                                    If Me._EBTCardDataSetEntity.CheckIfSaveNeeded Then 'make sure the data is valid
                                        Dim _chkEbtCardRemoval As ClientList(Of cEBTCard)

                                        For Each inc As cIncomeFamily In Me._benefitFamilyDatasetEntity.cBenefitFamilyList(0).cIncomeFamilyList

                                            _chkEbtCardRemoval = New ClientList(Of cEBTCard) 'so we don't modify objects we are enumerating
                                            For Each ecard In inc.cEBTCardList
                                                ' Changed cards are taken off their income family
                                                ' before translation so the family save does not
                                                ' carry them. SaveEBTCard saves them later, and the
                                                ' cards are re-attached from _EBTCardDataSetEntity.
                                                If ecard.isChanged Then
                                                    _chkEbtCardRemoval.Add(ecard)
                                                End If
                                            Next
                                            For cm As Int32 = 0 To _chkEbtCardRemoval.Count - 1 'Now we can modify our object
                                                inc.cEBTCardList.Remove(_chkEbtCardRemoval(cm))
                                            Next
                                        Next
                                    End If
                                End If
                            End If
                        End If

                        ' Deleted families are matched to recently read entries now, while
                        ' cBenefitFamilyDeletedList still exists. The translated result replaces
                        ' it, and the removal waits until after the refresh.
                        Dim RecentlyReadFamiliesToBeRemoved As ClientList(Of RecentlyReadFamily) = New ClientList(Of RecentlyReadFamily)
                        Dim searchParams As Hashtable = New Hashtable()
                        For Each fam As cBenefitFamily In Me._benefitFamilyDatasetEntity.cBenefitFamilyDeletedList
                            searchParams.Clear()
                            searchParams.Add("BenefitFamilyId", fam.ID)
                            Dim readFamily As RecentlyReadFamily = Me._recentlyReadFamilies.FindFirstInTheList(searchParams)
                            If readFamily IsNot Nothing Then
                                RecentlyReadFamiliesToBeRemoved.Add(readFamily)
                            End If
                        Next
                        searchParams = Nothing

                        'Need to translate from cBenefitFamlyDatasetEntity to Service level BenefitFamilyDatasetEntity
                        Dim translators As List(Of IEntityTranslator)
                        Dim serviceDatasetEntity As BenefitFamilyDatasetEntity
                        ' Translators must be registered before either Translate call. They are
                        ' removed after InitializeBenefitFamilyData has run, or when a call fails.
                        translators = RegisterEntityTranslators()
                        Try
                        serviceDatasetEntity = Me._translator.Translate(Of BenefitFamilyDatasetEntity)(Me._benefitFamilyDatasetEntity)

                        Me.ClearBenefitFamilyData()

                        ' The server result replaces the whole local dataset, so anything not
                        ' returned by SaveBenefitFamily is lost here.
                        serviceDatasetEntity = Me._service.SaveBenefitFamily(serviceDatasetEntity, Me._isEBTState, False, Me._isFarmersMarketState)

                        'translate service level BenefitFamilyDatasetEntity to cBenefitFamilyDatasetEntity
                        Me._benefitFamilyDatasetEntity = Me._translator.Translate(Of cBenefitFamilyDatasetEntity)(serviceDatasetEntity)

                        'Display clinic services DAAB messages
                        If Me._benefitFamilyDatasetEntity.cServiceMessages IsNot Nothing Then
                            If Me._benefitFamilyDatasetEntity.cServiceMessages.Count > 0 Then
                                ' Each message is followed by CRLF. For example, "A" and "B"
                                ' become "A\r\nB\r\n", and one alert is raised per save.
                                Dim message As StringBuilder = New StringBuilder
                                For Each cvMessage As String In Me._benefitFamilyDatasetEntity.cServiceMessages
                                    message.Append(cvMessage)
                                    message.Append(vbCrLf)
                                Next
                                RaiseEvent ClinicServicesSaveMessageAlert(Me, New EventArgs(Of String)(message.ToString()))
                            End If
                        End If

                        'Refresh data not just saved (ie, Inventory has changed)
                        Me.InitializeBenefitFamilyData(False)
                        ' This is raised after reinitialisation so listeners read the reloaded
                        ' data.
                        RaiseEvent BenefitFamilyDatasetEntityRefreshed(Me, New System.EventArgs)
                        Finally
                            RemoveEntityTranslators(translators)
                        End Try

                        ' The cached serialized inventory is refreshed only when
                        ' _bpumpValueChanged is set.
                        If Me._bpumpValueChanged Then
                            Me._rootWorkItem.Services.Get(Of ICacheConfigService)(True).UpdateSerializedInventoryItem()
                        End If

                        For Each familyToRemove In RecentlyReadFamiliesToBeRemoved
                            Me.RecentlyReadFamilies.Remove(familyToRemove)
                        Next

                        System.GC.Collect()
                    Else
                        'Situation where the family has been deleted; we must refresh the data in the current state
                        'so that an invalid family is displayed after a delete is performed
                        'Need to translate from cBenefitFamlyDatasetEntity to Service level BenefitFamilyDatasetEntity
                        Dim translators As List(Of IEntityTranslator)
                        Dim serviceDatasetEntity As BenefitFamilyDatasetEntity
                        translators = RegisterEntityTranslators()
                        serviceDatasetEntity = Me._service.GetBenefitFamilyById(currentFamilyId, Me._isEBTState, False, Me._isFarmersMarketState)

                        'translate service level BenefitFamilyDatasetEntity to cBenefitFamilyDatasetEntity
                        Me._benefitFamilyDatasetEntity = Me._translator.Translate(Of cBenefitFamilyDatasetEntity)(serviceDatasetEntity)

                        'Refresh data not just saved (ie, Inventory has changed)
                        Me.InitializeBenefitFamilyData(False)
                        RaiseEvent BenefitFamilyDatasetEntityRefreshed(Me, New System.EventArgs)
                        RemoveEntityTranslators(translators)

                    End If
                Else
                    'This block is MDI-197
                    'Reload data to account for cServiceMessages clobbered in CheckAndUpdateParticipantData()

                    'Situation where the family has no modified data; we must refresh the data in the current state
                    'so that proper Service Messages are displayed after a family is opened again.
                    Dim translators As List(Of IEntityTranslator)
                    Dim serviceDatasetEntity As BenefitFamilyDatasetEntity
                    translators = RegisterEntityTranslators()
                    serviceDatasetEntity = Me._service.GetBenefitFamilyById(currentFamilyId, Me._isEBTState, False, Me._isFarmersMarketState)

                    'translate service level BenefitFamilyDatasetEntity to cBenefitFamilyDatasetEntity
                    Me._benefitFamilyDatasetEntity = Me._translator.Translate(Of cBenefitFamilyDatasetEntity)(serviceDatasetEntity)

                    'Refresh data not just saved (ie, Inventory has changed)
                    Me.InitializeBenefitFamilyData(False)
                    RaiseEvent BenefitFamilyDatasetEntityRefreshed(Me, New System.EventArgs)
                    RemoveEntityTranslators(translators)
                End If
            End If

            ' This runs even when no save was needed, because it sits outside the
            ' CheckIfSaveNeeded block. The same is true of the EBT card step below.
            SaveCertificationSnapshot()
            If Not Me._isEBTState Then
                SaveManualFIs()
            End If

            If (Me._isEBTState AndAlso Me._EBTCardDataSetEntity IsNot Nothing) Then
                SaveEBTCard()

                If Me._benefitFamilyDatasetEntity.cBenefitFamilyList(0).cIncomeFamilyList.Count > 0 Then
                    For Each IncF As cIncomeFamily In Me._benefitFamilyDatasetEntity.cBenefitFamilyList(0).cIncomeFamilyList
                        ' And and Or do not short-circuit, so every operand, including the
                        ' Contains lookup, is evaluated for each income family.
                        If Me._isOnlineEBTState And Not isNew And IncF.EverIssuedEBTCard And (Me.OnlineEBTModificationsMade Or Me.IncFamilyEBTChange.Contains(IncF.ID)) Then
                            Dim args As EventArgs(Of cBenefitFamily, Guid) = New EventArgs(Of cBenefitFamily, Guid)(Me._benefitFamilyDatasetEntity.cBenefitFamilyList(0), IncF.ID)
                            RaiseEvent OnUpdateEBA(Me, args)
                        End If

                        For Each eCard In Me._EBTCardDataSetEntity.cEBTCardList
                            ' Cards without IncF_ID are never re-attached to an income family.
                            If eCard.IncF_ID.HasValue Then
                                'need to be able to match up again even if new card has yet to be saved
                                'EBTCard.FosterIncomeFamily.ID -> <- defined and used in adding new card to EBTCardDataSetEntity.cEBTCardList
                                'EBTCard.IncomeFamily.ID -> <- foreign key to benefit.income family that COULD have been changed by another DataServiceModel (this one as well)

                                If IncF.ID = eCard.IncF_ID.Value Then
                                    Dim chk As Hashtable = New Hashtable
                                    chk.Add("ID", eCard.ID)
                                    ' The ID lookup keeps a card from being attached twice to the
                                    ' same income family.
                                    If IncF.cEBTCardList.FindFirstInTheList(chk) Is Nothing Then 'new Card?
                                        IncF.cEBTCardList.Add(eCard)
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
                ' The card set is emptied after re-attachment so the next save starts with no
                ' pending cards.
                Me._EBTCardDataSetEntity.cEBTCardList.Clear()
            End If

            Me.AddToRecentlyReadFamilies()
            DisplayStatus("Ready")

        End Sub

        Public Sub SaveBenefitFamilyForCardActivities() Implements IClinicServicesDataModuleService.SaveBenefitFamilyForCardActivities
            Dim changedEBTCardList = New ClientList(Of cEBTCard)
            If UpdateSerializedInventoryItem() Then
                MessageBox.Show(String.Format(_rootWorkItem.Services.Get(Of IErrorMessageService)(True).GetErrorMessage(10503).PublicErrorDc, vbCrLf, vbCrLf), "Data Integrity Isssue", MessageBoxButtons.OK)
                Exit Sub
            End If

            ' The clone is taken before RemoveUnchanged strips unchanged items. It holds only the
            ' first benefit family, so a restore after a failure brings back that family alone.
            Dim tmpBackupFamily As cBenefitFamilyDatasetEntity = Me.CloneBenefitFamilyDataSet() 'MDI-514 Saves shouldn't fail and reset data
            Dim currentFamilyId As Guid = Me.BenefitFamily.ID

            If Me._benefitFamilyDatasetEntity.CheckIfSaveNeeded() Then
                If Not Me._benefitFamilyDatasetEntity.RemoveUnchanged() Then
                    DisplayStatus("Saving Benefit Family...")
                    If Me.BenefitFamily IsNot Nothing Then

                        'Need to translate from cBenefitFamlyDatasetEntity to Service level BenefitFamilyDatasetEntity
                        Dim translators As List(Of IEntityTranslator)
                        Dim serviceDatasetEntity As BenefitFamilyDatasetEntity
                        translators = RegisterEntityTranslators()
                        serviceDatasetEntity = Me._translator.Translate(Of BenefitFamilyDatasetEntity)(Me._benefitFamilyDatasetEntity)

                        ' From here until the catch, the only copy of the pre-save data is
                        ' tmpBackupFamily.
                        Me.ClearBenefitFamilyData()

                        Try
                            ' Unlike SaveBenefitFamily, this path does no card stripping, no
                            ' ParseParticipantsRX, no message alert, no refresh event and no
                            ' manual FI or EBT card save.
                            serviceDatasetEntity = Me._service.SaveBenefitFamily(serviceDatasetEntity, Me._isEBTState, False, Me._isFarmersMarketState)
                            'translate service level BenefitFamilyDatasetEntity to cBenefitFamilyDatasetEntity
                            Me._benefitFamilyDatasetEntity = Me._translator.Translate(Of cBenefitFamilyDatasetEntity)(serviceDatasetEntity)

                        Catch ex As Exception
                            ' The backup is restored before rethrowing so a failed save leaves the
                            ' previous data in place.
                            Me._benefitFamilyDatasetEntity = tmpBackupFamily 'MDI-514 Saves shouldn't fail and reset data
                            RemoveEntityTranslators(translators)
                            Throw ex
                        End Try

                        'Refresh data not just saved (ie, Inventory has changed)
                        Me.InitializeBenefitFamilyData(False)
                        RemoveEntityTranslators(translators)

                        If Me._bpumpValueChanged Then
                            Me._rootWorkItem.Services.Get(Of ICacheConfigService)(True).UpdateSerializedInventoryItem()
                        End If

                        System.GC.Collect()
                    End If
                Else
                    'reload family
                    Dim translators As List(Of IEntityTranslator)
                    ' This reload only replaces the entity. No InitializeBenefitFamilyData call or
                    ' refresh event follows.
                    Dim serviceDatasetEntity As BenefitFamilyDatasetEntity
                    translators = RegisterEntityTranslators()
                    serviceDatasetEntity = Me._service.GetBenefitFamilyById(currentFamilyId, Me._isEBTState, False, Me._isFarmersMarketState)

                    'translate service level BenefitFamilyDatasetEntity to cBenefitFamilyDatasetEntity
                    Me._benefitFamilyDatasetEntity = Me._translator.Translate(Of cBenefitFamilyDatasetEntity)(serviceDatasetEntity)
                    RemoveEntityTranslators(translators)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Creates a new instance of cBenefitFamilyDataSetEntity with the first family of the
        ''' original set under it (if any)
        ''' </summary>
        ''' <returns>cBenefitFamilyDataSEtEntity</returns>
        ''' <remarks>Exposed so we can create a valid copy of the dataset in case
        ''' we need to restore it after a failed save (MDI-514)</remarks>
        Public Function CloneBenefitFamilyDataSet() As cBenefitFamilyDatasetEntity Implements IClinicServicesDataModuleService.CloneBenefitFamilyDataSet
            Dim resultCBenefitFamilyDatasetEntity As New cBenefitFamilyDatasetEntity()

            ' An empty dataset is returned when there is no source family.
            If Me._benefitFamilyDatasetEntity IsNot Nothing AndAlso Me._benefitFamilyDatasetEntity.cBenefitFamilyList IsNot Nothing _
                AndAlso Me._benefitFamilyDatasetEntity.cBenefitFamilyList.Count > 0 Then
                ' Only the first benefit family is cloned. Other lists of the original dataset are
                ' not copied.
                Dim clonedBenefitFamily As cBenefitFamily = Me._benefitFamilyDatasetEntity.cBenefitFamilyList(0).CloneMe
                resultCBenefitFamilyDatasetEntity.cBenefitFamilyList.Add(clonedBenefitFamily)
            End If

            Return resultCBenefitFamilyDatasetEntity

        End Function

        Public Sub RetrieveParticipants(ByVal FFMemberIds As String, ByVal StfpId As System.Guid) Implements IClinicServicesDataModuleService.RetrieveParticipants
            ' isNew is read before the server call replaces the family.
            Dim isNew As Boolean = Me.BenefitFamily.isNew

            DisplayStatus("Retrieving Participants...")
            ' Index 0 requires at least one benefit family to be loaded.
            Dim currentFamilyId As Guid = Me._benefitFamilyDatasetEntity.cBenefitFamilyList(0).ID
            Dim changedEBTCardList = New ClientList(Of cEBTCard)

            CheckAndUpdateParticipantData()
            UpdateAppointmentStatus()
            ' The integrity result is not checked here, so retrieval goes on either way.
            UpdateSerializedInventoryItem()

            'Not sure why we're saving here and it's impacting proper behavior
            If Not Me._benefitFamilyDatasetEntity.RemoveUnchanged() Then
                Me.ParseParticipantsRX()

                'Saving Data
                If Me._isEBTState Then
                    If Me._benefitFamilyDatasetEntity.cBenefitFamilyList(0).cIncomeFamilyList.Count > 0 Then
                        If Me._EBTCardDataSetEntity IsNot Nothing Then
                            If Me._EBTCardDataSetEntity.CheckIfSaveNeeded Then 'make sure the data is valid
                                Dim _chkEbtCardRemoval As ClientList(Of cEBTCard)

                                For Each inc As cIncomeFamily In Me._benefitFamilyDatasetEntity.cBenefitFamilyList(0).cIncomeFamilyList

                                    _chkEbtCardRemoval = New ClientList(Of cEBTCard) 'so we don't modify objects we are enumerating
                                    For Each ecard In inc.cEBTCardList
                                        If ecard.isChanged Then
                                            ' Only the changed card is collected, for the later
                                            ' lookup by ID.
                                            changedEBTCardList.Add(ecard)

                                            _chkEbtCardRemoval.Add(ecard)
                                        End If
                                    Next
                                    For cm As Int32 = 0 To _chkEbtCardRemoval.Count - 1 'Now we can modify our object
                                        inc.cEBTCardList.Remove(_chkEbtCardRemoval(cm))
                                    Next
                                Next
                            End If
                        End If
                    End If
                End If
            End If

            'Need to translate from cBenefitFamlyDatasetEntity to Service level BenefitFamilyDatasetEntity
            Dim translators As List(Of IEntityTranslator)
            Dim serviceDatasetEntity As BenefitFamilyDatasetEntity
            translators = RegisterEntityTranslators()
            serviceDatasetEntity = Me._translator.Translate(Of BenefitFamilyDatasetEntity)(Me._benefitFamilyDatasetEntity)

            ' Attach additional information resulting from this action here
            serviceDatasetEntity.FFMemberIds = FFMemberIds
            serviceDatasetEntity.StfpId = StfpId
            serviceDatasetEntity.FamilyId = currentFamilyId

            Me.ClearBenefitFamilyData()

            serviceDatasetEntity = Me._service.RetrieveParticipants(serviceDatasetEntity, FFMemberIds, StfpId, Me._isEBTState, False, Me._isFarmersMarketState)

            'translate service level BenefitFamilyDatasetEntity to cBenefitFamilyDatasetEntity
            Me._benefitFamilyDatasetEntity = Me._translator.Translate(Of cBenefitFamilyDatasetEntity)(serviceDatasetEntity)

            ' Any server message cancels the whole refresh block. That means no reinitialisation,
            ' no refresh event, no manual FI or EBT card save, and the
            ' pending card set is not cleared.
            Dim continueWithRefresh As Boolean = True
            'Display clinic services DAAB messages
            If Me._benefitFamilyDatasetEntity.cServiceMessages IsNot Nothing Then
                If Me._benefitFamilyDatasetEntity.cServiceMessages.Count > 0 Then
                    Dim message As StringBuilder = New StringBuilder
                    For Each cvMessage As String In Me._benefitFamilyDatasetEntity.cServiceMessages
                        message.Append(cvMessage)
                        message.Append(vbCrLf)
                    Next
                    RaiseEvent ClinicServicesSaveMessageAlert(Me, New EventArgs(Of String)(message.ToString()))
                    continueWithRefresh = False
                End If
            End If

            If continueWithRefresh Then
                'Refresh data not just saved (ie, Inventory has changed)
                Me.InitializeBenefitFamilyData()
                RaiseEvent BenefitFamilyDatasetEntityRefreshed(Me, New System.EventArgs)
                RemoveEntityTranslators(translators)

                If Me._bpumpValueChanged Then
                    Me._rootWorkItem.Services.Get(Of ICacheConfigService)(True).UpdateSerializedInventoryItem()
                End If

                If Not Me._isEBTState Then
                    SaveManualFIs()
                End If

                If Me._isEBTState Then
                    SaveEBTCard()

                    ' Determine EBTCard changes resulting from retrieve participant activity
                    Dim fFamMemberIds() As String = FFMemberIds.Split(","c)
                    For Each sfFamMemberId In fFamMemberIds
                        Dim htable1 As New Hashtable()
                        Dim sfFamMemberIdInt As Int32 = CInt(sfFamMemberId.Trim)

                        htable1.Add("FFMemberID", sfFamMemberIdInt)
                        ' Each ID must match a member of the refreshed family, because fMem1 is
                        ' used without a Nothing check.
                        Dim fMem1 As cFamilyMember = Me.BenefitFamily.cFamilyMemberList.FindFirstInTheList(htable1)

                        If fMem1.IsParticipant() Then
                            ' Only the first participant of the member is checked.
                            If CType(fMem1.cParticipantList(0), cParticipant).IsFosterChild() Then
                                ' Foster Children may have changed from opposite EBT state and uniquely require special processing
                                Me.IncFamilyEBTChange.Add(fMem1.FosterIncomeFamily.ID)
                            End If
                        End If

                    Next

                    'Reption on database needed. The retrieval will fail since is not applicable in non EBT State

                    If Me._benefitFamilyDatasetEntity.cBenefitFamilyList(0).cIncomeFamilyList.Count > 0 Then
                        For Each IncF As cIncomeFamily In Me._benefitFamilyDatasetEntity.cBenefitFamilyList(0).cIncomeFamilyList
                            If Me._isOnlineEBTState And IncF.EverIssuedEBTCard And (Me.OnlineEBTModificationsMade Or Me.IncFamilyEBTChange.Contains(IncF.ID)) Then
                                If Not isNew Then
                                    Dim args As EventArgs(Of cBenefitFamily, Guid) = New EventArgs(Of cBenefitFamily, Guid)(Me._benefitFamilyDatasetEntity.cBenefitFamilyList(0), IncF.ID)
                                    RaiseEvent OnUpdateEBA(Me, args)
                                End If
                            End If

                            For Each eCard In Me._EBTCardDataSetEntity.cEBTCardList
                                If eCard.IncF_ID.HasValue Then
                                    'need to be able to match up again even if new card has yet to be saved
                                    'EBTCard.FosterIncomeFamily.ID -> <- defined and used in adding new card to EBTCardDataSetEntity.cEBTCardList
                                    'EBTCard.IncomeFamily.ID -> <- foreign key to benefit.income family that COULD have been changed by another DataServiceModel (this one as well)

                                    If IncF.ID = eCard.IncF_ID.Value Then
                                        Dim chk1 = New Hashtable
                                        chk1.Add("ID", eCard.ID)
                                        ' The changed card was stripped from its income family
                                        ' before the server call. Its issuances are copied onto
                                        ' the card coming back from the card set so they are not
                                        ' dropped.
                                        Dim ccard As cEBTCard = changedEBTCardList.FindFirstInTheList(chk1)
                                        If ccard IsNot Nothing Then 'not caught in other operations because the retrieval occured in another family PBCustomerObject
                                            eCard.cEBTIssuanceList.AddRange(ccard.cEBTIssuanceList)
                                        End If
                                        ' As in SaveBenefitFamily, the card is added only when
                                        ' its ID is not already in the list.
                                        If IncF.cEBTCardList.FindFirstInTheList(chk1) Is Nothing Then
                                            IncF.cEBTCardList.Add(eCard)
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End If
                    Me._EBTCardDataSetEntity.cEBTCardList.Clear()
                End If
            Else
                RemoveEntityTranslators(translators)
            End If

            ' The second Collect reclaims objects whose finalizers ran during
            ' WaitForPendingFinalizers.
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            System.GC.Collect()
            DisplayStatus("Ready")

        End Sub

#End Region

    End Class

End Namespace
