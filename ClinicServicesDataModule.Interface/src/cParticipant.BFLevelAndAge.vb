' Derives a breastfeeding level code for a participant over an optional date window, and also
' holds hematocrit/hemoglobin normality checks and age-text helpers. GetBFLevel picks a profile
' date and then takes one of three branches: infant, breastfeeding mother, or pregnant. The mother
' branches read each linked infant's latest interview and formula prescription, and pass verified
' prescriptions to the four-argument GetMomBFLevel, which asks _foodRuleService whether the
' formula amount is within range. GetBFLevel also writes the shared fields _totalPartINCount and
' _multiples, so both hold the results of the most recent call.
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.FoodRuleController.Interface.Services

Partial Public Class cParticipant
  Inherits cWICBusinessObject

#Region "Declarations"

#End Region


#Region "Methods"

''' <summary>
''' The infant branch returns FULL, PART or NONE. The mother and pregnant branches return FLBF,
''' PTIN, PTOT or NOBF. An empty string is returned when no branch or code matches.
''' </summary>
Public Function GetBFLevel(changedProfileDate As Date?, startDate As Date?, endDate As Date?) As String
  Dim BFLevel As String = String.Empty


  'Get the latest participant BFType based on the date
  Dim profileDate As Date? = Nothing
  ' changedProfileDate wins. Otherwise startDate is used only when a participant type record
  ' exists for it; if not, endDate is used, and it may itself be Nothing.
  If changedProfileDate.HasValue Then
    profileDate = changedProfileDate
    'If there are no records for the date, then find the latest participant type for the record
  ElseIf Not startDate.HasValue OrElse GetLatestParticipantType(startDate.Value) Is Nothing Then
    profileDate = endDate
  Else
    profileDate = startDate
  End If

  ' The order of these checks matters: a participant is tested as an infant first, then as
  ' breastfeeding, then as pregnant, and only the first match is evaluated.
  If IsParticipantInfant(profileDate) Then
    Dim interview As cInterviewInfant = Nothing

    ' endDate takes precedence over startDate when choosing which interview to read.
    If endDate.HasValue Then
      interview = GetInfantInterview(endDate.Value)
    ElseIf startDate.HasValue Then
      interview = GetInfantInterview(startDate.Value)
    Else
      'For the current date, then find the latest interview
      interview = CurrentInterviewInfant
    End If
    If interview IsNot Nothing Then
      ' Codes not listed here leave BFLevel empty.
      Select Case interview.BFActionCd.Trim
        Case "PRIM", "EXCL", "COMP"
          BFLevel = "FULL"
        Case "PART"
          BFLevel = "PART"
        Case "NEVR", "TERM"
          BFLevel = "NONE"
      End Select
    End If
  ElseIf IsParticipantBreastfeeding(profileDate) Then
    ' The within-range partial count is rebuilt on every call, because it decides when several
    ' PTIN infants are raised to FLBF.
    _totalPartINCount = 0
    BFLevel = String.Empty

    Dim hasActiveInfants As Boolean = False
    Dim totalFullBFCount As Integer = 0
    Dim totalPartialBFCount As Integer = 0

    ' Only infants whose MomPart_ID points at this participant are considered. Each qualifying
    ' infant can overwrite the level set by earlier ones, so the result depends on iteration
    ' order.
    For Each infant As cParticipant In Me.FamilyMember.BenefitFamily.CurrentParticipants
      If infant.IsInfant AndAlso infant.MomPart_ID = Me.ID Then
        ' AndAlso binds tighter than OrElse, so an infant qualifies when it is Active, under 12
        ' months as of startDate (or today), and not child-certified, or, separately, when
        ' _includePending is set and its status is Pending.
        If infant.MostRecentWicStatusDescription.StartsWith("Active") AndAlso
         infant.CalculateAgeInMonths(infant.BirthDtDate, startDate.GetValueOrDefault(Date.Today).Date) < 12 AndAlso
         (Not infant.ChildCertificationIn.HasValue OrElse Not infant.ChildCertificationIn) OrElse
         (_includePending AndAlso infant.CurrentWicStatusDescription.IsEqual("Pending")) Then

          hasActiveInfants = True

          Dim interview As cInterviewInfant = Nothing

          If endDate.HasValue Then
            interview = infant.GetInfantInterview(endDate.Value)
          ElseIf startDate.HasValue Then
            interview = infant.GetInfantInterview(startDate.Value)
          Else
            'For the current date, then find the latest interview
            interview = infant.CurrentInterviewInfant
          End If

          ' With no interview, the level comes from the prescription: a verified one is scored by
          ' formula amount, and anything else counts as FLBF.
          If interview Is Nothing Then
            Dim infantRx As cParticipantRX = Nothing
            If startDate.HasValue AndAlso endDate.HasValue Then
              infantRx = infant.GetParticipantRxInclusive(startDate.Value, endDate.Value)
            ElseIf startDate.HasValue Then
              infantRx = infant.GetLatestParticipantRx(startDate.Value)
            Else
              infantRx = infant.CurrentParticipantRx
            End If
            If infantRx IsNot Nothing AndAlso infantRx.VerifiedIn Then
              BFLevel = GetMomBFLevel(infant, startDate, infantRx, BFLevel)
            Else
              BFLevel = "FLBF"
            End If
          Else

            ' Full-breastfeeding codes are counted so that _multiples can be set after the loop.
            Select Case interview.BFActionCd.Trim
              Case "PRIM", "EXCL", "COMP"
                BFLevel = "FLBF"
                totalFullBFCount += 1
              Case "PART"
                Dim infantRx As cParticipantRX = Nothing
                If startDate.HasValue AndAlso endDate.HasValue Then
                  infantRx = infant.GetParticipantRxInclusive(startDate.Value, endDate.Value)
                ElseIf startDate.HasValue Then
                  infantRx = infant.GetLatestParticipantRx(startDate.Value)
                Else
                  infantRx = infant.CurrentParticipantRx
                End If
                ' Only partially breastfed infants older than 6 months add to totalPartialBFCount,
                ' which limits PTOT below.
                If infant.AgeInMonths > 6 Then
                  totalPartialBFCount += 1
                End If
                If infantRx IsNot Nothing AndAlso infantRx.VerifiedIn Then
                  BFLevel = GetMomBFLevel(infant, startDate, infantRx, BFLevel)
                  ' The first within-range PTIN infant stays PTIN, and a second one promotes the
                  ' mother to FLBF. For example, for partially fed twins both within range, the
                  ' count goes 1 then 2, giving PTIN then FLBF.
                  If BFLevel.IsEqual("PTIN") Then
                    If String.IsNullOrWhiteSpace(infantRx.BFLevelDescription) OrElse infantRx.BFLevelDescription.IsEqual("Partial BF Within Range") Then
                      _totalPartINCount += 1
                      BFLevel = "PTIN"
                      If _totalPartINCount > 1 Then
                        BFLevel = "FLBF"
                      End If
                    End If
                  End If
                  ' Once more than one partially fed infant over 6 months exists, a PTOT result is
                  ' cleared back to empty.
                  If BFLevel.IsEqual("PTOT") AndAlso totalPartialBFCount > 1 Then
                    BFLevel = String.Empty
                  End If
                Else
                  ' An unverified or missing prescription gives PTOT only if nothing is set yet
                  ' and at most one older partial infant has been seen.
                  If String.IsNullOrWhiteSpace(BFLevel) AndAlso totalPartialBFCount <= 1 Then
                    BFLevel = "PTOT"
                  End If
                End If
              Case "NEVR", "TERM"
                ' Never-fed and terminated codes only fill an empty level and never downgrade a
                ' level set by another infant.
                If String.IsNullOrEmpty(BFLevel) Then
                  BFLevel = "NOBF"
                End If
            End Select
          End If
        Else
          Continue For
        End If
      End If
    Next

    ' A mother with no qualifying infant is treated as fully breastfeeding.
    If Not hasActiveInfants Then
      BFLevel = "FLBF"
    End If

    ' More than one fully breastfed infant marks multiples.
    _multiples = totalFullBFCount > 1
  ElseIf IsPregnant Then
    ' Pregnant participants start at NOBF and are raised only when the same-month pregnancy
    ' interview reports exclusive breastfeeding.
    BFLevel = "NOBF"
    Dim isPregnancyGivesBenefitToExistingInfant As Boolean = False
    ' Takes the newest pregnancy interview recorded in the same calendar month and year as
    ' profileDate.
    Dim exclusiveBFOnPregnancyInterview As cInterviewPregnant = (From interview In Me.cInterviewPregnantList
                                                                 Where interview.RecordDtDate.Month = profileDate.Value.Month AndAlso
                                                                 interview.RecordDtDate.Year = profileDate.Value.Year
                                                                 Order By interview.RecordDtDate Descending).FirstOrDefault

    ' Without an exclusive-breastfeeding flag, the code skips to the multifetal check at the end
    ' of this branch.
    If exclusiveBFOnPregnancyInterview IsNot Nothing AndAlso exclusiveBFOnPregnancyInterview.ExclusiveBFIn.HasValue AndAlso exclusiveBFOnPregnancyInterview.ExclusiveBFIn Then
      ' Looks for infants of this mother born in the profile month.
      Dim existingInfants As IEnumerable(Of cParticipant) = (From part In Me.FamilyMember.BenefitFamily.CurrentParticipants
                                                             Where part.IsInfant AndAlso
                                                             part.MomPart_ID = Me.ID AndAlso
                                                             part.BirthDtDate.HasValue AndAlso
                                                             part.BirthDtDate.Value.Month = profileDate.Value.Month AndAlso
                                                             part.BirthDtDate.Value.Year = profileDate.Value.Year
                                                             Select part)

      ' If none are linked by MomPart_ID, falls back to a delivered pregnancy effective that
      ' month. Its BABY records are matched to current participants by birth date, first name and
      ' last name.
      If existingInfants Is Nothing OrElse existingInfants.Count = 0 Then

        Dim latestPregnancy As cPregnancy =
        (From pregnant In Me.cPregnancyList
         Where pregnant.ActualDeliveryDt.HasValue AndAlso
         pregnant.EffectiveDtDate.Month = profileDate.Value.Month AndAlso
         pregnant.EffectiveDtDate.Year = profileDate.Value.Year
         Order By pregnant.EffectiveDtDate Descending
         Select pregnant).FirstOrDefault

        If latestPregnancy IsNot Nothing AndAlso latestPregnancy.cInfantBornList.Count > 0 Then

          existingInfants = (From infantBorn In latestPregnancy.cInfantBornList
                             From part In Me.FamilyMember.BenefitFamily.CurrentParticipants
                             Where part.BirthDtDate.HasValue AndAlso
                             infantBorn.RoleCd.IsEqual("BABY") AndAlso
                             part.BirthDtDate.Value = infantBorn.BirthDate AndAlso
                             part.FirstName.IsEqual(infantBorn.InfantFirstNm) AndAlso
                             part.LastName.IsEqual(infantBorn.InfantLastNm)
                             Select part)
        End If

      End If

      If existingInfants IsNot Nothing AndAlso existingInfants.Count > 0 Then

        ' Keeps, for each infant, only the interview with the latest RecordedDt among those whose
        ' RecordDtDate falls in the profile month.
        Dim latestInfantInterviews As IEnumerable(Of cInterviewInfant) = (From part In existingInfants
                                                                          From infantInterview In part.cInterviewInfantList
                                                                          Where infantInterview.RecordDtDate.Month = profileDate.Value.Month AndAlso
                                                                          infantInterview.RecordDtDate.Year = profileDate.Value.Year
                                                                          Group infantInterview By Key = infantInterview.Part_ID Into Group
                                                                          Select Group.OrderByDescending(Function(Item) Item.RecordedDt).FirstOrDefault)
        If latestInfantInterviews IsNot Nothing Then
          ' Two or more infants with full-breastfeeding codes set _multiples.
          Dim countOfMultiples As Integer = (From infantInterview In latestInfantInterviews
                                             Where infantInterview.BFActionCd.IsEqual("PRIM") OrElse
                                             infantInterview.BFActionCd.IsEqual("EXCL") OrElse
                                             infantInterview.BFActionCd.IsEqual("COMP")).Count
          _multiples = countOfMultiples > 1

          _totalPartINCount = 0
          ' A full-breastfeeding code sets FLBF and exits the loop, so any later infants cannot
          ' lower or change it.
          For Each infantInterview As cInterviewInfant In latestInfantInterviews
            Select Case infantInterview.BFActionCd.Trim
              Case "PRIM", "EXCL", "COMP"
                BFLevel = "FLBF"
                Exit For
              Case "PART"
                ' Matches the interview back to its infant by Part_ID in order to read that
                ' infant's prescription.
                Dim infant As cParticipant = (From part In existingInfants
                                              Where part.ID = infantInterview.Part_ID).FirstOrDefault
                Dim infantRx As cParticipantRX = Nothing
                If startDate.HasValue AndAlso endDate.HasValue Then
                  infantRx = infant.GetParticipantRxInclusive(startDate.Value, endDate.Value)
                ElseIf startDate.HasValue Then
                  infantRx = infant.GetLatestParticipantRx(startDate.Value)
                Else
                  infantRx = infant.CurrentParticipantRx
                End If
                If infantRx IsNot Nothing AndAlso infantRx.VerifiedIn Then
                  BFLevel = GetMomBFLevel(infant, startDate, infantRx, BFLevel)
                  If BFLevel.IsEqual("PTIN") Then
                    If String.IsNullOrWhiteSpace(infantRx.BFLevelDescription) OrElse infantRx.BFLevelDescription.IsEqual("Partial BF Within Range") Then
                      _totalPartINCount += 1
                      BFLevel = "PTIN"
                      If _totalPartINCount > 1 Then
                        BFLevel = "FLBF"
                      End If
                    End If
                  End If
                Else
                  ' Here NOBF counts as unset, so the branch default can be replaced by PTOT, but
                  ' only for infants aged 6 months or less.
                  If infant.AgeInMonths <= 6 AndAlso
                      (String.IsNullOrWhiteSpace(BFLevel) OrElse BFLevel = "NOBF") Then
                    BFLevel = "PTOT"
                  End If
                End If
              ' These codes and any others leave the level unchanged.
              Case "NEVR", "TERM"
              Case Else
            End Select
          Next

        End If
      End If

    Else
      isPregnancyGivesBenefitToExistingInfant = True
    End If
    ' When the exclusive flag was absent, _multiples is taken from the latest pregnancy record's
    ' MultifetalIn.
    If isPregnancyGivesBenefitToExistingInfant AndAlso TotalPartINCount <= 1 Then
      If LatestPregnancyRecord IsNot Nothing Then
        _multiples = LatestPregnancyRecord.MultifetalIn
      End If
    End If
  Else
    ' A participant who is not an infant, breastfeeding or pregnant has no level.
    BFLevel = String.Empty
  End If
  Return BFLevel
End Function

''' <summary>
''' Maps an infant code to a mother code without lowering an existing level: FULL always gives FLBF,
''' PART gives PTOT unless the level is already FLBF or PTIN, and NONE fills only an empty level.
''' </summary>
Private Function GetMomBFLevel(infantBfLevel As String, momBFLevel As String) As String
  Dim level As String = momBFLevel
  Select Case infantBfLevel
    Case "FULL"
      level = "FLBF"
    Case "PART"
      If String.IsNullOrEmpty(level) OrElse Not (level.Equals("FLBF") OrElse level.Equals("PTIN")) Then
        level = "PTOT"
      End If
    Case "NONE"
      If String.IsNullOrEmpty(level) Then
        level = "NOBF"
      End If
  End Select
  Return level
End Function

''' <summary>
''' Scores a verified prescription by formula amount, using the precedence FLBF, then PTIN, then
''' PTOT, then NOBF. A higher existing level is never lowered except by the no-formula and
''' zero-ounce cases, which set FLBF.
''' </summary>
Private Function GetMomBFLevel(participant As cParticipant, startDate As Date?, infantRx As cParticipantRX, ByRef momBFLevel As String) As String
  Dim BFLevel As String = momBFLevel
  If infantRx.FoodRuleService Is Nothing Then
    ' The prescription needs a food rule service before its package amount can be computed, so the
    ' class's service is supplied when none is set.
    infantRx.FoodRuleService = _foodRuleService
  End If
  If Not infantRx.HasFormula Then
    BFLevel = "FLBF"
  Else
    Dim formulaLevel As String = String.Empty
    ' Age is measured from startDate if given, otherwise from the prescription's effective begin
    ' date. Supplemental formula fixes the age at 4 months regardless of birth date.
    Dim rxStartDate As Date = If(startDate.HasValue, startDate.Value, infantRx.EffectiveBegDt.DateTime)
    Dim ageMonths As Integer = If(infantRx.InfantGetsSupplementalFormula,
                                  4,
                                  participant.CalculateAgeInMonths(participant.BirthDtDate, rxStartDate))

    ' formulaLevel starts empty and is passed to both the amount calculation and the range check.
    Dim totalOunces As Decimal = infantRx.DetermineAmountOfFormulaInPackage(formulaLevel, CShort(ageMonths))
    ' A package with zero ounces counts as no formula, which gives FLBF.
    If totalOunces <> 0 Then
      ' Ounces are rounded up to fit the Short the range check takes; for example, 31.2 becomes
      ' 32. Amounts beyond Short.MaxValue skip the check and can only fill an empty level with
      ' NOBF.
      If Decimal.Ceiling(totalOunces) <= Short.MaxValue Then
        totalOunces = CShort(Decimal.Ceiling(totalOunces))

        ' Within normal gives PTIN unless FLBF is already set. Below normal gives PTOT unless FLBF
        ' or PTIN is set. Any other status only fills an empty level with NOBF.
        Select Case _foodRuleService.IsWICFormulaLevelWithinRange(CShort(ageMonths), formulaLevel, CShort(totalOunces))
          Case Status.WithinNormal
            If Not String.IsNullOrEmpty(BFLevel) AndAlso BFLevel.Equals("FLBF") Then
              'Do  nothing, as already max BF Level has been set
            Else
              BFLevel = "PTIN"
            End If
          Case Status.BelowNormal
            If Not String.IsNullOrEmpty(BFLevel) AndAlso (BFLevel.Equals("FLBF") OrElse BFLevel.Equals("PTIN")) Then
              'Do  nothing
            Else
              BFLevel = "PTOT"
            End If
          Case Else
            If String.IsNullOrEmpty(BFLevel) Then
              BFLevel = "NOBF"
            End If
        End Select
      ElseIf String.IsNullOrEmpty(BFLevel) Then
        BFLevel = "NOBF"
      End If
    Else
      BFLevel = "FLBF"
    End If
  End If
  Return BFLevel
End Function

Public Function IsBloodworkHemocritNormal(bw As cBloodWork) As Boolean?
  ' Uses the non-pregnancy reference value.
  Return IsBloodworkHemocritNormal(bw, Nothing)
End Function

''' <summary>
''' Returns Nothing when the bloodwork, its reference value or its hematocrit is missing; otherwise
''' it returns True when the value meets or exceeds the reference. The pregnancy-specific reference
''' is used only with a real collection date.
''' </summary>
Public Function IsBloodworkHemocritNormal(bw As cBloodWork, pregnancy As cPregnancy) As System.Boolean?
  Dim temp As Boolean? = Nothing
  If bw IsNot Nothing Then
    Dim referenceValue As Decimal? = Nothing
    If pregnancy IsNot Nothing AndAlso bw.CollectionDt.HasValue AndAlso Not bw.CollectionDt.Value.Equals(Date.MinValue) Then
      referenceValue = BloodNormal(bw.PacksPerDayCd, "HCT", pregnancy, bw.CollectionDt.Value.Date)
    Else
      referenceValue = BloodNormal(bw.PacksPerDayCd, "HCT")
    End If
    If referenceValue IsNot Nothing Then
      If bw.HematocritValue IsNot Nothing Then
        If bw.HematocritValue.Value >= referenceValue.Value Then
          temp = True
        Else
          temp = False
        End If
      End If
    End If
  End If
  Return temp
End Function

Public Function IsBloodworkHemoglobinNormal(bw As cBloodWork) As Boolean?
  ' Uses the non-pregnancy reference value.
  Return IsBloodworkHemoglobinNormal(bw, Nothing)
End Function

''' <summary>
''' Works the same way as the hematocrit check, but with the HGB reference and the hemoglobin value.
''' </summary>
Public Function IsBloodworkHemoglobinNormal(bw As cBloodWork, pregnancy As cPregnancy) As System.Boolean?
  Dim temp As Boolean? = Nothing
  If bw IsNot Nothing Then
    Dim referenceValue As Decimal? = Nothing
    If pregnancy IsNot Nothing AndAlso bw.CollectionDt.HasValue AndAlso Not bw.CollectionDt.Value.Equals(Date.MinValue) Then
      referenceValue = BloodNormal(bw.PacksPerDayCd, "HGB", pregnancy, bw.CollectionDt.Value.Date)

    Else
      referenceValue = BloodNormal(bw.PacksPerDayCd, "HGB")
    End If
    If referenceValue IsNot Nothing Then
      If bw.HemoglobinValue IsNot Nothing Then
        If bw.HemoglobinValue.Value >= referenceValue.Value Then
          temp = True
        Else
          temp = False
        End If
      End If
    End If
  End If
  Return temp
End Function

''' <summary>
''' Leftover days are counted from theDate plus the whole months up to today. For example, if
''' AgeInMonths returns 2 for Jan 10 and today is Mar 15, Jan 10 plus 2 months is Mar 10, giving "2
''' m 5 d". A MinValue date leaves the days at 0.
''' </summary>
Private Function CalculateAgeForInfant(theDate As Date) As String
  Dim ageText As String = String.Empty
  Dim nowDate As Date = Date.Now
  Dim ageInDays As Integer
  Dim monthsOfAge As Integer = AgeInMonths(theDate)
  If Not theDate.Equals(Date.MinValue) Then
    Dim birthDate As DateTime = theDate.AddMonths(monthsOfAge)
    Dim span As TimeSpan = nowDate.Date.Subtract(birthDate.Date)
    ageInDays = span.Days
  End If
  ageText = monthsOfAge.ToString & " m " & ageInDays.ToString & " d"
  Return ageText
End Function

''' <summary>
''' Works the same way as the overload above, but measures against asOfDate instead of today.
''' </summary>
Private Function CalculateAgeForInfant(theDate As Date, asOfDate As Date) As String
  Dim ageText As String = String.Empty
  Dim ageInDays As Integer
  Dim monthsOfAge As Integer = AgeInMonths(theDate, asOfDate)
  If Not theDate.Equals(Date.MinValue) Then
    Dim birthDate As DateTime = theDate.AddMonths(monthsOfAge)
    Dim span As TimeSpan = asOfDate.Date.Subtract(birthDate.Date)
    ageInDays = span.Days
  End If
  ageText = monthsOfAge.ToString & " m " & ageInDays.ToString & " d"
  Return ageText
End Function

''' <summary>
''' Requires BirthDtDate to have a value. An age of exactly 0 months and 0 days reads "At Birth".
''' </summary>
Public Function InfantAge(theDate As Date) As String
  Dim ageString As String = String.Empty
  Dim ageInMonth As Integer
  Dim ageInDays As Integer
  Dim birthDt As Date = Me.BirthDtDate.Value.Date

  ageInMonth = CalculateAgeInMonths(birthDt, theDate)
  If Not theDate.Equals(Date.MinValue) Then
    Dim age_Date As DateTime = birthDt.AddMonths(ageInMonth)
    Dim span As TimeSpan = theDate.Date.Subtract(age_Date.Date)
    ageInDays = span.Days
  End If

  If ageInMonth = 0 AndAlso ageInDays = 0 Then
    ageString = "At Birth"
  Else
    ageString = "At Age " & ageInMonth.ToString & " m " & ageInDays.ToString & " d"
  End If
  Return ageString
End Function

''' <summary>
''' Whole months are split into years and remaining months; for example, 27 months reads "At Age 2 y
''' 3 m". Anything under one month reads "At Birth".
''' </summary>
Public Function ChildAge(theDate As Date) As String
  Dim ageString As String = String.Empty
  Dim ageInMonth As Integer
  Dim ageInYear As Integer
  Dim birthDt As Date = Me.BirthDtDate.Value.Date

  ageInMonth = CalculateAgeInMonths(birthDt, theDate)
  ageInYear = ageInMonth \ 12
  ageInMonth = ageInMonth Mod 12

  If ageInYear = 0 AndAlso ageInMonth = 0 Then
    ageString = "At Birth"
  Else
    ageString = "At Age " & ageInYear.ToString & " y " & ageInMonth.ToString & " m"
  End If
  Return ageString
End Function

''' <summary>
''' Gives the same year and month split as ChildAge, without the prefix, with AgeInMonths deciding
''' the month count.
''' </summary>
Private Function CalculateAgeForChild(theDate As Date) As String
  Dim ageText As String = String.Empty

  Dim nowDate As Date = Date.Now
  Dim ageInMonth As Integer = AgeInMonths(theDate)
  Dim ageInYear As Integer
  ageInYear = ageInMonth \ 12
  ageInMonth = ageInMonth Mod 12

  ageText = ageInYear.ToString & " y " & ageInMonth.ToString & " m"
  Return ageText
End Function

Private Function CalculateAgeForChild(theDate As Date, asOfDate As Date) As String
  Dim ageText As String = String.Empty

  Dim ageInMonth As Integer = AgeInMonths(theDate, asOfDate)
  Dim ageInYear As Integer
  ageInYear = ageInMonth \ 12
  ageInMonth = ageInMonth Mod 12

  ageText = ageInYear.ToString & " y " & ageInMonth.ToString & " m"
  Return ageText
End Function

''' <summary>
''' Gives the calendar days from theDate to today, 0 for MinValue, and a negative number for future
''' dates.
''' </summary>
Private Function CalculateAgeInDays(theDate As Date) As Integer
  Dim ageInDays As Integer
  Dim nowDate As Date = Date.Now
  If Not theDate.Equals(Date.MinValue) Then
    Dim span As TimeSpan = nowDate.Date.Subtract(theDate.Date)
    ageInDays = span.Days
  Else
    ageInDays = 0
  End If
  Return ageInDays
End Function

''' <summary>
''' Works the same way as the overload above, but counts to asOfDate, so the result is negative when
''' asOfDate precedes theDate.
''' </summary>
Public Function CalculateAgeInDays(theDate As Date, asOfDate As Date) As Integer
  Dim ageInDays As Integer
  Dim nowDate As Date = Date.Now
  If Not theDate.Equals(Date.MinValue) Then
    Dim span As TimeSpan = asOfDate.Date.Subtract(theDate.Date)
    ageInDays = span.Days
  Else
    ageInDays = 0
  End If
  Return ageInDays
End Function

#End Region

End Class
