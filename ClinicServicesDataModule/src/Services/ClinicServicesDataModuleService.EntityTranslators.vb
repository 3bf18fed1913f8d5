Imports TALMEBEX.ClinicServicesDataModule.EntityTranslators
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports Microsoft.Practices.CompositeUI

Namespace Services

    Partial Public Class ClinicServicesDataModuleService
        Implements IClinicServicesDataModuleService

#Region "Private Declarations"

#End Region

#Region "Entity Translators"

        ''' <summary>
        ''' Registers one new instance of each translator with the shared translator service. It
        ''' returns the same instances so that RemoveEntityTranslators can take back exactly these
        ''' objects later. The caller must keep the returned list; otherwise these instances cannot
        ''' be removed through this class.
        ''' </summary>
        Private Function RegisterEntityTranslators() As List(Of IEntityTranslator)
            ' Passing True makes the Composite UI lookup throw when no login service is
            ' registered, instead of returning Nothing. The login values are read once here and
            ' fixed into every translator built below. A later change of login is not reflected
            ' until the translators are registered again.
            Dim loginService = _rootWorkItem.Services.Get(Of LoginController.Interface.Services.ILoginService)(True)
            ' The stfp id is read once, before any translator is built, so every translator below
            ' that takes it receives the same Guid. Guid is a structure, so each constructor gets
            ' its own copy of that value.
            Dim stfpId As Guid = loginService.GetStfpID()
            ' The session id is read here but used only by the three translators below that are
            ' constructed with sessionId. Every other translator in this method is built without
            ' it.
            Dim sessionId As Guid = loginService.GetSessionID()
            ' The type of usernames is inferred from what GetUserNames returns. That one value is
            ' passed, unchanged, to every constructor below that takes user names.
            Dim usernames = loginService.GetUserNames()
            ' The list is created before any registration so each translator can be appended as
            ' soon as it is built. Its order is therefore the construction order below.
            Dim translators As New List(Of IEntityTranslator)
            ' All registrations below go to the same translator service held in _translator.
            With _translator
                ' Each translator goes into the returned list and is then registered, so the list
                ' and the registrations stay in step one for one. Any translator added here needs
                ' both calls, or removal will miss it.
                Dim translator As IEntityTranslator = New EntityTranslators.SignatureImageTranslator(stfpId, usernames)
                ' The instance is listed before it is registered. If any constructor or
                ' registration call further down throws, the exception leaves this method before
                ' the Return. The translators registered up to that point then stay registered,
                ' and no list exists for RemoveEntityTranslators to take them back.
                translators.Add(translator)
                ' Inside the With block, each leading-dot call goes to the object that _translator
                ' referred to when the block was entered, because With evaluates its expression
                ' once. The field must already be set, or this first call throws a
                ' NullReferenceException.
                .RegisterEntityTranslator(translator)
                ' The same local is reused for every translator. Each assignment replaces the
                ' reference it holds, but every earlier instance stays reachable through the list.
                translator = New EntityTranslators.EBTAdjustmentTransactionTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.EBTAdjustmentFoodTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.EBTAdjustmentTransactionTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ARFD4Translator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ARFE2Translator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ScannedDocumentTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantScannedDocumentTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.AppointmentTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.AppointmentParticipantTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                ' This type, and the EBT card and card transaction translators a few lines down,
                ' are named without the EntityTranslators qualifier used around them. They are
                ' found by ordinary name lookup, which includes the Imports of
                ' TALMEBEX.ClinicServicesDataModule.EntityTranslators at the top of the file.
                translator = New FMCheckBookDetailTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                ' RegisterManualFIDatasetTranslators builds its own FIPeerGroupPriceTranslator and
                ' MFIGroupingTranslator. While both sets are registered, the translator service is
                ' handed two instances of each of these types, each owned by a different list.
                translator = New EntityTranslators.FIPeerGroupPriceTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.MFIGroupingTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EBTCardTransactionTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                ' The card, card transaction, adjustment and issuance translators here are built
                ' again in RegisterEBTCardDatasetTranslators. A change to the constructor
                ' arguments of any of these types has to be made in both places.
                translator = New EBTCardTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.EBTIssuanceTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.EBTUniqueIssuanceTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.EBTRemoteIssuanceTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.EBTIssuedFoodTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.EBTRemoteIssuedFoodTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.EUIssuanceRemovedTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.FMCheckBookTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantResponseTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantSurveyTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ReturnedFormulaTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.StateFITranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.SRxContentsTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.StateRxTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.SFIContentsTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.FIFoodItemTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.SFIFoodItemTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ChildInterviewRiskTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.InfantInterviewRiskTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.InterviewPPBFTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.PPBFInterviewRiskTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.AnthroTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ApplicationTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.AppointmentHistoryReadOnlyTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                ' Dataset-level translators take the session id rather than the stfp id and user
                ' names, so they follow the login session.
                translator = New EntityTranslators.BenefitFamilyDatasetTranslator(sessionId)
                ' This dataset translator goes into the same list as the per-entity translators.
                ' RemoveEntityTranslators therefore takes it back together with them, and no
                ' separate list exists for it.
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.BenefitFamilyTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.BFPCContactTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.BFPCDocumentationTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.BFSupplyTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.BloodWorkTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.InterviewInfantTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.InterviewChildTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.BreastfeedingTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.CertificationTerminationTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.CertificationTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.CommentTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.CompletedNtrEdTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.CustomerServiceTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.FamilyAddressTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.FamilyCarePlanTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.FamilyClinicTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.FamilyMemberTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.FamilyReferralTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.FCPNutritionEducationTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                ' Another FITranslator instance is built in RegisterManualFIDatasetTranslators.
                ' Each method reads the login service on its own, so the two instances carry the
                ' same stfp id and user names only if both registrations ran under the same login.
                translator = New EntityTranslators.FITranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.FMAliasTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.IncomeDetermDetailTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.IncomeDetermTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.IncomeFamilyTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.InfantBornTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.MotorVoterTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantBenefitRestrictionTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantCounselingPointTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantCarePlanTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.AdjunctEligibilityTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantHearingTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantIncFamilyTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantPamphletTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantRaceTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantReferralTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantIdentityTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantRetrievalTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantRxTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantRxProdContainerTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.MedicalDocumentationTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantSanctionTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantStatusTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantTypeTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantViolationTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantWaitlistTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.PregnancyTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.RiskHeaderTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                ' The roster translators are built with the stfp id only and receive no user
                ' names.
                translator = New EntityTranslators.ClinicRosterFamilyTranslator(stfpId)
                ' The roster translators get one Guid argument each, so nothing from GetUserNames
                ' is passed to them, unlike the translators around them.
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ClinicRosterMemberTranslator(stfpId)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                ' Like the benefit family dataset translator, the roster dataset translators are
                ' keyed by session id.
                translator = New EntityTranslators.FamilyRosterDatasetTranslator(sessionId)
                ' Both roster dataset translators receive the sessionId read at the top of this
                ' method. It is the same value given to the benefit family dataset translator.
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.MemberRosterDatasetTranslator(sessionId)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.SerializedInventoryItemHistoryTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.BreastPumpTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ProxyEndorserApprovalTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.RiskDetTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantProgramTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.PregnantInterviewRiskTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.InterviewPregnantTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantEBTIssuanceTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ParticipantEBTIssueFoodTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                ' RegisterCertificationSnapshotDatasetTranslators builds a separate
                ' CertificationSnapshotTranslator next to its dataset translator. The type can
                ' therefore have two registered instances at once, each removable only through the
                ' list that holds it.
                translator = New EntityTranslators.CertificationSnapshotTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ResidencyTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.EBTUndistributedFoodTranslator(stfpId, usernames)
                translators.Add(translator)
                ' This is the last registration. Any translator added after it still needs its Add
                ' and its registration call inside the With block, before End With, because the
                ' leading-dot call resolves to _translator only within that block.
                .RegisterEntityTranslator(translator)
            End With

            ' The list holds the registered instances in registration order.
            Return translators

        End Function

        ''' <summary>
        ''' Removes exactly the instances in the list. Those are the objects returned by
        ''' RegisterEntityTranslators, not other translators of the same types. An empty list
        ''' removes nothing.
        ''' </summary>
        Private Sub RemoveEntityTranslators(ByVal translators As List(Of IEntityTranslator))

            ' For Each over a list that is Nothing throws a NullReferenceException, so the caller
            ' must pass the list that registration returned. The list itself is not modified, and
            ' it still holds every instance after the loop ends.
            For Each translator As IEntityTranslator In translators
                ' Instances are removed in list order, which is registration order. If one removal
                ' throws, the loop stops there, and every entry after it stays registered.
                _translator.RemoveEntityTranslator(translator)
            Next

        End Sub

        ''' <summary>
        ''' Registers a smaller set of translators for the EBT card dataset. A dataset translator
        ''' built with the session id comes first, followed by the card, transaction, adjustment and
        ''' issuance translators it works with. All of them are new instances. Removing this list
        ''' leaves any instances that RegisterEntityTranslators registered in place, and the reverse
        ''' also holds.
        ''' </summary>
        Private Function RegisterEBTCardDatasetTranslators() As List(Of IEntityTranslator)
            ' Like the main registration, this lookup passes True, so a missing login service
            ' raises an exception rather than yielding Nothing. The login values are read again
            ' here, so they may differ from the ones used for the main set if the login changed
            ' between the two calls.
            Dim loginService = _rootWorkItem.Services.Get(Of LoginController.Interface.Services.ILoginService)(True)
            Dim stfpId As Guid = loginService.GetStfpID()
            Dim usernames = loginService.GetUserNames()
            ' Each call makes a new list. Calling this method twice registers two independent sets
            ' of instances, and each returned list removes only its own set.
            Dim translators As New List(Of IEntityTranslator)
            With _translator
                ' The session id is read directly at construction here, not held in a local, so it
                ' reflects the login service at the moment of this call.
                Dim translator As IEntityTranslator = New ClinicServicesDataModule.EntityTranslators.EBTCardDataSetTranslator(loginService.GetSessionID())
                ' The dataset translator is listed and registered first. It is therefore also the
                ' first instance that RemoveEBTCardDatasetTranslators removes.
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EBTCardTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EBTCardTransactionTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                ' Every unqualified translator name in this method resolves through the same
                ' Imports as in RegisterEntityTranslators.
                translator = New EBTAdjustmentTransactionTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EBTAdjustmentFoodTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New ARFD4Translator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New ARFE2Translator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                ' The five issuance and issued food translators follow the same relative order
                ' here as in RegisterEntityTranslators: issuance, unique, remote, issued food,
                ' remote issued food.
                translator = New EBTIssuanceTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EBTUniqueIssuanceTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EBTRemoteIssuanceTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EBTIssuedFoodTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EBTRemoteIssuedFoodTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
            End With
            ' The list returns in registration order, starting with the dataset translator. It is
            ' meant to be passed unchanged to RemoveEBTCardDatasetTranslators.
            Return translators
        End Function

        ''' <summary>
        ''' Takes the list returned by RegisterEBTCardDatasetTranslators and removes only those
        ''' instances.
        ''' </summary>
        Private Sub RemoveEBTCardDatasetTranslators(ByVal translators As List(Of IEntityTranslator))
            ' A list that is Nothing makes this loop throw. An empty list removes nothing, and the
            ' list is left as it was.
            For Each translator As IEntityTranslator In translators
                ' Removal follows the list's order. An exception from one removal stops the loop
                ' and leaves the remaining instances registered.
                _translator.RemoveEntityTranslator(translator)
            Next
        End Sub

        ''' <summary>
        ''' Registers the manual food instrument dataset translator with the FI, product container,
        ''' peer group price and grouping translators. ProductContainerTranslator is registered only
        ''' here, not in RegisterEntityTranslators.
        ''' </summary>
        Private Function RegisterManualFIDatasetTranslators() As List(Of IEntityTranslator)
            ' The login values are read anew on every call. A manual FI registration made after a
            ' login change carries the new stfp id and user names, while any earlier registration
            ' keeps the old ones.
            Dim loginService = _rootWorkItem.Services.Get(Of LoginController.Interface.Services.ILoginService)(True)
            Dim stfpId As Guid = loginService.GetStfpID()
            Dim usernames = loginService.GetUserNames()
            Dim translators As New List(Of IEntityTranslator)
            With _translator
                ' The manual FI dataset translator gets the session id current at this call and
                ' takes index 0 of the returned list, ahead of the four entity translators
                ' registered with it.
                Dim translator As IEntityTranslator = New ClinicServicesDataModule.EntityTranslators.ManualFIDataSetTranslator(loginService.GetSessionID())
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                ' This FITranslator is a separate instance from the one in
                ' RegisterEntityTranslators, so removing this list does not affect that one.
                translator = New EntityTranslators.FITranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.ProductContainerTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                ' These last two types also appear in RegisterEntityTranslators. They are built
                ' again here so that this list owns instances it can remove on its own.
                translator = New EntityTranslators.FIPeerGroupPriceTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                translator = New EntityTranslators.MFIGroupingTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
            End With
            ' The returned list always holds five instances, with the dataset translator first.
            Return translators
        End Function

        ''' <summary>
        ''' Takes the list returned by RegisterManualFIDatasetTranslators and removes only those
        ''' instances.
        ''' </summary>
        Private Sub RemoveManualFIDatasetTranslators(ByVal translators As List(Of IEntityTranslator))
            ' This loop walks the manual FI list in registration order. A list that is Nothing
            ' throws, and an empty one removes nothing.
            For Each translator As IEntityTranslator In translators
                ' If one removal throws, the loop stops and the later instances in the list stay
                ' registered.
                _translator.RemoveEntityTranslator(translator)
            Next

        End Sub
        ''' <summary>
        ''' Registers the certification snapshot dataset translator together with its snapshot
        ''' translator. Both are separate instances from the snapshot translator registered in
        ''' RegisterEntityTranslators.
        ''' </summary>
        Private Function RegisterCertificationSnapshotDatasetTranslators() As List(Of IEntityTranslator)
            ' The login service lookup is repeated here with True, so a missing service raises an
            ' exception before any translator is built or registered.
            Dim loginService = _rootWorkItem.Services.Get(Of LoginController.Interface.Services.ILoginService)(True)
            Dim stfpId As Guid = loginService.GetStfpID()
            Dim usernames = loginService.GetUserNames()
            Dim translators As New List(Of IEntityTranslator)
            With _translator
                ' The session id is taken from the login service at the moment of this call and
                ' given only to the dataset translator.
                Dim translator As IEntityTranslator = New ClinicServicesDataModule.EntityTranslators.CertificationSnapshotDataSetTranslator(loginService.GetSessionID())
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
                ' This snapshot translator receives the stfp id and user names read at the top of
                ' this method, not those used by RegisterEntityTranslators.
                translator = New EntityTranslators.CertificationSnapshotTranslator(stfpId, usernames)
                translators.Add(translator)
                .RegisterEntityTranslator(translator)
            End With
            ' The returned list always holds exactly two instances: the dataset translator at
            ' index 0 and the snapshot translator at index 1.
            Return translators
        End Function

        ''' <summary>
        ''' Takes the list returned by RegisterCertificationSnapshotDatasetTranslators and removes
        ''' only those instances.
        ''' </summary>
        Private Sub RemoveCertificationSnapshotDatasetTranslators(ByVal translators As List(Of IEntityTranslator))
            ' This loop removes both instances in order. A list that is Nothing throws before
            ' anything is removed.
            For Each translator As IEntityTranslator In translators
                ' If removing the dataset translator throws, the snapshot translator after it
                ' stays registered.
                _translator.RemoveEntityTranslator(translator)
            Next

        End Sub
#End Region
#Region "System Parameters"
        ''' <summary>
        ''' Reads site settings into the private flags and the label. It has to run before anything
        ''' reads those fields, because until then every flag is False and the label is Nothing.
        ''' Calling it again re-reads every setting, but a flag whose setting has since gone blank
        ''' keeps its old value.
        ''' </summary>
        Private Sub GatherSystemParameters()
            ' This lookup does not pass True, unlike the login service lookups above. The code
            ' assumes the system parameter service is registered in the root work item, because
            ' the calls below dereference it directly.
            Dim systemParameterService = _rootWorkItem.Services.Get(Of SystemParameterController.Interface.Services.ISystemParameterService)()
            ' All five flag parameters are fetched into locals before any field changes. Each one
            ' is later read through CharacterValue, so every key must resolve to an object, or the
            ' method throws partway. The label and the flags handled before the failing key are
            ' then already updated.
            Dim isEbtSp As SystemParameterController.Interface.BusinessEntities.cSystemParameter = systemParameterService.GetSystemParameter("System.FoodBenefitDeliveryMethod")
            ' This key feeds only _isOnlineEBTState. "Online" yields True, and any other non-blank
            ' text, such as "Offline", yields False.
            Dim isOnlineEBtSP As SystemParameterController.Interface.BusinessEntities.cSystemParameter = systemParameterService.GetSystemParameter("EBT.EBTDeliveryMethod")
            ' This key feeds only _isFarmersMarketState, compared against "YES" below.
            Dim isFarmersMarketSP As SystemParameterController.Interface.BusinessEntities.cSystemParameter = systemParameterService.GetSystemParameter("ClinicServices.UseFarmersMarket")
            ' This key feeds only _allowProration, compared against "YES" below.
            Dim allowProrationSP As SystemParameterController.Interface.BusinessEntities.cSystemParameter = systemParameterService.GetSystemParameter("FI.ProrateAllowed")
            ' This key feeds only _isBFPanelActive, which is the last flag set in this method.
            Dim enableBFPanelSP As SystemParameterController.Interface.BusinessEntities.cSystemParameter = systemParameterService.GetSystemParameter("ClinicServices.BreastfeedingPanel")
            ' The label is copied as stored, with no blank check, unlike the flags below. A blank
            ' or Nothing value reaches callers unchanged. This line requires GetSystemParameter to
            ' return an object for the key; otherwise reading CharacterValue throws.
            _headOfHouseholdLabel = systemParameterService.GetSystemParameter("ClinicServices.HeadofHouseholdLabelToUse").CharacterValue
            ' Each flag changes only when its parameter holds non-blank text. A blank or
            ' whitespace value leaves the field as it was: False if this method has not set it
            ' before, otherwise the earlier result. For example, "EBT" sets _isEBTState to True,
            ' "Paper" sets it to False, and "  " leaves it unchanged.
            If Not String.IsNullOrWhiteSpace(isEbtSp.CharacterValue) Then
                ' IsEqual comes from the imported WICExtensions. Its result is assigned directly,
                ' so a non-blank value that does not match "EBT" turns the flag False even if an
                ' earlier call had set it True.
                _isEBTState = isEbtSp.CharacterValue.IsEqual("EBT")
            End If
            ' Delivery method and benefit delivery are read from separate keys. This flag does not
            ' depend on _isEBTState.
            If Not String.IsNullOrWhiteSpace(isOnlineEBtSP.CharacterValue) Then
                ' For example, "Online" sets _isOnlineEBTState to True while _isEBTState may still
                ' be False from its own key. The two flags are never checked against each other
                ' here.
                _isOnlineEBTState = isOnlineEBtSP.CharacterValue.IsEqual("Online")
            End If
            If Not String.IsNullOrWhiteSpace(isFarmersMarketSP.CharacterValue) Then
                ' "YES" sets _isFarmersMarketState to True, "NO" sets it to False, and an empty
                ' value leaves whatever an earlier call stored.
                _isFarmersMarketState = isFarmersMarketSP.CharacterValue.IsEqual("YES")
            End If
            If Not String.IsNullOrWhiteSpace(allowProrationSP.CharacterValue) Then
                ' "YES" sets _allowProration to True. Any other non-blank value, for instance
                ' "NO", sets it to False.
                _allowProration = allowProrationSP.CharacterValue.IsEqual("YES")
            End If
            If Not String.IsNullOrWhiteSpace(enableBFPanelSP.CharacterValue) Then
                ' If enableBFPanelSP is Nothing, reading CharacterValue here throws. By then the
                ' label and the other four flags have already been written, so the fields are left
                ' partly refreshed.
                _isBFPanelActive = enableBFPanelSP.CharacterValue.IsEqual("YES")
            End If
        End Sub
#End Region

    End Class

End Namespace
