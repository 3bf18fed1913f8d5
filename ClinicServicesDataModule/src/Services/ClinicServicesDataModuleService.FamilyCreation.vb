' Starts a new benefit family and derives prematurity flags for a participant's birth
' measurements. CreateNewBenefitFamily replaces the family, certification snapshot, manual FI and
' EBT card entities, seeds one family with one clinic and English output, then raises
' BenefitFamilyDatasetEntityLoaded. DeterminePremature reads the current family's pregnancies and
' rewrites fields on the participant's BirthAnthro record, either recalculating them or restoring
' their loaded values.
#Region " Imports "

Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Extensions
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject
Imports TALMEBEX.Infrastructure.Library
Imports Newtonsoft.Json
Imports System.Runtime.Versioning
Imports TALMEBEX.Infrastructure.Library.ClinicProxyService

#End Region

Namespace Services
Partial Public Class ClinicServicesDataModuleService
  Implements IDisposable
  Implements IClinicServicesDataModuleService

#Region " Events "

#End Region


#Region " Interface Implementation "

  Public Sub CreateNewBenefitFamily(ByVal familyId As Integer, ByVal laId As Guid, ByVal clinicId As Guid) Implements IClinicServicesDataModuleService.CreateNewBenefitFamily
    _benefitFamilyDatasetEntity = New cBenefitFamilyDatasetEntity
    _certificationSnapshotDatasetEntity = New cCertificationSnapshotDataSetEntity
    _manualFIDataSetEntity = New cManualFIDataSetEntity
    _EBTCardDataSetEntity = New cEBTCardDataSetEntity

    ClearStateData()
    With _benefitFamilyDatasetEntity
      .cBenefitFamilyList.Add(New cBenefitFamily(True, familyId))
      ' Index 0 is the family added on the line above; the clinic link takes its family ID from
      ' BenefitFamily.
      .cBenefitFamilyList(0).cFamilyClinicList.Add(New cFamilyClinic(True, BenefitFamily.ID, clinicId))
      .cBenefitFamilyList(0).OutputLanguageCd = "ENGL"
    End With
    ' Raised only after the family, clinic and language are set, so listeners see a populated
    ' family.
    RaiseEvent BenefitFamilyDatasetEntityLoaded(Me, New EventArgs())
  End Sub

  Public Sub DeterminePremature(ByVal participant As cParticipant) Implements IClinicServicesDataModuleService.DeterminePremature
    ' True only when both the expected and the actual birth date still equal their loaded values;
    ' the birth date belongs to the family member, which keeps its loaded value.
    dim sameDob = NullableDTOConvertAndEquals(participant.ExpectedBirthDt, participant.OriginalValues("ExpectedBirthDt")) AndAlso
                        NullableDTOConvertAndEquals(participant.BirthDt, participant.FamilyMember.OriginalValues("BirthDt"))
    Dim anthroRecord = participant.BirthAnthro
    If anthroRecord IsNot Nothing Then
      ' Equivalent to "dates changed, or record is new"; only then is gestation recalculated,
      ' which is exactly when the else branch below recalculates the flag.
      If (sameDob AndAlso anthroRecord.isNew) OrElse Not sameDob Then
        ' Takes the most recently inserted pregnancy of any current participant that has an
        ' infant-born entry with no referral assign date.
        Dim prelimPreg = (From part In BenefitFamily.CurrentParticipants
                                           From preg In part.cPregnancyList
                                           From infBorn In preg.cInfantBornList
                                         Where infBorn.PtReferralInfantAssignDt Is Nothing
                                         Order By preg.InsertDt Descending
                                         Select preg Distinct).FirstOrDefault

        If prelimPreg IsNot Nothing Then
          anthroRecord.WeeksGestationNr = participant.CalcWksGestBasedOnPregRecord(prelimPreg)
        Else
            anthroRecord.WeeksGestationNr = participant.CalcWksGestBasedOnPregRecord(Nothing)
        End If

      End If

      ' Unchanged dates on an existing record restore the loaded flag and weeks, discarding any
      ' edits to them.
      If sameDob AndAlso Not anthroRecord.isNew Then
        anthroRecord.PrematureIn = DirectCast(anthroRecord.OriginalValues("PrematureIn"), Boolean?)
        anthroRecord.WeeksGestationNr = DirectCast(anthroRecord.OriginalValues("WeeksGestationNr"), Decimal?)
      Else
        ' A diagnosed value takes precedence over the calculated weeks.
        If anthroRecord.DiagnosedWeeksGestationNr.HasValue Then
          anthroRecord.PrematureIn = (anthroRecord.DiagnosedWeeksGestationNr.Value < 37)
        Else
          anthroRecord.PrematureIn = (anthroRecord.WeeksGestationNr.Value < 37)
        End If
      End If

      ' For example, 38 weeks gives PrematureIn142a False and PrematureIn142b True; 36.5 gives
      ' True and False; 39 gives False for both.
      Dim wksgest As Decimal
      If anthroRecord.DiagnosedWeeksGestationNr.HasValue Then
        wksgest = anthroRecord.DiagnosedWeeksGestationNr.Value
      Else
        wksgest = anthroRecord.WeeksGestationNr.Value
      End If
      'Premature 14.2a
      'PrematureIn142a = WeeksGestationNr < 37
      anthroRecord.PrematureIn142a = (wksgest < 37)
      'Premature 14.2b
      'PrematureIn142b = 37<= WeeksGestationNr < 39
      anthroRecord.PrematureIn142b = (wksgest >= 37) AndAlso (wksgest < 39)
    End If
  End Sub

#End Region

End Class
End Namespace
