' Checks a participant's prescribed food package against the selected participant profile and its
' food rules. The package is held in three DataSets: full, 2/3 and 1/3. Each finding becomes an
' Alert in the caller's list, and the method returns False once any blocking finding occurs. The
' profile is resolved first, and every profile-dependent check runs only when that succeeds. The
' full-package pass creates one accumulator per food rule for even-month and odd-month quantities
' and limits; the 2/3 and 1/3 passes only add to those entries, so the full pass must come first.
' The method also caches _productList and sets _partEBTIssuance.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions

Partial Public Class cParticipantRX
    Inherits cWICBusinessObject

#Region " Methods "

#Region " Read Only Methods "

    ''' <summary>
    ''' Adds alerts to the list passed in and returns the overall pass/fail flag. useProfileFallback
    ''' lets an all-formula special-diet infant package be checked against a fallback profile. When
    ''' firstUseDt is supplied and is not Date.MinValue, food rules are read as of that date and the
    ''' product, category and container windows must cover firstUseDt through lastUseDt. That range
    ''' check reads lastUseDt.Value, so a caller passing firstUseDt needs to pass lastUseDt as well.
    ''' </summary>
    Private Function VerifyFoodPackage(ByRef part As cParticipant, ByRef alerts As ClientList(Of Alert), ByVal useProfileFallback As Boolean, Optional ByVal firstUseDt As Date? = Nothing, Optional lastUseDt As Date? = Nothing) As Boolean

        ' Never reassigned, so it stays True. The later tests of the form useFI = bReturnValue
        ' therefore pass exactly when useFI is True.
        Dim bReturnValue As Boolean = True
        ' Result flag. Every assignment either sets it to False or ANDs it with another result, so
        ' once False no later step can make it True again. Alerts whose text starts with "Warning:
        ' " leave it untouched.
        Dim bGoodToGo As Boolean = True
        Dim errorService As IErrorMessageService = New ErrorMessageController.Services.ErrorMessageService
        ' Never reassigned after construction, so every alert raised here carries this same
        ' EntityId.
        Dim participantID As Guid = New Guid()
        ' Per-FI tracking for the full package. Index i matches column "F" & i, and index 0 is
        ' unused. The counters start at 1 with one-element arrays and grow only in FI delivery
        ' without mixed FI. In every other mode the loops over 1 To numFulFI - 1 run zero times.
        Dim numFulFI As Integer = 1
        Dim alcFulFIUsed() As Integer = New Integer() {0}
        Dim alcFulFIEUsed() As Integer = New Integer() {0}
        Dim aboFulFIUsedAsProrated() As Boolean = New Boolean() {False}

        ' Same per-FI tracking for the 2/3 table, indexed by its own F columns.
        Dim num23FI As Integer = 1
        Dim al23FIUsed() As Integer = New Integer() {0}
        Dim al23FIEUsed() As Integer = New Integer() {0}
        Dim abo23FIUsedAsProrated() As Boolean = New Boolean() {False}

        ' Same per-FI tracking for the 1/3 table, indexed by its own F columns.
        Dim num13FI As Integer = 1
        Dim al13FIUsed() As Integer = New Integer() {0}
        Dim al13FIEUsed() As Integer = New Integer() {0}
        Dim abo13FIUsedAsProrated() As Boolean = New Boolean() {False}

        ' Age in months used by the infant/child checks. It stays Nothing unless the profile type
        ' is "I" or "C".
        Dim contextualAge As Byte? = Nothing


        ' Read once and used in all three passes to map a product's FC_ID to its food category.
        Dim allCategories As ClientList(Of cFoodCategoryReadOnly) = _foodRuleService.GetFoodCategories(False, False)

        ' The arrays are sized only here, under the same FI / not-mixed condition that later
        ' guards every use of them.
        If FIDeliveryMethod() AndAlso
           Not (MixedFI()) Then

            ' Counts every column whose name starts with "F". For example, a table with F1, F2 and
            ' F3 gives numFulFI = 4, and the ReDim below yields indexes 0 to 3.
            For Each drcol As DataColumn In RxFoodPackage.Tables(0).Columns
                If drcol.ColumnName.Substring(0, 1) = "F" Then
                    numFulFI = numFulFI + 1
                End If
            Next

            For Each drcol As DataColumn In TwoThirdRxFoodPackage.Tables(0).Columns
                If drcol.ColumnName.Substring(0, 1) = "F" Then
                    num23FI = num23FI + 1
                End If
            Next

            For Each drcol As DataColumn In OneThirdRxFoodPackage.Tables(0).Columns
                If drcol.ColumnName.Substring(0, 1) = "F" Then
                    num13FI = num13FI + 1
                End If
            Next

            ' ReDim without Preserve replaces the one-element arrays with zeroed or False arrays
            ' of numFulFI elements.
            ReDim alcFulFIUsed(numFulFI - 1)
            ReDim alcFulFIEUsed(numFulFI - 1)
            ReDim aboFulFIUsedAsProrated(numFulFI - 1)

            ReDim al23FIUsed(num23FI - 1)
            ReDim al23FIEUsed(num23FI - 1)
            ReDim abo23FIUsedAsProrated(num23FI - 1)

            ReDim al13FIUsed(num13FI - 1)
            ReDim al13FIEUsed(num13FI - 1)
            ReDim abo13FIUsedAsProrated(num13FI - 1)

        End If

        ' Stays Nothing in each of the three failure branches below, which keeps the whole
        ' profile-dependent block from running.
        Dim participantProfile As cPProfileReadOnly = Nothing

        ' Case one of three that raise error 4800: no profile ID was chosen at all.
        If _pProIDForVerify Is Nothing OrElse Not _pProIDForVerify.HasValue Then
            bGoodToGo = False
            Dim error4800 As cErrorMessage = errorService.GetErrorMessage(4800)
            Dim aAlert As New Alert
            aAlert.Number = error4800.PublicErrorCd.ToString
            aAlert.EntityId = participantID
            aAlert.Title = AlertVerificationTitle
            aAlert.Description = error4800.PublicErrorDc
            alerts.Add(aAlert)

        Else

            ' Case two: the chosen ID is the empty Guid.
            If Guid.Empty.Equals(_pProIDForVerify) Then
                bGoodToGo = False
                Dim error4800 As cErrorMessage = errorService.GetErrorMessage(4800)
                Dim aAlert As New Alert
                aAlert.Number = error4800.PublicErrorCd.ToString
                aAlert.EntityId = participantID
                aAlert.Title = AlertVerificationTitle
                aAlert.Description = error4800.PublicErrorDc
                alerts.Add(aAlert)
            Else
                'first find profile in profile list
                Dim participantProfiles As ClientList(Of cPProfileReadOnly) = _foodRuleService.GetParticipantProfiles(False, False)
                Dim profileSearchCriteria As New Hashtable
                profileSearchCriteria.Add("ID", _pProIDForVerify)
                ' Case three: the ID is set but matches no entry in the participant profile list
                ' returned by the food rule service.
                participantProfile = participantProfiles.FindFirstInTheList(profileSearchCriteria)

                If participantProfile Is Nothing Then
                    bGoodToGo = False
                    Dim error4800 As cErrorMessage = errorService.GetErrorMessage(4800)
                    Dim aAlert As New Alert
                    aAlert.Number = error4800.PublicErrorCd.ToString
                    aAlert.EntityId = participantID
                    aAlert.Title = AlertVerificationTitle
                    aAlert.Description = error4800.PublicErrorDc
                    alerts.Add(aAlert)
                End If
            End If
        End If

        ' Everything up to the end of the matching End If depends on a resolved profile. When the
        ' profile is missing, only the FI-line and medical-documentation checks after this block
        ' run. The FI arrays are then still all zero or False, so they raise nothing.
        If bGoodToGo AndAlso
           Not participantProfile Is Nothing Then

            ' Only the date part is compared. A package starting on the exclusion date itself
            ' passes, while one starting the day before raises error 4829 and fails.
            Dim exclusionStartDate As Date? = ExclBFFirstAvailableFoodDate(part)

            If exclusionStartDate.HasValue Then
                If Me.EffectiveBegDt.Date < exclusionStartDate.Value.Date Then
                    bGoodToGo = False
                    Dim error4829 As cErrorMessage = errorService.GetErrorMessage(4829)
                    Dim aAlert2 As New Alert
                    aAlert2.Number = error4829.PublicErrorCd.ToString
                    aAlert2.EntityId = participantID
                    aAlert2.Title = AlertVerificationTitle
                    aAlert2.Description = error4829.PublicErrorDc
                    alerts.Add(aAlert2)

                End If
            End If

            ' A profile whose Status equals "D" exactly produces a warning (4804) but does not
            ' fail the package.
            If participantProfile.Status.Equals("D") Then

                Dim error4804 As cErrorMessage = errorService.GetErrorMessage(4804)
                Dim aAlert3 As New Alert
                aAlert3.Number = error4804.PublicErrorCd.ToString
                aAlert3.EntityId = participantID
                aAlert3.Title = AlertVerificationTitle
                aAlert3.Description = String.Concat("Warning: ", error4804.PublicErrorDc)
                alerts.Add(aAlert3)
            End If

            ' Set when two rows for the same item differ only by distinct, non-"ALL" months. It
            ' decides error 10421 below and also switches the limit checks near the end to
            ' averaging even and odd months.
            Dim foodOverlap As Boolean = False

            ' Duplicate scan over non-deleted full-package rows. The container looked up here
            ' belongs to the outer row and is used for both rows of each pair.
            For Each drrx As DataRow In RxFoodPackage.Tables(0).Rows
                If drrx.RowState <> DataRowState.Deleted Then
                    Dim prodContainers As ClientList(Of cProdContainerReadOnly) = _foodRuleService.GetContainers(drrx("CategoryID"), False, False)
                    Dim containerSearchCriteria2 As New Hashtable
                    containerSearchCriteria2.Add("ID", drrx("ItemID"))
                    Dim prodContainer2 As cProdContainerReadOnly = prodContainers.FindFirstInTheList(containerSearchCriteria2)

                    ' Inner pass over the same rows, matching on both CategoryID and ItemID.
                    For Each drCheckDup As DataRow In RxFoodPackage.Tables(0).Rows
                        If drCheckDup.RowState <> DataRowState.Deleted Then
                            ' Only rows positioned after the outer row are compared, so each pair
                            ' is examined once. Three identical rows therefore give three pairs
                            ' and three 10420 alerts.
                            If drCheckDup.Table.Rows.IndexOf(drCheckDup) > drrx.Table.Rows.IndexOf(drrx) Then
                                If Not Object.ReferenceEquals(drrx, drCheckDup) AndAlso
                                    drCheckDup("CategoryID").Equals(drrx("CategoryID")) AndAlso
                                    drCheckDup("ItemID").Equals(drrx("ItemID")) Then

                                    ' combineFoodsIn is always True, so each test below of the
                                    ' form combineFoodsIn = X simply asks whether X is True.
                                    Dim isDup As Boolean = False
                                    'Name is such a pickle...
                                    Dim combineFoodsIn As Boolean = True

                                    ' A pair is a duplicate in any of these cases: the container
                                    ' does not combine averages; either Month is DBNull; either
                                    ' trimmed Month is "ALL"; or the two months are equal. For
                                    ' example, "ODD" with "ODD" is a duplicate.
                                    If combineFoodsIn = Not (prodContainer2.CombineAverageIn) Then
                                        isDup = True
                                    ElseIf combineFoodsIn = DBNull.Value.Equals(drrx("Month")) Then
                                        isDup = True
                                    ElseIf combineFoodsIn = DBNull.Value.Equals(drCheckDup("Month")) Then
                                        isDup = True
                                    ElseIf combineFoodsIn = (drrx("Month").trim() = "ALL") Then
                                        isDup = True
                                    ElseIf combineFoodsIn = (drCheckDup("Month").trim() = "ALL") Then
                                        isDup = True
                                    ElseIf combineFoodsIn = (drrx("Month").trim() = drCheckDup("Month").trim()) Then
                                        isDup = True
                                    Else
                                        ' Reached only when the container combines averages and
                                        ' the two months are different, non-"ALL" values, such as
                                        ' "ODD" with "EVEN".
                                        foodOverlap = True
                                    End If

                                    ' Error 10420 names the food through the container's FIDc
                                    ' text.
                                    If isDup Then
                                        bGoodToGo = False

                                        Dim error10420 As cErrorMessage = errorService.GetErrorMessage(10420)
                                        Dim aAlert10420 As New Alert
                                        aAlert10420.Number = error10420.PublicErrorCd.ToString
                                        aAlert10420.EntityId = participantID
                                        aAlert10420.Title = AlertVerificationTitle
                                        aAlert10420.Description = String.Format(error10420.PublicErrorDc, prodContainer2.FIDc.ToString)
                                        alerts.Add(aAlert10420)
                                    End If

                                End If
                            End If
                        End If

                    Next
                End If
            Next

            ' Overlapping months fail the package only when the profile itself does not combine
            ' averages. foodOverlap still drives the averaging in the limit checks either way.
            If Not participantProfile.CombineAverageIn Then
                If foodOverlap Then
                    bGoodToGo = False
                    Dim error10421 As cErrorMessage = errorService.GetErrorMessage(10421)
                    Dim aAlert10421 As New Alert
                    aAlert10421.Number = error10421.PublicErrorCd.ToString
                    aAlert10421.EntityId = participantID
                    aAlert10421.Title = AlertVerificationTitle
                    aAlert10421.Description = error10421.PublicErrorDc
                    alerts.Add(aAlert10421)
                End If
            End If


            ' Computed once. It is used by the fallback-profile choice and by the extra formula
            ' ounces added to rule limits.
            Dim allFormulaPkg As Boolean = Me.PkgIsAllFormula()

            'if its all formula then it must be special diet
            If HasFormula AndAlso
               Not SpecialDietIn AndAlso
               Not HasContractFormula Then
                ' Any formula in the package without SpecialDietIn fails with 4817 unless
                ' HasContractFormula is set. allFormulaPkg plays no part in this check.
                bGoodToGo = False
                Dim error4817 As cErrorMessage = errorService.GetErrorMessage(4817)
                Dim aAlert4817 As New Alert
                aAlert4817.Number = error4817.PublicErrorCd.ToString
                aAlert4817.EntityId = participantID
                aAlert4817.Title = AlertVerificationTitle
                aAlert4817.Description = error4817.PublicErrorDc
                alerts.Add(aAlert4817)
            End If

            ' childInCategory selects the certification and infant/adult mix checks. age2Check
            ' marks an infant exactly 11 months old and selects the 11-month issuance checks
            ' further down.
            Dim childInCategory As Boolean = False
            Dim age2Check As Boolean = False

            '---------------
            'gather contextual dates related to pkg inputted
            '---------------
            If participantProfile.ParticipantTypeCd.Trim = "I" Then
                childInCategory = True

                ' For infants, age is measured at IssuanceEffDate when that is set, otherwise at
                ' EffectiveBegDt. Every infant-type profile counts as in category regardless of
                ' age.
                contextualAge = If(Me.IssuanceEffDate Is Nothing,
                                   part.CalculateAgeInMonths(part.BirthDtDate, Me.EffectiveBegDt.DateTime),
                                   part.CalculateAgeInMonths(part.BirthDtDate, Me.IssuanceEffDate))
                ' True only for an infant-type profile at exactly 11 months. A missing age leaves
                ' it False.
                age2Check = contextualAge.HasValue AndAlso contextualAge.Value = 11

            ElseIf participantProfile.ParticipantTypeCd.Trim = "C" Then
                ' For child-type profiles, age is always measured at EffectiveBegDt. Only children
                ' under 24 months count as in category; for example, 23 months is in and 24 is
                ' out.
                contextualAge = part.CalculateAgeInMonths(part.BirthDtDate, Me.EffectiveBegDt.DateTime)
                childInCategory = contextualAge.HasValue AndAlso contextualAge.Value < 24
            End If

            ' The certification check only warns (4818). It never changes the result.
            If childInCategory Then
                Dim certificationMet As Boolean = True

                Dim calcChildCertification As Boolean = True

                ' calcChildCertification is always True, so the first true case wins. A child-type
                ' profile uses the child interview. An 11-month infant may use it. All other
                ' infants use the infant interview.
                If calcChildCertification = (participantProfile.ParticipantTypeCd.Trim = "C") Then
                    'The participant is a Child, use Cert info in Child Int result
                    'Result must exist and recorddt must be >= current date
                    certificationMet = If(Not part.CurrentInterviewChild Is Nothing AndAlso
                                              part.CurrentInterviewChild.RecordDtDate.Date >= Today.Date,
                                          True,
                                          False)

                ElseIf calcChildCertification = age2Check Then
                    'Check is being done to see if Child Certification is Required and if then use it,
                    'if not used, Use both 0 and 11 Interview.

                    'If participant is NOT a child (it's infant), the ChildCertificationIn NULL (not needed or never confirmed)
                    'OR zero (No), defer to using INF result and do that checking in the else

                    If part.ChildCertificationIn.HasValue AndAlso
                            part.ChildCertificationDt.HasValue AndAlso
                            part.ChildCertificationIn.Value Then
                        ' The child interview is used only when ChildCertificationIn is True and a
                        ' ChildCertificationDt exists. Otherwise the branch below falls back to
                        ' the infant interview.
                        certificationMet = If(Not part.CurrentInterviewChild Is Nothing AndAlso
                                                  part.CurrentInterviewChild.RecordDtDate.Date >= Today.Date,
                                              True,
                                              False)
                    Else
                        certificationMet = If(Not part.CurrentInterviewInfant Is Nothing AndAlso
                                                  part.CurrentInterviewInfant.RecordDtDate.Date >= Today.Date,
                                              True,
                                              False)
                    End If

                Else
                    ' Infant-type profiles that are not 11 months old are checked against the
                    ' infant interview only.
                    certificationMet = If(Not part.CurrentInterviewInfant Is Nothing AndAlso
                                          part.CurrentInterviewInfant.RecordDtDate.Date >= Today.Date,
                                          True,
                                          False)
                End If

                ' certificationMet is False when the chosen interview is missing or its record
                ' date is before today. An interview recorded yesterday, for example, produces the
                ' warning.
                If Not certificationMet Then

                    Dim error4818 As cErrorMessage = errorService.GetErrorMessage(4818)
                    Dim aAlert4818 As New Alert
                    aAlert4818.Number = error4818.PublicErrorCd.ToString
                    aAlert4818.EntityId = participantID
                    aAlert4818.Title = AlertVerificationTitle
                    aAlert4818.Description = String.Concat("Warning: ", error4818.PublicErrorDc)
                    alerts.Add(aAlert4818)
                End If

            End If

            ' Counts of adult, infant and allow-with-infant foods seen in the full package.
            ' Counting stops at the first mix conflict, and the frozen values later feed the
            ' 11/12-month issuance checks.
            Dim partAdultFoodCtr As Integer = 0
            Dim partInfantFoodCtr As Integer = 0
            Dim partAllowWithInfantFoodCtr As Integer = 0
            Dim infantAndAdultFullFoodsIn As Boolean = True
            ' Maps a food rule ID to a Hashtable of that rule's name, limits, even/odd quantities
            ' per package size, unit label and contributing foods. It is filled by the full pass
            ' and read by the limit checks.
            Dim numOfUnitsCtr = New Hashtable
            ' Maps ItemID to the sum of Total across the full, 2/3 and 1/3 tables. It is used only
            ' by the zero-issuance check.
            Dim numOfUnitsTotals = New Hashtable
            ' Maps an FI number to how many full-package rows issue a positive amount on that FI.
            ' Each count is later compared with MaxFILines().
            Dim paFullLines As New SortedList(Of Byte, Int16)
            ' Reused per row: cleared and refilled with the food rules that list the row's
            ' container.
            Dim categoryCheck As New ClientList(Of cFoodRuleForProfile)

            ' Set only when a fallback profile is actually found. Otherwise the selected profile
            ' supplies the food rules.
            Dim participantProfile2Use As cPProfileReadOnly = Nothing
            Dim useFallbackProfile As Boolean = False
            ' The fallback applies only to an all-formula, special-diet, infant-type package whose
            ' breastfeeding level is "PART" or "NONE".
            If useProfileFallback Then

                'if its all formula then it must be special diet
                If allFormulaPkg AndAlso
                   SpecialDietIn AndAlso
                   IsEqual(participantProfile.ParticipantTypeCd, "I") Then

                    If IsEqual(participantProfile.BFLevelCd, "PART") OrElse
                       IsEqual(participantProfile.BFLevelCd, "NONE") Then
                        useFallbackProfile = True
                        ' The age pair from AgeForProfileFallback is passed through unchanged.
                        participantProfile2Use = GetFallbackProfile(participantProfile.ParticipantTypeCd,
                                                                    participantProfile.BFLevelCd,
                                                                    SpecialDietIn,
                                                                    Me.AgeForProfileFallback.Item1,
                                                                    Me.AgeForProfileFallback.Item2)
                        ' A missing fallback silently reverts to the selected profile, with no
                        ' alert.
                        If participantProfile2Use Is Nothing Then
                            useFallbackProfile = False
                        End If
                    End If

                End If
            End If

            Dim foodsAllowed2Use As ClientList(Of cFoodRuleForProfile)

            ' Food rules are taken as of firstUseDt when it is a real date, otherwise as of the
            ' saved effective begin date. The fallback profile, when present, replaces the
            ' selected profile in either case.
            If firstUseDt.HasValue AndAlso
               firstUseDt.HasValue AndAlso
               firstUseDt.Value <> Date.MinValue Then
                If useFallbackProfile Then
                    foodsAllowed2Use = _foodRuleService.GetFoodRulesForProfile(participantProfile2Use.ID, firstUseDt.Value)
                Else
                    foodsAllowed2Use = _foodRuleService.GetFoodRulesForProfile(participantProfile.ID, firstUseDt.Value)
                End If
            Else
                If useFallbackProfile Then
                    foodsAllowed2Use = _foodRuleService.GetFoodRulesForProfile(participantProfile2Use.ID, Me.EffectiveBegDtAsSaved.Date)
                Else
                    foodsAllowed2Use = _foodRuleService.GetFoodRulesForProfile(participantProfile.ID, Me.EffectiveBegDtAsSaved.Date)
                End If
            End If

            ' Main full-package pass. Each non-deleted row is checked individually and its
            ' quantities are added into the per-rule accumulators.
            For Each drrx As DataRow In RxFoodPackage.Tables(0).Rows
                If drrx.RowState <> DataRowState.Deleted Then
                    Dim prodContainers As ClientList(Of cProdContainerReadOnly) = _foodRuleService.GetContainers(drrx("CategoryID"), False, False)
                    Dim containerSearchCriteria As New Hashtable
                    containerSearchCriteria.Add("ID", drrx("ItemID"))
                    Dim prodContainer As cProdContainerReadOnly = prodContainers.FindFirstInTheList(containerSearchCriteria)
                    ' Product and category are resolved from the row's container. The later
                    ' per-row checks read them without testing for Nothing.
                    Dim prod As cProductReadOnly = _foodRuleService.GetProduct(prodContainer.Prod_ID)

                    containerSearchCriteria.Clear()
                    containerSearchCriteria.Add("ID", prod.FC_ID)
                    Dim category As cFoodCategoryReadOnly = allCategories.FindFirstInTheList(containerSearchCriteria)

                    ' Totals for the same ItemID across all three package tables are summed here
                    ' and in the 2/3 and 1/3 passes.
                    If numOfUnitsTotals.Contains(drrx("ItemID")) Then
                        numOfUnitsTotals(drrx("ItemID")) += drrx("Total")
                    Else
                        numOfUnitsTotals.Add(drrx("ItemID"), drrx("Total"))
                    End If

                    ' Considers only columns named "F" followed by a digit, such as F1 or F12.
                    ' Columns like "FIDc" fail the digit test and are skipped.
                    For Each dc As DataColumn In drrx.Table.Columns
                        If dc.ColumnName.Substring(0, 1) = "F" AndAlso
                           IsNumeric(dc.ColumnName.Substring(1, 1)) AndAlso
                           Not prod Is Nothing Then

                            If Not DBNull.Value.Equals(drrx(dc.ColumnName)) Then
                                Dim unitsIssued As Decimal = CDec(drrx(dc.ColumnName))
                                If unitsIssued > 0 Then
                                    ' The FI number is the column-name suffix. For example, "F12"
                                    ' adds one to paFullLines(12) for each row issuing more than
                                    ' zero on that FI.
                                    Dim FI As Byte = CByte(dc.ColumnName.Substring(1, dc.ColumnName.Length - 1))
                                    If Byte.TryParse(dc.ColumnName.Substring(1, dc.ColumnName.Length - 1), FI) Then
                                        If paFullLines.ContainsKey(FI) Then
                                            paFullLines(FI) += 1
                                        Else
                                            paFullLines.Add(FI, 1)
                                        End If
                                    End If
                                End If

                                ' Error 4824 receives three format values: the container's FIDc,
                                ' the package size "Full" and the product minimum. For example, 1
                                ' unit issued against a minimum of 2 fails.
                                If unitsIssued > 0 AndAlso
                                   unitsIssued < prod.MinimumIssuanceNr Then
                                    bGoodToGo = False
                                    Dim aAlert As New Alert
                                    Dim error4824 As cErrorMessage = errorService.GetErrorMessage(4824)
                                    aAlert.Number = error4824.PublicErrorCd.ToString
                                    aAlert.EntityId = participantID
                                    aAlert.Title = AlertVerificationTitle
                                    Dim lstDataElements As New List(Of String)
                                    lstDataElements.Add(prodContainer.FIDc.ToString())
                                    lstDataElements.Add("Full")
                                    lstDataElements.Add(prod.MinimumIssuanceNr.ToString())
                                    Dim description As String = String.Format(error4824.PublicErrorDc, lstDataElements.ToArray)
                                    aAlert.Description = description
                                    alerts.Add(aAlert)
                                End If

                                'Now handle decimal based Min, Multiplier and Divisor cases
                                If unitsIssued > 0 Then
                                    ' VerifyDecimalBasedIssuance runs first, so its alerts are
                                    ' added for every FI column and row even after bGoodToGo
                                    ' has turned False.
                                    bGoodToGo = VerifyDecimalBasedIssuance(unitsIssued, "Full", prodContainer, prod, alerts, participantID, errorService) AndAlso bGoodToGo
                                End If

                                ' The multiplier check applies only when the multiplier exceeds 1
                                ' and units are positive.
                                If Not prod.MultiplierIssuanceNr Is Nothing Then
                                    If prod.MultiplierIssuanceNr.Value > 1 AndAlso
                                       unitsIssued > 0 Then
                                        ' Decimal Mod. With a multiplier of 3, issuing 6 passes,
                                        ' while issuing 4 leaves 1 and raises error 4825.
                                        If unitsIssued Mod prod.MultiplierIssuanceNr.Value <> 0 Then
                                            bGoodToGo = False
                                            Dim aAlert As New Alert
                                            Dim error4825 As cErrorMessage = errorService.GetErrorMessage(4825)
                                            aAlert.Number = error4825.PublicErrorCd.ToString
                                            aAlert.EntityId = participantID
                                            aAlert.Title = AlertVerificationTitle
                                            Dim lstDataElements As New List(Of String)
                                            lstDataElements.Add(prodContainer.FIDc.ToString())
                                            lstDataElements.Add("Full")
                                            lstDataElements.Add(prod.MultiplierIssuanceNr.Value.ToString())
                                            Dim description As String = String.Format(error4825.PublicErrorDc, lstDataElements.ToArray)
                                            aAlert.Description = description
                                            alerts.Add(aAlert)
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    Next
                    ' Despite its name, True here means the product, category or container is
                    ' outside its effective window. Each window must contain EffectiveBegDtToUse;
                    ' the empty Then branch is the passing case.
                    Dim prodInCPeriod As Boolean = False

                    'verify food has not expired
                    'Is the control in effect on the category item date/
                    'next is the control effective control date within its effective period
                    If prod.EffectiveDtAsSaved.Date <= Me.EffectiveBegDtToUse.Date AndAlso
                       prod.EndDtAsSaved.Date >= Me.EffectiveBegDtToUse.Date AndAlso
                       category.EffectiveDtAsSaved.Date <= Me.EffectiveBegDtToUse.Date AndAlso
                       category.EndDtAsSaved.Date >= Me.EffectiveBegDtToUse.Date AndAlso
                       prodContainer.EffectiveDtAsSaved.Date <= Me.EffectiveBegDtToUse.Date AndAlso
                       prodContainer.EndDtAsSaved.Date >= Me.EffectiveBegDtToUse.Date AndAlso
                            True Then
                    Else
                        prodInCPeriod = True
                    End If

                    ' When a first-use date is given, the same three windows must also start by
                    ' firstUseDt and end no earlier than lastUseDt. Otherwise the row is flagged
                    ' as well.
                    If Not firstUseDt Is Nothing Then
                        If firstUseDt.Value.Date <> Date.MinValue Then
                            If prod.EffectiveDtAsSaved.Date <= firstUseDt.Value.Date AndAlso
                               prod.EndDtAsSaved.Date >= lastUseDt.Value.Date AndAlso
                               category.EffectiveDtAsSaved.Date <= firstUseDt.Value.Date AndAlso
                               category.EndDtAsSaved.Date >= lastUseDt.Value.Date AndAlso
                               prodContainer.EffectiveDtAsSaved.Date <= firstUseDt.Value.Date AndAlso
                               prodContainer.EndDtAsSaved.Date >= lastUseDt.Value.Date AndAlso
                                    True Then
                            Else
                                prodInCPeriod = True
                            End If
                        End If
                    End If

                    ' Both window failures share a single error, 4802, naming the container's
                    ' FIDc.
                    If prodInCPeriod Then
                        bGoodToGo = False
                        Dim aAlert3 As New Alert
                        Dim error4802 As cErrorMessage = errorService.GetErrorMessage(4802)
                        aAlert3.Number = error4802.PublicErrorCd.ToString
                        aAlert3.EntityId = participantID
                        aAlert3.Title = AlertVerificationTitle
                        Dim description As String = String.Format(error4802.PublicErrorDc, prodContainer.FIDc.ToString)
                        aAlert3.Description = description
                        alerts.Add(aAlert3)
                    End If

                    ' Infant/adult mixing is checked for in-category infants and children.
                    ' Special-diet packages skip it entirely.
                    If age2Check OrElse
                       childInCategory Then

                        ' Once a conflict has been found, the flag stays False, so counting stops
                        ' and error 4833 is raised only for the row that caused the conflict.
                        If infantAndAdultFullFoodsIn AndAlso
                           Not SpecialDietIn Then
                            ' Infant foods count as infant. Allow-with-infant containers count as
                            ' adult and also as allow-with. Everything else counts as adult only.
                            If prod.InfantFoodIn Then
                                partInfantFoodCtr += 1
                            ElseIf prodContainer.AllowWithInfantIn Then
                                partAdultFoodCtr += 1
                                partAllowWithInfantFoodCtr += 1
                            Else
                                partAdultFoodCtr += 1
                            End If

                            'Check to see if that food is ALL or PART food
                            If partAllowWithInfantFoodCtr = 0 Then
                                'If food is ALL then we need to make sure we dont have an Infant food
                                If partAdultFoodCtr > 0 And partInfantFoodCtr > 0 Then
                                    ' With no allow-with foods so far, any adult food alongside
                                    ' any infant food is a conflict.
                                    infantAndAdultFullFoodsIn = False
                                End If
                            Else
                                'This is PART food, Lines for ALL food must equal lines for INF food or PART foods.
                                Dim categoriesTotl As Integer = partAdultFoodCtr + partInfantFoodCtr

                                ' Once an allow-with food is present, a conflict needs both tests
                                ' to fail. For example, the order plain adult, allow-with, infant
                                ' gives adult 2, infant 1, allow 1, total 3. Then 1 + 1 differs
                                ' from 3 and 2 differs from 3, so the infant row triggers 4833.
                                If partInfantFoodCtr + partAllowWithInfantFoodCtr <> categoriesTotl AndAlso
                                    partAdultFoodCtr <> categoriesTotl Then
                                    infantAndAdultFullFoodsIn = False
                                End If
                            End If

                            If Not infantAndAdultFullFoodsIn Then
                                bGoodToGo = False
                                Dim aAlert4833 As New Alert
                                Dim error4833 As cErrorMessage = errorService.GetErrorMessage(4833)
                                aAlert4833.Number = error4833.PublicErrorCd.ToString
                                aAlert4833.EntityId = participantID
                                aAlert4833.Title = AlertVerificationTitle
                                aAlert4833.Description = String.Format(error4833.PublicErrorDc, prodContainer.FIDc.ToString)
                                alerts.Add(aAlert4833)
                            End If

                        End If

                    End If

                    ' An infant food under a non-infant profile without a special diet only warns
                    ' (4801).
                    If prod.InfantFoodIn Then
                        If participantProfile.ParticipantTypeCd.Trim <> "I" AndAlso
                           Not SpecialDietIn Then

                            Dim aAlert4801 As New Alert
                            Dim error4801 As cErrorMessage = errorService.GetErrorMessage(4801)
                            aAlert4801.Number = error4801.PublicErrorCd.ToString
                            aAlert4801.EntityId = participantID
                            aAlert4801.Title = AlertVerificationTitle
                            aAlert4801.Description = String.Format(String.Concat("Warning: ", error4801.PublicErrorDc), prodContainer.FIDc.ToString)
                            alerts.Add(aAlert4801)
                        End If
                    End If

                    'Does this be exempt under infant formula ALL ages?
                    If Not category.ExemptInfantFormulaIn Is Nothing Then
                        ' Categories exempt under infant formula, and medical foods below, need
                        ' SpecialDietIn. Without it they fail with 4805 or 4806.
                        If category.ExemptInfantFormulaIn.Value Then
                            If Not SpecialDietIn Then
                                bGoodToGo = False
                                Dim aAlert6 As New Alert
                                Dim error4805 As cErrorMessage = errorService.GetErrorMessage(4805)
                                aAlert6.Number = error4805.PublicErrorCd.ToString
                                aAlert6.EntityId = participantID
                                aAlert6.Title = AlertVerificationTitle
                                aAlert6.Description = String.Format(error4805.PublicErrorDc, prodContainer.FIDc.ToString)
                                alerts.Add(aAlert6)
                            End If
                        End If
                    End If

                    If Not category.MedicalFoodIn Is Nothing Then
                        If category.MedicalFoodIn.Value Then
                            If Not SpecialDietIn Then
                                bGoodToGo = False
                                Dim aAlert7 As New Alert
                                Dim error4806 As cErrorMessage = errorService.GetErrorMessage(4806)
                                aAlert7.Number = error4806.PublicErrorCd.ToString
                                aAlert7.EntityId = participantID
                                aAlert7.Title = AlertVerificationTitle
                                aAlert7.Description = String.Format(error4806.PublicErrorDc, prodContainer.FIDc.ToString)
                                alerts.Add(aAlert7)
                            End If
                        End If
                    End If

                    ' Rebuilt for each row. A food rule is added at most once, because the inner
                    ' Exit For stops at the first food in that rule listing the row's container.
                    categoryCheck.Clear()

                    For Each foodrule As cFoodRuleForProfile In foodsAllowed2Use
                        For Each frextra As cFoodInFoodRule In foodrule.cFoodInFoodRuleList
                            If frextra.ContainerID = CType(drrx.Item("ItemID"), Guid) Then
                                categoryCheck.Add(foodrule)
                                Exit For
                            End If
                        Next
                    Next


                    'Chk if food in category is allowed for prof
                    If categoryCheck.Count = 0 Then

                        ' No rule of the profile lists the container, so the food is not allowed
                        ' (4809). Its quantities then reach no accumulator.
                        bGoodToGo = False
                        Dim aAlert As New Alert
                        Dim error4809 As cErrorMessage = errorService.GetErrorMessage(4809)
                        aAlert.Number = error4809.PublicErrorCd.ToString
                        aAlert.EntityId = participantID
                        aAlert.Title = AlertVerificationTitle
                        Dim foodCategoryController As String = prodContainer.FIDc.Trim
                        aAlert.Description = String.Format(error4809.PublicErrorDc, foodCategoryController)
                        alerts.Add(aAlert)
                    End If

                    ' A container listed by several rules adds its quantity to each of those
                    ' rules' accumulators.
                    For Each fr As cFoodRuleForProfile In categoryCheck
                        ' The product's nutritional equivalent for this rule is used when one
                        ' exists, otherwise 1. For example, an equivalent of 0.5 halves the
                        ' quantity counted against the rule.
                        Dim equivalent As Decimal = 1
                        For Each prodfr As cFRProdReadOnly In prod.cFRProdReadOnlyList
                            If prodfr.FDR_ID = fr.FoodRuleID Then
                                equivalent = prodfr.NutritionalEqNr
                                Exit For
                            End If
                        Next
                        Dim hresultdetails As Hashtable
                        Dim foods As Hashtable
                        ' The first row reaching a rule creates its entry. Later rows only add
                        ' their container to the entry's Foods table.
                        If numOfUnitsCtr.Contains(fr.FoodRuleID) Then
                            hresultdetails = CType(numOfUnitsCtr.Item(fr.FoodRuleID), Hashtable)
                            foods = CType(hresultdetails.Item("Foods"), Hashtable)
                            If Not foods.ContainsKey(prodContainer.ID) Then
                                If Not FIDeliveryMethod() Then
                                    ' Outside FI delivery, the food label is the two-digit
                                    ' category number plus the subcategory text. For example,
                                    ' category 5 gives "05 " followed by that text.
                                    Dim categoryPart As String = category.CategoryNr.ToString("00")
                                    Dim foodNumber As String = String.Concat(categoryPart, " ", prod.SubCategoryDisplayNumberAndName)
                                    foods.Add(prodContainer.ID, foodNumber)
                                Else
                                    foods.Add(prodContainer.ID, prodContainer.FIDc)
                                End If
                            End If
                        Else
                            ' New entry. MaxUnit, MaxUnit2 and MaxUnit1 are the rule's full, 2/3
                            ' and 1/3 limits.
                            hresultdetails = New Hashtable
                            hresultdetails.Add("Id", fr.FoodRuleID)
                            hresultdetails.Add("Name", fr.Name)
                            hresultdetails.Add("MaxUnit", fr.MaxConstraintNr)
                            hresultdetails.Add("MaxUnit2", fr.Partial2ConstraintNr)

                            'UNIH-2878
                            hresultdetails.Add("MaxUnit1", fr.Partial1ConstraintNr)

                            ' Extra formula ounces are added once, when the entry is created. This
                            ' happens only for special-diet profiles aged 6 to 12 months whose
                            ' breastfeeding level is PART or NONE, with an all-formula package and
                            ' no fallback requested.
                            If Not participantProfile.MinAgeMoNr Is Nothing Then
                                If participantProfile.MinAgeMoNr.Value >= 6 Then
                                    If Not participantProfile.MaxAgeMoNr Is Nothing Then
                                        If participantProfile.MaxAgeMoNr.Value <= 12 Then
                                            If participantProfile.SpecialDietIn Then
                                                Select Case participantProfile.BFLevelCd
                                                    Case "PART"
                                                        If allFormulaPkg AndAlso
                                                           Not useProfileFallback Then
                                                            'This may need some scrubbing.  If the limit is based on an edit to handle confluence between 2/3 and 1/3.
                                                            hresultdetails.Item("MaxUnit") += InfantExtraOuncesFormulaPartBF()
                                                            ' The extra amount is split by package size. An
                                                            ' extra 30 raises MaxUnit by 30, MaxUnit2 by 20 and
                                                            ' MaxUnit1 by 10.
                                                            hresultdetails.Item("MaxUnit2") += (InfantExtraOuncesFormulaPartBF() * 2) / 3
                                                            hresultdetails.Item("MaxUnit1") += InfantExtraOuncesFormulaPartBF() / 3
                                                        End If
                                                    Case "NONE"
                                                        If allFormulaPkg AndAlso
                                                           Not useProfileFallback Then
                                                            'This may need some scrubbing.  If the limit is based on an edit to handle confluence between 2/3 and 1/3.
                                                            hresultdetails.Item("MaxUnit") += InfantExtraOuncesFormulaNoBF()
                                                            hresultdetails.Item("MaxUnit2") += (InfantExtraOuncesFormulaNoBF() * 2) / 3
                                                            hresultdetails.Item("MaxUnit1") += InfantExtraOuncesFormulaNoBF() / 3
                                                        End If
                                                End Select
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            ' Six running totals: even and odd months for each of the full (no
                            ' suffix), 2/3 ("2") and 1/3 ("1") packages.
                            hresultdetails.Add("QuantityE", Convert.ToDecimal(0))
                            hresultdetails.Add("QuantityO", Convert.ToDecimal(0))

                            hresultdetails.Add("QuantityE2", Convert.ToDecimal(0))
                            hresultdetails.Add("QuantityO2", Convert.ToDecimal(0))

                            hresultdetails.Add("QuantityE1", Convert.ToDecimal(0))
                            hresultdetails.Add("QuantityO1", Convert.ToDecimal(0))

                            Dim uom As String = String.Empty
                            ' The unit label is used only in limit alerts. A trimmed, lower-cased
                            ' "i" becomes "item(s)"; "p" becomes pennies for FI and dollars
                            ' otherwise; other codes are shown as is; an empty code means "oz".
                            If Not String.IsNullOrEmpty(prod.UOMCd) Then
                                uom = prod.UOMCd.Trim.ToLower()

                                Select Case uom
                                    Case "i"
                                        hresultdetails.Add("UOM", "item(s)")

                                    Case "p"
                                        'This is what the RX form says. it use to just be dollars but if the FI is commodity based and
                                        'the UOMCD is dollars the RX form says pennies... this is that way because something may be
                                        '65* dollars.  If we just account for dollars we miss the ability to define .65 of something if
                                        'the price is defined in dollars.  We want to say .65 pennies and note is still .65 of whatever, penny just defines
                                        'its a monetary value.
                                        If Not FIDeliveryMethod() Then
                                            hresultdetails.Add("UOM", "dollars")
                                        Else
                                            hresultdetails.Add("UOM", "pennies")
                                        End If

                                    Case Else
                                        hresultdetails.Add("UOM", uom)
                                End Select
                            Else
                                hresultdetails.Add("UOM", "oz")
                            End If

                            'now add categories
                            foods = New Hashtable
                            If Not FIDeliveryMethod() Then
                                Dim categoryPart As String = category.CategoryNr.ToString("00")
                                Dim foodNumber As String = String.Concat(categoryPart, " ", prod.SubCategoryDisplayNumberAndName)
                                foods.Add(prodContainer.ID, foodNumber)
                            Else
                                foods.Add(prodContainer.ID, prodContainer.FIDc)
                            End If

                            hresultdetails.Add("Foods", foods)
                            numOfUnitsCtr.Add(fr.FoodRuleID, hresultdetails)

                        End If


                        ' The quantity counted per issued unit is the prepared size when one is
                        ' set, else units per container, times the nutritional equivalent.
                        Dim unitsPreped As Decimal
                        If Not prodContainer.PreparedSizeNr Is Nothing Then
                            unitsPreped = prodContainer.PreparedSizeNr.Value * CDec(equivalent)
                        Else
                            unitsPreped = prodContainer.UnitsPerContainerNr * CDec(equivalent)
                        End If

                        Dim unitsIssued As Decimal

                        ' FI delivery counts the row Total across all FIs. Other delivery counts
                        ' only column F1, with DBNull treated as 0.
                        If FIDeliveryMethod() Then
                            unitsIssued = CDec(drrx("Total"))
                        Else
                            If DBNull.Value.Equals(drrx("F1")) Then
                                unitsIssued = 0
                            Else
                                unitsIssued = CDec(drrx("F1"))
                            End If

                        End If

                        ' Any Month other than "EVEN" counts toward odd months, and any other than
                        ' "ODD" toward even months. For example, Total 2 on a 12-unit container
                        ' with Month "ALL" adds 24 to both QuantityO and QuantityE.
                        If drrx("Month") <> "EVEN" Then
                            hresultdetails("QuantityO") += CDec(unitsIssued * unitsPreped)
                        End If

                        If drrx("Month").Trim <> "ODD" Then
                            hresultdetails("QuantityE") += CDec(unitsIssued * unitsPreped)
                        End If
                    Next
                    ' Records per-FI use for the FI-line checks at the end. This runs under the
                    ' same condition that sized the arrays.
                    If FIDeliveryMethod() AndAlso
                       Not MixedFI() Then
                        For i = 1 To numFulFI - 1
                            If Not DBNull.Value.Equals(drrx("F" & i.ToString)) Then
                                If drrx("F" & i.ToString) > 0 Then
                                    ' Foods outside formula and medical categories only mark their
                                    ' FI as prorated. Formula or medical rows are counted per
                                    ' month parity on that FI.
                                    If category.FormulaIn = False AndAlso
                                       (category.MedicalFoodIn Is Nothing OrElse
                                       category.MedicalFoodIn.Value = False) Then
                                        aboFulFIUsedAsProrated(i) = True
                                    Else
                                        If drrx("Month").Trim <> "ODD" Then
                                            alcFulFIEUsed(i) += 1
                                        End If
                                        If drrx("Month") <> "EVEN" Then
                                            alcFulFIUsed(i) += 1
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If


                End If
            Next

            ' 11-month infant path. The current package's food counts are compared with what was
            ' already issued in the same calendar month.
            If age2Check AndAlso
               Not FIFoodItem Is Nothing AndAlso
               Not SpecialDietIn Then

                ' Products are loaded once and cached in _productList for later calls.
                If _productList Is Nothing Then
                    _productList = FoodRuleService.GetProducts(False, False)
                End If

                ' Calendar month of the package's begin date. For example, a begin date in
                ' mid-March gives March 1 through March 31.
                Dim beginningOfMonth As New Date(Me.EffectiveBegDt.Date.Year,
                                                 Me.EffectiveBegDt.Date.Month,
                                                 1)
                ' endOfMonth is midnight at the start of the last day. The CreateDt comparison
                ' below runs up to the start of the next day, so an FI created at any time on
                ' the last day falls inside the month.
                Dim endOfMonth As Date = beginningOfMonth.AddMonths(1).AddDays(-1)

                '-----------
                'FI Max Issuance Check: Identify CURRENT Profile as compared to
                'EBT issuance food or FIs
                'CW adds food to ACAP then changes profile to 11-month-old date.
                '-----------
                Dim firstEBTPkgInCurMonth As cParticipantRX = (From partRx In part.cParticipantRXList
                                                               Where partRx.EffectiveBegDt.Date >= beginningOfMonth AndAlso
                                                                     partRx.EffectiveBegDt.Date <= endOfMonth
                                                               Order By partRx.EffectiveBegDt.Date Descending
                                                               Select partRx).FirstOrDefault

                'Check the Max Limit of this existing finances on the issaunce line

                Dim useFI As Boolean = FIDeliveryMethod()

                ' The FI check runs only if some saved package of the participant begins in the
                ' same calendar month. That package is the latest one found in the month.
                If useFI Then
                    'FI

                    'if there is no EBT yet of this Profile type in this current month then skip the logic
                    If useFI = bReturnValue AndAlso
                       Not firstEBTPkgInCurMonth Is Nothing Then

                        'get the info on the child under one food
                        Dim anFIEbtPkgInCurMonth As cFI = (From items In part.cFIList
                                                           Where items.CreateDt >= beginningOfMonth AndAlso
                                                                 items.CreateDt < endOfMonth.AddDays(1)
                                                           Order By items.CreateDt Descending
                                                           Select items).FirstOrDefault

                        ' Uses the latest FI created in that month and requires the mix counters
                        ' to show at least one food.
                        If Not anFIEbtPkgInCurMonth Is Nothing AndAlso
                           (partAdultFoodCtr > 0 OrElse
                            partInfantFoodCtr > 0) Then
                            ' numFulFI starts at 1 and only grows, so the Where clause keeps every
                            ' combination. The count is the number of FIFoodItem entries times all
                            ' containers across _productList, and it is zero only when either side
                            ' is empty.
                            Dim dynCurProfFIInfo2Check = (From fiFoodItem In FIFoodItem
                                                          From productRO In _productList
                                                          From container In productRO.cProdContainerReadOnlyList
                                                          Where Not container.AllowWithInfantIn Or
                                                                numFulFI > 0 Or num23FI > 0).Count
                            ' Error 4834 is raised when adult foods meet a positive count, or
                            ' infant foods meet a zero count. Allow-with-infant foods count as
                            ' adult here.
                            If (partAdultFoodCtr > 0 AndAlso
                                dynCurProfFIInfo2Check > 0) OrElse
                               (partInfantFoodCtr > 0 AndAlso
                                dynCurProfFIInfo2Check = 0) Then
                                bGoodToGo = False
                                Dim aAlert As New Alert
                                Dim error4834 As cErrorMessage = errorService.GetErrorMessage(4834)
                                aAlert.Number = error4834.PublicErrorCd.ToString
                                aAlert.EntityId = participantID
                                aAlert.Title = AlertVerificationTitle
                                aAlert.Description = error4834.PublicErrorDc
                                alerts.Add(aAlert)

                            End If

                        End If
                    End If
                Else

                    'EBT
                    _partEBTIssuance = Nothing
                    ' The EBT path raises no alert. It clears _partEBTIssuance and may set it to
                    ' the participant's latest EBT issuance for other code to use.
                    Dim currentMonthStart As New Date(Today.Date.Year,
                                                      Today.Date.Month,
                                                      1)

                    ' Applies only when a package exists in the month and the package begins in
                    ' today's calendar month.
                    If Not firstEBTPkgInCurMonth Is Nothing Then
                        If currentMonthStart.Month = Me.EffectiveBegDt.Month AndAlso
                           currentMonthStart.Year = Me.EffectiveBegDt.Year Then

                            'There is no dates on the EBT interface so we will not worry about date and pick the most recent
                            'EBT record in the DB.
                            Dim latestEBTIssuance As cParticipantEBTIssuance = (From ebtIssuedFood In part.cParticipantEBTIssuanceList
                                                                                Order By ebtIssuedFood.CreateDt Descending
                                                                                Select ebtIssuedFood).FirstOrDefault

                            ' The latest EBT issuance is chosen by CreateDt alone, whatever month
                            ' it falls in.
                            If Not latestEBTIssuance Is Nothing AndAlso
                               (partAdultFoodCtr > 0 OrElse
                                partInfantFoodCtr > 0) Then
                                Dim dynCurProfFIInfo2Check = (From fiFoodItem In FIFoodItem
                                                              From productRO In _productList
                                                              From container In productRO.cProdContainerReadOnlyList
                                                              Where Not container.AllowWithInfantIn Or
                                                                    numFulFI > 0 Or num23FI > 0).Count
                                ' Unlike the FI test, allow-with-infant foods are subtracted from
                                ' the adult count. Two adult foods of which one is allow-with, for
                                ' example, still count as one adult food.
                                If (partAdultFoodCtr - partAllowWithInfantFoodCtr > 0 AndAlso
                                    dynCurProfFIInfo2Check > 0) OrElse
                                   (partInfantFoodCtr > 0 AndAlso
                                    dynCurProfFIInfo2Check = 0) Then
                                    _partEBTIssuance = latestEBTIssuance
                                End If

                            End If
                        End If
                    End If
                End If

            Else
                ' Nullable logic: with an in-category participant but an unknown age,
                ' contextualAge >= 11 is Nothing. Nothing AndAlso True stays Nothing, and the If
                ' below lets Nothing through.
                Dim isParentSuplementChild As Boolean? = If(childInCategory,
                                                            contextualAge >= 11,
                                                            False) AndAlso
                                                         Not FIFoodItem Is Nothing AndAlso
                                                         Not SpecialDietIn

                ' Reached by participants who are not on the 11-month infant path, such as
                ' 12-month infants and 11- or 12-month child-type participants.
                If isParentSuplementChild Is Nothing OrElse
                   isParentSuplementChild.Value Then

                    ' Also Nothing when the age is unknown. The If below treats Nothing as False,
                    ' so an unknown age never enters.
                    Dim isAgeWithInfantProfileCatAdult As Boolean? = contextualAge < 13

                    ' Entry needs an age below 13 months and a non-Nothing flag. For example, a
                    ' child-type participant at 12 months without a special diet enters.
                    If isAgeWithInfantProfileCatAdult AndAlso
                       Not isParentSuplementChild Is Nothing Then

                        If _productList Is Nothing Then
                            _productList = FoodRuleService.GetProducts(False, False)
                        End If

                        Dim beginningOfMonth As New Date(Me.EffectiveBegDt.Date.Year,
                                                         Me.EffectiveBegDt.Date.Month,
                                                         1)
                        Dim endOfMonth As Date = beginningOfMonth.AddMonths(1).AddDays(-1)

                        'Check the Max Limit of this existing finances on the issaunce line

                        Dim useFI As Boolean = FIDeliveryMethod()

                        ' Same FI test as the 11-month path, but it does not require another
                        ' package in the month first.
                        If useFI Then
                            'FI
                            If useFI = bReturnValue Then

                                'get the info on the child under one food
                                Dim anFIEbtPkgInCurMonth As cFI = (From items In part.cFIList
                                                                   Where items.CreateDt >= beginningOfMonth AndAlso
                                                                         items.CreateDt < endOfMonth.AddDays(1)
                                                                   Order By items.CreateDt Descending
                                                                   Select items).FirstOrDefault

                                If Not anFIEbtPkgInCurMonth Is Nothing AndAlso
                                   (partAdultFoodCtr > 0 OrElse
                                    partInfantFoodCtr > 0) Then
                                    Dim dynCurProfFIInfo2Check = (From fiFoodItem In FIFoodItem
                                                                  From productRO In _productList
                                                                  From container In productRO.cProdContainerReadOnlyList
                                                                  Where Not container.AllowWithInfantIn Or
                                                                        numFulFI > 0 Or num23FI > 0).Count
                                    If (partAdultFoodCtr > 0 AndAlso
                                        dynCurProfFIInfo2Check > 0) OrElse
                                       (partInfantFoodCtr > 0 AndAlso
                                        dynCurProfFIInfo2Check = 0) Then
                                        bGoodToGo = False
                                        Dim aAlert As New Alert
                                        Dim error4834 As cErrorMessage = errorService.GetErrorMessage(4834)
                                        aAlert.Number = error4834.PublicErrorCd.ToString
                                        aAlert.EntityId = participantID
                                        aAlert.Title = AlertVerificationTitle
                                        aAlert.Description = error4834.PublicErrorDc
                                        alerts.Add(aAlert)

                                    End If

                                End If
                            End If
                        Else

                            'EBT
                            _partEBTIssuance = Nothing
                            Dim currentMonthStart As New Date(Today.Date.Year,
                                                              Today.Date.Month,
                                                              1)

                            ' EBT path: only a package beginning in today's calendar month can set
                            ' _partEBTIssuance, which was just cleared.
                            If currentMonthStart.Month = Me.EffectiveBegDt.Month AndAlso
                               currentMonthStart.Year = Me.EffectiveBegDt.Year Then

                                'There is no dates on the EBT interface so we will not worry about date and pick the most recent
                                'EBT record in the DB.
                                Dim latestEBTIssuance As cParticipantEBTIssuance = (From ebtIssuedFood In part.cParticipantEBTIssuanceList
                                                                                    Order By ebtIssuedFood.CreateDt Descending
                                                                                    Select ebtIssuedFood).FirstOrDefault

                                ' Same selection rule as the 11-month EBT path, with the
                                ' allow-with-infant foods excluded from the adult count.
                                If Not latestEBTIssuance Is Nothing Then
                                    If partAdultFoodCtr > 0 OrElse
                                       partInfantFoodCtr > 0 Then
                                        Dim dynCurProfFIInfo2Check = (From fiFoodItem In FIFoodItem
                                                                      From productRO In _productList
                                                                      From container In productRO.cProdContainerReadOnlyList
                                                                      Where Not container.AllowWithInfantIn Or
                                                                            numFulFI > 0 Or num23FI > 0).Count
                                        If (partAdultFoodCtr - partAllowWithInfantFoodCtr > 0 AndAlso
                                            dynCurProfFIInfo2Check > 0) OrElse
                                           (partInfantFoodCtr > 0 AndAlso
                                            dynCurProfFIInfo2Check = 0) Then
                                            _partEBTIssuance = latestEBTIssuance
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If


            ' One alert per FI number whose positive-issuance row count exceeds MaxFILines(). For
            ' example, a limit of 5 with six rows issuing on F1 reports "Full Package FI 1".
            For Each paFullLineCount In paFullLines.Keys
                If paFullLines(paFullLineCount) > MaxFILines() Then
                    bGoodToGo = False
                    Dim error10406 As cErrorMessage = errorService.GetErrorMessage(10406)
                    Dim aAlert3 As New Alert
                    aAlert3.Number = error10406.PublicErrorCd.ToString
                    aAlert3.EntityId = participantID
                    aAlert3.Title = AlertVerificationTitle
                    If FIDeliveryMethod() Then
                        Dim aastring As String = String.Concat("Full Package FI ", paFullLineCount.ToString)
                        aAlert3.Description = String.Format(error10406.PublicErrorDc, aastring)
                    Else
                        aAlert3.Description = String.Format(error10406.PublicErrorDc, "Full Package")
                    End If
                    alerts.Add(aAlert3)
                End If
            Next


            'THE 2/3RDS AMOUNTS & 1/3RD OUNCES SECTION

            Dim twoThirdFoodCat As New SortedList(Of Byte, Int16)

            ' 2/3 pass. Per-FI line counting always runs, but the minimum, decimal and multiplier
            ' checks need proration. The expiry, infant, category-flag and allowed-food checks of
            ' the full pass are not repeated.
            For Each drrx As DataRow In TwoThirdRxFoodPackage.Tables(0).Rows
                If drrx.RowState <> DataRowState.Deleted Then
                    Dim prodContainers As ClientList(Of cProdContainerReadOnly) = _foodRuleService.GetContainers(drrx("CategoryID"), False, False)
                    Dim prodContainer As cProdContainerReadOnly
                    Dim containerSearchCriteria As New Hashtable
                    containerSearchCriteria.Add("ID", drrx("ItemID"))
                    prodContainer = prodContainers.FindFirstInTheList(containerSearchCriteria)
                    Dim prod As cProductReadOnly = _foodRuleService.GetProduct(prodContainer.Prod_ID)

                    containerSearchCriteria.Clear()
                    containerSearchCriteria.Add("ID", prod.FC_ID)
                    Dim category As cFoodCategoryReadOnly = allCategories.FindFirstInTheList(containerSearchCriteria)

                    ' Adds to the same ItemID totals as the full pass, so a positive 2/3 amount
                    ' can offset a zero full-package total.
                    If numOfUnitsTotals.Contains(drrx("ItemID")) Then
                        numOfUnitsTotals(drrx("ItemID")) += drrx("Total")
                    Else
                        numOfUnitsTotals.Add(drrx("ItemID"), drrx("Total"))
                    End If

                    ' Same "F" plus digit column filter as the full pass, counted into
                    ' twoThirdFoodCat.
                    For Each dc As DataColumn In drrx.Table.Columns
                        If dc.ColumnName.Substring(0, 1) = "F" AndAlso
                           IsNumeric(dc.ColumnName.Substring(1, 1)) AndAlso
                           Not prod Is Nothing Then

                            If Not DBNull.Value.Equals(drrx(dc.ColumnName)) Then
                                Dim unitsIssued As Decimal = CDec(drrx(dc.ColumnName))

                                If unitsIssued > 0 Then
                                    Dim FI As Byte = CByte(dc.ColumnName.Substring(1, dc.ColumnName.Length - 1))
                                    If Byte.TryParse(dc.ColumnName.Substring(1, dc.ColumnName.Length - 1), FI) Then
                                        If twoThirdFoodCat.ContainsKey(FI) Then
                                            twoThirdFoodCat(FI) += 1
                                        Else
                                            twoThirdFoodCat.Add(FI, 1)
                                        End If
                                    End If
                                End If

                                ' The package-size label "2/3" goes into the 4824 and 4825 texts.
                                ' Without proration these checks are skipped entirely.
                                If unitsIssued > 0 AndAlso
                                   unitsIssued < prod.MinimumIssuanceNr AndAlso
                                   AllowProration() = "YES" Then
                                    bGoodToGo = False
                                    Dim aAlert As New Alert
                                    Dim error4824 As cErrorMessage = errorService.GetErrorMessage(4824)
                                    aAlert.Number = error4824.PublicErrorCd.ToString
                                    aAlert.EntityId = participantID
                                    aAlert.Title = AlertVerificationTitle
                                    Dim lstDataElements As New List(Of String)
                                    lstDataElements.Add(prodContainer.FIDc.ToString())
                                    lstDataElements.Add("2/3")
                                    lstDataElements.Add(prod.MinimumIssuanceNr.ToString())
                                    Dim description As String = String.Format(error4824.PublicErrorDc, lstDataElements.ToArray)
                                    aAlert.Description = description
                                    alerts.Add(aAlert)
                                End If

                                If unitsIssued > 0 AndAlso
                                   AllowProration() = "YES" Then
                                    bGoodToGo = VerifyDecimalBasedIssuance(unitsIssued, "2/3", prodContainer, prod, alerts, participantID, errorService) AndAlso bGoodToGo
                                End If

                                If Not prod.MultiplierIssuanceNr Is Nothing Then
                                    If prod.MultiplierIssuanceNr.Value > 1 AndAlso
                                       AllowProration() = "YES" AndAlso
                                       unitsIssued > 0 Then
                                        If unitsIssued Mod prod.MultiplierIssuanceNr.Value <> 0 Then
                                            bGoodToGo = False
                                            Dim aAlert As New Alert
                                            Dim error4825 As cErrorMessage = errorService.GetErrorMessage(4825)
                                            aAlert.Number = error4825.PublicErrorCd.ToString
                                            aAlert.EntityId = participantID
                                            aAlert.Title = AlertVerificationTitle
                                            Dim lstDataElements As New List(Of String)
                                            lstDataElements.Add(prodContainer.FIDc.ToString())
                                            lstDataElements.Add("2/3")
                                            lstDataElements.Add(prod.MultiplierIssuanceNr.Value.ToString())
                                            Dim description As String = String.Format(error4825.PublicErrorDc, lstDataElements.ToArray)
                                            aAlert.Description = description
                                            alerts.Add(aAlert)
                                        End If
                                    End If
                                End If


                            End If
                        End If
                    Next

                    ' Rules are matched to the row's container exactly as in the full pass.
                    categoryCheck.Clear()

                    For Each foodrule As cFoodRuleForProfile In foodsAllowed2Use
                        For Each frextra As cFoodInFoodRule In foodrule.cFoodInFoodRuleList
                            If frextra.ContainerID = CType(drrx.Item("ItemID"), Guid) Then
                                categoryCheck.Add(foodrule)
                                Exit For
                            End If
                        Next
                    Next

                    For Each fr As cFoodRuleForProfile In categoryCheck
                        Dim equivalent As Decimal = 1
                        For Each prodfr As cFRProdReadOnly In prod.cFRProdReadOnlyList
                            If prodfr.FDR_ID = fr.FoodRuleID Then
                                equivalent = prodfr.NutritionalEqNr
                                Exit For
                            End If
                        Next

                        ' Only rules already created by the full pass receive 2/3 quantities. A
                        ' rule reached only from this table gets no entry and therefore no limit
                        ' check.
                        If numOfUnitsCtr.Contains(fr.FoodRuleID) Then
                            Dim hresultdetails As Hashtable = CType(numOfUnitsCtr.Item(fr.FoodRuleID), Hashtable)
                            Dim foods As Hashtable = CType(hresultdetails.Item("Foods"), Hashtable)

                            Dim unitsPreped As Decimal
                            If Not prodContainer.PreparedSizeNr Is Nothing Then
                                unitsPreped = prodContainer.PreparedSizeNr.Value * CDec(equivalent)
                            Else
                                unitsPreped = prodContainer.UnitsPerContainerNr * CDec(equivalent)
                            End If

                            Dim unitsIssued As Decimal

                            If FIDeliveryMethod() Then
                                unitsIssued = CDec(drrx("Total"))
                            Else
                                If DBNull.Value.Equals(drrx("F1")) Then
                                    unitsIssued = 0
                                Else
                                    unitsIssued = CDec(drrx("F1"))
                                End If
                            End If

                            ' Same even/odd split as the full pass, written to the QuantityO2 and
                            ' QuantityE2 totals.
                            If drrx("Month") <> "EVEN" Then
                                hresultdetails("QuantityO2") += CDec(unitsIssued * unitsPreped)
                            End If

                            If drrx("Month").Trim <> "ODD" Then
                                hresultdetails("QuantityE2") += CDec(unitsIssued * unitsPreped)
                            End If
                        End If
                    Next

                    ' Per-FI use for the 2/3 table, feeding the 2/3 FI-line check at the end.
                    If FIDeliveryMethod() AndAlso
                       Not MixedFI() Then
                        For i = 1 To num23FI - 1
                            If Not DBNull.Value.Equals(drrx("F" & i.ToString)) Then
                                If drrx("F" & i.ToString) > 0 Then
                                    If category.FormulaIn = False AndAlso
                                       (category.MedicalFoodIn Is Nothing OrElse
                                       category.MedicalFoodIn.Value = False) Then
                                        abo23FIUsedAsProrated(i) = True
                                    Else
                                        If drrx("Month").Trim <> "ODD" Then
                                            al23FIEUsed(i) += 1
                                        End If
                                        If drrx("Month") <> "EVEN" Then
                                            al23FIUsed(i) += 1
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If

                End If
            Next

            ' The line limit for the 2/3 package is enforced only with proration. The counts are
            ' still gathered without it.
            If AllowProration().TrimEnd = "YES" Then
                For Each paFullLineCount In twoThirdFoodCat.Keys
                    If twoThirdFoodCat(paFullLineCount) > MaxFILines() Then
                        bGoodToGo = False
                        Dim error10406 As cErrorMessage = errorService.GetErrorMessage(10406)
                        Dim aAlert3 As New Alert
                        aAlert3.Number = error10406.PublicErrorCd.ToString
                        aAlert3.EntityId = participantID
                        aAlert3.Title = AlertVerificationTitle
                        If FIDeliveryMethod() Then
                            Dim aastring As String = String.Concat("2/3 Package FI ", paFullLineCount.ToString)
                            aAlert3.Description = String.Format(error10406.PublicErrorDc, aastring)
                        Else
                            aAlert3.Description = String.Format(error10406.PublicErrorDc, "2/3 Package")
                        End If
                        alerts.Add(aAlert3)
                    End If
                Next
            End If

            'The 1/3rd Package
            Dim oneThirdFoodCat As New SortedList(Of Byte, Int16)

            ' 1/3 pass. It mirrors the 2/3 pass, writes to the "1" totals and uses the "1/3"
            ' label.
            For Each drrx As DataRow In OneThirdRxFoodPackage.Tables(0).Rows
                If drrx.RowState <> DataRowState.Deleted Then
                    Dim prodContainers As ClientList(Of cProdContainerReadOnly) = _foodRuleService.GetContainers(drrx("CategoryID"), False, False)
                    Dim containerSearchCriteria As New Hashtable
                    containerSearchCriteria.Add("ID", drrx("ItemID"))
                    Dim prodContainer As cProdContainerReadOnly = prodContainers.FindFirstInTheList(containerSearchCriteria)
                    Dim prod As cProductReadOnly = _foodRuleService.GetProduct(prodContainer.Prod_ID)

                    containerSearchCriteria.Clear()
                    containerSearchCriteria.Add("ID", prod.FC_ID)
                    Dim category As cFoodCategoryReadOnly = allCategories.FindFirstInTheList(containerSearchCriteria)

                    ' The 1/3 amounts also join the ItemID totals used by the zero-issuance check.
                    If numOfUnitsTotals.Contains(drrx("ItemID")) Then
                        numOfUnitsTotals(drrx("ItemID")) += drrx("Total")
                    Else
                        numOfUnitsTotals.Add(drrx("ItemID"), drrx("Total"))
                    End If

                    'check minimum of issued units
                    For Each dcol As DataColumn In drrx.Table.Columns
                        If dcol.ColumnName.Substring(0, 1) = "F" AndAlso
                           IsNumeric(dcol.ColumnName.Substring(1, 1)) AndAlso
                           Not prod Is Nothing Then

                            If Not DBNull.Value.Equals(drrx(dcol.ColumnName)) Then
                                Dim unitsIssued As Decimal = CDec(drrx(dcol.ColumnName))

                                If unitsIssued > 0 Then
                                    Dim FI As Byte = CByte(dcol.ColumnName.Substring(1, dcol.ColumnName.Length - 1))
                                    If Byte.TryParse(dcol.ColumnName.Substring(1, dcol.ColumnName.Length - 1), FI) Then
                                        If oneThirdFoodCat.ContainsKey(FI) Then
                                            oneThirdFoodCat(FI) += 1
                                        Else
                                            oneThirdFoodCat.Add(FI, 1)
                                        End If
                                    End If
                                End If

                                ' Minimum, decimal and multiplier checks for the 1/3 package,
                                ' again only with proration.
                                If unitsIssued > 0 AndAlso
                                   unitsIssued < prod.MinimumIssuanceNr AndAlso
                                   AllowProration().TrimEnd = "YES" Then
                                    bGoodToGo = False
                                    Dim aAlert As New Alert
                                    Dim error4824 As cErrorMessage = errorService.GetErrorMessage(4824)
                                    aAlert.Number = error4824.PublicErrorCd.ToString
                                    aAlert.EntityId = participantID
                                    aAlert.Title = AlertVerificationTitle
                                    Dim lstDataElements As New List(Of String)
                                    lstDataElements.Add(prodContainer.FIDc.ToString())
                                    lstDataElements.Add("1/3")
                                    lstDataElements.Add(prod.MinimumIssuanceNr.ToString())
                                    Dim description As String = String.Format(error4824.PublicErrorDc, lstDataElements.ToArray)
                                    aAlert.Description = description
                                    alerts.Add(aAlert)
                                End If

                                If unitsIssued > 0 AndAlso
                                   AllowProration().TrimEnd = "YES" Then
                                    bGoodToGo = VerifyDecimalBasedIssuance(unitsIssued, "1/3", prodContainer, prod, alerts, participantID, errorService) AndAlso bGoodToGo
                                End If

                                If Not prod.MultiplierIssuanceNr Is Nothing Then
                                    If prod.MultiplierIssuanceNr.Value > 1 AndAlso
                                       AllowProration().TrimEnd = "YES" AndAlso
                                       unitsIssued > 0 Then
                                        If unitsIssued Mod prod.MultiplierIssuanceNr.Value <> 0 Then
                                            bGoodToGo = False
                                            Dim aAlert As New Alert
                                            Dim error4825 As cErrorMessage = errorService.GetErrorMessage(4825)
                                            aAlert.Number = error4825.PublicErrorCd.ToString
                                            aAlert.EntityId = participantID
                                            aAlert.Title = AlertVerificationTitle
                                            Dim lstDataElements As New List(Of String)
                                            lstDataElements.Add(prodContainer.FIDc.ToString())
                                            lstDataElements.Add("1/3")
                                            lstDataElements.Add(prod.MultiplierIssuanceNr.Value.ToString())
                                            Dim description As String = String.Format(error4825.PublicErrorDc, lstDataElements.ToArray)
                                            aAlert.Description = description
                                            alerts.Add(aAlert)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next

                    categoryCheck.Clear()

                    For Each foodrule As cFoodRuleForProfile In foodsAllowed2Use
                        For Each frextra As cFoodInFoodRule In foodrule.cFoodInFoodRuleList
                            If frextra.ContainerID = CType(drrx.Item("ItemID"), Guid) Then
                                categoryCheck.Add(foodrule)
                                Exit For
                            End If
                        Next
                    Next

                    For Each fr As cFoodRuleForProfile In categoryCheck
                        Dim equivalent As Decimal = 1
                        For Each prodfr As cFRProdReadOnly In prod.cFRProdReadOnlyList
                            If prodfr.FDR_ID = fr.FoodRuleID Then
                                equivalent = prodfr.NutritionalEqNr
                                Exit For
                            End If
                        Next

                        ' As with 2/3, only rules already created by the full pass receive these
                        ' quantities.
                        If numOfUnitsCtr.Contains(fr.FoodRuleID) Then
                            Dim hresultdetails As Hashtable = CType(numOfUnitsCtr.Item(fr.FoodRuleID), Hashtable)
                            Dim foods As Hashtable = CType(hresultdetails.Item("Foods"), Hashtable)

                            Dim unitsPreped As Decimal
                            If Not prodContainer.PreparedSizeNr Is Nothing Then
                                unitsPreped = prodContainer.PreparedSizeNr.Value * CDec(equivalent)
                            Else
                                unitsPreped = prodContainer.UnitsPerContainerNr * CDec(equivalent)
                            End If

                            Dim unitsIssued As Decimal

                            If FIDeliveryMethod() Then
                                unitsIssued = CDec(drrx("Total"))
                            Else
                                If DBNull.Value.Equals(drrx("F1")) Then
                                    unitsIssued = 0
                                Else
                                    unitsIssued = CDec(drrx("F1"))
                                End If
                            End If

                            If drrx("Month") <> "EVEN" Then
                                hresultdetails("QuantityO1") += CDec(unitsIssued * unitsPreped)
                            End If

                            If drrx("Month").Trim <> "ODD" Then
                                hresultdetails("QuantityE1") += CDec(unitsIssued * unitsPreped)
                            End If
                        End If
                    Next

                    ' Per-FI use for the 1/3 table, feeding the 1/3 FI-line check at the end.
                    If FIDeliveryMethod() AndAlso
                       Not MixedFI() Then
                        For i = 1 To num13FI - 1
                            If Not DBNull.Value.Equals(drrx("F" & i.ToString)) Then
                                If drrx("F" & i.ToString) > 0 Then
                                    If category.FormulaIn = False AndAlso
                                       (category.MedicalFoodIn Is Nothing OrElse
                                       category.MedicalFoodIn.Value = False) Then
                                        abo13FIUsedAsProrated(i) = True
                                    Else
                                        If drrx("Month").Trim <> "ODD" Then
                                            al13FIEUsed(i) += 1
                                        End If
                                        If drrx("Month") <> "EVEN" Then
                                            al13FIUsed(i) += 1
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If

                End If
            Next

            ' Line limit for the 1/3 package, enforced only with proration.
            If AllowProration().TrimEnd = "YES" Then
                For Each paFullLineCount In oneThirdFoodCat.Keys
                    If oneThirdFoodCat(paFullLineCount) > MaxFILines() Then
                        bGoodToGo = False
                        Dim error10406 As cErrorMessage = errorService.GetErrorMessage(10406)
                        Dim aAlert3 As New Alert
                        aAlert3.Number = error10406.PublicErrorCd.ToString
                        aAlert3.EntityId = participantID
                        aAlert3.Title = AlertVerificationTitle
                        If FIDeliveryMethod() Then
                            Dim aastring As String = String.Concat("1/3 Package FI ", paFullLineCount.ToString)
                            aAlert3.Description = String.Format(error10406.PublicErrorDc, aastring)
                        Else
                            aAlert3.Description = String.Format(error10406.PublicErrorDc, "1/3 Package")
                        End If
                        alerts.Add(aAlert3)
                    End If
                Next
            End If

            ' Must check for zero total units issued
            For Each drrx As DataRow In RxFoodPackage.Tables(0).Rows
                ' Only full-package rows are checked, against the combined total of their ItemID.
                ' Each such row with a combined total of 0 or less gets its own alert.
                If drrx.RowState <> DataRowState.Deleted Then
                    If numOfUnitsTotals.Contains(drrx("ItemID")) AndAlso
                       numOfUnitsTotals(drrx("ItemID")) <= 0 Then
                        bGoodToGo = False
                        Dim error4823 As cErrorMessage
                        ' Both message choices fail the package. Proration decides only which
                        ' message text is used.
                        If AllowProration().TrimEnd = "YES" Then
                            error4823 = errorService.GetErrorMessage(4823) 'Name Zero Issuance for Proration WARNING
                        Else
                            error4823 = errorService.GetErrorMessage(4837) 'Name Zero Issuance for Proration ERROR
                        End If

                        Dim aAlert5 As New Alert
                        aAlert5.Number = error4823.PublicErrorCd.ToString
                        aAlert5.EntityId = participantID
                        aAlert5.Title = AlertVerificationTitle
                        ' The row's ItemDescription fills the message.
                        aAlert5.Description = String.Format(error4823.PublicErrorDc, drrx("ItemDescription"))
                        alerts.Add(aAlert5)
                    End If
                End If
            Next

            ' Limit check per food rule. It covers only rules created in the full pass.
            For Each foodRuleIDKey In numOfUnitsCtr.Keys

                Dim foodRuleID As Guid = CType(foodRuleIDKey, Guid)
                Dim fieldsToCheck As Hashtable = CType(numOfUnitsCtr.Item(foodRuleID), Hashtable)
                Dim foods As Hashtable = CType(fieldsToCheck.Item("Foods"), Hashtable)
                ' Math.Round on Decimal rounds half to even. For example, 12.345 becomes 12.34.
                Dim quantityE As Decimal = Math.Round(fieldsToCheck("QuantityE"), 2)
                Dim quantityO As Decimal = Math.Round(fieldsToCheck("QuantityO"), 2)
                Dim quantityE2 As Decimal = Math.Round(fieldsToCheck("QuantityE2"), 2)
                Dim quantityO2 As Decimal = Math.Round(fieldsToCheck("QuantityO2"), 2)
                Dim quantityE1 As Decimal = Math.Round(fieldsToCheck("QuantityE1"), 2)
                Dim quantityO1 As Decimal = Math.Round(fieldsToCheck("QuantityO1"), 2)
                ' Set when averaging applies. That happens only with overlapping months, where
                ' some package size has both even and odd totals positive and unequal. The flag
                ' then applies to all three size checks.
                Dim ansIsFucked As Boolean = False

                Dim exceedsLimit As Boolean = False

                If foodOverlap Then
                    If quantityE > 0 AndAlso
                       quantityO > 0 AndAlso
                       quantityE <> quantityO Then
                        ansIsFucked = True
                    ElseIf quantityE2 > 0 AndAlso
                           quantityO2 > 0 AndAlso
                           quantityE2 <> quantityO2 Then
                        ansIsFucked = True
                    ElseIf quantityE1 > 0 AndAlso
                           quantityO1 > 0 AndAlso
                           quantityE1 <> quantityO1 Then
                        ansIsFucked = True
                    End If
                End If

                ' With averaging, the mean of even and odd must not exceed the limit. For example,
                ' E = 24, O = 12 and MaxUnit 20 gives a mean of 18, which passes. Without
                ' averaging, 24 would exceed 20.
                If ansIsFucked Then
                    '-------Full----------
                    'This change was made based on discussion when a person for a specific time was allowed a 19oz allowance for a buff. level
                    'SIU was found and everything disappeared.  This guy has two profiles, 18-24 month by month in this case and 4-11 month
                    'odd months nothing, even none, but they had a three profile where they spoiled the baby so the expiration was late and
                    'This person in two differnt profiles at one time which considered an overlay.  The rule in this and many other states
                    'based on agreed on policy is to allow the max amount possible.
                    If fieldsToCheck("MaxUnit") < ((quantityE + quantityO) / 2) Then
                        exceedsLimit = True
                    End If
                Else
                    ' Without averaging, each month parity must stay within the limit on its own.
                    If fieldsToCheck("MaxUnit") < quantityE Or
                       fieldsToCheck("MaxUnit") < quantityO Then
                        exceedsLimit = True
                    End If
                End If

                ' Error 31033 receives four values: the rule name, the food codes, the limit and
                ' the amount granted, each followed by the unit label.
                If exceedsLimit Then
                    bGoodToGo = False

                    Dim alert5 As New Alert
                    Dim error31033 As cErrorMessage = errorService.GetErrorMessage(31033)
                    alert5.Number = error31033.PublicErrorCd.ToString
                    alert5.EntityId = participantID
                    alert5.Title = AlertVerificationTitle

                    ' A " ** C&A **" suffix marks alerts produced under averaging.
                    Dim foodName As String = fieldsToCheck("Name")
                    If ansIsFucked Then
                        foodName &= " ** C&A **"
                    End If

                    ' Food labels are joined with "; ". Hashtable.Values has no defined order, so
                    ' the sequence of the labels can vary.
                    Dim foodCodes As String = String.Empty
                    For Each foodCode As String In foods.Values
                        If foodCodes.Length <= 0 Then
                            foodCodes = foodCode.Trim
                        Else
                            foodCodes &= "; " & foodCode.Trim
                        End If
                    Next

                    Dim maxUnitsAllowed As Decimal = CType(fieldsToCheck("MaxUnit"), Decimal)

                    ' The larger unrounded month total is reported even under averaging. With E =
                    ' 24, O = 12 and a limit of 17, the mean of 18 fails and the alert shows 17.00
                    ' against 24.00.
                    Dim unitsGranted As Decimal = 0
                    If fieldsToCheck("QuantityO") > fieldsToCheck("QuantityE") Then
                        unitsGranted = fieldsToCheck("QuantityO")
                    Else
                        unitsGranted = fieldsToCheck("QuantityE")
                    End If

                    Dim allAry As New List(Of String)
                    allAry.Add(foodName)
                    allAry.Add(foodCodes)
                    ' "###.00#" gives at least two decimals and keeps a third only if it is
                    ' nonzero. For example, 17 becomes "17.00", 18.125 becomes "18.125", and 0.5
                    ' becomes ".50".
                    allAry.Add((maxUnitsAllowed.ToString("###.00#") & " ") & fieldsToCheck("UOM"))
                    allAry.Add((unitsGranted.ToString("###.00#") & " ") & fieldsToCheck("UOM"))
                    Dim description As String = String.Format(error31033.PublicErrorDc, allAry.ToArray)
                    alert5.Description = description
                    alerts.Add(alert5)
                End If

                ' The 2/3 and 1/3 limit checks run only with proration, using the same averaging
                ' decision as the full check.
                If AllowProration().TrimEnd = "YES" Then

                    'The 2/3rd Check
                    exceedsLimit = False

                    If ansIsFucked Then

                        ' The same mean-or-each-month test, now against MaxUnit2 and the 2/3
                        ' totals.
                        If fieldsToCheck("MaxUnit2") < ((quantityE2 + quantityO2) / 2) Then
                            exceedsLimit = True
                        End If

                    Else

                        If fieldsToCheck("MaxUnit2") < quantityE2 Or
                           fieldsToCheck("MaxUnit2") < quantityO2 Then
                            exceedsLimit = True
                        End If

                    End If
                    If exceedsLimit Then
                        bGoodToGo = False

                        Dim alert5 As New Alert
                        Dim error31033 As cErrorMessage = errorService.GetErrorMessage(31033)
                        alert5.Number = error31033.PublicErrorCd.ToString
                        alert5.EntityId = participantID
                        alert5.Title = AlertVerificationTitle

                        Dim foodName As String = fieldsToCheck("Name")
                        If ansIsFucked Then
                            foodName &= " ** C&A **"
                        End If

                        Dim foodCodes As String = String.Empty
                        For Each foodCode As String In foods.Values
                            If foodCodes.Length <= 0 Then
                                foodCodes = foodCode.Trim
                            Else
                                foodCodes &= "; " & foodCode.Trim
                            End If
                        Next

                        ' The appended " for 2/3 proration" tells this alert apart from the
                        ' full-package one for the same rule.
                        foodCodes &= " for 2/3 proration"

                        Dim maxUnitsAllowed2of3 As Decimal = CType(fieldsToCheck("MaxUnit2"), Decimal)

                        ' As in the full alert, the larger unrounded month total is the amount
                        ' shown.
                        Dim unitsGranted2of3 As Decimal = If(fieldsToCheck("QuantityO2") > fieldsToCheck("QuantityE2"),
                                fieldsToCheck("QuantityO2"),
                                fieldsToCheck("QuantityE2"))

                        Dim allAry As New List(Of String)
                        allAry.Add(foodName)
                        allAry.Add(foodCodes)
                        allAry.Add((maxUnitsAllowed2of3.ToString("###.00#") & " ") & fieldsToCheck("UOM"))
                        allAry.Add((unitsGranted2of3.ToString("###.00#") & " ") & fieldsToCheck("UOM"))
                        Dim description2of3 As String = String.Format(error31033.PublicErrorDc, allAry.ToArray)
                        alert5.Description = description2of3
                        alerts.Add(alert5)
                    End If

                    'The 1/3rd Check
                    exceedsLimit = False

                    ' The 1/3 test, against MaxUnit1 and the 1/3 totals.
                    If ansIsFucked Then

                        If fieldsToCheck("MaxUnit1") < ((quantityE1 + quantityO1) / 2) Then
                            exceedsLimit = True
                        End If

                    Else

                        If fieldsToCheck("MaxUnit1") < quantityE1 Or
                           fieldsToCheck("MaxUnit1") < quantityO1 Then
                            exceedsLimit = True
                        End If

                    End If
                    If exceedsLimit Then
                        bGoodToGo = False

                        Dim alert5 As New Alert
                        Dim error31033 As cErrorMessage = errorService.GetErrorMessage(31033)
                        alert5.Number = error31033.PublicErrorCd.ToString
                        alert5.EntityId = participantID
                        alert5.Title = AlertVerificationTitle

                        Dim foodName As String = fieldsToCheck("Name")
                        If ansIsFucked Then
                            foodName &= " ** C&A **"
                        End If

                        Dim foodCodes As String = String.Empty
                        For Each foodCode As String In foods.Values
                            If foodCodes.Length <= 0 Then
                                foodCodes = foodCode.Trim
                            Else
                                foodCodes &= "; " & foodCode.Trim
                            End If
                        Next

                        ' Suffix that marks the 1/3 alert.
                        foodCodes &= " for 1/3 proration"

                        Dim maxUnitsAllowed1of3 As Decimal = CType(fieldsToCheck("MaxUnit1"), Decimal)

                        Dim unitsGranted1of3 As Decimal = If(fieldsToCheck("QuantityO1") > fieldsToCheck("QuantityE1"),
                                fieldsToCheck("QuantityO1"),
                                fieldsToCheck("QuantityE1"))

                        Dim allAry As New List(Of String)
                        allAry.Add(foodName)
                        allAry.Add(foodCodes)
                        allAry.Add((maxUnitsAllowed1of3.ToString("###.00#") & " ") & fieldsToCheck("UOM"))
                        allAry.Add((unitsGranted1of3.ToString("###.00#") & " ") & fieldsToCheck("UOM"))
                        Dim description1of3 As String = String.Format(error31033.PublicErrorDc, allAry.ToArray)
                        alert5.Description = description1of3
                        alerts.Add(alert5)
                    End If
                End If
            Next
        End If

        ' FI-line checks run even when no profile was resolved. In that case every counter is zero
        ' and nothing is flagged.
        If FIDeliveryMethod() AndAlso
           Not MixedFI() Then
            ' i runs over F1 to F(numFulFI - 1), matching the indexes filled during the full pass.
            For i = 1 To numFulFI - 1
                Dim itemsOverFI As Boolean = False

                ' An FI fails (4811) in either case: formula or medical food shares it with
                ' prorated foods, or more than one formula or medical row lands in the same month
                ' parity. For example, "ODD" with "EVEN" passes, while two "ALL" rows fail.
                If (alcFulFIEUsed(i) > 0 AndAlso aboFulFIUsedAsProrated(i)) <> True AndAlso
                   (alcFulFIUsed(i) > 0 AndAlso aboFulFIUsedAsProrated(i)) <> True AndAlso
                   (alcFulFIEUsed(i) > 1) <> True AndAlso
                   (alcFulFIUsed(i) > 1) <> True Then
                Else
                    itemsOverFI = True
                End If

                If itemsOverFI Then
                    bGoodToGo = False
                    Dim alert8 As New Alert
                    alert8.EntityId = participantID
                    alert8.Title = AlertVerificationTitle

                    Dim error4811 As cErrorMessage = errorService.GetErrorMessage(4811)
                    alert8.Number = error4811.PublicErrorCd.ToString
                    alert8.Description = String.Format(error4811.PublicErrorDc, "Full Package FI" & i.ToString)
                    alerts.Add(alert8)
                End If
            Next

            'The 2/3rd Checks
            If AllowProration().TrimEnd = "YES" Then
                ' The 2/3 FI-line check, only with proration, uses the same four conditions.
                For i = 1 To num23FI - 1
                    Dim itemsOverFI As Boolean = False

                    If (al23FIEUsed(i) > 0 AndAlso abo23FIUsedAsProrated(i)) <> True AndAlso
                       (al23FIUsed(i) > 0 AndAlso abo23FIUsedAsProrated(i)) <> True AndAlso
                       (al23FIEUsed(i) > 1) <> True AndAlso
                       (al23FIUsed(i) > 1) <> True Then
                    Else
                        itemsOverFI = True
                    End If

                    If itemsOverFI Then
                        bGoodToGo = False
                        Dim alert8 As New Alert
                        alert8.EntityId = participantID
                        alert8.Title = AlertVerificationTitle

                        Dim error4811 As cErrorMessage = errorService.GetErrorMessage(4811)
                        alert8.Number = error4811.PublicErrorCd.ToString
                        alert8.Description = String.Format(error4811.PublicErrorDc, "2/3 Package FI" & i.ToString)
                        alerts.Add(alert8)
                    End If
                Next

                'The 1/3rd Checks
                For i = 1 To num13FI - 1
                    ' The 1/3 FI-line check uses the same four conditions.
                    Dim itemsOverFI As Boolean = False

                    If (al13FIEUsed(i) > 0 AndAlso abo13FIUsedAsProrated(i)) <> True AndAlso
                       (al13FIUsed(i) > 0 AndAlso abo13FIUsedAsProrated(i)) <> True AndAlso
                       (al13FIEUsed(i) > 1) <> True AndAlso
                       (al13FIUsed(i) > 1) <> True Then
                    Else
                        itemsOverFI = True
                    End If

                    If itemsOverFI Then
                        bGoodToGo = False
                        Dim alert8 As New Alert
                        alert8.EntityId = participantID
                        alert8.Title = AlertVerificationTitle

                        Dim error4811 As cErrorMessage = errorService.GetErrorMessage(4811)
                        alert8.Number = error4811.PublicErrorCd.ToString
                        alert8.Description = String.Format(error4811.PublicErrorDc, "1/3 Package FI" & i.ToString)
                        alerts.Add(alert8)
                    End If
                Next
            End If
        End If

        ' Runs whether or not a profile was resolved, and receives firstUseDt.
        If Not VerifyMedicalDocumentation(firstUseDt) Then
            bGoodToGo = False

            Dim error10020 As cErrorMessage = Nothing
            ' Error 10020 is added only without a first-use date. With one, failed documentation
            ' fails the package silently.
            If Not firstUseDt.HasValue Then
                error10020 = errorService.GetErrorMessage(10020)
            End If

            If Not error10020 Is Nothing Then
                Dim aAlert10020 As New Alert
                aAlert10020.Number = error10020.PublicErrorCd.ToString
                aAlert10020.EntityId = participantID
                aAlert10020.Title = AlertVerificationTitle
                aAlert10020.Description = error10020.PublicErrorDc
                alerts.Add(aAlert10020)
            End If
        End If

        ' The accumulated flag. bReturnValue is not returned.
        Return bGoodToGo

    End Function

#End Region

#End Region

End Class
