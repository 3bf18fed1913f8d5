#Region "Option Statements"

Option Strict On
Option Explicit On
Option Infer On

#End Region

#Region "Imports Statements"

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports System.Linq
Imports TALMEBEX.CodeController.Services


#End Region

Partial Public Class cParticipant
    Inherits cWICBusinessObject


#Region "Attributes"

    ''' <summary>
    ''' returns a list of Returned Formula for only the current month
    ''' Used in the HIJSIG M55 because it should only display returned formula for the current month
    ''' </summary>
    Public Overridable Property cFilteredReturnedFormulaList() As ClientList(Of cReturnedFormula)
        Get
            'filtered list = list with date boundry
            _cFilteredReturnedFormulaList.Clear()
            ' The list is cleared and refilled on every read, bounded by the current month
            ' from Now. The result therefore changes when the month rolls over, and any
            ' reference a caller kept from an earlier read is refilled too.
            Dim x As IEnumerable(Of cReturnedFormula) = (From p In _cReturnedFormulaList _
                                            Where p.ReturnDt >= New DateTime(Now.Year, Now.Month, 1) _
                                            AndAlso p.ReturnDt <= New DateTime(Now.Year, Now.Month, Date.DaysInMonth(Now.Year, Now.Month))).ToList()
            _cFilteredReturnedFormulaList.AddRange(x)
            Return _cFilteredReturnedFormulaList
        End Get

        Set(ByVal value As ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cReturnedFormula))
            ' The next read clears this assigned list and refills it from the returned formula
            ' list, so assigned contents last only until the next Get.
            _cFilteredReturnedFormulaList = value
        End Set
    End Property

#End Region


#Region "Properties"

    ' Since this property is calculated, it is excluded from the T4 template.

#Region "Age and Age Calculation Related Properties"


    'These properties displayed in view that is used for displaying old participants in a clinic
    'they display their age in years grouped by months

#Region "Age Calculation Related Properties"

    ''' <summary>
    ''' Property for Age in Days
    ''' </summary>
    ''' <value></value>
    ''' <returns>the age</returns>
    ''' <remarks>based on the biological birth date</remarks>
    Public ReadOnly Property AgeInDays(theDate As Date) As Integer
        Get
            Return CalculateAgeInDays(theDate)
        End Get
    End Property


    ''' <summary>
    ''' Age for Infant Reporting
    ''' </summary>
    ''' <value></value>
    ''' <returns>value for infant age problem</returns>
    Public ReadOnly Property AgeForInfant As String
        Get
            Dim infantAgeResult As String = String.Empty

            ' With no birth date, the result is an empty string, not Nothing.
            If BirthDtDate.HasValue Then
                infantAgeResult = CalculateAgeForInfant(BirthDtDate.Value)
            End If
            Return infantAgeResult
        End Get
    End Property

    ''' <summary>
    ''' Age for Infant Reporting
    ''' </summary>
    ''' <value></value>
    ''' <returns>value for infant age problem</returns>
    Public ReadOnly Property AgeForInfant(theDate As Date) As String
        Get
            Dim infantAgeResult As String = String.Empty

            ' Date is not nullable here, so Date.MinValue stands for "no date" and yields an
            ' empty string.
            If Not theDate.Equals(Date.MinValue) Then
                infantAgeResult = CalculateAgeForInfant(theDate)
            End If
            Return infantAgeResult
        End Get
    End Property

    ''' <summary>
    ''' Age for Infant Reporting
    ''' </summary>
    ''' <value></value>
    ''' <returns>value for infant age problem</returns>
    Public ReadOnly Property AgeForInfant(birthDate As Date, asOfDate As Date) As String
        Get
            Dim infantAgeResult As String = String.Empty

            ' Both dates must be set. If either is Date.MinValue, the result is empty.
            If Not birthDate.Equals(Date.MinValue) AndAlso Not asOfDate.Equals(Date.MinValue) Then
                infantAgeResult = CalculateAgeForInfant(birthDate, asOfDate)
            End If
            Return infantAgeResult
        End Get
    End Property



    ''' <summary>
    '''  Calculate and return the age for a participant as a child (e.g. Age 1 and 10 months)
    ''' </summary>
    ''' <value>A String</value>
    ''' <returns>Age for participant for child reporting</returns>
    Public ReadOnly Property AgeForChild(theDate As Date) As String
        Get
            Dim childAgeResult As String = String.Empty

            If Not theDate.Equals(Date.MinValue) Then
                childAgeResult = CalculateAgeForChild(theDate)
            End If
            Return childAgeResult
        End Get
    End Property

    ''' <summary>
    '''  Calculate and return the age for a participant as a child (e.g. Age 1 and 10 months)
    ''' </summary>
    ''' <value>A String</value>
    ''' <returns>Age for participant for child reporting</returns>
    Public ReadOnly Property AgeForChild As String
        Get
            Dim childAgeResult As String = String.Empty

            If BirthDtDate.HasValue Then
                childAgeResult = CalculateAgeForChild(BirthDtDate.Value)
            End If
            Return childAgeResult
        End Get
    End Property

    ''' <summary>
    ''' Age for Child between ages 1 and 2 year including 10 months.
    ''' </summary>
    ''' <value></value>
    ''' <returns>value for participant for child reporting</returns>
    ''' <history>
    '''     6/1/2011	Changed parameter type for birthDate on both.
    '''                         NOTE: something royally wrong with this function. Function is used
    '''                         to calculate number of years for Child between 1 and 2. but the function
    '''                         delivers age childAgeResult months and weeks.....don't have time to look at why now.
    ''' </history>
    Public ReadOnly Property AgeForChild(birthDate As Date, asOfDate As Date) As Object
        Get
            ' The result is boxed as Object. Callers that need text convert it back with CStr.
            Dim childAgeResult As String = String.Empty

            If Not birthDate.Equals(Date.MinValue) AndAlso Not asOfDate.Equals(Date.MinValue) Then
                childAgeResult = CalculateAgeForChild(birthDate, asOfDate)
            End If
            Return childAgeResult
        End Get
    End Property


    ''' <summary>
    ''' Age for Adult reporting on problems (including UAR report).
    ''' </summary>
    ''' <value></value>
    ''' <returns>value for participant for adult reporting</returns>   
    Public ReadOnly Property AgeForAdult As String
        Get
            ' For example, an age of 34 years gives "34 y".
            Return AgeInYears.ToString & " y"
        End Get
    End Property

    ''' <summary>
    ''' Age for Adult reporting on problems (including UAR report).
    ''' </summary>
    ''' <value></value>
    ''' <returns>value for participant for adult reporting</returns>   
    Public ReadOnly Property AgeForAdult(theDate As Date, asOFDate As Date) As String
        Get
            Return AgeInYears(theDate, asOFDate).ToString & " y"
        End Get
    End Property


#End Region

    Public ReadOnly Property Age As String
        Get
            Dim ageStr As String = String.Empty

            ' The first true case wins, so IsInfant must be tested before IsChild. The female
            ' case and the default case both give the adult format.
            Select Case True
                Case Me.IsInfant
                    ageStr = AgeForInfant
                Case Me.IsChild
                    ageStr = AgeForChild
                Case Me.IsFemale
                    ageStr = AgeForAdult
                Case Else
                    ageStr = AgeForAdult
            End Select

            Return ageStr

        End Get
    End Property

    ''' <summary>
    ''' Age adjusted for gestational age, for premature infants and children
    ''' </summary>
    ''' <value></value>
    ''' <returns>the gestational age adjusted age, or an empty string</returns>
    Public ReadOnly Property GAAge As String
        Get
            Dim gaAgeResult As String = String.Empty

            If BirthDtDate.HasValue Then
                Dim birthAnthro As cAnthro = CurrentBirthAnthro
                If Not birthAnthro Is Nothing Then
                    If birthAnthro.PrematureIn.HasValue Then
                        If birthAnthro.PrematureIn.Value Then
                            ' Zero stands for "no gestation recorded". The diagnosed weeks
                            ' take precedence over the recorded weeks.
                            Dim weeksGestation As Nullable(Of Decimal) = 0D
                            If birthAnthro.DiagnosedWeeksGestationNr.HasValue Then
                                weeksGestation = birthAnthro.DiagnosedWeeksGestationNr
                            ElseIf birthAnthro.WeeksGestationNr.HasValue Then
                                weeksGestation = birthAnthro.WeeksGestationNr
                            End If
                            ' Only nonzero weeks reach GetGAAge. The value is never Nothing
                            ' here because it is only assigned from fields that have a value.
                            If Not weeksGestation = 0D Then
                                ' This uses Date.Today, so the result changes from day to day
                                ' for the same record.
                                gaAgeResult = GetGAAge(BirthDtDate.Value, Date.Today, weeksGestation.Value)
                            End If
                        End If
                    End If
                End If
            End If

            Return gaAgeResult
        End Get
    End Property

    ''' <summary>
    ''' Calculates the age adjusted for gestational age as of the given date
    ''' </summary>
    ''' <param name="birthDt">the birth date</param>
    ''' <param name="asOfDate">the date to calculate the age for</param>
    ''' <param name="weeksGestation">weeks of gestation at birth</param>
    ''' <returns>infant or child age, or an empty string</returns>
    Public Function GetGAAge(birthDt As Date, asOfDate As Date, weeksGestation As Decimal) As String
        Dim gaAgeResult As String = String.Empty

        If Not birthDt.Equals(Date.MinValue) AndAlso weeksGestation <> 0D AndAlso Not asOfDate.Equals(Date.MinValue) Then
            ' 280 days is a full term of 40 weeks. For example, if the gestation converts to
            ' 224 days, daysToTerm is 56 and the birth date is moved 56 days later.
            Dim daysToTerm As Integer = 280 - ConvertWeeksGestToDays(weeksGestation)
            ' At or past term (daysToTerm of zero or less), no adjustment applies and the
            ' result stays empty.
            If daysToTerm > 0 Then
                Dim adjustedBirthDt As Date = birthDt.AddDays(daysToTerm)
                Dim adjustedAgeInYears As Integer = CalculateAgeInYears(adjustedBirthDt, asOfDate)
                ' The adjusted age picks the format. Under 1 year gives the infant format, 1
                ' or 2 years gives the child format, and anything older gives an empty string.
                Select Case True
                    Case adjustedAgeInYears < 1
                        gaAgeResult = AgeForInfant(adjustedBirthDt, asOfDate)
                    Case adjustedAgeInYears <= 2
                        ' This overload of AgeForChild is typed Object but always holds a
                        ' String, so CStr only unwraps it.
                        gaAgeResult = CStr(AgeForChild(adjustedBirthDt, asOfDate))
                    Case Else
                        gaAgeResult = String.Empty
                End Select
            End If
        End If

        Return gaAgeResult
    End Function

    Public ReadOnly Property IsUnder24MonthsOld As Boolean
        Get
            ' Exactly 24 months gives False.
            Return AgeInMonths < 24
        End Get
    End Property
#End Region

    Public ReadOnly Property Sex() As String
        Get
            Dim sexvalue As String = Nothing
            ' Returns Nothing, not an empty string, when no sex code is set. A new CodeService
            ' is created on every read.
            If (Not String.IsNullOrEmpty(_SexCd)) Then
                Dim svc = New TALMEBEX.CodeController.Services.CodeService
                sexvalue = svc.GetCodeDescription(CodeNames.SEX, _SexCd)
            End If
            Return sexvalue
        End Get
    End Property

    Public ReadOnly Property PrePregnancyWeightInLBs() As Nullable(Of Decimal)
        ' The pre-pregnancy weight in pounds
        '
        ' Returns a Nothing if the participant does not have a current pregnancy record.
        '
        ' Returns a Nothing if the participant's current pregnnancy record does not have a pre-pregnacy 
        ' weight specified.
        '

        Get
            Dim result As Nullable(Of Decimal) = Nothing

            Dim currentPregnancy As cPregnancy = Me.CurrentPregnancy

            ' Both IsPregnant and a current pregnancy record are required. A pregnancy record
            ' alone gives Nothing.
            If (Me.IsPregnant = True) AndAlso (Not currentPregnancy Is Nothing) Then

                ' A participant's pre-pregnancy weight is found in their pregnancy record.

                result = currentPregnancy.PrepregnancyWtLB

            End If

            Return result

        End Get
    End Property

    ''' <summary>
    ''' Gets the PrePregnancyWeight in kgs
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property PrePregnancyWeightInKGs() As Nullable(Of Decimal)
        ' The pre-pregnancy weight in kgs
        '
        ' Returns a Nothing if the participant does not have a current pregnancy record.
        '
        ' Returns a Nothing if the participant's current pregnnancy record does not have a pre-pregnacy 
        ' weight specified.
        '


        Get
            Dim result As Nullable(Of Decimal) = Nothing

            If Me.PrePregnancyWeightInLBs.HasValue Then
                ' The pounds value is converted through Double with a factor of 0.45359237. For
                ' example, 150 lb gives about 68.04 kg, and binary rounding from Double can carry
                ' into the Decimal.
                result = New Decimal(Convert.ToDouble(Me.PrePregnancyWeightInLBs.Value) * 0.45359237)
            End If

            Return result

        End Get

    End Property

    Public ReadOnly Property WeightGainInLBsPP() As Nullable(Of Decimal)
        ' The pregnant participant's weight gain in pounds
        '
        ' Returns a Nothing if the participant does not have a recent pregnancy record.
        '
        ' Returns a Nothing if the participant's recent pregnnancy record does not have a weight gain
        ' specified.
        '

        Get
            Dim result As Nullable(Of Decimal) = Nothing

            ' This uses MostRecentPregnancy with no IsPregnant check, so it still returns a
            ' gain after the pregnancy has ended, unlike WeightGainInLBs.
            Dim pregnancy As cPregnancy = Me.MostRecentPregnancy

            If Not pregnancy Is Nothing Then
                result = pregnancy.WeightGain
            End If

            Return result
        End Get
    End Property

    Public ReadOnly Property WeightGainInLBs() As Nullable(Of Decimal)
        ' The pregnant participant's weight gain in pounds
        '
        ' Returns a Nothing if the participant does not have a current pregnancy record.
        '
        ' Returns a Nothing if the participant's current pregnnancy record does not have a weight gain
        ' specified.
        '

        Get
            Dim result As Nullable(Of Decimal) = Nothing

            Dim currentPregnancy As cPregnancy = Me.CurrentPregnancy

            If (Me.IsPregnant = True) AndAlso (Not currentPregnancy Is Nothing) Then
                result = currentPregnancy.WeightGain
            End If

            Return result
        End Get
    End Property

    Public ReadOnly Property WeightGainInKGs() As Nullable(Of Decimal)
        ' The pregnant participant's weight gain in kilograms
        '
        ' Returns a Nothing if the participant does not have a current pregnancy record.
        '
        ' Returns a Nothing if the participant's current pregnnancy record does not have a weight gain
        ' specified.
        '

        Get
            ' An uninitialized Nullable starts as Nothing, so no gain means Nothing is
            ' returned.
            Dim result As Nullable(Of Decimal)

            If Me.WeightGainInLBs.HasValue Then
                ' This uses the same 0.45359237 factor through Double as the pre-pregnancy weight.
                ' For example, 20 lb gives about 9.07 kg.
                result = New Decimal(Convert.ToDouble(Me.WeightGainInLBs.Value) * 0.45359237)
            End If

            Return result
        End Get
    End Property

    Public ReadOnly Property BMI() As Nullable(Of Decimal)
        ' Current BMI
        '
        ' Returns a Nothing if the participant does not have a current anthro record.
        ' Returns a Nothing if the participant's current anthro record does not have a BMI
        '
        Get
            Dim result As Nullable(Of Decimal) = Nothing

            Dim currentAnthro As cAnthro = Me.CurrentAnthro

            If Not currentAnthro Is Nothing Then
                ' The BMI is read as stored on the anthro record, not recalculated here.
                result = currentAnthro.BMI

            End If
            Return result
        End Get
    End Property

    Public ReadOnly Property PrePregnancyBMI() As Nullable(Of Decimal)
        ' The pre-pregnancy BMI
        '
        ' Returns a Nothing if the participant does not have a current pregnancy record.
        '
        ' Returns a Nothing if the participant's current pregnancy record does not have a pre-pregnacy 
        ' weight specified.
        '
        ' Returns Nothing if the pregnant participant does not have a recent anthro record.
        '
        ' Returns a Nothing if the participant's recent anthro record does not have a height
        ' record.
        '
        ' Use Non-constant property inorder to pass height to the CalculateBMI method defined in the
        ' Anthro Object.
        '


        Get
            Dim result As Nullable(Of Decimal) = Nothing

            Dim anthro As cAnthro = Me.CurrentAnthro

            Dim pregnancy As cPregnancy = Me.CurrentPregnancy

            ' Height comes from the current anthro record and weight from the pregnancy
            ' record. All three conditions plus both values must be present, otherwise the
            ' result is Nothing.
            If Me.IsPregnant AndAlso Not anthro Is Nothing AndAlso Not pregnancy Is Nothing Then
                If anthro.HeightInches.HasValue Then
                    If pregnancy.PrepregnancyWtLB.HasValue Then

                        result = anthro.CalculateBMI(heightInInches:=anthro.HeightInches.Value, weightInPounds:=pregnancy.PrepregnancyWtLB.Value)

                    End If
                End If
            End If

            Return result

        End Get
    End Property

    ' The pre-pregnancy BMI
    '
    ' Returns a Nothing if the participant does not have a current pregnancy record.
    '
    ' Returns a Nothing if the participant's current pregnancy record does not have a pre-pregnacy 
    ' weight specified.
    '
    ' Returns Nothing if the pregnant participant does not have a recent anthro record.
    '
    ' Returns a Nothing if the participant's recent anthro record does not have a height
    ' record.
    '
    ' Use Non-constant property inorder to pass height to the CalculateBMI method defined in the
    ' Anthro Object.
    '
    Public Function PregnancyBMIAfterpregnancy(ByVal currentPreg As cPregnancy) As Nullable(Of Decimal)
        Dim result As Nullable(Of Decimal) = Nothing

        Dim lmpToUse As Date
        ' use lmp if available rather than effective date
        If currentPreg.LastMenstrualPeriod.HasValue Then
            lmpToUse = currentPreg.LastMenstrualPeriod.Value.DateTime
        Else ' if no lmp use delivery effective date (FAILSAFE)
            lmpToUse = currentPreg.EffectiveDt.DateTime
        End If
        ' Height comes from the anthro record looked up by the LMP or effective date, not from
        ' CurrentAnthro as in PregnancyBMI.
        Dim anthro As cAnthro = GetFirstAnthroUsingCollectedDate(lmpToUse)

        If Not anthro Is Nothing AndAlso Not currentPreg Is Nothing Then
            If anthro.HeightInches.HasValue Then
                If currentPreg.PrepregnancyWtLB.HasValue Then

                    result = anthro.CalculateBMI(heightInInches:=anthro.HeightInches.Value, weightInPounds:=currentPreg.PrepregnancyWtLB.Value)

                End If
            End If
        End If

        Return result

    End Function

    ' The pre-pregnancy BMI
    '
    ' we get the height from the current anthro, but the weight is the given preg pre-pregnancy weight
    Public Function PregnancyBMI(ByVal currentPreg As cPregnancy) As Nullable(Of Decimal)
        Dim result As Nullable(Of Decimal) = Nothing

        ' Unlike PrePregnancyBMI, this has no IsPregnant check. It works for any pregnancy
        ' passed in and uses today's height.
        Dim anthro As cAnthro = Me.CurrentAnthro

        If Not anthro Is Nothing AndAlso Not currentPreg Is Nothing Then
            If anthro.HeightInches.HasValue Then
                If currentPreg.PrepregnancyWtLB.HasValue Then

                    result = anthro.CalculateBMI(heightInInches:=anthro.HeightInches.Value, weightInPounds:=currentPreg.PrepregnancyWtLB.Value)

                End If
            End If
        End If

        Return result

    End Function

    Public ReadOnly Property CurrentWicStatusCd() As String
        Get
            ' This returns an empty string when there is no status, whereas
            ' CurrentWicStatusDescription returns Nothing.
            Dim status As String = String.Empty
            If Not Me.CurrentParticipantStatus Is Nothing Then
                status = Me.CurrentParticipantStatus.WICStatusCd
            End If
            Return status
        End Get
    End Property

    Public ReadOnly Property CurrentWicStatusDescription() As String
        'gets the CurrentWicStatusDescription and then does nto display any number responses - only use with word 
        'responses
        Get
            Dim wicStatusDescription As String
            wicStatusDescription = Nothing
            ' Returns Nothing when there is no current status.
            If Not Me.CurrentParticipantStatus Is Nothing Then
                Dim codeSvc As New TALMEBEX.CodeController.Services.CodeService
                wicStatusDescription = codeSvc.GetCodeDescription(CodeNames.WIC_ACTION, CurrentParticipantStatus.WICStatusCd)
            End If
            Return wicStatusDescription
        End Get
    End Property

    ''' <summary>
    ''' Gets the WIC Status Description for the participant's most recent status.
    ''' Essentially this is another name for CurrentWicStatusDescription, but for use with the M55 Report.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property MostRecentWicStatusDescription() As String
        'gets the Most Recent Wic Status Description and then does not display any number responses - only use with word 
        'responses
        Get
            Dim statusDescription As String
            statusDescription = Nothing
            Dim codeSvc As New TALMEBEX.CodeController.Services.CodeService
            If Not Me.MostRecentParticipantStatus Is Nothing Then
                statusDescription = codeSvc.GetCodeDescription(CodeNames.WIC_ACTION, MostRecentParticipantStatus.WICStatusCd)
            End If

            ' for ACTIVE status only - Add Prov and voc prefix
            If IsActiveStatus Then
                If Not LatestApplicationRec Is Nothing AndAlso Not String.IsNullOrEmpty(LatestApplicationRec.ApplicationTypeCd) Then
                    ' The code is trimmed before matching. Codes other than PREC, VOC and PROV
                    ' add no suffix.
                    Select Case LatestApplicationRec.ApplicationTypeCd.Trim()
                        Case "PREC"
                            ' statusDescription may be Nothing here. String concatenation
                            ' treats that as empty, so the result is just the suffix.
                            statusDescription += " - Pre"
                        Case "VOC"
                            statusDescription += " - VOC"
                        Case "PROV"
                            statusDescription += " - Prov"
                    End Select
                End If
            Else
                'if NOT active status - get the term reason
                If Not MostCurrentCertificationTermination Is Nothing AndAlso IsHiddenCategory Then
                    ' The raw termination reason code is appended, not its description. If no
                    ' status description was found, & treats Nothing as empty, giving " - "
                    ' plus the code.
                    statusDescription = statusDescription & " - " & MostCurrentCertificationTermination.CertTermReasonCd
                End If
            End If
            Return statusDescription
        End Get
    End Property

    Public ReadOnly Property CurrentParticipantTypeDescription() As String
        'gets the CurrentParticipantTypeDescription and then does not display any number responses - only use with word responses
        Get
            Dim participantTypeDescription As String
            participantTypeDescription = Nothing
            If Not Me.CurrentParticipantType Is Nothing Then
                Dim codeSvc As New TALMEBEX.CodeController.Services.CodeService
                participantTypeDescription = codeSvc.GetCodeDescription(CodeNames.PARTICIPANT_TYPE, CurrentParticipantType.ParticipantTypeCD)
            End If
            Return participantTypeDescription
        End Get
    End Property

    Public ReadOnly Property CurrentParticipantTypeCd() As String 'Nothing if not current Participant Type exists - for the new proof of adunct eligibility - only apply to pregnant women
        Get
            Dim ptCd As String = String.Empty
            If Not Me.CurrentParticipantType Is Nothing Then
                ' The code is trimmed. With no current type, the result is an empty string.
                ptCd = CurrentParticipantType.ParticipantTypeCD.Trim()
            End If
            Return ptCd
        End Get
    End Property

    Public ReadOnly Property FIIssuanceDescription() As String
        'shows as 0 or more or 1 or more (months of issuance) - only use with type = FB
        Get
            Dim frIssuance As String = Nothing
            If Not String.IsNullOrEmpty(_FIIssuanceCd) Then
                Dim codeSvc As New TALMEBEX.CodeController.Services.CodeService
                frIssuance = codeSvc.GetCodeDescription(CodeNames.FULL_MONTH_BENEFIT, _FIIssuanceCd)
            End If
            Return frIssuance
        End Get

    End Property

    Public ReadOnly Property FIIssuanceMonths() As Short
        'derives int from FB code - 0 and the protected field should be populated with the correct to CodeValue
        Get
            Dim months As Short = 0
            ' FIIssuanceCd must not be Nothing for Trim. M maps to 1, B to 2 and "3" to 3; any
            ' other code gives 0.
            Select Case FIIssuanceCd.Trim
                Case "M"
                    months = 1
                Case "B"
                    months = 2
                Case "3"
                    months = 3
            End Select
            Return months
        End Get
    End Property

    Public ReadOnly Property CurrentCertificationEndDate() As Nullable(Of Date)
        Get
            Dim endDate As Nullable(Of Date) = Nothing
            Dim cert As cCertification = Me.CurrentCertification
            If Not cert Is Nothing Then
                ' .Date drops any time part, so the end date compares as a whole day.
                endDate = cert.CertificationEndDt.Date
            End If
            Return endDate
        End Get
    End Property

    ''' <summary>
    ''' Gets the display label for use in the Food Alert UI
    ''' Has the Person Id and Name and Benefit Issuance and full month benefit code
    ''' </summary>
    Public ReadOnly Property FoodAlertParticipantLabel As Object
        Get
            Dim thisLabel As String = String.Empty
            Dim benefitIssuanceLabel As String = Me.FIIssuanceDescription
            ' "None" covers both a missing issuance code and a code with no description.
            If String.IsNullOrEmpty(benefitIssuanceLabel) Then benefitIssuanceLabel = "None"
            ' FamilyMember must be set, because it is read without a check.
            thisLabel = "Person ID: " & Me.FamilyMember.FFMemberID.ToString &
                        ",  Name: " & Me.FullNameFirstNameFirst &
                        ",  FB Issuance: " & benefitIssuanceLabel
            Return thisLabel
        End Get
    End Property

    Public ReadOnly Property CurrentCertificationStartDate() As Nullable(Of Date)
        Get
            Dim startDate As Nullable(Of Date) = Nothing
            Dim cert As cCertification = Me.CurrentCertification
            If Not cert Is Nothing Then
                startDate = cert.StartDt.Date
            End If
            Return startDate
        End Get
    End Property

    Public ReadOnly Property CurrentCertificationEndDateFormatted() As String
        Get
            Dim date1 As String = Nothing
            Dim endDate As Nullable(Of Date) = Me.CurrentCertificationEndDate
            If endDate.HasValue Then
                ' In a custom format string, "/" is replaced by the current culture's date
                ' separator, so the output follows the culture, not a fixed slash.
                date1 = endDate.Value.ToString("MM/dd/yyyy")
            End If
            Return date1
        End Get
    End Property

    Public ReadOnly Property CurrentCertificationStartDateFormatted() As String
        Get
            Dim date1 As String = Nothing
            Dim startDate As Nullable(Of Date) = Me.CurrentCertificationStartDate
            If startDate.HasValue Then
                date1 = startDate.Value.ToString("MM/dd/yyyy")
            End If
            Return date1
        End Get
    End Property

    Public ReadOnly Property MissingProofOfID() As Boolean
        Get
            'MTM Cert - not necessary
            Dim missing As Boolean = False
            ' A missing identity record counts as missing proof, just like an empty proof
            ' code.
            If Not Me.CurrentIdentity Is Nothing Then
                If String.IsNullOrEmpty(CurrentIdentity.ProofOfIdentityCd) Then missing = True
            Else : missing = True
            End If
            Return missing
        End Get
    End Property


    Public Function MissingProofOfAddress(ByRef currentIncomeDetermination As cIncomeDeterm) As Boolean
        'MTM Cert - not necessary
        Dim missing As Boolean = False
        ' Only the absence of a determination counts as missing. Its contents are not checked
        ' here.
        If currentIncomeDetermination Is Nothing Then
            missing = True
        End If
        Return missing
    End Function

    Public Function MissingProofOfIncome(ByRef currentIncomeDetermination As cIncomeDeterm) As Boolean
        'MTM Cert - not necessary
        Dim missing As Boolean = False
        If currentIncomeDetermination Is Nothing Then
            missing = True
        ElseIf currentIncomeDetermination.cIncomeDetermDetailList.Count <= 0 Then
            missing = True
        Else
            'one income source missing = missing
            For Each inc As cIncomeDetermDetail In currentIncomeDetermination.cIncomeDetermDetailList
                If String.IsNullOrEmpty(inc.DetermMethodCd) Then
                    missing = True
                End If
            Next
        End If

        Return missing
    End Function

    Public ReadOnly Property MissingProofOfAdjunctEligibility() As Boolean
        Get
            'MTM Cert - not necessary
            Dim missing As Boolean = False
            ' With no adjunct eligibility record, nothing is reported missing. This is unlike
            ' MissingProofOfID, where no record counts as missing.
            If Not Me.CurrentAdjunctEligibility Is Nothing Then
                If String.IsNullOrEmpty(CurrentAdjunctEligibility.ProofOfAdjunctEligCd) Then missing = True
            End If
            Return missing
        End Get
    End Property

    'PI Only - used in MAIN CLINIC possible special needs reports
    ''' <summary>
    ''' get a concatenated list of all of the indicator abbreviations that are true for this participant
    ''' </summary>
    Public ReadOnly Property Indicators() As String
        Get
            ' Each abbreviation carries a trailing space, so a non-empty result ends in a
            ' space, and the result is empty when no indicator applies. Order is fixed, for
            ' example "FM HR BP ".
            Dim Result As String = String.Empty
            If Me.IsFarmersMarketEligible Then Result = Result & "FM "
            If Me.FosterChildIn Then Result = Result & "Foster "
            If Me.IsHighRisk Then Result = Result & "HR "
            If Me.HasSpecialNeeds Then Result = Result & "SN "
            If Me.IsInterpreterNeeded Then Result = Result & "IN "
            ' BP appears whenever any breast pump is outstanding, whether or not its due date
            ' has passed.
            If Me.EarliestOutstandingBreastPumpDueBackDate IsNot Nothing Then Result = Result & "BP "
            If HasBloodWorkDue Then Result = Result & "BW "
            If Me.IsMiscarried Then Result = Result & "MC "
            Return Result
        End Get
    End Property


    Public ReadOnly Property SortedAnthroList() As ClientList(Of cAnthro)
        Get
            Return Me.GetSortedAnthro
        End Get
    End Property

#Region "used for finding first appointment after given date"


    ''' <summary>
    ''' list of appointment history that is populated in the participant Finder
    ''' </summary>        
    Public Property AppointmentHistory() As ClientList(Of cAppointmentHistoryReadOnly)
        Get
            Return Me._AppointmentHistory
        End Get
        Set(ByVal value As ClientList(Of cAppointmentHistoryReadOnly))
            Me._AppointmentHistory = value
        End Set
    End Property

    ''' <summary>
    ''' for a date - get to first appointment after given date (used for sending appointments)
    ''' </summary>
    ''' <param name="d">based on appt start date</param>
    ''' <returns>the first appointment that has a start date after the given date</returns>
    ''' <remarks>used in form that sends apointments that need to be sent based on other applicant/participanttional</remarks>

    Public Function FirstAppointmentAfterDate(d As Date) As cAppointmentHistoryReadOnly
        Dim result As cAppointmentHistoryReadOnly = Nothing
        Dim filteredAppointmentHistory As New ClientList(Of cAppointmentHistoryReadOnly)
        Dim searchParams As Hashtable = New Hashtable
        Dim minDate As Nullable(Of Date) = Nothing


        'this code can find all of the appts which could be provided expecially copies of the master appt record like 
        'dental and blood work. and then there could be a modifified appt for the same participant.
        'so we want to find the first appointment in the set
        searchParams.Add("Part_id", ID)
        ' Only rows matching this participant's ID are copied into the filtered list before
        ' the scan.
        Me.AppointmentHistory.FindIntheList(searchParams, filteredAppointmentHistory)
        For Each ah As cAppointmentHistoryReadOnly In filteredAppointmentHistory
            ' Only appointments with status "7" or "0" are candidates. Every other status is
            ' ignored.
            If ah.AppointmentStatusCd.Trim.ToUpper.Equals("7") OrElse ah.AppointmentStatusCd.Trim.ToUpper.Equals("0") Then
                If Not minDate.HasValue Then
                    ' The comparison is by date only, so appointments on d itself are
                    ' excluded. For example, if d is the 5th, the earliest candidate is the
                    ' 6th.
                    If ah.StartTime.Date > d.Date Then
                        result = ah
                        minDate = ah.StartTime.DateTime
                    End If
                ElseIf ah.StartTime.CompareTo(minDate.Value) <= 0 AndAlso ah.StartTime.Date > d.Date Then
                    result = ah
                    minDate = ah.StartTime.DateTime
                End If
            End If
        Next


        Return result
    End Function

    ''' <summary>
    ''' only compare MBC and WEIGHT as only those two parts of the compare need to happen here
    ''' return the most recent MBC or WT appointmentrecord or nothing if none exist
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MostRecentCertOrRecertAppointment() As cAppointmentHistoryReadOnly
        Dim pt As cParticipantType = Me.CurrentParticipantType
        Dim mostRecentAppt As cAppointmentHistoryReadOnly = Nothing
        Dim filteredAppointmentHistory As New ClientList(Of cAppointmentHistoryReadOnly)
        Dim searchParams As Hashtable = New Hashtable
        Dim minDate As Nullable(Of Date) = Nothing
        ' Without a current participant type, no search runs and the result is Nothing.
        If Not pt Is Nothing Then
            searchParams.Add("ParticipantTypeCD", pt.ParticipantTypeCD)
            searchParams.Add("Part_id", ID)
            Me.AppointmentHistory.FindIntheList(searchParams, filteredAppointmentHistory)
            For Each ah As cAppointmentHistoryReadOnly In filteredAppointmentHistory
                ' Only appointment type "0" with a participant appointment type of RCRT or
                ' CERT counts. Comparisons are trimmed and uppercased.
                If ah.AppointmentTypeCd.Trim = "0" Then
                    If ah.AppointmentStatusCd.Trim.ToUpper.Equals("7") OrElse ah.AppointmentStatusCd.Trim.ToUpper.Equals("0") Then


                        If ah.AppointmentParticipantAppointmentTypeCd.Trim.ToUpper().Equals("RCRT") OrElse
                            ah.AppointmentParticipantAppointmentTypeCd.Trim.ToUpper().Equals("CERT") Then
                            If Not minDate.HasValue Then
                                mostRecentAppt = ah
                                minDate = ah.StartTime.DateTime
                            ElseIf ah.StartTime.CompareTo(minDate.Value) >= 0 Then
                                mostRecentAppt = ah
                                minDate = ah.StartTime.DateTime
                            End If
                        End If


                    End If
                End If
            Next
        End If

        Return mostRecentAppt
    End Function

#End Region

    'Current Pt Type 1 = Infant
    'during participantsearch and ResearchFromParticipantFile determines if the participant is checked by default
    Public Property SelectedForCopying() As Boolean
        Get
            Return Me._selectedForCopying
        End Get

        Set(ByVal value As Boolean)
            Me._selectedForCopying = value
        End Set

    End Property

    ''' <summary>
    '''     Fetches the Highest Risk Priority which is an int from the risk list
    ''' </summary>
    ''' <value></value>
    ''' <returns>highest Risk priority</returns>
    ''' <remarks>1 is the highest (strict validation of 1-5 integers handled in the UIController)</remarks>
    Public ReadOnly Property HighestRiskPriority As Nullable(Of Short)
        Get
            Dim highestPriority As Nullable(Of Short) = Nothing

            ' A lower number means a higher priority, so the minimum is kept. Details without
            ' a number are skipped, and the result is Nothing when there is no header or no
            ' numbered detail.
            If Not Me.CurrentRiskHeader Is Nothing Then
                For Each rd As cRiskDet In Me.CurrentRiskHeader.cRiskDetList
                    If rd.ParticipantRiskPrtyNr.HasValue Then ' lookup may not have a priority nr
                        If Not highestPriority.HasValue Then
                            highestPriority = rd.ParticipantRiskPrtyNr
                        Else
                            If rd.ParticipantRiskPrtyNr.Value < highestPriority.Value Then
                                highestPriority = rd.ParticipantRiskPrtyNr
                            End If
                        End If
                    End If
                Next
            End If

            Return highestPriority

        End Get
    End Property

    ''' <summary>
    ''' the BF level code of the participant
    ''' </summary>
    ''' <value></value>
    ''' <returns>the BF level code</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BFLevelCd As String
        Get
            Return Me.GetBFLevel
        End Get
    End Property

    ''' <summary>
    ''' need the last milestone Package for copying
    ''' </summary>
    ''' <value></value>
    ''' <returns>the previous milestone food package RX</returns>
    ''' <remarks></remarks>
    Public Property PreviousMilestoneFoodPackageRX As cParticipantRX
        Get
            Return Me._previousMilestoneFoodPackageRX
        End Get
        Set(value As cParticipantRX)
            _previousMilestoneFoodPackageRX = value
        End Set
    End Property

    ''' <summary>
    ''' can user access HIE? need consent = "yes"
    ''' </summary>
    ''' <value></value>
    ''' <returns>boolean</returns>
    ''' <remarks>property for new HIE access - only at initial point for new participants - no differences between applicants and participants</remarks>
    Public ReadOnly Property HasPermissionToImportFromHIE As Boolean
        Get
            Dim permission As Boolean = False
            Dim ident As cParticipantIdentity = Me.CurrentIdentity
            If Not ident Is Nothing Then
                ' Permission requires an identity record whose UseHIECd matches "YES". No
                ' record means no permission.
                permission = ident.UseHIECd.IsEqual("YES")
            End If
            Return permission
        End Get
    End Property

    Public ReadOnly Property BirthAnthro() As cAnthro

        Get
            ' When several records carry the birth flag, the first in list order wins. The
            ' Birth properties below each repeat this lookup independently.
            Return Me.cAnthroList.FirstOrDefault(Function(thisAnthro) thisAnthro.BirthMeasureIn)
        End Get

    End Property

    Public ReadOnly Property BirthWeeksGestationNr() As Nullable(Of Decimal)

        Get
            Dim result As Nullable(Of Decimal) = Nothing
            ' Returns Nothing when there is no birth-flagged anthro record. The same applies
            ' to each birth measurement below.
            Dim thisAnthro As cAnthro = Me.cAnthroList.FirstOrDefault(Function(x) x.BirthMeasureIn)

            If thisAnthro IsNot Nothing Then
                result = thisAnthro.WeeksGestationNr
            End If

            Return result
        End Get

    End Property

    Public ReadOnly Property BirthWeightLBS() As Nullable(Of Decimal)

        Get
            Dim result As Nullable(Of Decimal) = Nothing
            Dim thisAnthro As cAnthro = Me.cAnthroList.FirstOrDefault(Function(x) x.BirthMeasureIn)

            If thisAnthro IsNot Nothing Then
                result = thisAnthro.WeightLBS
            End If

            Return result
        End Get
    End Property

    Public ReadOnly Property BirthWeightKgs() As Nullable(Of Decimal)

        Get
            Dim result As Nullable(Of Decimal) = Nothing
            Dim thisAnthro As cAnthro = Me.cAnthroList.FirstOrDefault(Function(x) x.BirthMeasureIn)

            If thisAnthro IsNot Nothing Then
                result = thisAnthro.WeightKgs
            End If

            Return result
        End Get
    End Property

    Public ReadOnly Property BirthHeightInches() As Nullable(Of Decimal)

        Get
            Dim result As Nullable(Of Decimal) = Nothing
            Dim thisAnthro As cAnthro = Me.cAnthroList.FirstOrDefault(Function(x) x.BirthMeasureIn)

            If thisAnthro IsNot Nothing Then
                result = thisAnthro.HeightInches
            End If

            Return result
        End Get
    End Property

    Public ReadOnly Property BirthHeightCms() As Nullable(Of Decimal)

        Get
            Dim result As Nullable(Of Decimal) = Nothing
            Dim thisAnthro As cAnthro = Me.cAnthroList.FirstOrDefault(Function(x) x.BirthMeasureIn)

            If thisAnthro IsNot Nothing Then
                result = thisAnthro.HeightCms
            End If

            Return result
        End Get
    End Property

    Public ReadOnly Property BirthCircumferenceInches() As Nullable(Of Decimal)

        Get
            Dim result As Nullable(Of Decimal) = Nothing
            Dim thisAnthro As cAnthro = Me.cAnthroList.FirstOrDefault(Function(x) x.BirthMeasureIn)

            If thisAnthro IsNot Nothing Then
                result = thisAnthro.CircumferenceInches
            End If

            Return result
        End Get

    End Property

    Public ReadOnly Property BirthCircumferenceCms() As Nullable(Of Decimal)

        Get
            Dim result As Nullable(Of Decimal) = Nothing
            Dim thisAnthro As cAnthro = Me.cAnthroList.FirstOrDefault(Function(x) x.BirthMeasureIn)

            If thisAnthro IsNot Nothing Then
                result = thisAnthro.CircumferenceCms
            End If

            Return result
        End Get
    End Property

    Public ReadOnly Property BirthMeasurementDiagWeeksGestation() As Nullable(Of Decimal)

        Get
            Dim result As Nullable(Of Decimal) = Nothing
            Dim thisAnthro As cAnthro = Me.cAnthroList.FirstOrDefault(Function(x) x.BirthMeasureIn)

            If thisAnthro IsNot Nothing Then
                result = thisAnthro.DiagnosedWeeksGestationNr
            End If

            Return result
        End Get
    End Property

#End Region

End Class
