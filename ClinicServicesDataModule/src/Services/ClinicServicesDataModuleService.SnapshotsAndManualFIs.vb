' Works out gestation weeks and premature flags on anthropometric records, and moves waiting-list
' updates, BFPC assignments, certification snapshots, manual FIs, available benefits and statewide
' lists between the client entities and the clinic service. Every service call is wrapped the same
' way: the needed translators are registered on the shared _translator, the data is translated to
' or from the service form, and the translators are removed. The certification snapshot loaders
' store their result in _certificationSnapshotDatasetEntity, which SaveCertificationSnapshot later
' sends back. SaveManualFIs, after a save, reloads the benefit family and raises
' BenefitFamilyDatasetEntityRefreshed. Option Strict Off allows the implicit conversions of
' OriginalValues entries used below.
Option Strict Off

Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicProxyService
Imports TALMEBEX.ClinicServicesDataModule.EntityTranslators
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.Infrastructure.Library
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports StatewideListDataSetEntity = TALMEBEX.Services.ClinicServices.BusinessObjects.StatewideListDataSetEntity
Imports Newtonsoft.Json
Imports TALMEBEX.Infrastructure.Interface.BenefitMatrix

Namespace Services
    Partial Public Class ClinicServicesDataModuleService
        Implements IClinicServicesDataModuleService, IDisposable

#Region "Fields"
#End Region


        ''' <summary>
        ''' Sets WeeksGestationNr, PrematureIn and the 142a/142b flags on the anthro from the
        ''' participant's pregnancy records, unless the user's stored values can be kept.
        ''' </summary>
        Public Sub DeterminePremature(participant As cParticipant, anthro As cAnthro) Implements IClinicServicesDataModuleService.DeterminePremature
            ' A missing participant or anthro leaves everything unchanged, with no error.
            If anthro Is Nothing OrElse participant Is Nothing Then Exit Sub

            ' Despite its name, this is True when BirthMeasureIn still equals its loaded value,
            ' that is, when the flag has not been changed since loading.
            Dim belowMaturityMeasure As Boolean = anthro.BirthMeasureIn = anthro.OriginalValues(cAnthro.BirthMeasureInProperty.Name)

            ' Both the expected and the actual birth date (the family member's) must match their
            ' loaded values for the stored gestation weeks to be reused.
            Dim dateIsUnchanged As Boolean = (participant.ExpectedBirthDt.NullableDTOConvertAndEquals(participant.OriginalValues(cParticipant.ExpectedBirthDtProperty.Name)) AndAlso _
                participant.BirthDt.NullableDTOConvertAndEquals(participant.FamilyMember.OriginalValues(cParticipant.BirthDtProperty.Name)))

            ' With the birth measure flag off, gestation weeks and PrematureIn are cleared, while
            ' PrematureIn142a and PrematureIn142b keep whatever they held.
            If anthro.BirthMeasureIn = False Then
                anthro.PrematureIn = Nothing
                anthro.WeeksGestationNr = Nothing
            Else
                ' Picks this participant's most recently inserted pregnancy with an infant born on
                ' or before the anthro date, going by either BirthDt or OrigCondBirthDt. Both
                ' dates must be set for the infant to count. CollectedDt must have a value here.
                Dim mostRecentPregnancy As cPregnancy = (From part In BenefitFamily.CurrentParticipants
                                                              Where part.FMem_ID = participant.FMem_ID
                                                              From preg In part.cPregnancyList
                                                              From infBorn In preg.cInfantBornList
                                                              Where ((Not infBorn.BirthDt Is Nothing) AndAlso (Not infBorn.OrigCondBirthDt Is Nothing) AndAlso (infBorn.BirthDt.Value.Date <= anthro.CollectedDt.Value.Date OrElse infBorn.OrigCondBirthDt.Value.Date <= anthro.CollectedDt.Value.Date))
                                                              Order By preg.InsertDt Descending
                                                              Select preg Distinct).FirstOrDefault()

                If dateIsUnchanged AndAlso Not anthro.isNew Then
                    'If the anthro record is not new and the birthdate has not changed we have to check to see if we can reset the WeekAtGestationNr based on the fact that they deleted their most recent pregancy.
                    If belowMaturityMeasure Then
                        ' The flag and both birth dates are unchanged on an existing record, so
                        ' the stored weeks are put back and no recalculation happens.
                        anthro.WeeksGestationNr = anthro.OriginalValues(cAnthro.WeeksGestationNrProperty.Name)
                    Else
                        ' The flag changed, so the weeks are recalculated from the most recent
                        ' qualifying pregnancy. When none was found, Nothing is passed and
                        ' CalcWksGestBasedOnPregRecord decides the result.
                        If Not mostRecentPregnancy Is Nothing Then
                            anthro.WeeksGestationNr = participant.CalcWksGestBasedOnPregRecord(mostRecentPregnancy)
                        Else
                            anthro.WeeksGestationNr = participant.CalcWksGestBasedOnPregRecord(Nothing)
                        End If
                    End If
                Else
                    ' A new record or a changed birth date always triggers recalculation, with the
                    ' same pregnancy-or-Nothing choice as above.
                    If Not mostRecentPregnancy Is Nothing Then
                        anthro.WeeksGestationNr = participant.CalcWksGestBasedOnPregRecord(mostRecentPregnancy)
                    Else
                        anthro.WeeksGestationNr = participant.CalcWksGestBasedOnPregRecord(Nothing)
                    End If
                End If

                Dim effectiveWeekAtGestationNr As Decimal
                ' A diagnosed value overrides the calculated weeks for all three flags.
                If Not anthro.DiagnosedWeeksGestationNr Is Nothing Then
                    effectiveWeekAtGestationNr = anthro.DiagnosedWeeksGestationNr
                Else
                    effectiveWeekAtGestationNr = anthro.WeeksGestationNr
                End If
                ' Examples: 36 weeks gives PrematureIn and 142a True and 142b False; 38 weeks
                ' gives 142b True and the others False; 39 or more gives all three False.
                anthro.PrematureIn = effectiveWeekAtGestationNr < 37

                anthro.PrematureIn142a = effectiveWeekAtGestationNr < 37
                anthro.PrematureIn142b = (effectiveWeekAtGestationNr >= 37 AndAlso effectiveWeekAtGestationNr < 39)
            End If
        End Sub


        ''' <summary>
        ''' Translates each client waiting-list entry into its service form, then sends the whole
        ''' list in one call along with the logged-in staff member's ID.
        ''' </summary>
        Public Sub WaitingListUpdate(waitingListUpdates As List(Of cWaitingListUpdateParticipant)) Implements IClinicServicesDataModuleService.WaitingListUpdate

            Dim loginService = _rootWorkItem.Services.Get(Of ILoginService)(True)

            Dim updateParticipants As New List(Of TALMEBEX.Services.ClinicServices.BusinessObjects.WaitingListUpdateParticipant)

            ' The translator gets the session ID and must be registered before Translate is
            ' called, because Translate looks it up.
            _translator.RegisterEntityTranslator(New WaitingListUpdateParticipantTranslator(loginService.GetSessionID()))
            For Each participant In waitingListUpdates
                updateParticipants.Add(_translator.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.WaitingListUpdateParticipant)(participant))
            Next

            ' Nothing is sent until every entry has been translated, so an empty input list goes
            ' out as one call with an empty list.
            _service.WaitingListUpdate(updateParticipants, loginService.GetStfpID)
            _translator.RemoveEntityTranslator(New WaitingListUpdateParticipantTranslator)
        End Sub

        ''' <summary>
        ''' Follows the same register, translate each, send once, unregister steps as
        ''' WaitingListUpdate, but for breastfeeding peer counselor assignments.
        ''' </summary>
        Public Sub BFPCAssignment(BFPCAssignments As List(Of cBFPCAssignment)) Implements IClinicServicesDataModuleService.BFPCAssignment
            Dim loginService = _rootWorkItem.Services.Get(Of ILoginService)(True)

            Dim assignments As New List(Of TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCAssignment)

            _translator.RegisterEntityTranslator(New BFPCAssignmentTranslator(loginService.GetSessionID()))
            For Each assignment In BFPCAssignments
                assignments.Add(_translator.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCAssignment)(assignment))
            Next

            _service.BFPCAssignment(assignments, loginService.GetStfpID)
            _translator.RemoveEntityTranslator(New BFPCAssignmentTranslator)
        End Sub


        ''' <summary>
        ''' Only refreshes _certificationSnapshotDatasetEntity and returns nothing, so callers read
        ''' the snapshots from that field, and a later SaveCertificationSnapshot persists any edits.
        ''' </summary>
        Public Sub GetCertificationSnapshotByFamilyMemberId(familyMemberId As System.Guid) Implements IClinicServicesDataModuleService.GetCertificationSnapshotByFamilyMemberId
            Dim translators As List(Of IEntityTranslator) = RegisterCertificationSnapshotDatasetTranslators()
            Dim ds As CertificationSnapshotDataSetEntity = _service.GetCertificationSnapshotByFamilyMemberId(familyMemberId)
            _certificationSnapshotDatasetEntity = _translator.Translate(Of cCertificationSnapshotDataSetEntity)(ds)
            RemoveCertificationSnapshotDatasetTranslators(translators)
        End Sub

        ''' <summary>
        ''' Loads the same data as the other overload, overwriting the shared field as a side
        ''' effect, then returns the snapshot whose start date matches the certification's.
        ''' </summary>
        Public Function GetCertificationSnapshotByFamilyMemberId(familyMemberId As System.Guid, cert As cCertification) As cCertificationSnapshot Implements IClinicServicesDataModuleService.GetCertificationSnapshotByFamilyMemberId
            Dim translators As List(Of IEntityTranslator) = RegisterCertificationSnapshotDatasetTranslators()
            Dim ds As CertificationSnapshotDataSetEntity = _service.GetCertificationSnapshotByFamilyMemberId(familyMemberId)
            _certificationSnapshotDatasetEntity = _translator.Translate(Of cCertificationSnapshotDataSetEntity)(ds)
            RemoveCertificationSnapshotDatasetTranslators(translators)

            Dim certSnapshotDto As cCertificationSnapshot = Nothing
            If Not _certificationSnapshotDatasetEntity Is Nothing Then
                ' Goes through the snapshots in list order, and the first match wins. If there is
                ' no dataset or no match, the function returns Nothing.
                For Each snapshotDto As cCertificationSnapshot In _certificationSnapshotDatasetEntity.cCertificationSnapshotList

                    If snapshotDto.CertificationStartDt.HasValue Then
                        Dim CertificationStartDate As DateTimeOffset = snapshotDto.CertificationStartDt.Value

                        ' Snapshots with a minimum-value start date or no application type code
                        ' are skipped, even when their start date would match.
                        If Not (CertificationStartDate.Date.Equals(Date.MinValue) OrElse snapshotDto.ApplicationTypeCd Is Nothing) Then
                            ' DateTimeOffset.Equals compares instants, so two values with the same
                            ' UTC time but different offsets still count as equal.
                            If CertificationStartDate.Equals(cert.StartDt) Then
                                certSnapshotDto = snapshotDto
                                Exit For
                            End If
                        End If
                    End If

                Next
            End If
            Return certSnapshotDto
        End Function

        ''' <summary>
        ''' Returns the translated manual FIs straight to the caller. Unlike the snapshot loader, it
        ''' does not set _manualFIDataSetEntity, which SaveManualFIs reads.
        ''' </summary>
        Public Function GetManualFIsByFINumbers(FINumbers As String) As cManualFIDataSetEntity Implements IClinicServicesDataModuleService.GetManualFIsByFINumbers
            Dim translators As List(Of IEntityTranslator) = RegisterManualFIDatasetTranslators()
            Dim ds As ManualFIDataSetEntity = _service.GetManualFIByFINumbers(FINumbers)
            Dim manualFIDatasetEntity As cManualFIDataSetEntity = _translator.Translate(Of cManualFIDataSetEntity)(ds)
            RemoveManualFIDatasetTranslators(translators)
            Return manualFIDatasetEntity
        End Function

        ''' <summary>
        ''' LA_ID, clinicID, stfpID and the economic unit number go to the service unchanged. The
        ''' translators, however, are built from the logged-in staff ID and the user name list, not
        ''' from the stfpID argument.
        ''' </summary>
        Public Function GetBenefitsAvailable(LA_ID As System.Nullable(Of System.Guid), clinicID As System.Nullable(Of System.Guid), stfpID As System.Nullable(Of System.Guid), economicUnitNumber As String) As cBenefitsAvailableDataSetEntity Implements IClinicServicesDataModuleService.GetBenefitsAvailable


            Dim loginService = _rootWorkItem.Services.Get(Of ILoginService)(True)
            Dim currentStfpID As Guid = loginService.GetStfpID()
            Dim userNames = loginService.GetUserNames

            With _translator
                ' The dataset translator and the row translator are both needed, because
                ' translating the dataset also translates its rows.
                .RegisterEntityTranslator(New BenefitsAvailableDataSetTranslator(loginService.GetSessionID()))
                .RegisterEntityTranslator(New BenefitsAvailableTranslator(currentStfpID, userNames))
            End With

            Dim ds As TALMEBEX.Services.ClinicServices.BusinessObjects.BenefitsAvailableDataSetEntity = _service.GetBenefitsAvailable(LA_ID, clinicID, stfpID, economicUnitNumber)
            Dim benefitsAvailableDataset As cBenefitsAvailableDataSetEntity = _translator.Translate(Of cBenefitsAvailableDataSetEntity)(ds)

            With _translator
                .RemoveEntityTranslator(New BenefitsAvailableDataSetTranslator())
                .RemoveEntityTranslator(New BenefitsAvailableTranslator())
            End With

            Return benefitsAvailableDataset
        End Function

        ''' <summary>
        ''' Registers the dataset and row translators, fetches the statewide list for the given
        ''' family member number, translates it, and removes the translators in reverse order.
        ''' </summary>
        Public Function GetStatewideListByFFMemberId(FFMemberId As Integer) As cStatewideListDataSetEntity Implements IClinicServicesDataModuleService.GetStatewideListByFFMemberId
            Dim loginService = _rootWorkItem.Services.Get(Of ILoginService)(True)

            Dim userNames = loginService.GetUserNames
            _translator.RegisterEntityTranslator(New StatewideListDataSetTranslator(loginService.GetSessionID()))
            _translator.RegisterEntityTranslator(New StatewideListTranslator(loginService.GetStfpID, userNames))
            Dim ds As StatewideListDataSetEntity = _service.GetStatewideListByFFMemberId(FFMemberId)
            Dim statewideListDataset As cStatewideListDataSetEntity = _translator.Translate(Of cStatewideListDataSetEntity)(ds)
            _translator.RemoveEntityTranslator(New StatewideListTranslator())
            _translator.RemoveEntityTranslator(New StatewideListDataSetTranslator())

            Return statewideListDataset
        End Function

        ''' <summary>
        ''' Passes straight through to the service with no translation and no translator
        ''' registration.
        ''' </summary>
        Public Sub UpdateAppointmentForTodayToSeen(benefitFamilyId As System.Guid, stfpID As System.Nullable(Of System.Guid)) Implements IClinicServicesDataModuleService.UpdateAppointmentForTodayToSeen
            _service.UpdateAppointmentForTodayToSeen(benefitFamilyId, stfpID)
        End Sub

        ''' <summary>
        ''' Sends the stored certification snapshots only when a dataset is loaded and
        ''' RemoveUnchanged returns False. A True result skips the save.
        ''' </summary>
        Private Sub SaveCertificationSnapshot()
            If Not _certificationSnapshotDatasetEntity Is Nothing AndAlso Not _certificationSnapshotDatasetEntity.RemoveUnchanged() Then
                Dim translators As List(Of IEntityTranslator) = RegisterCertificationSnapshotDatasetTranslators()
                Dim ds As CertificationSnapshotDataSetEntity = _translator.Translate(Of CertificationSnapshotDataSetEntity)(_certificationSnapshotDatasetEntity)
                ds = _service.SaveCertificationSnapshot(ds)
                ' The dataset returned by the service replaces the stored one, so values set on
                ' the server side are seen by later reads and saves.
                _certificationSnapshotDatasetEntity = _translator.Translate(Of cCertificationSnapshotDataSetEntity)(ds)
                RemoveCertificationSnapshotDatasetTranslators(translators)
            End If
        End Sub

        ''' <summary>
        ''' Saves the manual FI changes with the same guard as SaveCertificationSnapshot, then
        ''' reloads the whole benefit family, since the FI update can change data held there.
        ''' </summary>
        Private Sub SaveManualFIs()
            If Not _manualFIDataSetEntity Is Nothing AndAlso Not _manualFIDataSetEntity.RemoveUnchanged() Then
                Dim translators As List(Of IEntityTranslator) = RegisterManualFIDatasetTranslators()
                ' The manual FI translators are removed before the benefit family translators are
                ' registered, so the two sets are never registered together.
                Dim ds As ManualFIDataSetEntity = _translator.Translate(Of ManualFIDataSetEntity)(_manualFIDataSetEntity)
                _service.ManualFIUpdate(ds)
                RemoveManualFIDatasetTranslators(translators)

                translators = RegisterEntityTranslators()
                ' The reload uses the current BenefitFamily.ID and the EBT and farmers market
                ' state flags, with False for the third argument.
                Dim bfds As BenefitFamilyDatasetEntity = _service.GetBenefitFamilyById(BenefitFamily.ID, _isEBTState, False, _isFarmersMarketState)
                _benefitFamilyDatasetEntity = _translator.Translate(Of cBenefitFamilyDatasetEntity)(bfds)
                ' The data is initialized before the event is raised, so subscribers see the
                ' reloaded family in its prepared state.
                InitializeBenefitFamilyData(False)
                RaiseEvent BenefitFamilyDatasetEntityRefreshed(Me, New EventArgs)
                RemoveEntityTranslators(translators)
            End If

        End Sub

    End Class


End Namespace
