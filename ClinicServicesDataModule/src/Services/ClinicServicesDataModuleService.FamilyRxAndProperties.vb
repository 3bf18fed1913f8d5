' Compares the first tables of two DataSets while ignoring deleted rows. Builds new prescription
' date maps for each active participant of the benefit family and then chains each participant's
' Rx effective date ranges. Exposes the family's dataset entities, plus a set of "current"
' selections kept in the root work item's State dictionary so every module using that work item
' sees the same values. CreateParticipantRxs runs the participant overload first and
' AdjustParticipantRxDates after it, once for each participant that received new dates. Most
' properties read fields or State keys that other parts of the class fill.
Imports ClinicProxyService
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.SystemParameterController.Interface.Services
Imports Microsoft.Practices.ObjectBuilder
Imports TALMEBEX.ErrorMessageControllers.Interface.Services
Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.GrowthDataController.Interface.Services
Imports TALMEBEX.ProfileFallbackController.Interface.Services
Imports System.ComponentModel
Imports TALMEBEX.ClinicServicesDataModule.Interface.Enumerations
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports System.Data.SqlClient
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface.Constants

Namespace Services

    Partial Public Class ClinicServicesDataModuleService

        Implements IClinicServicesDataModuleService

#Region "Local Variables"



#End Region

#Region "Local Methods"

        ''' <summary>
        ''' Returns True only when both first tables have the same total row count, the same column
        ''' count and the same number of rows marked Deleted, and when every live row of a finds a
        ''' matching live row in b. Only Tables(0) is examined. A row of b can satisfy more than one
        ''' row of a, so matching is not one-to-one.
        ''' </summary>
        Private Function CompareDataSet(a As DataSet, b As DataSet) As Boolean
            Dim boo As Boolean = False
            ' Rows.Count still includes rows marked Deleted until AcceptChanges, so equal totals
            ' plus equal deleted counts leave equal live counts. Example: 3 rows with 1 deleted in
            ' each set gives 2 live rows on each side.
            If (a.Tables(0).Rows.Count = b.Tables(0).Rows.Count) And (a.Tables(0).Columns.Count = b.Tables(0).Columns.Count) Then
                ' Add Dataset row count and if both count are equal both save and dataset work fine. 
                Dim countA As Integer = 0
                For Each row As DataRow In a.Tables(0).Rows
                    ' Deleted rows are counted here rather than read, because reading the values
                    ' of a deleted row throws.
                    If row.RowState = DataRowState.Deleted Then
                        countA = countA + 1
                    End If
                Next
                Dim countB As Integer = 0
                For Each row As DataRow In b.Tables(0).Rows
                    If row.RowState = DataRowState.Deleted Then
                        countB = countB + 1
                    End If
                Next
                ' With equal deleted counts, only the live rows of a are checked against b. The
                ' first row without a match returns False at once.
                If countA = countB Then
                    boo = True
                    For Each rowA As DataRow In a.Tables(0).Rows
                        ' A deleted row in a is skipped; indexing its current values would throw.
                        If Not rowA.RowState = DataRowState.Deleted Then
                            If RowInTable(rowA, b.Tables(0)) = False Then
                                boo = False
                                Return boo
                            End If
                        End If
                    Next
                End If
            End If
            Return boo
        End Function

        ''' <summary>
        ''' Finds a live row in dt with the same values as dr in columns 0 and 2, and then checks
        ''' that the two rows agree in every column whose name starts with "F" and in the "Month"
        ''' column. All other columns are ignored. Returns False when no candidate has the same
        ''' values in columns 0 and 2.
        ''' </summary>
        Private Function RowInTable(dr As DataRow, dt As DataTable) As Boolean
            Dim bIsMatch As Boolean
            For Each rowB As DataRow In dt.Rows
                ' Columns 0 and 2 are compared by position, not by name, so both tables must share
                ' the same column order. bIsMatch is reset to True for each candidate, so a failed
                ' candidate does not stop later candidates from matching.
                If Not rowB.RowState = DataRowState.Deleted AndAlso dr(0) = rowB(0) AndAlso dr(2) = rowB(2) Then
                    bIsMatch = True
                    For Each col As DataColumn In dt.Columns
                        ' StartsWith("F") is case-sensitive, so a column starting with a lowercase
                        ' "f" is not compared.
                        If col.ColumnName.StartsWith("F") Or col.ColumnName.IsEqual("Month") Then
                            If col.ColumnName.ToString.StartsWith("F") Then
                                Dim oldval As Decimal = 0
                                ' Both sides go through Decimal.TryParse on their text with the
                                ' current culture. A DBNull or unparsable value stays 0, so a null
                                ' and a 0 compare equal, and "1.50" equals "1.5".
                                Decimal.TryParse(rowB(col.ColumnName).ToString(), oldval)
                                Dim val As Decimal = 0
                                Decimal.TryParse(dr(col.ColumnName).ToString(), val)
                                If Not oldval = val Then
                                    bIsMatch = False
                                    Exit For
                                End If
                            ElseIf col.ColumnName.IsEqual("Month") Then
                                ' Month values are compared with Object.Equals on the boxed
                                ' values, so both tables must hold the same data type in that
                                ' column for equal values to match.
                                If Not rowB(col.ColumnName).Equals(dr(col.ColumnName)) Then
                                    bIsMatch = False
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' The first fully matching candidate ends the search. A mismatch leaves
                    ' bIsMatch False and moves on to the next row of dt.
                    If bIsMatch = True Then
                        Exit For
                    End If
                End If
            Next
            Return bIsMatch
        End Function

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Returns, for each participant who received new Rxs, that participant's date map keyed by
        ''' FullNameFirstNameFirst. Dictionary.Add throws on a repeated key, so two participants
        ''' with the same full name cannot both be added. doExtraMonth is passed through unchanged
        ''' to the per-participant overload.
        ''' </summary>
        Public Function CreateParticipantRxs(ByVal doExtraMonth As Boolean) As Dictionary(Of String, Dictionary(Of Date, Boolean)) Implements IClinicServicesDataModuleService.CreateParticipantRxs
            Dim retVal As New Dictionary(Of String, Dictionary(Of Date, Boolean))
            Dim svcSysParam = _rootWorkItem.Services.Get(Of ISystemParameterService)(True)
            Dim FIcycleParam = svcSysParam.GetSystemParameter("FI.FoodIssuanceCycle")
            ' The food issuance cycle counts as calendar-based only when the parameter text,
            ' trimmed and lowercased, equals "calendar". A missing (Nothing) value counts as not
            ' calendar.
            Dim IsCalendarFIcycle As Boolean = (FIcycleParam.CharacterValue IsNot Nothing) AndAlso (FIcycleParam.CharacterValue.Trim.ToLower.Equals("Calendar".ToLower))
            Dim BenefitDeliveryParam = svcSysParam.GetSystemParameter("System.FoodBenefitDeliveryMethod")
            ' The delivery method counts as FI-only only when the trimmed, lowercased text is
            ' exactly "fi".
            Dim IsFIbenefitDeliveryParamFIOnly As Boolean = (BenefitDeliveryParam.CharacterValue IsNot Nothing) AndAlso (BenefitDeliveryParam.CharacterValue.Trim.ToLower.Equals("fi"))

            ' Infants are handled in this first pass, and everyone else in the second pass, so
            ' infants' Rxs are created before any other participant's.
            For Each Participant As cParticipant In BenefitFamily.CurrentParticipants
                'Added for Bug 4666-don't create Rxs for a part. With termination
                If Participant.CurrentCertificationTermination IsNot Nothing Then
                    ' A participant with a certification termination is skipped unless that
                    ' termination has a reinstate date.
                    If Not Participant.CurrentCertificationTermination.ReinstateDt.HasValue Then Continue For
                    'End Bug 4666
                End If
                If Participant.IsInfant Then
                    ' The per-participant overload receives both system-parameter flags read
                    ' above, so they are read once per call rather than once per participant.
                    Dim newRXs As Dictionary(Of System.DateTime, Boolean) = CreateParticipantRxs(Participant, IsCalendarFIcycle, IsFIbenefitDeliveryParamFIOnly, doExtraMonth)
                    If newRXs IsNot Nothing AndAlso newRXs.Count > 0 Then
                        ' Only participants whose date map has at least one entry appear in the
                        ' result and get their Rx dates re-chained.
                        retVal.Add(Participant.FullNameFirstNameFirst, newRXs)
                        ' Called after the new Rxs exist, so the end dates are recomputed over the
                        ' participant's full Rx list, the new ones included.
                        AdjustParticipantRxDates(Participant)
                    End If
                End If
            Next

            ' Second pass over the same participants. The termination rule is the same as above,
            ' but only non-infants are handled here.
            For Each Participant As cParticipant In BenefitFamily.CurrentParticipants
                'Added for Bug 4666-don't create Rxs for a part. With termination
                If Participant.CurrentCertificationTermination IsNot Nothing Then
                    If Not Participant.CurrentCertificationTermination.ReinstateDt.HasValue Then Continue For
                    'End Bug 4666
                End If
                If Not Participant.IsInfant Then
                    Dim newRXs As Dictionary(Of System.DateTime, Boolean) = CreateParticipantRxs(Participant, IsCalendarFIcycle, IsFIbenefitDeliveryParamFIOnly, doExtraMonth)
                    If newRXs IsNot Nothing AndAlso newRXs.Count > 0 Then
                        retVal.Add(Participant.FullNameFirstNameFirst, newRXs)
                        AdjustParticipantRxDates(Participant)
                    End If
                End If
            Next

            Return retVal
        End Function
        ''' <summary>
        ''' Looks up the product container whose PCon_ID equals pconid in the given Rx's container
        ''' list, using a one-entry Hashtable as the search criterion. Returns Nothing without
        ''' searching when the list is empty.
        ''' </summary>
        Private Function FindParticipantRXProdContainer(pconid As Guid, participantRX As cParticipantRX) As cParticipantRXProdContainer

            Dim dict As New Hashtable
            dict.Add("PCon_ID", pconid)
            Dim pconRx As cParticipantRXProdContainer
            If participantRX.cParticipantRxProdContainerList.Count > 0 Then
                pconRx = participantRX.cParticipantRxProdContainerList.FindFirstInTheList(dict)
            Else
                pconRx = Nothing
            End If
            Return pconRx
        End Function


        ''' <summary>
        ''' Sets each non-duplicate Rx's EffectiveEndDt to just before the begin date of the next
        ''' later non-duplicate Rx. The latest Rx keeps its own end date. Rxs flagged DuplicateIn
        ''' are neither changed nor used as a neighbour.
        ''' </summary>
        Public Sub AdjustParticipantRxDates(participant As cParticipant) Implements IClinicServicesDataModuleService.AdjustParticipantRxDates
            ' A copy list is sorted so the participant's own list keeps its order. The items are
            ' the same objects, so the date changes made here land on the participant's Rxs.
            Dim RxList As New ClientList(Of cParticipantRX)
            RxList.AddRange(participant.cParticipantRXList)

            'Sort list on item properties
            RxList.SortList("EffectiveBegDt", ListSortDirection.Descending)

            Dim prevRx As cParticipantRX = Nothing
            For Each curRx As cParticipantRX In RxList
                If Not curRx.DuplicateIn Then
                    If prevRx IsNot Nothing Then
                        ' Example: the later Rx begins at midnight on day 10. The end date becomes
                        ' midnight on day 9, and the step below raises it to day 9 at
                        ' 23:59:59.999.
                        curRx.EffectiveEndDt = prevRx.EffectiveBegDt.AddDays(-1)
                        ' Only the date parts are compared. If both Rxs begin on the same day, an
                        ' end date of the day before would fall before the begin date, so the end
                        ' is set to the later Rx's begin instead.
                        If curRx.EffectiveEndDt.Value.Date < curRx.EffectiveBegDt.Date Then
                            curRx.EffectiveEndDt = prevRx.EffectiveBegDt
                        ElseIf prevRx.EffectiveBegDt.TimeOfDay = TimeSpan.Zero Then
                            curRx.EffectiveEndDt = curRx.EffectiveEndDt.Value.AddDays(1).AddMilliseconds(-1)
                        End If
                    End If
                    prevRx = curRx
                End If
            Next curRx


        End Sub

        ''' <summary>
        ''' Registers the entity translators for the BenefitFamily entities..
        ''' </summary>
        Public Function RegisterBenefitFamilyEntityTranslators() As List(Of IEntityTranslator) _
                                                                     Implements IClinicServicesDataModuleService.RegisterBenefitFamilyEntityTranslators
            ' The returned list is the value that RemoveBenefitFamilyTranslators later expects, so
            ' callers keep it in order to undo this registration.
            Return RegisterEntityTranslators()
        End Function
        ''' <summary>
        ''' Removes the entity translators for the BenefitFamily entities.
        ''' </summary>
        Public Sub RemoveBenefitFamilyTranslators(translators As List(Of IEntityTranslator)) _
                                                     Implements IClinicServicesDataModuleService.RemoveBenefitFamilyTranslators
            RemoveEntityTranslators(translators)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Sets the system parameter service
        ''' </summary>
        <ServiceDependency(),
        CLSCompliant(False)>
        Public WriteOnly Property SystemParameterService() As ISystemParameterService
            Set(ByVal value As ISystemParameterService)
                ' The ServiceDependency attribute has ObjectBuilder inject the registered
                ' ISystemParameterService when the service object is built.
                _sysParamService = value
            End Set
        End Property

        ''' <summary>
        ''' Injected by ObjectBuilder in the same way as SystemParameterService.
        ''' </summary>
        <ServiceDependency(),
         CLSCompliant(False)>
        Public WriteOnly Property ProfileFallbackService() As IProfileFallbackService
            Set(ByVal value As IProfileFallbackService)
                _profileFallbackService = value
            End Set
        End Property

        ''' <summary>
        ''' Carries no ServiceDependency attribute, so the value comes only from callers setting it
        ''' through the interface.
        ''' </summary>
        <CLSCompliant(False)>
        WriteOnly Property SearchSelectedFFMemberId() As Integer Implements IClinicServicesDataModuleService.SearchSelectedFFMemberId
            Set(ByVal value As Integer)
                _searchSelectedFFMemberId = value
            End Set
        End Property

        ''' <summary>
        ''' Sets registered growth data service.
        ''' </summary>
        ''' <remarks></remarks>
        <ServiceDependency(), CLSCompliant(False)> _
        WriteOnly Property GrowthDataService() As IGrowthDataService
            Set(ByVal value As IGrowthDataService)
                ' Injected by ObjectBuilder from the registered IGrowthDataService.
                _growthDataService = value
            End Set
        End Property

        Public ReadOnly Property IsEBTState As Boolean Implements IClinicServicesDataModuleService.IsEBTState
            Get
                Return _isEBTState
            End Get
        End Property


        Public ReadOnly Property IsOnlineEBTState As Boolean Implements IClinicServicesDataModuleService.IsOnlineEBTState
            Get
                Return _isOnlineEBTState
            End Get
        End Property

        ''' <summary>
        ''' IsBreastfeedingPanelActive: Return the state of Breastfeeding panel from the  ClinicServices.BreastfeedingPanel system parameter
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property IsBreastfeedingPanelActive() As Boolean
            Get
                ' The system parameter is read on every call, not cached, so a changed value shows
                ' up on the next read. Only the text "Yes", as judged by IsEqual, makes the panel
                ' active.
                Return (_rootWorkItem.Services.Get(Of ISystemParameterService)(True).GetSystemParameter("ClinicServices.BreastfeedingPanel").CharacterValue).IsEqual("Yes")
            End Get
        End Property

        ''' <summary>
        ''' Gets recently read families in clinic services.
        ''' </summary>
        Public ReadOnly Property RecentlyReadFamilies As ClientList(Of RecentlyReadFamily) Implements IClinicServicesDataModuleService.RecentlyReadFamilies
            Get
                Return _recentlyReadFamilies
            End Get
        End Property

#Region "EntityDataSets"

        ''' <summary>
        ''' The EBTCardDataSetEntity holds the EBT Card List entity of the benefit family.
        ''' </summary>
        ''' 
        Public ReadOnly Property EBTCardDataSetEntity As cEBTCardDataSetEntity Implements IClinicServicesDataModuleService.EBTCardDataSetEntity
            Get
                Return _EBTCardDataSetEntity
            End Get
        End Property

        ''' <summary>
        ''' The certificationSnapshotEntity holds the certification snapshot entity of the benefit family.
        ''' </summary>
        Public ReadOnly Property CertificationSnapshotDataSetEntity() As cCertificationSnapshotDataSetEntity Implements IClinicServicesDataModuleService.CertificationSnapshotDataSetEntity
            Get
                Return _certificationSnapshotDatasetEntity
            End Get
        End Property


        ''' <summary>
        ''' Gets ManualFIs for benefit family.
        ''' </summary>
        <CLSCompliant(False)>
        Public ReadOnly Property ManualFIs As ClientList(Of cFI) Implements IClinicServicesDataModuleService.ManualFIs
            Get
                ' Reads the FI list from the manual FI dataset entity, which is a separate entity
                ' from the benefit family dataset.
                Return Me._manualFIDataSetEntity.cFIList
            End Get
        End Property

        ''' <summary>
        ''' The cBenefitFamilyDatasetEntity holds all of the benefit family entities.
        ''' </summary>
        <CLSCompliant(False)>
        Public ReadOnly Property BenefitFamilyDatasetEntity() As cBenefitFamilyDatasetEntity Implements IClinicServicesDataModuleService.BenefitFamilyDatasetEntity
            Get
                Return Me._benefitFamilyDatasetEntity
            End Get
        End Property

        ''' <summary>
        ''' Easy access to BenefitFamily within local dataset
        ''' </summary>
        <CLSCompliant(False)>
        Public ReadOnly Property BenefitFamily() As cBenefitFamily Implements IClinicServicesDataModuleService.BenefitFamily
            Get
                ' Returns Nothing unless the dataset entity exists and holds exactly one family.
                ' Zero families and several families both give Nothing, so callers must check
                ' before use.
                Dim benefitFamilyEntity As cBenefitFamily = Nothing
                If Me._benefitFamilyDatasetEntity IsNot Nothing AndAlso _
                Me._benefitFamilyDatasetEntity.cBenefitFamilyList.Count = 1 Then
                    benefitFamilyEntity = Me._benefitFamilyDatasetEntity.cBenefitFamilyList.Item(0)
                End If
                Return benefitFamilyEntity
            End Get
        End Property

        ''' <summary>
        ''' This property returns the Appointment for the set the datasetEntity
        ''' </summary>
        <CLSCompliant(False)>
        Public ReadOnly Property Appointments() As ClientList(Of cAppointment) Implements IClinicservicesDataModuleService.Appointments
            Get
                ' Unlike FIFoodItems, SFIFoodItems and StateRXs, this property returns a new empty
                ' list rather than Nothing when no dataset entity is loaded.
                Dim list As New ClientList(Of cAppointment)
                If Me._benefitFamilyDatasetEntity IsNot Nothing Then
                    list = Me._benefitFamilyDatasetEntity.cAppointmentList
                End If
                Return list
            End Get
        End Property

        ''' <summary>
        ''' This property returns the FimFood items for the set the datasetEntity
        ''' </summary>
        <CLSCompliant(False)>
        Public ReadOnly Property FIFoodItems() As ClientList(Of cFIFoodItem) Implements IClinicservicesDataModuleService.FIFoodItems
            Get
                ' Returns Nothing when no benefit family dataset entity is loaded.
                Dim list As ClientList(Of cFIFoodItem) = Nothing
                If Me._benefitFamilyDatasetEntity IsNot Nothing Then
                    list = Me._benefitFamilyDatasetEntity.cFIFoodItemList
                End If
                Return list
            End Get
        End Property

        ''' <summary>
        ''' This property returns the Special Supplemental Food items for the set the datasetEntity
        ''' </summary>
        <CLSCompliant(False)>
        Public ReadOnly Property SFIFoodItems() As ClientList(Of cSFIFoodItem) Implements IClinicservicesDataModuleService.SFIFoodItems
            Get
                Dim list As ClientList(Of cSFIFoodItem) = Nothing
                If Me._benefitFamilyDatasetEntity IsNot Nothing Then
                    list = Me._benefitFamilyDatasetEntity.cSFIFoodItemList
                End If
                Return list
            End Get
        End Property

        ''' <summary>
        ''' This property returns the State Rxlist for the set the datasetEntity
        ''' </summary>
        <CLSCompliant(False)>
        Public ReadOnly Property StateRXs() As ClientList(Of cStateRx) Implements IClinicservicesDataModuleService.StateRXs
            Get
                Dim list As ClientList(Of cStateRx) = Nothing
                If Me._benefitFamilyDatasetEntity IsNot Nothing Then
                    list = Me._benefitFamilyDatasetEntity.cStateRxList
                End If
                Return list
            End Get
        End Property

        Public ReadOnly Property LastSaveServiceMessage As Boolean Implements IClinicservicesDataModuleService.LastSaveServiceMessage
            Get
                ' True when the loaded dataset entity carries at least one service message. The
                ' null-conditional operator keeps the property from dereferencing an entity that
                ' is Nothing.
                Return Me._benefitFamilyDatasetEntity?.cServiceMessages.Count > 0
            End Get
        End Property

#End Region

#Region "State Objects"

        ''' <summary>
        ''' Gets or sets selected search result FF family id.  This selection
        ''' should be set after returning from the search screen.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property SelectedSearchResultFFFamilyId() As Integer Implements IClinicServicesDataModuleService.SelectedSearchResultFFFamilyId
            Get
                ' The value lives in the shared work item State under a string key, so every
                ' module using the same root work item sees the same selection. If the key was
                ' never set, Nothing converts to 0.
                Return _rootWorkItem.State("SelectedSearchResultFFFamilyId")
            End Get
            Set(ByVal value As Integer)
                _rootWorkItem.State("SelectedSearchResultFFFamilyId") = value
            End Set
        End Property

        ''' <summary> Gets or sets CurrentFamilyClinicID. </summary>
        ''' <remarks></remarks>
        Public Property CurrentFamilyClinicID() As Guid Implements IClinicServicesDataModuleService.CurrentFamilyClinicID
            Get
                Dim obj As Object = _rootWorkItem.State("CurrentFamilyClinicId")
                ' Returns Guid.Empty when no clinic id has been stored. The key
                ' "CurrentFamilyClinicId" must match the setter exactly.
                Return If(obj Is Nothing, Guid.Empty, CType(obj, Guid))
            End Get
            Set(ByVal value As Guid)
                _rootWorkItem.State("CurrentFamilyClinicId") = value
            End Set
        End Property

        ''' <summary> Gets or sets CurrentAddress(EntityType cAddress) object. </summary>
        ''' <remarks></remarks>
        Public Property CurrentAddress() As cFamilyAddress Implements IClinicServicesDataModuleService.CurrentAddress
            Get
                ' The getter casts whatever is stored under the key and returns Nothing until a
                ' value has been set. The other "Current" properties below follow the same
                ' pattern, each with its own key.
                Return CType(_rootWorkItem.State("CurrentAddress"), cFamilyAddress)
            End Get
            Set(ByVal value As cFamilyAddress)
                _rootWorkItem.State("CurrentAddress") = value
            End Set
        End Property

        ''' <summary> Gets or sets CurrentFamilyMember(EntityType cFamilyMember) object. </summary>
        ''' <remarks></remarks>
        Public Property CurrentFamilyMember() As cFamilyMember Implements IClinicServicesDataModuleService.CurrentFamilyMember
            Get
                Return CType(_rootWorkItem.State("CurrentFamilyMember"), cFamilyMember)
            End Get
            Set(ByVal value As cFamilyMember)
                _rootWorkItem.State("CurrentFamilyMember") = value
            End Set
        End Property


        ''' <summary> Gets or sets CurrentFamilyReferral(EntityType cFamilyReferral) object. </summary>
        ''' <remarks></remarks>
        Public Property CurrentFamilyReferral() As cFamilyReferral Implements IClinicServicesDataModuleService.CurrentFamilyReferral
            Get
                Return CType(_rootWorkItem.State("CurrentFamilyReferral"), cFamilyReferral)
            End Get
            Set(ByVal value As cFamilyReferral)
                _rootWorkItem.State("CurrentFamilyReferral") = value
            End Set
        End Property


        ''' <summary>The current participant identity for the current benefit family.</summary>
        Public Property CurrentParticipantIdentity() As cParticipantIdentity Implements IClinicServicesDataModuleService.CurrentParticipantIdentity
            Get
                Return CType(_rootWorkItem.State("CurrentParticipantIdentity"), cParticipantIdentity)
            End Get
            Set(ByVal value As cParticipantIdentity)
                _rootWorkItem.State("CurrentParticipantIdentity") = value
            End Set
        End Property

        ''' <summary>The current income family </summary>
        Public Property CurrentIncomeFamily() As cIncomeFamily Implements IClinicServicesDataModuleService.CurrentIncomeFamily
            Get
                Return CType(_rootWorkItem.State("CurrentIncomeFamily"), cIncomeFamily)
            End Get
            Set(ByVal value As cIncomeFamily)
                _rootWorkItem.State("CurrentIncomeFamily") = value
            End Set
        End Property


        ''' <summary>The current income determination - contains IncomeMembers, IncomeDeductions and IncomeMeasures.</summary>
        Public Property CurrentIncomeDetermination() As cIncomeDeterm Implements IClinicServicesDataModuleService.CurrentIncomeDetermination
            Get
                Return CType(_rootWorkItem.State("CurrentIncomeDetermination"), cIncomeDeterm)
            End Get
            Set(ByVal value As cIncomeDeterm)
                _rootWorkItem.State("CurrentIncomeDetermination") = value
            End Set
        End Property

        ''' <summary>The current participant referral for the current benefit family.</summary>
        Public Property CurrentParticipantReferral() As cParticipantReferral Implements IClinicServicesDataModuleService.CurrentParticipantReferral
            Get
                Return CType(_rootWorkItem.State("CurrentParticipantReferral"), cParticipantReferral)
            End Get
            Set(ByVal value As cParticipantReferral)
                _rootWorkItem.State("CurrentParticipantReferral") = value
            End Set
        End Property


        ''' <summary>The current participant for the current benefit family.</summary>
        Public Property CurrentParticipant() As cParticipant Implements IClinicServicesDataModuleService.CurrentParticipant
            Get
                Return CType(_rootWorkItem.State("CurrentParticipant"), cParticipant)
            End Get
            Set(ByVal value As cParticipant)
                _rootWorkItem.State("CurrentParticipant") = value
            End Set
        End Property

        ''' <summary>
        ''' The list of infants born.
        ''' </summary>
        <CLSCompliant(False)>
        Public Property InfantBornList() As List(Of cInfantBorn) Implements IClinicservicesDataModuleService.InfantBornList
            Get
                ' Kept in a field rather than in work item State, so the list belongs to this
                ' service instance only.
                Return _infantbornlist
            End Get
            Set(ByVal value As List(Of cInfantBorn))
                _infantbornlist = value
            End Set
        End Property

        Public Property ShowingOverAgeAndDeceased As Boolean Implements IClinicservicesDataModuleService.ShowingOverAgeAndDeceased
            Get
                ' On the first read, False is written into State so that the returned value and
                ' later readers of the key always find a Boolean.
                If _rootWorkItem.State("ShowOverAgeAndDeceased") Is Nothing Then
                    _rootWorkItem.State("ShowOverAgeAndDeceased") = False
                End If
                Return _rootWorkItem.State("ShowOverAgeAndDeceased")
            End Get
            Set(value As Boolean)
                _rootWorkItem.State("ShowOverAgeAndDeceased") = value
            End Set
        End Property


        ''' <summary>
        ''' The visit summaries available for the current benefit family.
        ''' </summary>
        Public Property CurrentVisitSummaries() As ClientList(Of VisitSummary) Implements IClinicservicesDataModuleService.CurrentVisitSummaries
            Get
                Return CType(_rootWorkItem.State("CurrentVisitSummaries"), ClientList(Of VisitSummary))
            End Get
            Set(ByVal value As ClientList(Of VisitSummary))
                _rootWorkItem.State("CurrentVisitSummaries") = value
            End Set
        End Property


        ''' <summary>
        ''' Provides the label text for Household references.
        ''' </summary>
        Public ReadOnly Property HeadOfHouseholdLabel As String Implements IClinicservicesDataModuleService.HeadOfHouseholdLabel
            Get
                ' The label is computed once and cached in the field, so later changes to the
                ' system parameter are not picked up.
                If String.IsNullOrWhiteSpace(_headOfHouseholdLabel) Then
                    ' Fallback text used when the parameter is missing or its value is blank.
                    _headOfHouseholdLabel = "Head of Houshold Label"
                    Dim hohLabel = _rootWorkItem.Services.Get(Of ISystemParameterService)(True) _
                        .GetSystemParameter("ClinicServices.HeadofHouseholdLabelToUse")
                    If hohLabel IsNot Nothing AndAlso String.IsNullOrWhiteSpace(hohLabel.CharacterValue) = False Then
                        _headOfHouseholdLabel = hohLabel.CharacterValue
                    End If
                End If
                Return _headOfHouseholdLabel
            End Get
        End Property

        ''' <summary>
        ''' Return the last type of eligibility check performed.
        ''' </summary>
        Public Property CurrentEligibilityCheckType() As EligibilityCheckType? Implements IClinicservicesDataModuleService.CurrentEligibilityCheckType
            Get
                ' Nothing means no eligibility check type has been recorded in State.
                Return CType(_rootWorkItem.State("EligibilityCheckType"), EligibilityCheckType?)
            End Get
            Set(value As EligibilityCheckType?)
                _rootWorkItem.State("EligibilityCheckType") = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the income family used for the last eligibility check.
        ''' </summary>
        Public Property EligibilityCheckIncomeFamily() As cIncomeFamily Implements IClinicservicesDataModuleService.EligibilityCheckIncomeFamily
            Get
                Return CType(_rootWorkItem.State("EligibilityCheckIncomeFamily"), cIncomeFamily)
            End Get
            Set(value As cIncomeFamily)
                _rootWorkItem.State("EligibilityCheckIncomeFamily") = value
            End Set
        End Property

        ''' <summary>
        ''' Returns a value indicating whether income was updated as the result
        ''' of the last eligibility check.
        ''' </summary>
        Public Property EligibilityCheckActionTaken() As Boolean? Implements IClinicservicesDataModuleService.EligibilityCheckActionTaken
            Get
                ' A nullable Boolean, so Nothing (no check recorded) stays distinct from False.
                Return CType(_rootWorkItem.State("EligibilityCheckActionTaken"), Boolean?)
            End Get
            Set(value As Boolean?)
                _rootWorkItem.State("EligibilityCheckActionTaken") = value
            End Set
        End Property

        ''' <summary>
        ''' Returns a value indicating whether benefit family was eligible during the last eligibility check.
        ''' </summary>
        Public Property EligibilityCheckIsEligible() As Boolean? Implements IClinicservicesDataModuleService.EligibilityCheckIsEligible
            Get
                Return CType(_rootWorkItem.State("EligibilityCheckIsEligible"), Boolean?)
            End Get
            Set(value As Boolean?)
                _rootWorkItem.State("EligibilityCheckIsEligible") = value
            End Set
        End Property


        ''' <summary>
        ''' The participant rx for selected benefit family.
        ''' </summary>
        Public Property CurrentParticipantRx() As cParticipantRX Implements IClinicservicesDataModuleService.CurrentParticipantRx
            Get
                Return CType(_rootWorkItem.State("CurrentParticipantRx"), cParticipantRX)
            End Get
            Set(ByVal value As cParticipantRX)
                _rootWorkItem.State("CurrentParticipantRx") = value
            End Set
        End Property

        ''' <summary>
        ''' The current participant rx for printing
        ''' </summary>
        Public Property CurrentCarePlanParticipantPrint() As CarePlanParticipantPrint Implements IClinicservicesDataModuleService.CurrentCarePlanParticipantPrint
            Get
                Return CType(_rootWorkItem.State("CurrentCarePlanParticipantPrint"), CarePlanParticipantPrint)
            End Get
            Set(ByVal value As CarePlanParticipantPrint)
                _rootWorkItem.State("CurrentCarePlanParticipantPrint") = value
            End Set
        End Property

        Public Property NewEBTCardDataSetEntity As cEBTCardDataSetEntity Implements IClinicservicesDataModuleService.NewEBTCardDataSetEntity
            Get
                ' Backed by _ebtCardList, a different field from the one EBTCardDataSetEntity
                ' returns, so setting this property does not change EBTCardDataSetEntity.
                Return _ebtCardList
            End Get
            Set(cblist As cEBTCardDataSetEntity)
                _ebtCardList = cblist
            End Set

        End Property

        Public Property NewBenefitFamilyDataSetEntity As cBenefitFamilyDatasetEntity Implements IClinicservicesDataModuleService.NewBenefitFamilyDataSetEntity
            Get
                ' Shares its field with BenefitFamilyDatasetEntity. Setting it replaces the data
                ' read by BenefitFamily, Appointments, the food item lists, StateRXs and
                ' LastSaveServiceMessage.
                Return _benefitFamilyDatasetEntity
            End Get
            Set(cbenefitFam As cBenefitFamilyDatasetEntity)
                _benefitFamilyDatasetEntity = cbenefitFam

            End Set

        End Property

        Public Property HasAccessOnlyToTransferFamily As Boolean Implements IClinicservicesDataModuleService.HasAccessOnlyToTransferFamily
            Get
                ' A plain field flag with no State key, set and read through the interface.
                Return _hasAccessOnlyToTransferFamily
            End Get
            Set(value As Boolean)
                _hasAccessOnlyToTransferFamily = value
            End Set
        End Property

#End Region

#End Region


    End Class

End Namespace
