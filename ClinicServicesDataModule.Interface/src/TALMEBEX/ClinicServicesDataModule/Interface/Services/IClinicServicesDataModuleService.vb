Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom

Imports TALMEBEX.ClinicServicesDataModule.Interface.Enumerations
Imports Microsoft.Practices.EnterpriseLibrary.Validation


Namespace Global.TALMEBEX.ClinicServicesDataModule.Interface.Services

    ''' <summary>
    ''' Contract for loading and saving benefit records. It also holds what the current screen works
    ''' on through the Current* properties, so every caller sharing one instance sees the same
    ''' values.
    ''' </summary>
    Public Interface IClinicServicesDataModuleService

        ''' <summary>
        ''' Raised after a save or a participant retrieval when the server returned messages.
        ''' </summary>
        Event ClinicServicesSaveMessageAlert As EventHandler(Of TALMEBEX.Infrastructure.Interface.EventArgs(Of String))
        Event BenefitFamilyDatasetEntityRefreshed As EventHandler(Of System.EventArgs)
        Event BenefitFamilyDatasetEntityCleared As EventHandler(Of System.EventArgs)
        ''' <summary>
        ''' Raised per income family whose benefits must be updated after an online EBT change.
        ''' </summary>
        Event OnUpdateEBA As EventHandler(Of TALMEBEX.Infrastructure.Interface.EventArgs(Of cBenefitFamily, System.Guid))

        Function GetBenefitsAvailable(ByVal LA_ID As Guid?, ByVal clinicID As Guid?, ByVal stfpID As Guid?, ByVal economicUnitNumber As String) As cBenefitsAvailableDataSetEntity
        ''' <summary>
        ''' Takes the economic unit number as a Long, while GetBenefitsAvailable takes it as a
        ''' String, so callers holding one form must convert. The Guid? result can be Nothing, which
        ''' callers must handle.
        ''' </summary>
        Function GetClinicIdByEconmicUnitNumber(ByVal economicUnitNumber As Long) As Guid?

        ''' <summary>
        ''' This overload is a Sub, so it returns nothing; a caller can only see its result through
        ''' the service's state, such as CertificationSnapshotDataSetEntity.
        ''' </summary>
        Sub GetCertificationSnapshotByFamilyMemberId(ByVal familyMemberId As Guid)
        ''' <summary>
        ''' Unlike the overload above, this one hands the snapshot back directly, built with the
        ''' given certification.
        ''' </summary>
        Function GetCertificationSnapshotByFamilyMemberId(ByVal familyMemberId As Guid, ByVal cert As cCertification) As cCertificationSnapshot

        Function GetManualFIsByFINumbers(ByVal FINumbers As String) As cManualFIDataSetEntity

        Function GetStatewideListByFFMemberId(ByVal FFMemberId As Integer) As cStatewideListDataSetEntity

        Function GetEBTCardByCardForCardActivities(ByVal cardNumber As Decimal) As cEBTCardDataSetEntity
        ''' <summary>
        ''' Card numbers are Decimal, so leading zeros are not kept. Like the other Sub loaders, the
        ''' result is observed only through service state.
        ''' </summary>
        Sub GetEBTCardByCardNumber(ByVal cardNumber As Decimal)
        ''' <summary>
        ''' Two-card overload. Passing two Decimals picks this one instead of the single-card form.
        ''' </summary>
        Sub GetEBTCardByCardNumber(ByVal cardNumber1 As Decimal, ByVal cardNumber2 As Decimal)
        Function GetEBTCardByCardNr(ByVal cardNumber As Decimal) As cEBTCardDataSetEntity
        Sub SaveEBTCard()
        Sub RefreshFamily()
        Sub DisplayStatus(ByVal statusMessage As String)

        ''' <summary>
        ''' Returns the whole document as one array, so all of it is in memory at once.
        ''' </summary>
        Function GetScannedDocument(ByVal id As Guid) As Byte()


        ''' <summary>
        ''' Clears data from dataset that holds benefit family
        ''' </summary>
        Sub ClearBenefitFamilyDataset()
        Function CloneBenefitFamilyDataSet() As cBenefitFamilyDatasetEntity

        Function GetLightBenefitFamily(ByVal id As Guid) As cLightBenefitFamilyDatasetEntity
        ''' <summary>
        ''' Overloads differ only by parameter type. An Integer argument selects the FFFamilyId
        ''' overload and a Guid selects this one.
        ''' </summary>
        Sub GetBenefitFamily(ByVal id As Guid)
        Sub GetBenefitFamily(ByVal FFFamilyId As Integer)
        Sub GetBenefitFamilyForCardActivities(ByVal FFFamilyId As Integer)
        Function GetBenefitFamilyForEBTCardOperations(ByVal FFFamilyId As Integer) As cBenefitFamilyDatasetEntity

        Sub GetBenefitFamilyToTransfer(ByVal id As Guid)
        Sub SaveBenefitFamily()
        Sub SaveBenefitFamilyForCardActivities()

        ''' <summary>
        ''' Several member ids travel in one String rather than a list.
        ''' </summary>
        Sub RetrieveParticipants(ByVal FFMemberIds As String, ByVal StfpId As Guid)
        Sub CreateNewBenefitFamily(ByVal familyId As Integer, ByVal laId As Guid, ByVal clinicId As Guid)


        ''' <summary>
        ''' Delteds recently read families from list
        ''' </summary>
        Sub DeleteFromRecentFamilyList(ByVal recentfamilies As ClientList(Of RecentlyReadFamily))
        ''' <summary>
        ''' One service entry point for updating waiting lists for participants of a single family. This is to make sure we call a web service only once when creating/updating/cancelling
        ''' waiting entities. Please dont implement any client specific WL updates on a client side.
        ''' The client is calling this service with list of participants for which it needs waiting entities created/modified/cancelled.
        ''' </summary>
        ''' <param name="waitingListUpdates"> List that contains one or more custom entities cWaitingListUpdateParticipant</param>
        Sub WaitingListUpdate(ByVal waitingListUpdates As List(Of cWaitingListUpdateParticipant))
        Sub BFPCAssignment(ByVal BFPCAssignments As List(Of cBFPCAssignment))

        ''' <summary>
        ''' Used to set benefit package date as today and appointment date as today.
        ''' This method is called from package issuance periods in cases when mother has pending participants when clinic starts issuing benefits for them.
        ''' If appointment for the same benefit family was created for today and was seen, method will try to find it and change its appointment date from today to previous
        ''' no show day for the same type of service.
        ''' </summary>
        Sub UpdateAppointmentForTodayToSeen(ByVal benefitFamilyId As Guid, ByVal stfpID As Guid?)

        ''' <summary>
        ''' prorateonly when calling from initialization only
        ''' </summary>
        ''' <param name="modelName">Name of the model.</param>
        Sub ProrateAndParseRxDataset(ByVal rx As cParticipantRX, ByVal rxDataset As System.Data.DataSet, ByVal modelName As String, ByVal prorateOnly As Boolean)

        Sub AssignBFLevelDescription()
        Sub AssignBFLevelDescription(ByVal participant As cParticipant, ByVal rx As cParticipantRX)
        Sub TryAssignBFLevelDescription(ByVal participant As cParticipant, ByVal rx As cParticipantRX)
        Sub CopyRXProdContainerMedDoc(ByVal rx As cParticipantRX, ByVal prevrx As cParticipantRX, ByVal copyDOcID As Boolean)

        Sub InitializeMember(ByVal member As cFamilyMember)
        Sub InitializeParticipant(ByVal participant As cParticipant, ByVal member As cFamilyMember)

        ''' <summary>
        ''' firstUseDt and lastUseDt are ByRef outputs. Whatever the caller passes in may be
        ''' overwritten.
        ''' </summary>
        Sub DetermineIssuanceDates(ByVal packageDate As DateTime, ByRef firstUseDt As DateTime, ByRef lastUseDt As DateTime)

        Function CreateParticipantRxs(ByVal doExtraMonth As Boolean) As Dictionary(Of String, Dictionary(Of Date, Boolean))
        Function CreateParticipantRx(ByVal model As FoodRuleController.Interface.BusinessEntities.cModelForProfile, ByVal effectiveDate As Date, ByVal profileId As Guid) As cParticipantRX
        Function CreateParticipantRx(ByVal foodChangeList As ClientList(Of FoodRuleController.Interface.BusinessEntities.cFoodChange), ByVal prevRx As cParticipantRX, ByVal effectiveDate As Date, ByVal profileId As Guid) As cParticipantRX
        Sub AdjustParticipantRxDates(ByVal participant As cParticipant)
        Function GetParticipantProfile(ByVal type As String, ByVal bfLevel As String, ByVal specialDiet As Boolean, ByVal multiples As Boolean, ByVal age As Nullable(Of Byte)) As FoodRuleController.Interface.BusinessEntities.cPProfileReadOnly
        ReadOnly Property ProfileFallbackNeeded() As Boolean
        Function CheckForProfileFallback(ByVal age As Integer, ByVal rx As cParticipantRX) As Integer?
        Function DetermineAmountOfFormulaInPackage(ByVal rx As cParticipantRX) As Decimal

        ''' <summary>
        ''' Returns a list of the same type that RemoveBenefitFamilyTranslators accepts.
        ''' </summary>
        Function RegisterBenefitFamilyEntityTranslators() As List(Of IEntityTranslator)
        Sub RemoveBenefitFamilyTranslators(ByVal translators As List(Of IEntityTranslator))
        ReadOnly Property BenefitFamilyDatasetEntity() As cBenefitFamilyDatasetEntity
        ReadOnly Property BenefitFamily() As cBenefitFamily

        ReadOnly Property Appointments() As ClientList(Of cAppointment)
        ReadOnly Property CertificationSnapshotDataSetEntity() As cCertificationSnapshotDataSetEntity
        ReadOnly Property EBTCardDataSetEntity() As cEBTCardDataSetEntity
        ReadOnly Property ManualFIs() As ClientList(Of cFI)

        ReadOnly Property RecentlyReadFamilies() As ClientList(Of RecentlyReadFamily)

        ReadOnly Property FIFoodItems() As ClientList(Of cFIFoodItem)
        ReadOnly Property SFIFoodItems() As ClientList(Of cSFIFoodItem)

        ReadOnly Property StateRXs() As ClientList(Of cStateRx)

        ReadOnly Property HeadOfHouseholdLabel() As String
        ReadOnly Property IsEBTState() As Boolean
        ReadOnly Property IsOnlineEBTState() As Boolean
        ReadOnly Property IncFamilyEBTChange() As List(Of Guid)

        ''' <summary>
        ''' Write-only, so the value cannot be read back through this contract.
        ''' </summary>
        WriteOnly Property SearchSelectedFFMemberId() As Integer
        ReadOnly Property LastSaveServiceMessage() As Boolean


        Property CurrentFamilyReferral() As cFamilyReferral
        Property CurrentParticipantIdentity() As cParticipantIdentity
        Property CurrentParticipantReferral() As cParticipantReferral
        Property CurrentParticipantRx() As cParticipantRX
        Property CurrentFamilyMember() As cFamilyMember
        Property CurrentAddress() As cFamilyAddress
        Property CurrentFamilyClinicID() As Guid

        ''' <summary>
        ''' Current participant object
        ''' </summary>
        Property CurrentParticipant() As cParticipant

        Property CurrentCarePlanParticipantPrint() As CarePlanParticipantPrint

        Property InfantBornList() As List(Of cInfantBorn)

        Property CurrentIncomeFamily() As cIncomeFamily
        Property CurrentIncomeDetermination() As cIncomeDeterm

        ''' <summary>
        ''' used to store visit summary data helping app retain the current findTime selected by the user in FindActivityService
        ''' </summary>
        Property CurrentVisitSummaries() As ClientList(Of VisitSummary)

        ''' <summary>
        ''' Use to designate why we are entering eligibility check from Languages form - Visit or Family info
        ''' </summary>
        ''' <remarks>
        ''' This was needed because of the AppNavigator - it needs one page to go back to - but the child services can actually go back to 3 pages
        ''' </remarks>
        Property CurrentEligibilityCheckType() As Nullable(Of EligibilityCheckType)
        Property EligibilityCheckIncomeFamily() As cIncomeFamily
        ''' <summary>
        ''' Nullable, so Nothing is a third state distinct from False. Check HasValue before reading
        ''' Value, because reading Value while it holds Nothing throws.
        ''' </summary>
        Property EligibilityCheckActionTaken() As Nullable(Of Boolean)
        ''' <summary>
        ''' Same three-state rule as EligibilityCheckActionTaken: Nothing is not the same as not
        ''' eligible.
        ''' </summary>
        Property EligibilityCheckIsEligible() As Nullable(Of Boolean)

        Property ShowingOverAgeAndDeceased() As Boolean
        Property SelectedSearchResultFFFamilyId() As Integer

        Property NewEBTCardDataSetEntity() As cEBTCardDataSetEntity
        Property HasAccessOnlyToTransferFamily() As Boolean
        Property OnlineEBTModificationsMade() As Boolean

        Sub DeterminePremature(ByVal particpant As cParticipant)
        ''' <summary>
        ''' Overload that also takes an anthro record. The single-argument form takes only the
        ''' participant.
        ''' </summary>
        Sub DeterminePremature(ByVal particpant As cParticipant, ByVal anthro As cAnthro)

        ''' <summary>
        ''' Not in use, instead call ValidationService on client to make sure these properties are set
        ''' </summary>
        Sub CheckMemberEligibility(ByVal member As cFamilyMember)

        Property NewBenefitFamilyDataSetEntity() As cBenefitFamilyDatasetEntity
        Function PrepareParticipantDemograhicsForHIE() As String
    End Interface

End Namespace
