' Works out breastfeeding-level descriptions for participant prescriptions, computes the first and
' last use dates of a benefit issuance, and builds new prescriptions either from a profile model
' or from a previous prescription plus a list of food changes. The infant path and the issuance
' dates both read the FI.FoodIssuanceCycle parameter. A calendar cycle starts on the 1st;
' otherwise it starts on the family floating day. The infant level comes from the formula amount
' in the package, with the infant aged in months, checked against the food rule service range.
' Both prescription builders copy the source datasets, rewrite them, prorate and parse them, then
' accept the changes.
#Region " Imports "

Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.FoodRuleController.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Library
Imports System.Text.RegularExpressions
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports TALMEBEX.FoodRuleController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.Enums
Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.SystemParameterController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.WICExtensions

#End Region

Namespace Services

    Partial Public Class ClinicServicesDataModuleService
        Implements IClinicServicesDataModuleService
        Implements IDisposable


        ''' <summary>
        ''' Returns the breastfeeding level text for an infant prescription from its formula amount.
        ''' Zero gives "No WIC Formula". An amount the food rule service rates within or outside
        ''' range gives the matching "Partial BF" text. Any other rating, or an amount too large for
        ''' Int16, gives "Full Formula".
        ''' </summary>
        Private Function GetInfantBFLevel(ByVal participant As cParticipant, ByVal rx As cParticipantRX, ByVal Profile As cPProfileReadOnly) As String


            Dim bfLevel As String = "No WIC Formula"
            Dim planOneName As String = String.Empty
            ' The prescription's food rule service is filled from the root work item when it is
            ' unset, so the prescription's own formula calculations below have a service to call.
            If rx.FoodRuleService Is Nothing Then
                rx.FoodRuleService = _rootWorkItem.Services.Get(Of IFoodRuleService)(True)
            End If
            Dim pkgSystemParameter As cSystemParameter = _rootWorkItem.Services.Get(Of ISystemParameterService)(True).GetSystemParameter("FI.FoodIssuanceCycle")

            ' Calendar mode is chosen only when the parameter value is not null and reads
            ' "Calendar" after trimming, in any letter case; a null value means floating mode.
            Dim isPkgCalendar As Boolean = Not pkgSystemParameter.CharacterValue Is Nothing AndAlso
                                           pkgSystemParameter.CharacterValue.Trim.ToLower.Equals("Calendar".ToLower)
            Dim floatingDay As Int16 = 1
            If Not isPkgCalendar Then
                floatingDay = BenefitFamily.FamilyFloatingDayToUse
                ' A family floating day of 0 means none is set, so today's day of the month is
                ' used instead.
                If floatingDay = 0 Then
                    floatingDay = DateTime.Today.Day
                End If
            End If

            ' Package date is the cycle start on or before the Rx begin date. With floating day 15
            ' and a begin date of March 10 it becomes February 15; with a begin date of March 20
            ' it stays March 15. In calendar mode the day is 1, so it is always the first of the
            ' begin month. A day the begin month lacks (today's 30th in February) is its last day.
            Dim packageDate As Date = New Date(rx.EffectiveBegDt.Year, rx.EffectiveBegDt.Month, Math.Min(floatingDay, DateTime.DaysInMonth(rx.EffectiveBegDt.Year, rx.EffectiveBegDt.Month)))
            If (floatingDay > rx.EffectiveBegDt.Day) Then
                packageDate = packageDate.AddMonths(-1)
            End If

            ' Age is in months. 4 is both the default and the age used for infants on supplemental
            ' formula, so those infants are always rated as 4 months old whatever their birth
            ' date.
            Dim Age As Integer = 4

            If rx.InfantGetsSupplementalFormula(Profile) Then
                Age = 4
            Else
                ' Age is measured at the package date, not the Rx begin date, so an infant whose
                ' monthly birthday falls between the two is counted at the younger age.
                Age = participant.CalculateAgeInMonths(participant.BirthDtDate, packageDate)
            End If

            Dim PlanOneAmount As Decimal = rx.DetermineAmountOfFormulaInPackage(planOneName, Age)

            If PlanOneAmount <> 0 Then
                ' The amount is rounded up before the range check, so 12.3 becomes 13. The
                ' Int16.MaxValue guard keeps Convert.ToInt16 from overflowing, and any larger
                ' amount is rated Full Formula without asking the service.
                If Decimal.Ceiling(PlanOneAmount) <= Int16.MaxValue Then
                    PlanOneAmount = Convert.ToInt16(Decimal.Ceiling(PlanOneAmount))
                    Select Case rx.FoodRuleService.IsWICFormulaLevelWithinRange(Age, planOneName, Convert.ToInt16(PlanOneAmount))
                        Case FormulaFeedingRange.Within
                            bfLevel = "Partial BF Within Range"
                        Case FormulaFeedingRange.OutSide
                            bfLevel = "Partial BF Out of Range"
                        Case Else
                            bfLevel = "Full Formula"

                    End Select
                Else
                    bfLevel = "Full Formula"
                End If

            Else
                bfLevel = "No WIC Formula"
            End If

            Return bfLevel
        End Function

        ''' <summary>
        ''' Sets rx.BFLevelDescription from the participant profile the prescription points to. Past
        ''' prescriptions that already carry a description are left as they are, while current and
        ''' future ones are always recomputed. Nothing changes when the prescription has no profile
        ''' ID or the profile is not found.
        ''' </summary>
        Public Sub AssignBFLevelDescription(ByVal participant As cParticipant, ByVal rx As cParticipantRX) Implements IClinicServicesDataModuleService.AssignBFLevelDescription

            If String.IsNullOrEmpty(rx.BFLevelDescription) OrElse rx.IsThisCurrentRx OrElse rx.IsThisFutureRx Then
                Dim profileId As Guid = Guid.Empty
                If rx.PPro_ID.HasValue Then
                    profileId = rx.PPro_ID.Value
                    Dim foodRuleService As IFoodRuleService = _rootWorkItem.Services.Get(Of IFoodRuleService)(True)
                    Dim profile As cPProfileReadOnly = foodRuleService.GetParticipantProfile(profileId)
                    If Not profile Is Nothing Then
                        Select Case profile.ParticipantTypeCd.Trim
                            Case "P"
                                'check if the pregnancy is multifetal
                                Dim pregnancy As cPregnancy = participant.GetPregnancy(rx.EffectiveBegDt.DateTime)
                                ' A multifetal pregnancy at the Rx begin date sets the description
                                ' to "Multiples" and returns at once; a single pregnancy or none
                                ' leaves the description as it was.
                                If Not pregnancy Is Nothing AndAlso pregnancy.MultifetalIn Then
                                    rx.BFLevelDescription = "Multiples"
                                    Exit Sub
                                End If
                            Case "B"
                                ' The profile's level code maps to the same four texts the infant
                                ' path produces. An unlisted code keeps the previous description,
                                ' and the multiples suffix is still appended to it.
                                Select Case profile.BFLevelCd
                                    Case "FLBF"
                                        rx.BFLevelDescription = "No WIC Formula"
                                    Case "PTIN"
                                        rx.BFLevelDescription = "Partial BF Within Range"
                                    Case "PTOT"
                                        rx.BFLevelDescription = "Partial BF Out of Range"
                                    Case "NOBF"
                                        rx.BFLevelDescription = "Full Formula"
                                End Select
                                'check if the pregnancy is multifetal
                                Dim pregnancy As cPregnancy = participant.GetPregnancy(rx.EffectiveBegDt.DateTime)
                                If Not pregnancy Is Nothing AndAlso pregnancy.MultifetalIn Then
                                    rx.BFLevelDescription += " - Multiples"
                                End If
                            Case "I"
                                ' Same steps as GetInfantBFLevel, except that the range check goes
                                ' through the local food rule service and each result is written
                                ' straight into the prescription.
                                Dim planOneName As String = String.Empty
                                If rx.FoodRuleService Is Nothing Then
                                    rx.FoodRuleService = foodRuleService
                                End If
                                Dim pkgSystemParameter As cSystemParameter = _rootWorkItem.Services.Get(Of ISystemParameterService)(True).GetSystemParameter("FI.FoodIssuanceCycle")

                                Dim isPkgCalendar As Boolean = Not pkgSystemParameter.CharacterValue Is Nothing AndAlso
                                                               pkgSystemParameter.CharacterValue.Trim.ToLower.Equals("Calendar".ToLower)
                                Dim floatingDay As Int16 = 1
                                If Not isPkgCalendar Then
                                    floatingDay = BenefitFamily.FamilyFloatingDayToUse
                                    If floatingDay = 0 Then
                                        floatingDay = DateTime.Today.Day
                                    End If
                                End If

                                Dim packageDate As Date = New Date(rx.EffectiveBegDt.Year, rx.EffectiveBegDt.Month, Math.Min(floatingDay, DateTime.DaysInMonth(rx.EffectiveBegDt.Year, rx.EffectiveBegDt.Month)))
                                If (floatingDay > rx.EffectiveBegDt.Day) Then
                                    packageDate = packageDate.AddMonths(-1)
                                End If

                                Dim Age As Integer = 4

                                If rx.InfantGetsSupplementalFormula(profile) Then
                                    Age = 4
                                Else
                                    Age = participant.CalculateAgeInMonths(participant.BirthDtDate, packageDate)
                                End If

                                Dim PlanOneAmount As Decimal = rx.DetermineAmountOfFormulaInPackage(planOneName, Age)

                                If PlanOneAmount <> 0 Then
                                    If Decimal.Ceiling(PlanOneAmount) <= Int16.MaxValue Then
                                        PlanOneAmount = Convert.ToInt16(Decimal.Ceiling(PlanOneAmount))
                                        Select Case foodRuleService.IsWICFormulaLevelWithinRange(Age, planOneName, Convert.ToInt16(PlanOneAmount))
                                            Case FormulaFeedingRange.Within
                                                rx.BFLevelDescription = "Partial BF Within Range"
                                            Case FormulaFeedingRange.OutSide
                                                rx.BFLevelDescription = "Partial BF Out of Range"
                                            Case Else
                                                rx.BFLevelDescription = "Full Formula"

                                        End Select
                                    Else
                                        rx.BFLevelDescription = "Full Formula"
                                    End If

                                Else
                                    rx.BFLevelDescription = "No WIC Formula"
                                End If

                        End Select
                    End If

                End If
            End If
        End Sub

        ''' <summary>
        ''' Refreshes every prescription of every current participant in the benefit family, handing
        ''' each participant and prescription pair to TryAssignBFLevelDescription.
        ''' </summary>
        Public Sub AssignBFLevelDescription() Implements IClinicServicesDataModuleService.AssignBFLevelDescription
            For Each participant As cParticipant In BenefitFamily.CurrentParticipants
                For Each rx As cParticipantRX In participant.cParticipantRXList
                    TryAssignBFLevelDescription(participant, rx)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Computes the issuance window that contains packageDate and returns it through the ByRef
        ''' arguments. The window length equals the day count of firstUseDt's month, so lastUseDt is
        ''' one day short of a month after firstUseDt.
        ''' </summary>
        Public Sub DetermineIssuanceDates(packageDate As Date, ByRef firstUseDt As Date, ByRef lastUseDt As Date) Implements IClinicServicesDataModuleService.DetermineIssuanceDates
            Dim pkgSystemParameter As cSystemParameter = _rootWorkItem.Services.Get(Of ISystemParameterService)(True).GetSystemParameter("FI.FoodIssuanceCycle")

            If Not pkgSystemParameter.CharacterValue Is Nothing AndAlso _
               pkgSystemParameter.CharacterValue.Trim.Equals("Calendar", StringComparison.CurrentCultureIgnoreCase) Then
                'use first day of the given month as issuance first use date
                firstUseDt = New Date(packageDate.Year, packageDate.Month, 1)

            Else
                Dim dayOfTheMonth As Int32 = BenefitFamily.FamilyFloatingDayToUse

                If dayOfTheMonth > 0 Then
                    ' A floating day later than the package day means the window began last month,
                    ' clamped to that month's length: floating day 31 with package date March 10
                    ' gives February 28 in a non-leap year.
                    If dayOfTheMonth > packageDate.Day Then
                        Dim prevMonth As Date = New Date(packageDate.Year, packageDate.Month, 1).AddMonths(-1)
                        firstUseDt = New Date(prevMonth.Year, prevMonth.Month, Math.Min(dayOfTheMonth, Date.DaysInMonth(prevMonth.Year, prevMonth.Month)))
                    Else


                        ' Here the floating day is no later than the package day, so it always
                        ' exists in the package month: floating day 15 with package date March 20
                        ' gives March 15.
                        firstUseDt = New Date(packageDate.Year, packageDate.Month, dayOfTheMonth)

                    End If

                Else
                    ' When the family has no floating day, today's day is used in the package
                    ' month, or its last day when the month is shorter (the 30th in February gives
                    ' the 28th). Unlike the family-day branch, there is no step back one month here.
                    dayOfTheMonth = Math.Min(Today.Day, DateTime.DaysInMonth(packageDate.Year, packageDate.Month))
                    firstUseDt = New Date(packageDate.Year, packageDate.Month, dayOfTheMonth)
                End If
            End If
            Dim lastDayOfTheMonth As Int32 = DateTime.DaysInMonth(firstUseDt.Year, firstUseDt.Month)
            ' Example: firstUseDt February 15 in a non-leap year falls in a 28-day month, so
            ' lastUseDt is February 15 plus 27 days, March 14; in calendar mode March 1 gives
            ' March 31.
            lastUseDt = firstUseDt.AddDays(lastDayOfTheMonth - 1)

        End Sub

        ''' <summary>
        ''' Builds a new editable prescription from a profile model, named "Changed " plus the model
        ''' name, starting on effectiveDate and tied to profileId.
        ''' </summary>
        Public Function CreateParticipantRx(ByVal model As FoodRuleController.Interface.BusinessEntities.cModelForProfile, ByVal effectiveDate As Date, ByVal profileId As Guid) As cParticipantRX Implements IClinicServicesDataModuleService.CreateParticipantRx
            Dim prevRx As cParticipantRX = New cParticipantRX

            prevRx.ID = Guid.NewGuid
            prevRx.EffectiveBegDt = effectiveDate
            prevRx.EditableIn = True
            'Note: If (the HCO starts to renew a participant AND the participant qualifies) OR the participant already has an ACTIVE Rx
            ' AND  We change either the food package or profile;  the Rx name should now be "Changed (POR name)"
            prevRx.Name = "Changed " & model.Name
            prevRx.PPro_ID = profileId


            prevRx.EffectiveBegDtAsSaved = prevRx.EffectiveBegDt
            'parse Rx Food Package dataset so that 
            ' the value for monthly amount and Max container size/count can be filled accurately
            Dim Rxdataset As Data.DataSet = model.FullRxDataset.Copy
            ' The three food package datasets are copied with DataSet.Copy, so prorating and
            ' parsing the prescription never alters the model's own datasets.
            prevRx.RxFoodPackage = Rxdataset
            Dim twoThirdRxFoodpackage As Data.DataSet = model.TwoThirdRxDataset.Copy
            prevRx.TwoThirdRxFoodPackage = twoThirdRxFoodpackage
            Dim oneThirdRxFoodPackage As Data.DataSet = model.OneThirdRxDataset.Copy
            prevRx.OneThirdRxFoodPackage = oneThirdRxFoodPackage
            Dim copyRXProdMedDoc As Boolean = False
            ' Only the full package is passed for prorating and parsing, with the model name and a
            ' False copy flag; the two partial packages reach it only through the prescription
            ' argument.
            ProrateAndParseRxDataset(prevRx, prevRx.RxFoodPackage, model.Name, copyRXProdMedDoc)
            ' AcceptChanges marks every row of each package unchanged, so later change tracking
            ' treats the built packages as the starting state.
            prevRx.RxFoodPackage.AcceptChanges()
            prevRx.TwoThirdRxFoodPackage.AcceptChanges()
            prevRx.OneThirdRxFoodPackage.AcceptChanges()

            Return prevRx
        End Function

        ''' <summary>
        ''' A category counts as formula when its FormulaIn flag is set or, failing that, when its
        ''' MedicalFoodIn value is True. An unknown ID or an unset MedicalFoodIn gives False.
        ''' </summary>
        Private Function IsCategoryAFormula(ByVal categoryId As Guid, ByVal categories As ClientList(Of cFoodCategoryReadOnly)) As Boolean
            Dim search As New Hashtable()
            search.Add("ID", categoryId)
            Dim category As cFoodCategoryReadOnly = categories.FindFirstInTheList(search)
            If Not category Is Nothing Then
                If category.FormulaIn Then
                    Return True
                ElseIf category.MedicalFoodIn.HasValue Then
                    Return category.MedicalFoodIn.Value
                Else
                    Return False
                End If
            End If

            Return False

        End Function

        ''' <summary>
        ''' Builds the next prescription from a previous one and a list of food changes. The name is
        ''' adapted to the profile, and the flags, comment and three package datasets are copied
        ''' from prevRx. The food changes are then applied to each copied package.
        ''' </summary>
        Public Function CreateParticipantRx(ByVal foodChangeList As ClientList(Of cFoodChange), ByVal prevRx As cParticipantRX, ByVal effectiveDate As Date, ByVal profileId As Guid) As cParticipantRX Implements IClinicServicesDataModuleService.CreateParticipantRx
            Dim newRx As cParticipantRX = New cParticipantRX
            Dim foodRuleService As IFoodRuleService = _rootWorkItem.Services.Get(Of IFoodRuleService)(True)
            Dim navtiveContainers As ClientList(Of cProdContainerReadOnly) = foodRuleService.GetContainers(True, False)
            Dim foodCategories As ClientList(Of cFoodCategoryReadOnly) = foodRuleService.GetFoodCategories(True, False)
            Dim checkAllFoodChanged As Boolean = True
            Dim copyRXProdMedDoc As Boolean = False

            Dim systemParameterService As ISystemParameterService = _rootWorkItem.Services.Get(Of ISystemParameterService)()
            Dim firsText As cSystemParameter = systemParameterService.GetSystemParameter("Food.Under2YearOldMFPText")
            Dim secondText As cSystemParameter = systemParameterService.GetSystemParameter("Food.Over2YearOldMFPText")
            Dim MfpText As String = String.Empty
            Dim formulaTex As String = String.Empty
            Dim newRxName As String = "Changed "
            Dim prevRxName As String = String.Empty
            ' Matches an age range such as "0 - 3" or "6-11": one digit, an optional space, a
            ' dash, an optional space and one or more digits.
            Dim ageRefixPattern As String = "\d\s?-\s?\d+"
            Dim rangeIndicator As String = String.Empty
            If Not firsText Is Nothing AndAlso _
             Not String.IsNullOrEmpty(firsText.CharacterValue) Then
                MfpText = firsText.CharacterValue.Trim()
            End If

            If Not secondText Is Nothing AndAlso _
                   Not String.IsNullOrEmpty(secondText.CharacterValue) Then
                formulaTex = secondText.CharacterValue.Trim()
            End If
            prevRxName = prevRx.Name.Trim

            ' Names containing "tailored", in any case, skip all renaming and keep only the trim.
            If Not prevRxName.ToLower.Contains("tailored") Then
                Dim participantProfile As cPProfileReadOnly = foodRuleService.GetParticipantProfile(profileId)
                If Not participantProfile Is Nothing Then
                    If participantProfile.ParticipantTypeCd.IsEqual("I") Then
                        ' For an infant profile with ages 4 and 5, a previous name "Infant 0 - 3
                        ' Formula" becomes "Infant 4-5 Formula". The range is changed only when
                        ' both ages are set and the name holds a match, and Replace changes every
                        ' copy of the matched text.
                        Dim ageMatch As Match = Regex.Match(prevRxName, ageRefixPattern)

                        If Not participantProfile.MinAgeMoNr Is Nothing AndAlso _
                           Not participantProfile.MaxAgeMoNr Is Nothing AndAlso _
                           ageMatch.Success Then
                            'Handle corner infant's mfp. refined pattern
                            rangeIndicator = participantProfile.MinAgeMoNr.Value.ToString & "-" & participantProfile.MaxAgeMoNr.Value.ToString
                            prevRxName = Replace(prevRxName, ageMatch.Value, rangeIndicator)
                        End If
                    ElseIf participantProfile.ParticipantTypeCd.IsEqual("C") Then
                        ' For a child profile, the under-two MFP text in the name is swapped for
                        ' the over-two text, but only when both parameters hold text and the name
                        ' contains the first one.
                        If Not String.IsNullOrEmpty(MfpText) AndAlso Not String.IsNullOrEmpty(formulaTex) AndAlso _
                            prevRxName.Contains(MfpText) Then

                            prevRxName = Replace(prevRxName, MfpText, formulaTex)
                        End If

                    End If

                End If
                ' The length test keeps Substring from failing on names shorter than seven
                ' characters. The prefix check ignores case, so "Changed Child" stays as it is
                ' while "Child Pkg" becomes "Changed Child Pkg".
                If prevRxName.Length < 7 OrElse Not prevRxName.Substring(0, 7).ToLower = "changed" Then
                    prevRxName = newRxName & prevRxName.Trim()
                Else
                    prevRxName = prevRxName.Trim()
                End If

            End If

            newRx.Name = prevRxName
            newRx.ID = Guid.NewGuid
            newRx.EffectiveBegDt = effectiveDate
            newRx.EffectiveBegDtAsSaved = newRx.EffectiveBegDt
            newRx.EditableIn = True
            ' Packages are copied from prevRx, so the food changes below alter only the new
            ' prescription.
            newRx.RxFoodPackage = prevRx.RxFoodPackage.Copy
            newRx.TwoThirdRxFoodPackage = prevRx.TwoThirdRxFoodPackage.Copy
            newRx.OneThirdRxFoodPackage = prevRx.OneThirdRxFoodPackage.Copy
            newRx.PPro_ID = profileId
            newRx.SpecialDietIn = prevRx.SpecialDietIn
            newRx.SelfReportingIn = prevRx.SelfReportingIn
            newRx.SelfReportingDetail = prevRx.SelfReportingDetail
            newRx.Comment = prevRx.Comment
            ' The same food change list is applied to each package copy; the last argument pairs
            ' 3, 2 and 1 with the full, two-thirds and one-third packages.
            CreateParticipantRXDataset(foodChangeList, navtiveContainers, foodCategories, foodRuleService, newRx.RxFoodPackage, 3)
            CreateParticipantRXDataset(foodChangeList, navtiveContainers, foodCategories, foodRuleService, newRx.TwoThirdRxFoodPackage, 2)
            CreateParticipantRXDataset(foodChangeList, navtiveContainers, foodCategories, foodRuleService, newRx.OneThirdRxFoodPackage, 1)


            ' This runs after the package rewrite and before prorating, with the all-food-changed
            ' flag set to True. Prorating then gets an empty name, unlike the model-based
            ' overload, which passes the model name.
            CopyRXProdContainerMedDoc(newRx, prevRx, checkAllFoodChanged)
            ProrateAndParseRxDataset(newRx, newRx.RxFoodPackage, String.Empty, copyRXProdMedDoc)
            newRx.RxFoodPackage.AcceptChanges()
            newRx.TwoThirdRxFoodPackage.AcceptChanges()
            newRx.OneThirdRxFoodPackage.AcceptChanges()
            Return newRx
        End Function


    End Class

End Namespace
