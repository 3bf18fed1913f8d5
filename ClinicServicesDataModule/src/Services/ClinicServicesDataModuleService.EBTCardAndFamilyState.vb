' This partial class keeps EBT card data and benefit-family state for the clinic services module.
' Card lookups call the backing _service and translate its EBTCardDataSetEntity into the client
' cEBTCardDataSetEntity. The result is either returned to the caller or cached in
' _EBTCardDataSetEntity, and SaveEBTCard later sends a card back and replaces the cache with what
' the service returns. Each translation is bracketed by RegisterEBTCardDatasetTranslators and
' RemoveEBTCardDatasetTranslators. The family methods clear the loaded dataset and the "current"
' selections, link members and participants back to BenefitFamily and the food rule service, pick
' the current participant, and work out which edits count as online EBT modifications.
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.Services
Imports TALMEBEX.ClinicProxyService
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.GrowthDataController.Interface.Services
Imports TALMEBEX.FoodRuleController.Interface.Services
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports TALMEBEX.FoodRuleController.Interface.Services.Enums
Imports TALMEBEX.SystemParameterController.Interface
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.IntuitiveIndicators.Interface
Imports TALMEBEX.IntuitiveIndicators.Interface.BusinessEntities
Imports TALMEBEX.ProfileFallbackController.Interface.Services
Imports TALMEBEX.ProfileFallbackController.Interface.Services.Enums
Imports TALMEBEX.ProfileFallbackController.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports WicFoundationInterface = TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.SignatureDataController.Interface
Imports Infrastructure.Control
Imports TALMEBEX.Infrastructure.Interface.Exceptions
Imports Infrastructure.Control.Controls
Imports TALMEBEX.LoginController.Interface.BusinessEntities
Imports TALMEBEX.CacheConfigController.Interface.Exceptions
Imports TALMEBEX.CacheConfigController.Interface.BusinessEntities
Imports TALMEBEX.CacheConfigController.Interface.Services.Enums
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports Infrastructure.Control.Interfaces
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities.Messaging
Imports TALMEBEX.Infrastructure.Library.BusinessEntities.Messaging
Imports TALMEBEX.Infrastructure.Library.BusinessEntities
Imports TALMEBEX.Infrastructure.Layout.BusinessUtilities

Namespace Services
Partial Public Class ClinicServicesDataModuleService
    Implements IClinicServicesDataModuleService, IDisposable

#Region "Private Variables"


#End Region

    ''' <summary>
    ''' Empties every child list of the benefit family dataset, deleted-item lists included, but
    ''' keeps the entity itself. It does nothing when no dataset is loaded.
    ''' ClearBenefitFamilyDataset calls it before dropping the reference.
    ''' </summary>
    Private Sub ClearBenefitFamilyData()
        If Not _benefitFamilyDatasetEntity Is Nothing Then
            With _benefitFamilyDatasetEntity
                .cBenefitFamilyList.Clear()
                .cBenefitFamilyDeletedList.Clear()
                .cCertificationSnapshotList.Clear()
                .cCertificationSnapshotDeletedList.Clear()
                .cFIFoodItemList.Clear()
                .cFIFoodItemDeletedList.Clear()
                .cStateFIList.Clear()
                .cStateFIDeletedList.Clear()
                .cStateRxList.Clear()
                .cStateRxDeletedList.Clear()
                .cServiceMessages.Clear()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Looks up a card and returns the translated client entity without touching the cached
    ''' _EBTCardDataSetEntity. A card can therefore be inspected without replacing the one being
    ''' edited.
    ''' </summary>
    Public Function GetEBTCardByCardForCardActivities(ByVal cardNumber As Decimal) As cEBTCardDataSetEntity Implements IClinicServicesDataModuleService.GetEBTCardByCardForCardActivities

        ' The translators are registered only for the length of this call, and Translate relies on
        ' them being present.
        Dim translators As List(Of IEntityTranslator) = RegisterEBTCardDatasetTranslators()

        Dim ebtCardDataSetEntity As EBTCardDataSetEntity
        ebtCardDataSetEntity = Me._service.GetEBTCardByCardNumber(cardNumber)
        Dim wrappedEBTCardDatasetEntity As cEBTCardDataSetEntity = Me._translator.Translate(Of cEBTCardDataSetEntity) _
         (ebtCardDataSetEntity)

        RemoveEBTCardDatasetTranslators(translators)

        Return wrappedEBTCardDatasetEntity

    End Function

    ''' <summary>
    ''' Performs the same lookup as GetEBTCardByCardForCardActivities: it returns the translated
    ''' entity and leaves the cached card unchanged.
    ''' </summary>
    Function GetEBTCardByCardNr(ByVal cardNumber As Decimal) As cEBTCardDataSetEntity Implements IClinicServicesDataModuleService.GetEBTCardByCardNr

        Dim translators As List(Of IEntityTranslator) = RegisterEBTCardDatasetTranslators()

        Dim ebtCardDataSetEntity As EBTCardDataSetEntity
        ebtCardDataSetEntity = Me._service.GetEBTCardByCardNumber(cardNumber)
        Dim wrappedEBTCardDatasetEntity As cEBTCardDataSetEntity = Me._translator.Translate(Of cEBTCardDataSetEntity) _
         (ebtCardDataSetEntity)

        RemoveEBTCardDatasetTranslators(translators)

        Return wrappedEBTCardDatasetEntity

    End Function

    ''' <summary>
    ''' Unlike the function forms, this overload returns nothing and stores the result in
    ''' _EBTCardDataSetEntity. That replaces any previously loaded card, and SaveEBTCard later works
    ''' from the stored card.
    ''' </summary>
    Public Sub GetEBTCardByCardNumber(ByVal cardNumber As Decimal) Implements IClinicServicesDataModuleService.GetEBTCardByCardNumber

        Dim translators As List(Of IEntityTranslator) = RegisterEBTCardDatasetTranslators()

        Dim ebtCardDataSetEntity As EBTCardDataSetEntity
        ebtCardDataSetEntity = Me._service.GetEBTCardByCardNumber(cardNumber)
        _EBTCardDataSetEntity = Me._translator.Translate(Of cEBTCardDataSetEntity) _
         (ebtCardDataSetEntity)

        RemoveEBTCardDatasetTranslators(translators)

    End Sub
    ''' <summary>
    ''' Passes both numbers to the service in one call and caches the single dataset it returns,
    ''' replacing the current card.
    ''' </summary>
    Public Sub GetEBTCardByCardNumber(ByVal cardNumber1 As Decimal, ByVal cardNumber2 As Decimal) Implements IClinicServicesDataModuleService.GetEBTCardByCardNumber

        Dim translators As List(Of IEntityTranslator) = RegisterEBTCardDatasetTranslators()

        Dim ebtCardDataSetEntity As EBTCardDataSetEntity
        ebtCardDataSetEntity = Me._service.GetEBTCardByCardNumber(cardNumber1, cardNumber2)
        _EBTCardDataSetEntity = Me._translator.Translate(Of cEBTCardDataSetEntity) _
         (ebtCardDataSetEntity)

        RemoveEBTCardDatasetTranslators(translators)

    End Sub

    ''' <summary>
    ''' Saves only when a card is cached and RemoveUnchanged returns False. A True result skips the
    ''' save and the service is not called.
    ''' </summary>
    Private Sub SaveEBTCard() Implements IClinicServicesDataModuleService.SaveEBTCard
        If Not _EBTCardDataSetEntity Is Nothing Then
            If Not _EBTCardDataSetEntity.RemoveUnchanged() Then
                ' The Finally below removes these translators, so they are unregistered even when
                ' the service call or a translation throws.
                Dim translators As List(Of IEntityTranslator) = RegisterEBTCardDatasetTranslators()
                Try
                Dim ebtCardServiceEntity As EBTCardDataSetEntity

                ' Picks which card is sent. When NewEBTCardDataSetEntity holds at least one card,
                ' the new dataset is sent; otherwise the cached card itself is sent.
                If Not NewEBTCardDataSetEntity Is Nothing AndAlso NewEBTCardDataSetEntity.cEBTCardList.Count > 0 Then
                    ' The return value is ignored here, so the new dataset is sent whatever
                    ' pruning leaves in it.
                    NewEBTCardDataSetEntity.RemoveUnchanged()
                    ' The cached card is dropped only after the service call, so if SaveEBTCard
                    ' throws, the cache and NewEBTCardDataSetEntity are both kept for
                    ' the next attempt.
                    ebtCardServiceEntity = Me._service.SaveEBTCard(Me._translator.Translate(Of EBTCardDataSetEntity)(NewEBTCardDataSetEntity))
                    _EBTCardDataSetEntity = Nothing

                    ' The service's returned dataset becomes the cache. Clearing
                    ' NewEBTCardDataSetEntity makes the next save take the other branch unless a
                    ' new card is set again.
                    _EBTCardDataSetEntity = Me._translator.Translate(Of cEBTCardDataSetEntity)(ebtCardServiceEntity)
                    NewEBTCardDataSetEntity = Nothing
                Else
                    'this occurs if you have selected a different ebt card but clicked on next or back button to
                    'navigate instead of saving card
                    ebtCardServiceEntity = Me._translator.Translate(Of EBTCardDataSetEntity)(_EBTCardDataSetEntity)

                    ' The cache is then replaced with the service's returned dataset, so it
                    ' reflects what the service sent back rather than what was submitted.
                    ebtCardServiceEntity = Me._service.SaveEBTCard(ebtCardServiceEntity)

                    _EBTCardDataSetEntity = Me._translator.Translate(Of cEBTCardDataSetEntity)(ebtCardServiceEntity)
                End If

                Finally
                RemoveEBTCardDatasetTranslators(translators)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets ClinicID By Economic Unit Number
    ''' </summary>
    ''' <param name="economicUnitNumber"></param>
    ''' <returns>ClinicID if economicUnitNumber Found. Empty GUID if economicUnitNumber Not Found</returns>
    ''' <remarks></remarks>
    Public Function GetClinicIdByEconmicUnitNumber(ByVal economicUnitNumber As Long) As Nullable(Of Guid) Implements IClinicServicesDataModuleService.GetClinicIdByEconmicUnitNumber

        ' Passes the number straight to the service and returns its result unchanged; nothing is
        ' cached here.
        Return Me._service.GetClinicIdByEconmicUnitNumber(economicUnitNumber)

    End Function

    ''' <summary>
    ''' Steps run in a fixed order. The lists are emptied while the reference is still set, then the
    ''' family, certification snapshot, manual FI and EBT card references are dropped, then the
    ''' selection properties are reset. Only after all that is BenefitFamilyDatasetEntityCleared
    ''' raised, so handlers see fully cleared state.
    ''' </summary>
    Public Sub ClearBenefitFamilyDataset() Implements IClinicServicesDataModuleService.ClearBenefitFamilyDataset
        ClearBenefitFamilyData()
        _benefitFamilyDatasetEntity = Nothing
        _certificationSnapshotDatasetEntity = Nothing
        _manualFIDataSetEntity = Nothing
        _EBTCardDataSetEntity = Nothing
        ClearStateData()
        RaiseEvent BenefitFamilyDatasetEntityCleared(Me, New EventArgs)
        ' Forces a garbage collection once the large datasets have been released and listeners
        ' notified.
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Resets every "current" selection property to Nothing. This matters for
    ''' SetCurrentParticipant, because its fallback to the first participant only applies while
    ''' CurrentParticipant is Nothing.
    ''' </summary>
    Private Sub ClearStateData()
        CurrentFamilyClinicID = Nothing
        CurrentAddress = Nothing
        CurrentFamilyMember = Nothing
        CurrentFamilyReferral = Nothing
        CurrentParticipantIdentity = Nothing
        CurrentIncomeDetermination = Nothing
        CurrentIncomeFamily = Nothing
        CurrentParticipant = Nothing
        CurrentParticipantReferral = Nothing
        CurrentVisitSummaries = Nothing
    End Sub

    ''' <summary>
    ''' The parameterless overload always clears the selection state before rebuilding.
    ''' </summary>
    Private Sub InitializeBenefitFamilyData()
        InitializeBenefitFamilyData(True)
    End Sub
    ''' <summary>
    ''' Steps run in this order: state is optionally cleared, participants are wired up, the current
    ''' participant is chosen, the first family clinic becomes CurrentFamilyClinicID, and signatures
    ''' are copied. Passing False keeps existing selections, so a previous CurrentParticipant
    ''' survives when the searched member is not found.
    ''' </summary>
    Private Sub InitializeBenefitFamilyData(ByVal clearState As Boolean)

        'initial screen should default to first family member in list
        If clearState Then
            ClearStateData()
        End If


        InitializeParticipants()

        'NOTE: Do not initialize participants, foodpackages, food package - foods here as the values are set in  the service.

        'checked if the benefitfamily is set to initialize participants
        If Not Me.BenefitFamily Is Nothing Then
            SetCurrentParticipant()

            ' Only the first entry of cFamilyClinicList is used. An empty list leaves
            ' CurrentFamilyClinicID as it was, which is Nothing if state was cleared.
            If Me.BenefitFamily.cFamilyClinicList.Count > 0 Then Me.CurrentFamilyClinicID = Me.BenefitFamily.cFamilyClinicList.Item(0).Cln_ID

            ' Each signature is appended to AllSignatureImages as a SignatureImage; the list is
            ' not cleared first. FMem_ID.Value is read directly, so every signature needs a family
            ' member id.
            For Each sig As cSignatureImage In Me.BenefitFamily.cSignatureImageList
                Me.BenefitFamily.AllSignatureImages.Add(New Custom.SignatureImage(sig.ID, sig.CapturedImage, sig.CaptureDt, sig.UserText,
                                                   sig.PersonType, sig.FMem_ID.Value, sig.ProofofIdentityCd, sig.NoSignatureReasonCd))
            Next
            ' Orders the signatures newest first by CaptureDt.
            Me.BenefitFamily.AllSignatureImages.SortList("CaptureDt", System.ComponentModel.ListSortDirection.Descending)
        End If

    End Sub

    ''' <summary>
    ''' Points the member and each of its participants back at the loaded family. With no family
    ''' loaded, the member is left untouched.
    ''' </summary>
    Public Sub InitializeMember(ByVal member As cFamilyMember) Implements IClinicServicesDataModuleService.InitializeMember
        If Not Me.BenefitFamily Is Nothing Then
            member.BenefitFamily = Me.BenefitFamily
            member.cParticipantList.ForEach(Sub(participant) participant.FamilyMember = member)
        End If
    End Sub

    ''' <summary>
    ''' Copies family-level settings onto one participant: the food rule service, the EBT state
    ''' flag, interpreter need and the read-only appointment history. The clinic ids are set only
    ''' when the family has a current clinic; otherwise they keep their old values. Nothing happens
    ''' when no family is loaded.
    ''' </summary>
    Public Sub InitializeParticipant(ByVal participant As cParticipant, ByVal member As cFamilyMember) Implements IClinicServicesDataModuleService.InitializeParticipant
        Dim foodRuleSvc As IFoodRuleService
        If Not Me.BenefitFamily Is Nothing Then
            'initialize participant (benefitFamily,InterpreterIn,FoodService,AppointmentHistory(fullList readonly)
            foodRuleSvc = Me._rootWorkItem.Services.Get(Of IFoodRuleService)(True)
            With participant
                .FoodRuleService = foodRuleSvc
                .IsEBTState = _isEBTState
                .FamilyMember = member
                .IsInterpreterNeeded = Me.BenefitFamily.NeedInterpreterIn
                .AppointmentHistory = Me.BenefitFamily.cAppointmentHistoryReadOnlyList
                'Set current clinic and FamilyClinicId on participant 
                If Not Me.BenefitFamily.CurrentFamilyClinic Is Nothing Then
                    .FamilyClinicId = Me.BenefitFamily.CurrentFamilyClinic.ID
                    .ClinicId = Me.BenefitFamily.CurrentFamilyClinic.Cln_ID
                End If
            End With

        End If
    End Sub

    ''' <summary>
    ''' Members are wired first, then current participants, then Rx food packages are built for all
    ''' participants. Each participant's member is found by searching for the member whose
    ''' participant list contains it. If no member matches, Find yields Nothing and that becomes the
    ''' participant's FamilyMember.
    ''' </summary>
    Private Sub InitializeParticipants()

        If Not Me.BenefitFamily Is Nothing Then
            Dim foodRuleSvc As IFoodRuleService = Me._rootWorkItem.Services.Get(Of IFoodRuleService)(True)
            Dim categoryList As List(Of cFoodCategoryReadOnly) = foodRuleSvc.GetFoodCategories(False, False)
            Dim growthData As cGrowthDataReadOnlyList = _growthDataService.GetGrowthData

            Me.BenefitFamily.cFamilyMemberList.ForEach(AddressOf InitializeMember)
            categoryList.Clear()


            Me.BenefitFamily.CurrentParticipants.ForEach(Sub(participant)
                                                             InitializeParticipant(participant, Me.BenefitFamily.cFamilyMemberList.Find(Function(fm) fm.cParticipantList.Contains(participant)))
                                                         End Sub)
            ' Food packages are built for all participants, not only current ones, from the
            ' family's FI food items.
            Me.BenefitFamily.AllParticipants.ForEach(Sub(participant)
                                                         ' Each participant's package is built from
                                                         ' FIFoodItems and a category list fetched at that
                                                         ' point.
                                                         participant.CreateRxFoodPackage(Me.FIFoodItems, foodRuleSvc.GetFoodCategories(False, False))
                                                     End Sub)
        End If

    End Sub

    ''' <summary>
    ''' Appends the second record to bfList when SplitRecordIfNeeded returns one. When it returns
    ''' Nothing, the list is unchanged.
    ''' </summary>
    Private Sub SplitBFRecordIfNeeded(ByVal bfRec As cBreastfeeding)
        Dim newRec As cBreastfeeding
        newRec = bfRec.SplitRecordIfNeeded
        If Not newRec Is Nothing Then
            Me.bfList.Add(newRec)
        End If
    End Sub

    ''' <summary>
    ''' Only the member's first participant gets a new application, and members without participants
    ''' are skipped.
    ''' </summary>
    Public Sub CheckMemberEligibility(ByVal member As cFamilyMember) Implements IClinicServicesDataModuleService.CheckMemberEligibility
        If member.cParticipantList.Count > 0 Then
            Dim appl As cApplication = DirectCast(member.cParticipantList.Item(0), cParticipant).CreateApplication
            ' The participant gets the application, so the status below reaches it.
            member.cParticipantList.Item(0).cApplicationList.Add(appl)

            System.Threading.Thread.Sleep(1000)
            appl.CreateParticipantStatus("W", "W")  ' Write an "W" in the eligibility status code for the participant.

        End If
    End Sub

    ''' <summary>
    ''' Chooses CurrentParticipant from one of two pools; with ShowingOverAgeAndDeceased the pool
    ''' also includes deceased and over-aged participants. When a member was picked in search, that
    ''' member's first participant is looked up by ID in the pool, falling back to the pool's first
    ''' entry. Example: a search id matching the second member, whose first participant is in the
    ''' pool, selects that participant.
    ''' </summary>
    Private Sub SetCurrentParticipant()
        If Me.ShowingOverAgeAndDeceased Then
            If _searchSelectedFFMemberId <> 0 Then
                Dim hash As New Hashtable
                hash.Add("FFMemberID", _searchSelectedFFMemberId)
                Dim member = Me.BenefitFamily.cFamilyMemberList.FindFirstInTheList(hash)

                If member IsNot Nothing AndAlso member.cParticipantList.Count > 0 Then
                    hash.Clear()
                    hash.Add("ID", member.cParticipantList(0).ID)
                    Me.CurrentParticipant = Me.BenefitFamily.CurrentParticipantsIncludingDeceasedAndOveraged.FindFirstInTheList(hash)
                End If

                ' This fallback also covers a member found in search whose participant is not in
                ' the chosen pool.
                If Me.CurrentParticipant Is Nothing AndAlso Me.BenefitFamily.CurrentParticipantsIncludingDeceasedAndOveraged.Count > 0 Then
                    Me.CurrentParticipant = Me.BenefitFamily.CurrentParticipantsIncludingDeceasedAndOveraged.Item(0)
                End If
            ElseIf Me.BenefitFamily.CurrentParticipantsIncludingDeceasedAndOveraged.Count > 0 Then
                Me.CurrentParticipant = Me.BenefitFamily.CurrentParticipantsIncludingDeceasedAndOveraged.Item(0)
            End If
        Else
            If _searchSelectedFFMemberId <> 0 Then
                Dim hash As New Hashtable
                hash.Add("FFMemberID", _searchSelectedFFMemberId)
                Dim member = Me.BenefitFamily.cFamilyMemberList.FindFirstInTheList(hash)

                If member IsNot Nothing AndAlso member.cParticipantList.Count > 0 Then
                    hash.Clear()
                    hash.Add("ID", member.cParticipantList(0).ID)
                    Me.CurrentParticipant = Me.BenefitFamily.CurrentParticipants.FindFirstInTheList(hash)
                End If

                If Me.CurrentParticipant Is Nothing AndAlso Me.BenefitFamily.CurrentParticipants.Count > 0 Then
                    Me.CurrentParticipant = Me.BenefitFamily.CurrentParticipants.Item(0)
                End If
            Else
                If Me.BenefitFamily.CurrentParticipants.Count > 0 Then
                    Me.CurrentParticipant = Me.BenefitFamily.CurrentParticipants.Item(0)
                Else
                    'when no participant found set the current participant as endorser
                    For Each part In Me.BenefitFamily.CurrentParticipantsIncludingDeceasedAndOveraged
                        If (part.IsEndorser) Then Me.CurrentParticipant = part
                    Next
                End If

            End If
        End If
        ' The search selection is used once. Assigning Nothing gives zero, the "no selection"
        ' value tested above, so later calls take the non-search paths.
        _searchSelectedFFMemberId = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds each participant's Rx food package from the benefit family dataset, member by
    ''' member. It does nothing when no family is loaded.
    ''' </summary>
    Private Sub ParseParticipantsRX()
        If Not Me.BenefitFamily Is Nothing Then
            For Each member As cFamilyMember In Me.BenefitFamily.cFamilyMemberList
                For Each part As cParticipant In member.cParticipantList
                    part.ParseRxFoodPackage(_benefitFamilyDatasetEntity)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Recomputes everything from scratch by resetting the flag and _incFamilyEBTChange first, so
    ''' results reflect only the current comparison with OriginalValues. The flag is set by a
    ''' DoNotMailIn change, an email change (unless the delivery host is "CDP"), mailing address
    ''' edits and deleted mailing addresses. Income-family ids are collected for endorser or
    ''' foster-child name and birth-date changes and for new endorser approvals.
    ''' </summary>
    Private Sub CheckAndUpdateParticipantData()
        Me.OnlineEBTModificationsMade = False
        Me._incFamilyEBTChange.Clear()

        If Me.BenefitFamily IsNot Nothing Then
            With Me.BenefitFamily
                If .DoNotMailIn <> .OriginalValues("DoNotMailIn") Then
                    Me.OnlineEBTModificationsMade = True
                End If
            End With

            With Me.BenefitFamily
                If .EmailAddress <> .OriginalValues("EmailAddress") Then
                    ' The parameter is read only when the email actually changed. A missing
                    ' parameter or blank value leaves delivery empty, which is not "CDP", so the
                    ' flag is set.
                    Dim deliveryPoint As SystemParameterController.Interface.BusinessEntities.cSystemParameter =
                        Me._rootWorkItem.Services.Get(Of SystemParameterController.Interface.Services.ISystemParameterService).GetSystemParameter("EBT.EBTDeliveryHost")
                    Dim delivery As String = String.Empty
                    If deliveryPoint IsNot Nothing AndAlso Not String.IsNullOrEmpty(deliveryPoint.CharacterValue) Then
                        delivery = deliveryPoint.CharacterValue.Trim()
                    End If

                    If Not delivery = "CDP" Then
                        Me.OnlineEBTModificationsMade = True
                    End If
                End If
            End With

            For Each address As cFamilyAddress In Me.BenefitFamily.cFamilyAddressList
                If address.isChanged Or address.isNew Then
                    ' The flag is set when any of the eight address fields differs from its
                    ' original value. It is also set when a mailing ("M") address gains an end
                    ' date it originally lacked. Example: only ZipPlus4 changes, so the And chain
                    ' is False and Not makes the first test True.
                    If ((Not (address.StreetAddrLine1 = address.OriginalValues("StreetAddrLine1") And
                                    address.StreetAddrLine2 = address.OriginalValues("StreetAddrLine2") And
                                    address.State = address.OriginalValues("State") And
                                    address.City = address.OriginalValues("City") And
                                    address.ZipCode = address.OriginalValues("ZipCode") And
                                    address.ZipPlus4 = address.OriginalValues("ZipPlus4") And
                                    address.POBox = address.OriginalValues("POBox") And
                                    address.Apartment = address.OriginalValues("Apartment"))) Or
                                    (address.AddressTypeCd.Trim.ToUpper = "M" And address.EndDt.HasValue AndAlso IsNothing(address.OriginalValues("EndDt")))
                                     ) Then

                        Me.OnlineEBTModificationsMade = True
                    End If
                End If
            Next

            ' Deleting any mailing address counts as a modification whatever its contents; deleted
            ' addresses of other types do not.
            For Each address As cFamilyAddress In Me.BenefitFamily.cFamilyAddressDeletedList
                If address.AddressTypeCd.Trim.ToUpper = "M" Then
                    Me.OnlineEBTModificationsMade = True
                End If
            Next

            For Each member As cFamilyMember In Me.BenefitFamily.cFamilyMemberList
                With member
                    ' Only changed members who are endorsers, inactive endorsers, or participants
                    ' whose first participant is a foster child are checked. IsParticipant is
                    ' tested first, so the first participant is only read when the member is a
                    ' participant.
                    If (.isChanged And (.IsEndorser Or .IsInactiveEndorser Or (.IsParticipant AndAlso CType(.cParticipantList(0), cParticipant).IsFosterChild))) Then
                        'now check for the changes that need to update the food prewrite.

                        If Not ((.FirstName = .OriginalValues("FirstName") And .LastName = .OriginalValues("LastName") And
                                   .MiddleName = .OriginalValues("MiddleName") And .LastNameSuffix = .OriginalValues("LastNameSuffix") And .BirthDt = CType(.OriginalValues("BirthDt"), DateTimeOffset?))
                           ) Then

                            ' Endorser changes record the family's current endorser income family,
                            ' while foster-child changes record the member's own foster income
                            ' family. The same id can be added more than once.
                            If .IsEndorser Or .IsInactiveEndorser Then
                                Me._incFamilyEBTChange.Add(Me.BenefitFamily.CurrentEndorserIncomeFamily.ID)
                            Else
                                Me._incFamilyEBTChange.Add(.FosterIncomeFamily.ID)
                            End If
                        End If
                    End If
                    For Each endorserApproval As cProxyEndorserApproval In member.cProxyEndorserApprovalList
                        ' This check runs for every member, changed or not. A new approval of type
                        ' ENDR or INEN records the endorser income family.
                        If endorserApproval.isNew And (endorserApproval.MemberTypeCd = "ENDR" Or
                                                       endorserApproval.MemberTypeCd = "INEN") Then
                            Me._incFamilyEBTChange.Add(Me.BenefitFamily.CurrentEndorserIncomeFamily.ID)
                        End If
                    Next

                    ' Runs for every participant of every member, whether or not anything changed.
                    For Each par As cParticipant In member.cParticipantList
                        par.CheckAndUpdateNoFoodBenefits()
                        par.AssignDuplicationContainerNr() 'Maintain EBT/Non-EBT Duplication Container Number/Sequence
                    Next
                End With
            Next

        End If
    End Sub

End Class
End Namespace
