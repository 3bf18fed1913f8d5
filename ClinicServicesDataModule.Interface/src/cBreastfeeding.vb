' Adds the working state and rules of a breastfeeding record on top of its stored columns: a
' participant link, an age in weeks and a start date derived from the introduction weeks, a link
' to a split partner, and read-only flags. After loading, InitializeAgeAndStartDate derives Age
' and StartDate and records them in OriginalValues. SplitRecordIfNeeded can then divide a record
' whose formula and other-food weeks differ into two records that share one ID. Validate runs
' through self-validation and checks the description code against the formula and other-food codes
' and the dates. ConvertToInterview copies a record, or one half of a split pair, into an infant
' or child interview, and IsInfantBreastfeedingRecord decides which kind a record belongs to.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions

<Serializable(), _
 Validators.HasSelfValidation()> _
Partial Public Class cBreastfeeding
    Inherits cWICBusinessObject
    ''' <summary>
    ''' StartDate is derived and is not one of the stored columns. The constructor sets it to the
    ''' recorded date, and InitializeAgeAndStartDate recalculates it.
    ''' </summary>
    Private _startDate As Date
    ''' <summary>
    ''' Age is measured in whole weeks at StartDate and is derived in InitializeAgeAndStartDate.
    ''' </summary>
    Private _age As Nullable(Of Short)
    ''' <summary>
    ''' Validate, InitializeAgeAndStartDate and the infant checks all read this. Validate skips
    ''' every check when it is Nothing.
    ''' </summary>
    Private _participantRef As cParticipant
    ''' <summary>
    ''' After SplitRecordIfNeeded, each half points at the other. A non-Nothing value makes the
    ''' interview conversions copy only the side that half kept.
    ''' </summary>
    Private _partnerSplitRecRef As cBreastfeeding
    ''' <summary>
    ''' Set True on the half that kept the formula side after a split; its other-food fields were
    ''' cleared.
    ''' </summary>
    Private _setOtherFoodReadOnly As Boolean
    ''' <summary>
    ''' Set True on the partner half that kept the other-food side after a split; its formula fields
    ''' were cleared.
    ''' </summary>
    Private _setFormulaReadOnly As Boolean
    Private _originalRecGuid As Guid

    ''' <summary>
    ''' PartRef must not be Nothing, because its ID is read. A record made here is new: it is
    ''' recorded now, starts on the recorded date, gets a fresh ID and has FromBF set True.
    ''' </summary>
    Public Sub New(ByVal PartRef As cParticipant)
        ParticipantRef = PartRef
        RecordedDt = DateTimeOffset.Now
        ' StartDate starts equal to the recorded date, so the start-after-today and
        ' record-before-start checks in Validate do not fire for a fresh record.
        RecordedDtDate = RecordedDt.Date
        StartDate = RecordedDtDate
        Part_ID = PartRef.ID
        ID = Guid.NewGuid()
        FromBF = True
    End Sub

    Public Property ParticipantRef() As cParticipant
        Get
            Return _participantRef
        End Get
        Set(ByVal value As cParticipant)
            _participantRef = value
        End Set
    End Property

    Public Property OriginalRecGuid() As Guid
        Get
            Return _originalRecGuid
        End Get
        Set(ByVal value As Guid)
            _originalRecGuid = value
        End Set
    End Property

    Public Property PartnerSplitRecRef() As cBreastfeeding
        Get
            Return _partnerSplitRecRef
        End Get
        Set(ByVal value As cBreastfeeding)
            _partnerSplitRecRef = value
        End Set
    End Property

    Public Property SetFormulaReadOnly() As Boolean
        Get
            Return _setFormulaReadOnly
        End Get
        Set(ByVal value As Boolean)
            _setFormulaReadOnly = value
        End Set
    End Property

    Public Property SetOtherFoodReadOnly() As Boolean
        Get
            Return _setOtherFoodReadOnly
        End Get
        Set(ByVal value As Boolean)
            _setOtherFoodReadOnly = value
        End Set
    End Property

    Public Property Age() As Nullable(Of Short)
        Get
            Return _age
        End Get
        Set(ByVal value As Nullable(Of Short))
            _age = value
        End Set
    End Property

    Public Property StartDate() As Date
        Get
            Return _startDate
        End Get
        Set(ByVal value As Date)
            _startDate = value
        End Set
    End Property

    ''' <summary>
    ''' Each check is independent and adds its own result, so one record can collect several. For
    ''' example, BFActionCd EXCL with FormulaAmountCd RARE and BreastMilkOtherCd REG yields two
    ''' results with the same code.
    ''' </summary>
    <Validators.SelfValidation()> _
    Public Sub Validate(ByVal results As ValidationResults)
        Dim message As String
        Dim SecondarySelectedValues As List(Of String)

        If Not ParticipantRef Is Nothing Then
            'set message for start date being after todays date
            If StartDate.Date > Today.Date Then
                message = "The start date"
                SecondarySelectedValues = New List(Of String)
                SecondarySelectedValues.Add(message)
                SecondarySelectedValues.Add("the current date")
                results.AddResult(New WICValidationResult(SecondarySelectedValues, "9059", Me, "Start Date"))
            End If

            'set message for start date being before DOB
            If StartDate.Date < ParticipantRef.BirthDtDate Then
                message = "Start date"
                SecondarySelectedValues = New List(Of String)
                SecondarySelectedValues.Add(message)
                SecondarySelectedValues.Add("birth date")
                results.AddResult(New WICValidationResult(SecondarySelectedValues, "9007", Me, "Start Date"))
            End If

            'set message for record date before start date
            If RecordedDtDate < StartDate.Date Then
                message = "Record date"
                SecondarySelectedValues = New List(Of String)
                SecondarySelectedValues.Add(message)
                SecondarySelectedValues.Add("start date")
                results.AddResult(New WICValidationResult(SecondarySelectedValues, "9007", Me, "Start Date"))
            End If

            'check for BF description missing
            If String.IsNullOrWhiteSpace(BFActionCd) Then
                SecondarySelectedValues = New List(Of String)
                SecondarySelectedValues.Add("Breastfeeding description")
                results.AddResult(New WICValidationResult(SecondarySelectedValues, "9001", Me, "BF Action"))
            End If

            'set message for Exclusively (EXCL) having a start date after the DOB
            If IsEqual(BFActionCd, "EXCL") AndAlso StartDate.Date > ParticipantRef.BirthDtDate Then
                SecondarySelectedValues = New List(Of String)
                SecondarySelectedValues.Add("Start date")
                SecondarySelectedValues.Add("the birth date")
                results.AddResult(New WICValidationResult(SecondarySelectedValues, "9062", Me, "Start Date"))
            End If

            'check for Exclusively(EXCL) with ('Formula Given', 'Amount of Formula Given')  <> BLANK, NOTH
            If IsEqual(BFActionCd, "EXCL") AndAlso Not String.IsNullOrEmpty(FormulaAmountCd) AndAlso Not IsEqual(FormulaAmountCd, "NOTH") Then
                SecondarySelectedValues = New List(Of String)
                results.AddResult(New WICValidationResult(SecondarySelectedValues, "4423", Me, "Excl BF"))
            End If

            'check for Exclusively(EXCL) with ('Foods or Liquids Other than Milk or Formula ', 'How Often...Feed Other Foods or Liquids) <> 'BLANK, NOTH'
            If IsEqual(BFActionCd, "EXCL") AndAlso Not String.IsNullOrEmpty(BreastMilkOtherCd) AndAlso Not IsEqual(BreastMilkOtherCd, "NOTH") Then
                SecondarySelectedValues = New List(Of String)
                results.AddResult(New WICValidationResult(SecondarySelectedValues, "4423", Me, "Excl BF"))
            End If

            'check for Breastfed Currently(PRIM, COMP, PART, TERM) with 'Foods..Other..'= BLANK AND 'Amount of Formula Given' = BLANK
            If IsEqual(BFActionCd, "PRIM") OrElse IsEqual(BFActionCd, "COMP") OrElse _
                IsEqual(BFActionCd, "PART") OrElse IsEqual(BFActionCd, "TERM") Then
                If String.IsNullOrWhiteSpace(FormulaAmountCd) AndAlso String.IsNullOrWhiteSpace(BreastMilkOtherCd) Then
                    SecondarySelectedValues = New List(Of String)
                    SecondarySelectedValues.Add("Foods or Formula")
                    results.AddResult(New WICValidationResult(SecondarySelectedValues, "9001", Me, "BF Action"))
                End If
            End If

            'check if BFActionCd = 'TERM' and no termination reason
            If IsEqual(BFActionCd, "TERM") AndAlso String.IsNullOrWhiteSpace(BFTermRsnCd) Then
                SecondarySelectedValues = New List(Of String)
                SecondarySelectedValues.Add("Change reason")
                SecondarySelectedValues.Add("No Longer BF")
                results.AddResult(New WICValidationResult(SecondarySelectedValues, "9003", Me, "No Longer BF"))
            End If

            'check for Primarily (PRIM) with 'Foods..Regularly' 
            If IsEqual(BFActionCd, "PRIM") Then
                'check for Primarily (PRIM) with 'Foods..Regularly' = REG
                If IsEqual(BreastMilkOtherCd, "REG") Then
                    SecondarySelectedValues = New List(Of String)
                    SecondarySelectedValues.Add("Foods Regularly")
                    results.AddResult(New WICValidationResult(SecondarySelectedValues, "4400", Me, "Foods Regularly"))
                End If

                'check for Primarily (PRIM) with 'Foods..Regularly' = NOTH or BLANK AND (2) 'Foods ..Given' <> RARE or REG
                If IsEqual(BreastMilkOtherCd, "NOTH") OrElse String.IsNullOrWhiteSpace(BreastMilkOtherCd) Then
                    If Not IsEqual(FormulaAmountCd, "RARE") AndAlso Not IsEqual(FormulaAmountCd, "REG") Then
                        SecondarySelectedValues = New List(Of String)
                        SecondarySelectedValues.Add("Foods Nothing or Blank")
                        results.AddResult(New WICValidationResult(SecondarySelectedValues, "4400", Me, "Nothing"))
                    End If
                End If
            End If

            'check for Complementary (COMP) with 'Foods..Given' <> REG 
            If IsEqual(BFActionCd, "COMP") AndAlso Not IsEqual(BreastMilkOtherCd, "REG") Then
                SecondarySelectedValues = New List(Of String)
                SecondarySelectedValues.Add("Foods Rarely, Nothing, or Blank")
                results.AddResult(New WICValidationResult(SecondarySelectedValues, "4400", Me, "Nothing"))
            End If

            'check for Partially (PART) with 'amount of formula' = nothing or amount of formula is nothing
            If IsEqual(BFActionCd, "PART") AndAlso _
                Not IsEqual(FormulaAmountCd, "RARE") AndAlso Not IsEqual(FormulaAmountCd, "REG") Then
                SecondarySelectedValues = New List(Of String)
                SecondarySelectedValues.Add("Formula Nothing or Blank")
                results.AddResult(New WICValidationResult(SecondarySelectedValues, "4400", Me, "Nothing"))
            End If

            'check for No Longer Breastfeeding (TERM) with 'Foods..Given' = NOTH or BLANK AND (2) 'Foods ..Given' <> RARE or REG
            If IsEqual(BFActionCd, "TERM") Then
                If IsEqual(BreastMilkOtherCd, "NOTH") OrElse String.IsNullOrWhiteSpace(BreastMilkOtherCd) Then
                    If Not IsEqual(FormulaAmountCd, "RARE") AndAlso Not IsEqual(FormulaAmountCd, "REG") Then
                        SecondarySelectedValues = New List(Of String)
                        SecondarySelectedValues.Add("Foods Nothing or Blank")
                        results.AddResult(New WICValidationResult(SecondarySelectedValues, "4400", Me, "Nothing"))
                    End If
                End If
            End If

            'Check for record is never breastfeeding child that is younger than 1 yr old and last record is infant
            If IsEqual(BFActionCd, "NEVR") Then
                Dim ageInDays As Integer = ParticipantRef.CalculateAgeInDays(ParticipantRef.BirthDtDate.Value, StartDate)
                If CDec(ageInDays / 7) < 53 AndAlso IsInfantBreastfeedingRecord() AndAlso Not IsEqual(FormulaAmountCd, "RARE") AndAlso Not IsEqual(FormulaAmountCd, "REG") Then
                    SecondarySelectedValues = New List(Of String)
                    SecondarySelectedValues.Add("Formula Nothing or Blank")
                    results.AddResult(New WICValidationResult(SecondarySelectedValues, "4400", Me, "Nothing"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Needs ParticipantRef with a birth date, and the stored codes and weeks already loaded,
    ''' because it reads them and calls IsInfantBreastfeedingRecord. The date checks in Validate use
    ''' the StartDate set here.
    ''' </summary>
    Public Sub InitializeAgeAndStartDate()
        Dim myParticipantObj As cParticipant = ParticipantRef
        ' A TERM record with a termination week takes that week as Age. Otherwise the first
        ' non-Nothing week wins, in the order formula, formula-regular, other-food, other-regular,
        ' so formula weeks take priority. For example, formula Nothing, formula-regular 8 and
        ' other-food 5 give Age 8.
        If IsEqual(BFActionCd, "TERM") AndAlso BFTermWeekNr IsNot Nothing Then
            Age = BFTermWeekNr
        Else
            Dim weeks() As Nullable(Of Short) = {FormulaIntroducedWeekNr, FormulaIntroducedRegWeekNr, _
                OtherFoodIntroducedWeekNr, OtherIntroducedRegWeekNr}
            Age = weeks.FirstOrDefault(Function(value) value.HasValue)
        End If

        ' Age 0 is handled the same as no age: StartDate is picked by action code, then Age is
        ' recomputed from it with integer division. For example, if CalculateAgeInDays returns 45,
        ' Age becomes 45 \ 7 = 6.
        If Not Age.HasValue Or (Age.HasValue AndAlso Age.Value = 0) Then
            ' BFC records, and NEVR records not tied to an infant interview, start on the recorded
            ' date; all others start on the birth date.
            If IsEqual(BFActionCd, "BFC") Then
                StartDate = RecordedDt.Date
            ElseIf IsEqual(BFActionCd, "NEVR") AndAlso Not IsInfantBreastfeedingRecord() Then
                StartDate = RecordedDt.Date
            Else
                StartDate = myParticipantObj.BirthDtDate.Value
            End If

            Age = CShort(ParticipantRef.CalculateAgeInDays(ParticipantRef.BirthDtDate.Value, StartDate) \ 7)  'age in days is taken and divided by 7
        Else
            'Managing the Age/ Start Date relationship.
            If Age.HasValue AndAlso Age.Value = 52 AndAlso Not IsInfantBreastfeedingRecord() AndAlso Not ParticipantRef.ChildCertificationIn.GetValueOrDefault() Then
                StartDate = myParticipantObj.BirthDtDate.Value.AddYears(1).Date 'sets the start date
            ElseIf Age.HasValue AndAlso Age.Value = 48 AndAlso Not IsInfantBreastfeedingRecord() AndAlso ParticipantRef.ChildCertificationIn = True AndAlso myParticipantObj.IsInfant Then
                StartDate = myParticipantObj.BirthDtDate.Value.AddMonths(11).Date 'ensures set to greatest possible date in Infant interview visit 
            ElseIf Age.HasValue Then
                ' For example, Age 10 gives the birth date plus 70 days.
                StartDate = myParticipantObj.BirthDtDate.Value.AddDays(Age.Value * 7) 'sets the start date
            End If
        End If

        'Prepare for audit check
        OriginalValues.Add("Age", Me.Age)
        OriginalValues.Add("StartDate", Me.StartDate)
    End Sub

    ''' <summary>
    ''' Builds a new interview of type T and fills it. Only cInterviewInfant and cInterviewChild are
    ''' handled, and any other T returns Nothing; the New constraint is not used to construct T.
    ''' </summary>
    Public Function ConvertToInterview(Of T As {InterviewEvaluation, New})() As T
        Dim interview As InterviewEvaluation = Nothing
        If GetType(T) = GetType(cInterviewInfant) Then
            interview = New cInterviewInfant
            ConvertToInterviewInfant(CType(interview, cInterviewInfant))
        ElseIf GetType(T) = GetType(cInterviewChild) Then
            interview = New cInterviewChild
            ConvertToInterviewChild(CType(interview, cInterviewChild))
        End If
        Return CType(interview, T)
    End Function

    ''' <summary>
    ''' Fills an existing interview in place, and an interview of any other type is left unchanged.
    ''' </summary>
    Public Sub ConvertToInterview(ByVal interview As InterviewEvaluation)
        If TypeOf interview Is cInterviewInfant Then
            ConvertToInterviewInfant(CType(interview, cInterviewInfant))
        ElseIf TypeOf interview Is cInterviewChild Then
            ConvertToInterviewChild(CType(interview, cInterviewChild))
        End If
    End Sub

    ''' <summary>
    ''' Copies this record onto an infant interview, and ConvertToInterviewChild repeats the same
    ''' steps for a child interview, so keep the two in step when changing either.
    ''' </summary>
    Private Sub ConvertToInterviewInfant(ByVal interview As cInterviewInfant)
        interview.ID = ID
        interview.Part_ID = Part_ID
        interview.RecordedDt = RecordedDt
        interview.RecordedDtAsSaved = RecordedDtAsSaved
        interview.RecordedDtDate = RecordedDtDate

        'Need to seperate the weeks assigned to Formula vs other Foods based on the info being interview  
        If Me.PartnerSplitRecRef IsNot Nothing Then
            If Me.FormulaAmountCd Is Nothing AndAlso Me.FormulaIntroducedWeekNr Is Nothing AndAlso Me.FormulaIntroducedRegWeekNr Is Nothing Then
                interview.BreastMilkOtherCd = Me.BreastMilkOtherCd
                interview.OtherFoodIntroducedWeekNr = Me.OtherFoodIntroducedWeekNr
                interview.OtherIntroducedRegWeekNr = Me.OtherIntroducedRegWeekNr
            Else
                interview.FormulaAmountCd = Me.FormulaAmountCd
                interview.FormulaIntroducedWeekNr = Me.FormulaIntroducedWeekNr
                interview.FormulaIntroducedRegWeekNr = Me.FormulaIntroducedRegWeekNr
            End If
        Else
            interview.BreastMilkOtherCd = Me.BreastMilkOtherCd
            interview.OtherFoodIntroducedWeekNr = Me.OtherFoodIntroducedWeekNr
            interview.OtherIntroducedRegWeekNr = Me.OtherIntroducedRegWeekNr

            interview.FormulaAmountCd = Me.FormulaAmountCd
            interview.FormulaIntroducedWeekNr = Me.FormulaIntroducedWeekNr
            interview.FormulaIntroducedRegWeekNr = Me.FormulaIntroducedRegWeekNr
        End If

        ' Min over nullable values skips Nothing and returns Nothing only when all four are
        ' Nothing. For example, other-food 6, other-regular Nothing, formula 4 and formula-regular
        ' 9 give 4. Only this record's own fields are read, so a split half sees only the weeks it
        ' kept.
        interview.OtherIntroducedWeekNr = {Me.OtherFoodIntroducedWeekNr, Me.OtherIntroducedRegWeekNr, Me.FormulaIntroducedWeekNr, Me.FormulaIntroducedRegWeekNr}.Min
        interview.BFTermRsnCd = Me.BFTermRsnCd
        interview.BFTermWeekNr = Me.BFTermWeekNr
        interview.BFActionCd = Me.BFActionCd
        ' BFEverIn is True for every filled action code except NEVR, and Nothing when the code is
        ' blank.
        If Not String.IsNullOrWhiteSpace(Me.BFActionCd) Then
            interview.BFEverIn = Not IsEqual(Me.BFActionCd, "NEVR")
        Else
            interview.BFEverIn = Nothing
        End If

        'BreastMilkOther food available is true if there are any values on the bf record
        '(Blank value for code seen as true)
        'or the code value is not 'NOTH' 
        'For Formula gamount of milk this value is handled in the same manner
        interview.BreastMilkOtherIn = (Not String.IsNullOrWhiteSpace(Me.BreastMilkOtherCd) AndAlso Not IsEqual(Me.BreastMilkOtherCd, "NOTH")) OrElse (Not String.IsNullOrWhiteSpace(Me.FormulaAmountCd) AndAlso Not IsEqual(Me.FormulaAmountCd, "NOTH"))

        interview.InsertStfpID = InsertStfpID
        interview.InsertDt = InsertDt
        interview.LocalInsertDt = Me.LocalInsertDt
        interview.ModifyStfpID = ModifyStfpID
        interview.ModifyDt = ModifyDt
        interview.LocalModifiedDt = Me.LocalModifiedDt
        interview.FromBF = FromBF

        'clear extra spaces from code and assign
        If Not String.IsNullOrWhiteSpace(interview.BreastMilkOtherCd) Then
            interview.BreastMilkOtherCd = AssignCode(interview.BreastMilkOtherCd)
        End If
        If Not String.IsNullOrWhiteSpace(interview.FormulaAmountCd) Then
            interview.FormulaAmountCd = AssignCode(interview.FormulaAmountCd)
        End If

    End Sub

    ''' <summary>
    ''' Uses the same steps as ConvertToInterviewInfant, applied to a child interview.
    ''' </summary>
    Private Sub ConvertToInterviewChild(ByVal interview As cInterviewChild)
        interview.ID = Me.ID
        interview.Part_ID = Me.Part_ID
        interview.RecordedDt = Me.RecordedDt
        interview.RecordedDtAsSaved = Me.RecordedDtAsSaved
        interview.RecordedDtDate = Me.RecordedDtDate

        'Need to seperate the weeks assigned to Formula vs other Foods based on the info being interview            
        If Me.PartnerSplitRecRef IsNot Nothing Then
            If Me.FormulaAmountCd Is Nothing AndAlso Me.FormulaIntroducedWeekNr Is Nothing AndAlso Me.FormulaIntroducedRegWeekNr Is Nothing Then
                interview.BreastMilkOtherCd = Me.BreastMilkOtherCd
                interview.OtherFoodIntroducedWeekNr = Me.OtherFoodIntroducedWeekNr
                interview.OtherIntroducedRegWeekNr = Me.OtherIntroducedRegWeekNr
            Else
                interview.FormulaAmountCd = Me.FormulaAmountCd
                interview.FormulaIntroducedWeekNr = Me.FormulaIntroducedWeekNr
                interview.FormulaIntroducedRegWeekNr = Me.FormulaIntroducedRegWeekNr
            End If
        Else
            interview.BreastMilkOtherCd = Me.BreastMilkOtherCd
            interview.OtherFoodIntroducedWeekNr = Me.OtherFoodIntroducedWeekNr
            interview.OtherIntroducedRegWeekNr = Me.OtherIntroducedRegWeekNr

            interview.FormulaAmountCd = Me.FormulaAmountCd
            interview.FormulaIntroducedWeekNr = Me.FormulaIntroducedWeekNr
            interview.FormulaIntroducedRegWeekNr = Me.FormulaIntroducedRegWeekNr
        End If

        interview.OtherIntroducedWeekNr = {Me.OtherFoodIntroducedWeekNr, Me.OtherIntroducedRegWeekNr, Me.FormulaIntroducedWeekNr, Me.FormulaIntroducedRegWeekNr}.Min

        interview.BFTermRsnCd = Me.BFTermRsnCd
        interview.BFTermWeekNr = Me.BFTermWeekNr
        interview.BFActionCd = Me.BFActionCd
        If Not String.IsNullOrWhiteSpace(Me.BFActionCd) Then
            interview.BFEverIn = Not IsEqual(Me.BFActionCd, "NEVR")
        Else
            interview.BFEverIn = Nothing
        End If

        'BreastMilkOther food available is true if there are any values on the bf record
        '(Blank value for code seen as true)
        'or the code value is not 'NOTH' 
        'For Formula gamount of milk this value is handled in the same manner
        interview.BreastMilkOtherIn = (Not String.IsNullOrWhiteSpace(Me.BreastMilkOtherCd) AndAlso Not IsEqual(Me.BreastMilkOtherCd, "NOTH")) OrElse (Not String.IsNullOrWhiteSpace(Me.FormulaAmountCd) AndAlso Not IsEqual(Me.FormulaAmountCd, "NOTH"))

        interview.InsertStfpID = Me.InsertStfpID
        interview.InsertDt = Me.InsertDt
        interview.LocalInsertDt = Me.LocalInsertDt
        interview.ModifyStfpID = Me.ModifyStfpID
        interview.ModifyDt = Me.ModifyDt
        interview.LocalModifiedDt = Me.LocalModifiedDt
        interview.FromBF = Me.FromBF

        'clear extra spaces from code and assign
        If Not String.IsNullOrWhiteSpace(interview.BreastMilkOtherCd) Then
            interview.BreastMilkOtherCd = AssignCode(interview.BreastMilkOtherCd)
        End If
        If Not String.IsNullOrWhiteSpace(interview.FormulaAmountCd) Then
            interview.FormulaAmountCd = AssignCode(interview.FormulaAmountCd)
        End If
    End Sub

    ''' <summary>
    ''' Returns the new partner record, or Nothing when no split happens. A split needs a filled,
    ''' non-TERM action code, at least one formula week and at least one other-food week.
    ''' </summary>
    Public Function SplitRecordIfNeeded() As cBreastfeeding
        Dim partnerRec As cBreastfeeding = Nothing

        If Not String.IsNullOrWhiteSpace(BFActionCd) AndAlso Not IsEqual(BFActionCd, "TERM") Then
            If Not (Me.FormulaIntroducedWeekNr Is Nothing AndAlso Me.FormulaIntroducedRegWeekNr Is Nothing) _
                AndAlso Not (Me.OtherFoodIntroducedWeekNr Is Nothing AndAlso Me.OtherIntroducedRegWeekNr Is Nothing) _
                AndAlso (Not If(Me.FormulaIntroducedWeekNr, Me.FormulaIntroducedRegWeekNr) = If(Me.OtherFoodIntroducedWeekNr, Me.OtherIntroducedRegWeekNr)) Then

                ' CloneMe leaves ParticipantRef and the partner link empty, so they are set right
                ' after, and both halves keep the same ID.
                partnerRec = Me.CloneMe

                partnerRec.ID = Me.ID
                partnerRec.ParticipantRef = Me.ParticipantRef
                partnerRec.PartnerSplitRecRef = Me

                ' The partner keeps the other-food side, so its formula fields are locked and
                ' cleared.
                partnerRec.SetFormulaReadOnly = True

                partnerRec.FormulaAmountCd = Nothing
                partnerRec.FormulaIntroducedWeekNr = Nothing
                partnerRec.FormulaIntroducedRegWeekNr = Nothing
                ' OriginalValues is copied and the cleared keys are set to Nothing, so each
                ' blanked field equals its recorded original value; this record's cleared keys get
                ' the same treatment below.
                partnerRec.OriginalValues = CType(OriginalValues.Clone, Hashtable)
                partnerRec.OriginalValues("FormulaAmountCd") = Nothing
                partnerRec.OriginalValues("FormulaIntroducedWeekNr") = Nothing
                partnerRec.OriginalValues("FormulaIntroducedRegWeekNr") = Nothing

                ' This record keeps the formula side, and its other-food fields are locked and
                ' cleared the same way.
                Me.PartnerSplitRecRef = partnerRec
                Me.SetOtherFoodReadOnly = True

                Me.BreastMilkOtherCd = Nothing
                Me.OtherFoodIntroducedWeekNr = Nothing
                Me.OtherIntroducedRegWeekNr = Nothing
                Me.OriginalValues("BreastMilkOtherCd") = Nothing
                Me.OriginalValues("OtherFoodIntroducedWeekNr") = Nothing
                Me.OriginalValues("OtherIntroducedRegWeekNr") = Nothing
            End If
        End If
        Return partnerRec
    End Function
    ''' <summary>
    ''' A saved record is classified by which participant interview list holds its ID: the infant
    ''' list gives True, and the child list or neither gives False. A new record has no interview
    ''' yet, so IsInfantRec decides from dates and certification.
    ''' </summary>
    Public Function IsInfantBreastfeedingRecord() As Boolean
        Dim result As Object = False
        If Not isNew Then
            ' Split halves share one ID, so both halves get the same answer.
            Dim infantRec As cInterviewInfant = ParticipantRef.cInterviewInfantList.FirstOrDefault(Function(interview) interview.ID.Equals(Me.ID))
            Dim childRec As cInterviewChild = ParticipantRef.cInterviewChildList.FirstOrDefault(Function(interview) interview.ID.Equals(Me.ID))
            If infantRec IsNot Nothing Then
                result = True
            ElseIf childRec IsNot Nothing Then
                result = False
            End If
        ElseIf IsInfantRec() Then
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Decides whether an unsaved record belongs to the infant period by comparing it with the
    ''' participant's other breastfeeding records that start on or after the first birthday.
    ''' </summary>
    Public Function IsInfantRec() As Boolean
        Dim result As Object = False
        Dim lastRecord As cBreastfeeding

        'get last record but don't include any records that belong to that time period
        'as the record may still be going through edits
        Dim breastFeedingRec = From rec As cBreastfeeding In ParticipantRef.cBreastfeedingList _
                            Where rec.StartDate >= ParticipantRef.BirthDt.Value.AddYears(1).DateTime _
                                AndAlso Not Me.ID.Equals(rec.ID) _
                            Order By rec.StartDate Descending, rec.RecordedDt Descending _
                            Select rec

        lastRecord = breastFeedingRec.FirstOrDefault

        If ParticipantRef IsNot Nothing Then
            'if this record is the only breastfeeding record
            'or if the current record was created before the most recent record then we want to ignore it
            If lastRecord Is Nothing OrElse RecordedDt < lastRecord.RecordedDt Then
                ' A Nothing certification flag makes this condition False, so such a participant
                ' falls through to the uncertified branch.
                If ParticipantRef.ChildCertificationIn AndAlso RecordedDt < ParticipantRef.ChildCertificationDt Then
                    result = True
                ElseIf Not ParticipantRef.ChildCertificationIn.GetValueOrDefault() AndAlso StartDate < ParticipantRef.BirthDt.Value.AddYears(1).DateTime Then
                    result = True
                End If
            End If
        End If
        Return result
    End Function

End Class
