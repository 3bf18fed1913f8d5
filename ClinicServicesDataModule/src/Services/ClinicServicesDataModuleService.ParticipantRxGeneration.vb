' Builds a participant's prescriptions (Rx) month by month from earlier ones, and copies product
' containers and medical documentation from one Rx onto another. CreateParticipantRxs walks
' forward from a cycle day for the participant's issuance months. For each month it looks up a
' profile through GetParticipantProfile, which forwards to the food rule service. When that
' profile differs from the prior Rx, it builds and verifies a new Rx and weighs it against
' participant.PreviousMilestoneFoodPackageRX before adding it. That milestone property is state
' shared across months: each month resets it, and an added future Rx replaces it. OrderPartEBTIss
' supplies the tie-break sort key for the EBT issuance query.
Imports TALMEBEX.FoodRuleController.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.FoodRuleController.Interface.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports System.Windows.Forms
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports System.Collections.Generic


Namespace Services
Partial Public Class ClinicServicesDataModuleService
    Implements IClinicServicesDataModuleService, IDisposable
#Region " Class variables "

#End Region

    ''' <summary>
    ''' For each container on prevrx, one new container is added to rx for every non-deleted row in
    ''' the first table of rx.RxFoodPackage whose third column equals the container's PCon_ID and
    ''' whose Month text matches OddEvenCd under IsEqual. Two matching rows therefore give two
    ''' copies, and none give none. Each copy gets a fresh ID, rx.ID as its parent, empty staff IDs
    ''' and UTC timestamps. The second half clones prevrx's medical documentation and relinks or
    ''' unlinks the food rows that named the old records.
    ''' </summary>
    Public Sub CopyRXProdContainerMedDoc(rx As cParticipantRX, prevrx As cParticipantRX, copyDocID As Boolean) Implements IClinicServicesDataModuleService.CopyRXProdContainerMedDoc
        For Each prevrxprodcon In prevrx.cParticipantRxProdContainerList
            For Each dr As DataRow In rx.RxFoodPackage.Tables(0).Rows
                If dr.RowState <> DataRowState.Deleted Then
                    ' The column is read by position, not by name, so reordering that table's
                    ' columns changes what is compared here.
                    If dr(2).Equals(prevrxprodcon.PCon_ID) Then
                        If dr("Month").ToString().IsEqual(prevrxprodcon.OddEvenCd) Then
                            Dim rxprdcon As New cParticipantRXProdContainer()
                            rxprdcon.ID = Guid.NewGuid()
                            rxprdcon.PRx_ID = rx.ID
                            rxprdcon.PCon_ID = prevrxprodcon.PCon_ID
                            rxprdcon.MedDoc_ID = prevrxprodcon.MedDoc_ID
                            rxprdcon.OddEvenCd = prevrxprodcon.OddEvenCd
                            rxprdcon.ContainerDuplicationNr = prevrxprodcon.ContainerDuplicationNr
                            rxprdcon.DirectShipIn = prevrxprodcon.DirectShipIn
                            rxprdcon.InsertStfpID = Guid.Empty
                            rxprdcon.InsertDt = Date.UtcNow
                            rxprdcon.ModifyDt = Date.UtcNow
                            rxprdcon.ModifyStfpID = Guid.Empty
                            rx.cParticipantRxProdContainerList.Add(rxprdcon)
                        End If
                    End If
                End If
            Next

        Next


        ' Each clone gets a new ID, so food rows on rx that still carry origMedDocId would point
        ' at a record that rx does not own; the branches below either repoint those rows to the
        ' clone or clear them.
        For Each medDoc In prevrx.cMedicalDocumentationList
            Dim origMedDocId As Guid = CType(Nothing, Guid)
            origMedDocId = medDoc.ID
            Dim newMedDoc As New cMedicalDocumentation()
            newMedDoc.ID = Guid.NewGuid()
            newMedDoc.DocumentationIDNr = medDoc.DocumentationIDNr
            newMedDoc.PRx_ID = rx.ID
            newMedDoc.EffectiveDt = medDoc.EffectiveDt
            newMedDoc.SpclForRenewDt = medDoc.SpclForRenewDt
            ' The date-only part is derived from the source's SpclForRenewDt, not copied from its
            ' SpclForRenewDtDate.
            newMedDoc.SpclForRenewDtDate = medDoc.SpclForRenewDt.GetDateOnly()
            newMedDoc.ReligiousNeedIn = medDoc.ReligiousNeedIn
            newMedDoc.MedicalDocumentationIn = medDoc.MedicalDocumentationIn
            newMedDoc.MedicalDiagCd = medDoc.MedicalDiagCd
            newMedDoc.MedicalDetail = medDoc.MedicalDetail
            newMedDoc.ApprovedByNm = medDoc.ApprovedByNm
            newMedDoc.PrescribingAuthNm = medDoc.PrescribingAuthNm
            newMedDoc.InsertDt = Date.UtcNow
            newMedDoc.InsertStfpID = Guid.Empty
            newMedDoc.ModifyDt = Date.UtcNow
            newMedDoc.ModifyStfpID = Guid.Empty
            rx.cMedicalDocumentationList.Add(newMedDoc)
            ' Rows are touched only when DocumentationIDNr has a value above zero; with Nothing or
            ' zero, rows naming the old record keep its ID.
            If newMedDoc.DocumentationIDNr IsNot Nothing AndAlso newMedDoc.DocumentationIDNr > 0 Then
                ' With copyDocID the link is carried over to the clone. Without it the link is
                ' dropped: MedDocID becomes Guid.Empty and MedDocNr becomes DBNull.
                If copyDocID Then
                    Dim dt As DataTable
                    dt = rx.RxFoodPackage.Tables("FoodItems")
                    For Each dr As DataRow In dt.Rows
                        If dr.RowState <> DataRowState.Deleted Then
                            Dim medDocID As Guid = CType(Nothing, Guid)
                            Dim medDocIDnull = dr("MedDocID")
                            ' A Nothing cell is treated as Guid.Empty, so it matches only when the
                            ' original record's ID is Guid.Empty as well.
                            medDocID = If(medDocIDnull Is Nothing, Guid.Empty, CType(medDocIDnull, Guid))
                            If medDocID = origMedDocId Then
                                dr("MedDocID") = newMedDoc.ID
                                Dim itemid As Guid = CType(Nothing, Guid)
                                Dim itemidnull = dr("ItemID")
                                itemid = If(itemidnull Is Nothing, Guid.Empty, CType(itemidnull, Guid))
                                ' Only the full package also updates the product container found
                                ' for the row's ItemID, keeping the container's MedDoc_ID equal to
                                ' the row's new MedDocID; the two-thirds and one-third packages
                                ' below update rows only.
                                Dim rxprodcon = FindParticipantRXProdContainer(itemid, rx)
                                If rxprodcon IsNot Nothing Then
                                    rxprodcon.MedDoc_ID = newMedDoc.ID
                                End If
                            End If

                        End If
                    Next
                    dt = Nothing
                    ' The two-thirds and one-third packages are optional; each is relinked the
                    ' same way only when it exists.
                    If rx.TwoThirdRxFoodPackage IsNot Nothing Then
                        dt = rx.TwoThirdRxFoodPackage.Tables("FoodItems")
                        For Each dr As DataRow In dt.Rows
                            If dr.RowState <> DataRowState.Deleted Then
                                Dim medDocID As Guid = CType(Nothing, Guid)
                                Dim medDocIDnull = dr("MedDocID")
                                medDocID = If(medDocIDnull Is Nothing, Guid.Empty, CType(medDocIDnull, Guid))
                                If medDocID = origMedDocId Then
                                    dr("MedDocID") = newMedDoc.ID
                                End If
                            End If
                        Next
                    End If
                    dt = Nothing
                    If rx.OneThirdRxFoodPackage IsNot Nothing Then
                        dt = rx.OneThirdRxFoodPackage.Tables("FoodItems")
                        For Each dr As DataRow In dt.Rows
                            If dr.RowState <> DataRowState.Deleted Then
                                Dim medDocID As Guid = CType(Nothing, Guid)
                                Dim medDocIDnull = dr("MedDocID")
                                medDocID = If(medDocIDnull Is Nothing, Guid.Empty, CType(medDocIDnull, Guid))
                                If medDocID = origMedDocId Then
                                    dr("MedDocID") = newMedDoc.ID
                                End If
                            End If
                        Next
                    End If
                Else
                    ' This branch does not relink; it removes the documentation link from every
                    ' package, so those rows end up tied to no record.
                    Dim dt As DataTable
                    dt = rx.RxFoodPackage.Tables("FoodItems")
                    For Each dr As DataRow In dt.Rows
                        If dr.RowState <> DataRowState.Deleted Then
                            Dim medDocID As Guid = CType(Nothing, Guid)
                            Dim medDocIDnull = dr("MedDocID")
                            medDocID = If(medDocIDnull Is Nothing, Guid.Empty, CType(medDocIDnull, Guid))
                            ' The comparison uses medDoc.ID, the same value held in origMedDocId.
                            If medDocID = medDoc.ID Then
                                dr("MedDocID") = Guid.Empty
                                dr("MedDocNr") = DBNull.Value
                                Dim itemid As Guid = CType(Nothing, Guid)
                                Dim itemidnull = dr("ItemID")
                                itemid = If(itemidnull Is Nothing, Guid.Empty, CType(itemidnull, Guid))
                                Dim rxprodcon = FindParticipantRXProdContainer(itemid, rx)
                                If rxprodcon IsNot Nothing Then
                                    ' The container found through the row's ItemID loses its
                                    ' documentation link as well, matching the cleared row.
                                    rxprodcon.MedDoc_ID = Nothing
                                End If
                            End If
                        End If
                    Next
                    dt = Nothing
                    If rx.TwoThirdRxFoodPackage IsNot Nothing Then
                        dt = rx.TwoThirdRxFoodPackage.Tables("FoodItems")
                        For Each dr As DataRow In dt.Rows
                            If dr.RowState <> DataRowState.Deleted Then
                                Dim medDocID As Guid = CType(Nothing, Guid)
                                Dim medDocIDnull = dr("MedDocID")
                                medDocID = If(medDocIDnull Is Nothing, Guid.Empty, CType(medDocIDnull, Guid))
                                If medDocID = medDoc.ID Then
                                    dr("MedDocID") = Guid.Empty
                                    dr("MedDocNr") = DBNull.Value
                                End If
                            End If
                        Next
                    End If
                    dt = Nothing
                    If rx.OneThirdRxFoodPackage IsNot Nothing Then
                        dt = rx.OneThirdRxFoodPackage.Tables("FoodItems")
                        For Each dr As DataRow In dt.Rows
                            If dr.RowState <> DataRowState.Deleted Then
                                Dim medDocID As Guid = CType(Nothing, Guid)
                                Dim medDocIDnull = dr("MedDocID")
                                medDocID = If(medDocIDnull Is Nothing, Guid.Empty, CType(medDocIDnull, Guid))
                                If medDocID = medDoc.ID Then
                                    dr("MedDocID") = Guid.Empty
                                    dr("MedDocNr") = DBNull.Value
                                End If
                            End If
                        Next
                    End If
                End If
            End If

        Next

    End Sub


    ''' <summary>
    ''' Fetches IFoodRuleService from the root work item on every call and passes all arguments
    ''' through unchanged. CreateParticipantRxs passes an age in months for the "I" and "C"
    ''' categories when a birth date is known, and Nothing otherwise.
    ''' </summary>
    Public Function GetParticipantProfile(ByVal type As System.String, _
                                            ByVal bfLevel As System.String, _
                                            ByVal specialDiet As System.Boolean, _
                                            ByVal multiples As System.Boolean, _
                                            ByVal age As Nullable(Of Byte)) As cPProfileReadOnly Implements IClinicServicesDataModuleService.GetParticipantProfile
        Dim ser As IFoodRuleService = _rootWorkItem.Services.Get(Of IFoodRuleService)(True)
        Return ser.GetParticipantProfile(type, bfLevel, specialDiet, multiples, age)
    End Function
    ''' <summary>
    ''' Uses the class's ProfileFallbackNeeded value as the profile fallback flag for verification.
    ''' </summary>
    Private Function CreateParticipantRxs(ByVal participant As cParticipant, _
                                          ByVal calendarCycle As Boolean, _
                                          ByVal isFI As Boolean, _
                                          ByVal doExtraMonth As Boolean) As Dictionary(Of Date, Boolean)
        Return Me.CreateParticipantRxs(participant, calendarCycle, isFI, doExtraMonth, Me.ProfileFallbackNeeded)
    End Function

    ''' <summary>
    ''' Returns the effective begin date of each Rx it adds, mapped to that Rx's VerifiedIn flag.
    ''' The result is empty when the participant has no Rx at all, or when no month qualifies.
    ''' Dictionary.Add throws if two added Rxs share a begin date. New Rxs are added to
    ''' participant.cParticipantRXList as a side effect.
    ''' </summary>
    Private Function CreateParticipantRxs(ByVal participant As cParticipant, _
                                         ByVal calendarCycle As Boolean, _
                                         ByVal isFI As Boolean, _
                                         ByVal doExtraMonth As Boolean, _
                                          ByVal useProfileFallback As Boolean) As Dictionary(Of Date, Boolean)
        Dim prevDic As New Dictionary(Of Date, Boolean)
        If participant.cParticipantRXList.Count > 0 Then
            ' The number of monthly windows to process; it may grow by one below.
            Dim cycle As Short = participant.FIIssuanceMonths
            'default to the first of the current month
            Dim cycleDay As Short = 1
            If Not calendarCycle Then
                ' With a floating cycle the family's floating day is used, and 0 falls back to
                ' today's day of the month.
                cycleDay = BenefitFamily.FamilyFloatingDayToUse
                If cycleDay = 0 Then
                    cycleDay = CShort(Date.Today.Day)
                End If
            End If

            ' A cycleDay past the end of the current month is moved back to the month's last day,
            ' for example 31 becomes 30 in April.
            Dim mydt As Date = New Date(Now.Year, Now.Month, Math.Min(cycleDay, Date.DaysInMonth(Now.Year, Now.Month)))
            ' One extra month is processed when benefits were already received in the current
            ' window, or when the caller forces it. For example, a cycle of 3 starting on the 15th
            ' of April processes April, May, June and July windows.
            If participant.HasReceivedBenefits(mydt, mydt.AddMonths(1).AddDays(-1), isFI, True) OrElse doExtraMonth Then
                cycle = CShort(cycle + 1) 'we need to pick up the extra month in the next FY
            End If
            ' Each window runs from mydt to one day short of a month later, for example 10 March
            ' to 9 April.
            For i As Short = 0 To (cycle - 1) Step 1
                Dim endDate As Date = mydt.AddMonths(1).AddDays(-1)
                Dim prevRx As cParticipantRX = participant.GetPreviousRxMarkedNoUpdate(mydt)
                ' A month with no prior Rx, a locked one or an unverified one yields nothing, but
                ' the loop still advances to the next month.
                If prevRx IsNot Nothing AndAlso Not prevRx.LockUseofPkgIn AndAlso prevRx.VerifiedIn Then
                    Dim iDt As Date = mydt
                    Dim existingrx As cParticipantRX = participant.GetParticipantRxWithin(mydt, endDate)
                    If existingrx IsNot Nothing Then

                        ' An Rx already inside this window becomes the milestone compared against
                        ' later; with none, the milestone is cleared, and a new Rx for this month
                        ' is added without comparison.
                        participant.PreviousMilestoneFoodPackageRX = existingrx

                    Else
                        participant.PreviousMilestoneFoodPackageRX = Nothing
                    End If
                    ' Start of the previous window; for example mydt 15 May gives 16 April. Ages
                    ' at both dates show whether an age month boundary was crossed.
                    Dim prevRxDate As DateTime = mydt.AddMonths(-1).AddDays(1)
                    Dim rxDate As Date = mydt
                    Dim pCat As String = participant.CurrentParticipantType.ParticipantTypeCD.Trim
                    Dim bfLevel As String = participant.GetBFLevel(mydt, endDate)
                    Dim sp As Boolean = False
                    sp = prevRx.SpecialDietIn
                    Dim multiples As Boolean = False
                    multiples = If(participant.CurrentPregnancy IsNot Nothing, participant.CurrentPregnancy.MultifetalIn, False)
                    Dim prfl As cPProfileReadOnly = Nothing
                    Dim prevProfile As cPProfileReadOnly = Nothing
                    Dim foundPrevRXAgeDifferent As Boolean = False
                    Dim prfl2 As cPProfileReadOnly = Nothing
                    Dim prevrxage As Integer = 0
                    Dim currentrxage As Integer = 0
                    'check fallback when I and C
                    If (pCat.Equals("I") OrElse pCat.Equals("C")) AndAlso participant.BirthDtDate IsNot Nothing Then
                        ' Age is 0 when the birth date falls after the date being measured.
                        prevrxage = If(participant.BirthDtDate.Value <= prevRxDate.Date, participant.CalculateAgeInMonths(participant.BirthDtDate, prevRxDate), 0)
                        currentrxage = If(participant.BirthDtDate.Value <= rxDate.Date, participant.CalculateAgeInMonths(participant.BirthDtDate, rxDate), 0)
                        'Find the profile for both previous rx and current rx.
                        If prevrxage = currentrxage Then
                            If currentrxage <= 255 Then
                                If pCat.Equals("I") AndAlso currentrxage >= 12 Then
                                    pCat = "C"
                                    bfLevel = String.Empty
                                End If
                                prfl = GetParticipantProfile(pCat, bfLevel, sp, multiples, Convert.ToByte(currentrxage))
                            End If

                        Else
                            ' With differing ages, prfl2 gets the profile for the previous age and
                            ' prevProfile the one for the current age. A switch to "C" made here
                            ' also applies to the current-age lookup that follows.
                            If prevrxage <= 255 Then
                                If pCat.Equals("I") AndAlso prevrxage >= 12 Then
                                    pCat = "C"
                                    bfLevel = String.Empty
                                End If
                                prfl2 = GetParticipantProfile(pCat, bfLevel, sp, multiples, Convert.ToByte(prevrxage))
                            End If

                            If currentrxage <= 255 Then
                                If pCat.Equals("I") AndAlso currentrxage >= 12 Then
                                    pCat = "C"
                                    bfLevel = String.Empty
                                End If
                                prevProfile = GetParticipantProfile(pCat, bfLevel, sp, multiples, Convert.ToByte(currentrxage))
                            End If
                            ' prfl is set only when both profiles exist and differ. When they
                            ' share an ID, prfl stays Nothing and this month yields nothing.
                            If prfl2 IsNot Nothing AndAlso prevProfile IsNot Nothing Then
                                If (Not prfl2.ID.Equals(prevProfile.ID)) Then
                                    foundPrevRXAgeDifferent = True
                                    prfl = prevProfile
                                End If
                            End If

                        End If
                    Else

                        ' Other categories, or a missing birth date, are looked up without an age.
                        prfl = GetParticipantProfile(pCat, _
                                                     bfLevel, _
                                                     sp, _
                                                     multiples, _
                                                     Nothing)

                    End If

                    'get profile that fits participant
                    If prfl IsNot Nothing Then

                        ' Unless the age check already flagged a change, the profile is compared
                        ' with the Rx inside this window, when there is one, or else with prevRx.
                        ' A new Rx is built only when the IDs differ.
                        If Not foundPrevRXAgeDifferent Then
                            If existingrx IsNot Nothing Then
                                foundPrevRXAgeDifferent = Not existingrx.PPro_ID.Equals(prfl.ID)
                            Else
                                foundPrevRXAgeDifferent = Not prevRx.PPro_ID.Equals(prfl.ID)
                            End If
                        End If
                        If foundPrevRXAgeDifferent = True Then
                            Dim nrx As cParticipantRX = Nothing
                            ' Food changes on the profile take precedence and are applied on top
                            ' of prevRx. Otherwise, a package switch builds from the profile's
                            ' default model. With neither, nrx stays Nothing and nothing is added.
                            If prfl.cFoodChangeList.Count > 0 Then

                                nrx = CreateParticipantRx(prfl.cFoodChangeList, prevRx, iDt, prfl.ID)

                            ElseIf prfl.FoodPackageSwitchIn Then
                                Dim search As New Hashtable
                                search.Add("ProfileID", prfl.ID)
                                search.Add("DefaultModelIn", True)
                                Dim mdl As cModelForProfile = prfl.cModelForProfileList.FindFirstInTheList(search)
                                nrx = CreateParticipantRx(mdl, iDt, prfl.ID)
                            End If
                            If nrx IsNot Nothing Then
                                ' (-1, -1) stays as the value when the profile has no maximum age.
                                Dim ageforprofilefallback As ValueTuple(Of Integer, Integer) = New ValueTuple(Of Integer, Integer)(CType(-1, Integer), CType(-1, Integer))

                                If prfl.MaxAgeMoNr IsNot Nothing Then
                                    ageforprofilefallback = _profileFallbackService.GetProfileFallback(CType(prfl.MaxAgeMoNr, Integer))
                                End If

                                nrx.AgeForProfileFallback = ageforprofilefallback
                                nrx.Part_ID = participant.ID
                                ' The new Rx inherits prevRx's audit fields. When prevRx is
                                ' unsaved those fields are cleared first, so the new Rx starts
                                ' with none, and prevRx itself also loses them.
                                If prevRx IsNot Nothing Then
                                    If prevRx.isNew Then
                                        prevRx.CreateStfpId = Nothing
                                        prevRx.UpdateStfpId = Nothing
                                        prevRx.CreateDt = Nothing
                                        prevRx.UpdateDt = Nothing
                                    End If

                                    nrx.CreateStfpId = prevRx.CreateStfpId
                                    nrx.UpdateStfpId = prevRx.UpdateStfpId
                                    nrx.CreateDt = prevRx.CreateDt
                                    nrx.UpdateDt = prevRx.UpdateDt
                                    nrx.AutoGeneratedIn = True
                                End If

                                Dim aMsgs As New ClientList(Of Custom.Alert)
                                ' Verification below needs the food rule service, so it is
                                ' attached first when the new Rx lacks one.
                                If nrx.FoodRuleService Is Nothing Then
                                    Dim frs As IFoodRuleService = _rootWorkItem.Services.Get(Of IFoodRuleService)(True)
                                    nrx.FoodRuleService = frs
                                End If
                                ' The window's dates and the fallback flag drive verification.
                                ' Alerts are gathered into aMsgs, and the Boolean result becomes
                                ' VerifiedIn.
                                nrx.VerifiedIn = nrx.VerifyExistingFoodPackage(participant, aMsgs, useProfileFallback, mydt.Date, endDate.Date)
                                Dim doAdd As Boolean = True
                                    ' The milestone comparison applies only when prevRx's name
                                    ' does not contain "tailored" in any letter case and the
                                    ' milestone's first table has rows. If all three package pairs
                                    ' compare True, the new Rx is discarded; a False from any pair
                                    ' leads to the create decision below.
                                    If Not prevRx.Name.ToLower.Contains("tailored") AndAlso participant.PreviousMilestoneFoodPackageRX IsNot Nothing AndAlso participant.PreviousMilestoneFoodPackageRX.RxFoodPackage.Tables(0).Rows.Count > 0 Then
                                        doAdd = Me.CompareDataSet(nrx.RxFoodPackage, participant.PreviousMilestoneFoodPackageRX.RxFoodPackage)
                                        If doAdd Then
                                            doAdd = Me.CompareDataSet(nrx.TwoThirdRxFoodPackage, _
                                                                         participant.PreviousMilestoneFoodPackageRX.TwoThirdRxFoodPackage)
                                        End If
                                        If doAdd Then
                                            doAdd = Me.CompareDataSet(nrx.OneThirdRxFoodPackage, _
                                                                         participant.PreviousMilestoneFoodPackageRX.OneThirdRxFoodPackage)
                                        End If


                                        Dim create As Boolean = False
                                        If Not doAdd Then
                                            ' Picks the most recently created EBT issuance in the
                                            ' fiscal year numbered like the new Rx's begin year.
                                            ' On equal creation times, non-REMO entries sort ahead
                                            ' of REMO through OrderPartEBTIss.
                                            Dim myPartEbt = (From partEBT As cParticipantEBTIssuance In participant.cParticipantEBTIssuanceList
                                                            Where partEBT.FiscalYearNR = nrx.EffectiveBegDt.Year()
                                                            Order By partEBT.CreateDtAsSaved Descending, OrderPartEBTIss(partEBT.EBTIssueTypeCd)
                                                            Select partEBT).FirstOrDefault
                                            ' With no issuance, or a latest one of REMO, and a
                                            ' milestone that is not editable, the new Rx is
                                            ' created without asking. Its start moves to one day
                                            ' after the milestone's begin date, for example a 1
                                            ' June milestone gives 2 June.
                                            If (myPartEbt Is Nothing OrElse (myPartEbt IsNot Nothing AndAlso myPartEbt.EBTIssueTypeCd.IsEqual("REMO"))) AndAlso Not participant.PreviousMilestoneFoodPackageRX.EditableIn Then

                                                nrx.EffectiveBegDt = participant.PreviousMilestoneFoodPackageRX.EffectiveBegDt.AddDays(1)
                                                nrx.EffectiveBegDtAsSaved = nrx.EffectiveBegDt
                                                nrx.EffectiveBegDtDate = nrx.EffectiveBegDt.Date
                                                create = True

                                            ElseIf participant.PreviousMilestoneFoodPackageRX.EditableIn Then
                                                ' An editable milestone is replaced only when staff
                                                ' answer Yes. The milestone then moves to the deleted
                                                ' list when it is still unsaved.
                                                create = MessageBox.Show(String.Format(_rootWorkItem.Services.Get(Of IErrorMessageService)(True).GetErrorMessage(4847).PublicErrorDc), "Question", MessageBoxButtons.YesNo, MessageBoxIcon.Question).Equals(DialogResult.Yes)
                                                If create Then
                                                    ' Only the milestone object itself, and only while
                                                    ' unsaved, is moved to the deleted list; a saved
                                                    ' milestone stays in the list beside the new Rx.
                                                    Dim prevForReplacement As cParticipantRX = participant.cParticipantRXList.Find(Function(rxItem) rxItem.isNew AndAlso rxItem Is participant.PreviousMilestoneFoodPackageRX)
                                                    If prevForReplacement IsNot Nothing Then
                                                        participant.cParticipantRXList.Remove(prevForReplacement)
                                                        participant.cParticipantRXDeletedList.Add(prevForReplacement)
                                                    End If
                                                End If

                                            End If
                                        End If
                                        ' If no path set create, the new Rx is dropped.
                                        If create Then

                                            participant.cParticipantRXList.Add(nrx)
                                            ' NoFoodBenefits is computed before the full formula
                                            ' check below, so a package switched to full formula
                                            ' there does not set it in this pass.
                                            nrx.NoFoodBenefits = (nrx.FullFormulaPackage OrElse nrx.OutOfRangePackage)
                                            prevDic.Add(nrx.EffectiveBegDt.Date, nrx.VerifiedIn)
                                            'this will only happen on the SA rx coming from routine (ex: issuetype of Cont but participant has had full formula for more than 2 years so convert to FF)
                                            If participant.IsMomBFLevelFullFOrmula(nrx) Then
                                                nrx.FullFormulaPackage = True
                                            End If
                                            ' A future Rx becomes the milestone, so the next
                                            ' month's comparison runs against it.
                                            If nrx.IsThisFutureRx Then
                                                participant.PreviousMilestoneFoodPackageRX = nrx
                                            End If
                                        Else
                                            nrx = Nothing
                                        End If
                                    Else

                                        ' Without a milestone to compare, the new Rx is added
                                        ' directly, with the same follow-up steps as above.
                                        participant.cParticipantRXList.Add(nrx)
                                        nrx.NoFoodBenefits = (nrx.FullFormulaPackage OrElse nrx.OutOfRangePackage)
                                        prevDic.Add(nrx.EffectiveBegDt.Date, nrx.VerifiedIn)
                                        'this will only happen on the SA rx coming from routine (ex: issuetype of Cont but participant has had full formula for more than 2 years so convert to FF)
                                        If participant.IsMomBFLevelFullFOrmula(nrx) Then
                                            nrx.FullFormulaPackage = True
                                        End If
                                        If nrx.IsThisFutureRx Then
                                            participant.PreviousMilestoneFoodPackageRX = nrx
                                        End If
                                    End If
                            End If

                            nrx = Nothing
                        End If
                    End If
                End If
                ' AddMonths clamps to month ends. Once a 31 January start becomes 28 February,
                ' later months stay on the 28th.
                mydt = mydt.AddMonths(1)
            Next i
        End If
        Return prevDic
    End Function
    ''' <summary>
    ''' Sort key for EBT issuance types: "REMO" gives 2 and any other value, Nothing included, gives
    ''' 1. An ascending sort therefore places REMO last.
    ''' </summary>
    Public Function OrderPartEBTIss(ByVal EBTIssType As String) As Integer

        Dim toReturn As Integer

        Select Case EBTIssType
            Case "REMO"
                toReturn = 2
            Case Else
                toReturn = 1
        End Select

        Return toReturn

    End Function

End Class
End Namespace
