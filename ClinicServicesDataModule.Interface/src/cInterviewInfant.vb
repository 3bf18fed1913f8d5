' Holds one infant feeding interview as an editable record and keeps its paired feeding fields
' consistent while the user edits them. Two rare-or-regular flags are read from the
' BreastMilkOtherCd and FormulaAmountCd codes and written back to them. The two "Sup" properties
' send one displayed week into whichever of two stored week fields the matching flag selects.
' Every such write recomputes OtherIntroducedWeekNr as the earliest of the four weeks. Validate
' checks the provider entry and the week ranges. CheckIfSaveNeeded, RemoveUnchanged and CloneMe
' treat the record and its child risk list as one unit, and ConvertToBreastfeeding copies the
' feeding data into a cBreastfeeding record.
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports System.Xml.Serialization

''' <summary>
''' HasSelfValidation makes the Enterprise Library validator call the method marked SelfValidation,
''' so Validate runs whenever this object is validated through that library.
''' </summary>
<Serializable()>
<HasSelfValidation()>
Public Class cInterviewInfant
Inherits InterviewEvaluation

    ''' <summary>
    ''' The three BMI fields are only stored and returned through their properties; nothing in this
    ''' class computes them, and neither CloneMe nor ConvertToBreastfeeding carries them over.
    ''' </summary>
    Private _prePregnancyBmi As Decimal?
    Private _motherCurrentBmi As Decimal?
    Private _fatherCurrentBmi As Decimal?
    ''' <summary>
    ''' Only the value "N" matters inside this class: Validate applies rule 4421 just for that
    ''' category. CloneMe does not copy it.
    ''' </summary>
    Private _categoryType As String
    ''' <summary>
    ''' Shadow copy of _DtaPNr used by DTapNrValue. It is refreshed from _DtaPNr only when _DtaPNr
    ''' has a value.
    ''' </summary>
    Private _dtapnrvalue As Byte?
    ''' <summary>
    ''' Cache of the last flag derived from BreastMilkOtherCd. The getter overwrites it on every
    ''' read unless the code is outside the four recognised forms.
    ''' </summary>
    Private _breastMilkOtherRareorReg As Boolean?
    ''' <summary>
    ''' Cache of the last flag derived from FormulaAmountCd, refreshed the same way as the breast
    ''' milk flag above.
    ''' </summary>
    Private _formulaAmountRareorReg As Boolean?
    ''' <summary>
    ''' Defaults to False, so Validate runs all of its feeding checks unless a caller sets this to
    ''' True.
    ''' </summary>
    Private _breastFeedingPanelActive As Boolean

    ''' <summary>
    ''' With isNew False only the base constructor runs and every field keeps its default, as with
    ''' the parameterless constructor. With isNew True it seeds a fresh record.
    ''' </summary>
    Public Sub New(isNew As Boolean, paticipantid As Guid)
        MyBase.New()
        If isNew Then
            ' VB identifiers are case-insensitive, so _id, _part_id, _recordedDt and _bfActionCd
            ' are the same fields as _ID, _Part_ID, _RecordedDt and _BFActionCd in the Class
            ' Variables region.
            _id = Guid.NewGuid
            _bfActionCd = String.Empty
            _part_id = paticipantid
            ' DateTime.Now converts to a DateTimeOffset that carries the machine's local offset,
            ' while the insert and modify stamps below use UTC.
            _recordedDt = DateTime.Now
            ' _recordDtDate is a different identifier from _RecordedDtDate, so this constructor
            ' leaves the RecordedDtDate property at its default.
            _recordDtDate = _recordedDt.DateTime
            ' ShortDate formats RecordedDt, so this line must stay after _recordedDt is assigned;
            ' moved earlier, it would format the default DateTimeOffset instead of now.
            _recorddate = Me.ShortDate
            ' _recordid receives the same Guid as the record ID.
            _recordid = _id
            XMLFileName = "Infant.xml"
            DefaultSectionName = "Nutrition Practices"
            _Category = "I"
            RelationshipName = "cInfantInterviewRiskList"
            _InsertDt = Date.UtcNow
            ' Each staff ID gets its own Guid.NewGuid value, independent of the other and of the
            ' record ID.
            _InsertStfpID = Guid.NewGuid
            _ModifyDt = Date.UtcNow
            _ModifyStfpID = Guid.NewGuid

        End If
    End Sub

    ''' <summary>
    ''' The constructor reads this getter to fill _recorddate, and the setter is the only path here
    ''' that replaces RecordedDt from text.
    ''' </summary>
    Public Property ShortDate As String
        Get
            ' In a custom format the slash is replaced by the current culture's date separator.
            ' The setter reads this month-first form in that order and other text by the current
            ' culture.
            Return RecordedDt.ToString("MM/dd/yyyy")
        End Get
        Set(ByVal value As String)
            Dim thedate As Date
            ' A date-only string parses to midnight, so setting this drops the time of day from
            ' RecordedDt. Text that does not parse sets DateTimeOffset.MinValue instead of raising an error.
            If Date.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, thedate) OrElse Date.TryParse(value, thedate) Then
                RecordedDt = thedate
            Else
                RecordedDt = DateTimeOffset.MinValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' Snapshots the current value of each listed field into DefaultValues, keyed by its property
    ''' name. FormulaAmountCd and the two Reg week fields are not among the keys.
    ''' </summary>
    Public Sub SetDefaultValues()
        DefaultValues.Add("ID", _id)
        DefaultValues.Add("Part_ID", _part_id)
        DefaultValues.Add("RecordedDt", _recordedDt)
        DefaultValues.Add("HealthCareProvider", _HealthCareProvider)
        DefaultValues.Add("HealthCareProviderIn", _HealthCareProviderIn)
        DefaultValues.Add("BreastMilkOtherCd", _BreastMilkOtherCd)

        DefaultValues.Add("OtherIntroducedWeekNr", _OtherIntroducedWeekNr)
        DefaultValues.Add("FormulaIntroducedWeekNr", _FormulaIntroducedWeekNr)

        DefaultValues.Add("NutritionPracticesTextbox2", _NutritionPracticesTextbox2)
        DefaultValues.Add("BFActionCd", _BFActionCd)
        DefaultValues.Add("BFTermWeekNr", _BFTermWeekNr)
        DefaultValues.Add("BFTermRsnCd", _BFTermRsnCd)
        DefaultValues.Add("BFEverIn", _BFEverIn)
        DefaultValues.Add("NutritionPracticesTextbox1", _NutritionPracticesTextbox1)
        DefaultValues.Add("HealthMedicalTextbox1", _HealthMedicalTextbox1)
        DefaultValues.Add("MedicalConditionIn", _MedicalConditionIn)
        DefaultValues.Add("MomPrePregWeightLBS", _MomPrePregWeightLBS)
        DefaultValues.Add("MomCurrentWeightLBS", _MomCurrentWeightLBS)
        DefaultValues.Add("MomHeightInches", _MomHeightInches)
        DefaultValues.Add("DadWeightLBS", _DadWeightLBS)
        DefaultValues.Add("DadHeightInches", _DadHeightInches)
        DefaultValues.Add("ShotRecordDiscussIn", _ShotRecordDiscussIn)
        DefaultValues.Add("ShotRecordViewIn", _ShotRecordViewIn)
        DefaultValues.Add("DtaPNr", _DtaPNr)
        DefaultValues.Add("OralHealthTextbox1", _OralHealthTextbox1)
        DefaultValues.Add("LifeStyleTextbox1", _LifeStyleTextbox1)
        DefaultValues.Add("HouseholdSmokeIn", _HouseholdSmokeIn)
        DefaultValues.Add("MomOnWICIn", _MomOnWICIn)
        DefaultValues.Add("MomEligibleWICIn", _MomEligibleWICIn)
        DefaultValues.Add("FromBF", _FromBF)
        DefaultValues.Add("VitaminsIn", _VitaminsIn)
        DefaultValues.Add("OtherFoodIntroducedWeekNr", _OtherFoodIntroducedWeekNr)
        DefaultValues.Add("BreastMilkOtherIn", _BreastMilkOtherIn)
    End Sub

    ''' <summary>
    ''' Uses nearly the same keys, but only ID, Part_ID and RecordedDt carry the record's values;
    ''' every other key maps to Nothing. HealthCareProvider and HealthCareProviderIn are not added
    ''' here, although SetDefaultValues adds them.
    ''' </summary>
    Public Sub SetDefaultValuesOnEdit()
        DefaultValues.Add("ID", _ID)
        DefaultValues.Add("Part_ID", _Part_ID)
        DefaultValues.Add("RecordedDt", _RecordedDt)
        DefaultValues.Add("BreastMilkOtherCd", Nothing)
        DefaultValues.Add("OtherIntroducedWeekNr", Nothing)
        DefaultValues.Add("FormulaIntroducedWeekNr", Nothing)
        DefaultValues.Add("NutritionPracticesTextbox2", Nothing)
        DefaultValues.Add("BFActionCd", Nothing)
        DefaultValues.Add("BFTermWeekNr", Nothing)
        DefaultValues.Add("BFTermRsnCd", Nothing)
        DefaultValues.Add("BFEverIn", Nothing)
        DefaultValues.Add("NutritionPracticesTextbox1", Nothing)
        DefaultValues.Add("HealthMedicalTextbox1", Nothing)
        DefaultValues.Add("MedicalConditionIn", Nothing)
        DefaultValues.Add("MomPrePregWeightLBS", Nothing)
        DefaultValues.Add("MomCurrentWeightLBS", Nothing)
        DefaultValues.Add("MomHeightInches", Nothing)
        DefaultValues.Add("DadWeightLBS", Nothing)
        DefaultValues.Add("DadHeightInches", Nothing)
        DefaultValues.Add("ShotRecordDiscussIn", Nothing)
        DefaultValues.Add("ShotRecordViewIn", Nothing)
        DefaultValues.Add("DtaPNr", Nothing)
        DefaultValues.Add("OralHealthTextbox1", Nothing)
        DefaultValues.Add("LifeStyleTextbox1", Nothing)
        DefaultValues.Add("HouseholdSmokeIn", Nothing)
        DefaultValues.Add("MomOnWICIn", Nothing)
        DefaultValues.Add("MomEligibleWICIn", Nothing)
        DefaultValues.Add("FromBF", Nothing)
        DefaultValues.Add("VitaminsIn", Nothing)
        DefaultValues.Add("OtherFoodIntroducedWeekNr", Nothing)
        DefaultValues.Add("BreastMilkOtherIn", Nothing)
    End Sub

    Public Property PrepregnancyBmi As Decimal?
        Get
            Return _prePregnancyBmi
        End Get
        Set(value As Decimal?)
            _prePregnancyBmi = value
        End Set
    End Property

    Public Property BioMotherCurrentBmi As Decimal?
        Get
            Return _motherCurrentBmi
        End Get
        Set(value As Decimal?)
            _motherCurrentBmi = value
        End Set
    End Property

    Public Property BioFatherCurrentBmi As Decimal?
        Get
            Return _fatherCurrentBmi
        End Get
        Set(value As Decimal?)
            _fatherCurrentBmi = value
        End Set
    End Property

    Public Property CategoryType As String
        Get
            Return _categoryType
        End Get
        Set(value As String)
            _categoryType = value
        End Set
    End Property

    ''' <summary>
    ''' The getter copies _DtaPNr into the shadow when it has a value. When _DtaPNr is Nothing, the
    ''' getter returns the shadow's last value, which is Nothing only if it was never set or was
    ''' last cleared through this setter. The setter writes both fields.
    ''' </summary>
    Public Property DTapNrValue As Byte?
        Get
            If _DtaPNr.HasValue Then
                _dtapnrvalue = _DtaPNr
            End If
            Return _dtapnrvalue
        End Get
        Set(value As Byte?)
            _dtapnrvalue = value
            If value.HasValue Then
                _DtaPNr = value.Value
            Else
                _DtaPNr = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain flag; within this class only Validate reads it.
    ''' </summary>
    Public Property BreastFeedingPanelActive As Boolean
        Get
            Return _breastFeedingPanelActive
        End Get
        Set(ByVal value As Boolean)
            _breastFeedingPanelActive = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike BreastMilkOtherIn, this property also runs UpdateBreastMilkOtherIn after storing, so
    ''' assigning False clears the dependent weeks and both rare/regular codes.
    ''' </summary>
    Public Property BreastMilkOtherInControl As Boolean?
        Get
            Return _BreastMilkOtherIn
        End Get
        Set(ByVal value As Boolean?)
            _BreastMilkOtherIn = value
            UpdateBreastMilkOtherIn()
        End Set
    End Property
    ''' <summary>
    ''' Presents one "other than breast milk" week whose storage depends on
    ''' BreastMilkOtherRareorReg. True (code RARE) reads _OtherFoodIntroducedWeekNr and False (REG)
    ''' reads _OtherIntroducedRegWeekNr. No flag yields Nothing even when a week is stored.
    ''' </summary>
    Public Property OtherIntroducedWeekNrSup As Short?
        Get
            If (_OtherFoodIntroducedWeekNr.HasValue OrElse _OtherIntroducedRegWeekNr.HasValue) Then
                If BreastMilkOtherRareorReg.HasValue Then
                    If (BreastMilkOtherRareorReg.Value) Then
                        Return _OtherFoodIntroducedWeekNr
                    Else
                        Return _OtherIntroducedRegWeekNr
                    End If
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Short?)
            ' A write fills one field and clears the other. Example: with the flag False and value
            ' 8, _OtherIntroducedRegWeekNr becomes 8 and _OtherFoodIntroducedWeekNr Nothing. A
            ' Nothing value, or no flag yet, clears both.
            If (value.HasValue AndAlso BreastMilkOtherRareorReg.HasValue) Then
                If (BreastMilkOtherRareorReg.Value) Then
                    _OtherFoodIntroducedWeekNr = value
                    _OtherIntroducedRegWeekNr = Nothing
                Else
                    _OtherIntroducedRegWeekNr = value
                    _OtherFoodIntroducedWeekNr = Nothing
                End If
            Else
                _OtherFoodIntroducedWeekNr = Nothing
                _OtherIntroducedRegWeekNr = Nothing

            End If
            ' Recomputing after every write keeps OtherIntroducedWeekNr equal to the earliest
            ' stored week, which is the value Validate range-checks.
            UpdateIntroducedWeekNr()
        End Set
    End Property

    ''' <summary>
    ''' BreastMilkOtherIn is a Boolean?, and Not Nothing is Nothing, which If treats as False. The
    ''' reset therefore runs only when the flag is explicitly False, not when it is unset. The two
    ''' week views are cleared first, emptying all four week fields; then both flags reset their
    ''' codes to NOTH.
    ''' </summary>
    Public Sub UpdateBreastMilkOtherIn()
        If Not (BreastMilkOtherIn) Then
            OtherIntroducedWeekNrSup = Nothing
            OtherFormulaWeekNrSup = Nothing
            BreastMilkOtherRareorReg = Nothing
            FormulaAmountRareorReg = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Enumerable.Min over nullable values skips Nothing entries and returns Nothing when all four
    ''' are Nothing. Example: formula 6, regular formula Nothing, other food 4 and regular other 9
    ''' give 4.
    ''' </summary>
    Public Sub UpdateIntroducedWeekNr()
        Dim weeks As Short?()
        weeks = {FormulaIntroducedWeekNr, FormulaIntroducedRegWeekNr, OtherFoodIntroducedWeekNr, OtherIntroducedRegWeekNr}
        OtherIntroducedWeekNr = weeks.Min()
    End Sub

    ''' <summary>
    ''' Same routing as OtherIntroducedWeekNrSup, but for formula: FormulaAmountRareorReg True
    ''' selects _FormulaIntroducedWeekNr, False selects _FormulaIntroducedRegWeekNr, and no flag
    ''' yields Nothing.
    ''' </summary>
    Public Property OtherFormulaWeekNrSup As Short?
        Get
            If (_FormulaIntroducedWeekNr.HasValue OrElse _FormulaIntroducedRegWeekNr.HasValue) Then
                If FormulaAmountRareorReg.HasValue Then
                    If (FormulaAmountRareorReg.Value) Then
                        Return _FormulaIntroducedWeekNr
                    Else
                        Return _FormulaIntroducedRegWeekNr
                    End If
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Short?)
            ' Same one-field-filled rule as the other week view; a Nothing value or an unset flag
            ' clears both formula weeks before the minimum is recomputed.
            If (value.HasValue AndAlso FormulaAmountRareorReg.HasValue) Then
                If (FormulaAmountRareorReg.Value) Then
                    _FormulaIntroducedWeekNr = value
                    _FormulaIntroducedRegWeekNr = Nothing
                Else
                    _FormulaIntroducedRegWeekNr = value
                    _FormulaIntroducedWeekNr = Nothing
                End If
            Else
                _FormulaIntroducedWeekNr = Nothing
                _FormulaIntroducedRegWeekNr = Nothing
            End If
            UpdateIntroducedWeekNr()
        End Set
    End Property

    ''' <summary>
    ''' The getter re-derives the flag from BreastMilkOtherCd on each read: Nothing, empty or NOTH
    ''' give Nothing, RARE gives True and REG gives False. Any other code leaves the cache
    ''' untouched, so the previous result comes back.
    ''' </summary>
    Public Property BreastMilkOtherRareorReg As Boolean?
        Get
            If (BreastMilkOtherCd Is Nothing OrElse String.IsNullOrEmpty(BreastMilkOtherCd) OrElse BreastMilkOtherCd.IsEqual("NOTH")) Then

                _breastMilkOtherRareorReg = Nothing
            ElseIf BreastMilkOtherCd.IsEqual("RARE") Then
                _breastMilkOtherRareorReg = True
            ElseIf BreastMilkOtherCd.IsEqual("REG") Then
                _breastMilkOtherRareorReg = False
            End If
            Return _breastMilkOtherRareorReg
        End Get
        Set(ByVal value As Boolean?)
            _breastMilkOtherRareorReg = value
            ' Any non-Nothing Boolean converts to the text True or False, so only a Nothing value
            ' takes this branch and stores NOTH. True and False store the RARE and REG codes
            ' through AssignCode.
            If _breastMilkOtherRareorReg Is Nothing OrElse String.IsNullOrEmpty(_breastMilkOtherRareorReg.Value) Then
                BreastMilkOtherCd = "NOTH"
            ElseIf (_breastMilkOtherRareorReg) Then
                BreastMilkOtherCd = "RARE".AssignCode
            ElseIf Not _breastMilkOtherRareorReg Then

                BreastMilkOtherCd = "REG".AssignCode

            End If
            ' This reads back through the getter, so the test follows the code just stored; when
            ' it maps to no flag, both other-food weeks are cleared. Switching between True and
            ' False moves no stored week: the Sup getter then simply reads the other field.
            If Not BreastMilkOtherRareorReg.HasValue Then
                OtherIntroducedWeekNrSup = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mirrors BreastMilkOtherRareorReg for FormulaAmountCd and the two formula weeks, including
    ''' keeping the cached value when the code is not one of the recognised forms.
    ''' </summary>
    Public Property FormulaAmountRareorReg As Boolean?
        Get
            If (FormulaAmountCd Is Nothing OrElse String.IsNullOrEmpty(FormulaAmountCd) OrElse FormulaAmountCd.IsEqual("NOTH")) Then

                _formulaAmountRareorReg = Nothing
            ElseIf FormulaAmountCd.IsEqual("RARE") Then
                _formulaAmountRareorReg = True
            ElseIf FormulaAmountCd.IsEqual("REG") Then
                _formulaAmountRareorReg = False
            End If
            Return _formulaAmountRareorReg
        End Get
        Set(ByVal value As Boolean?)
            _formulaAmountRareorReg = value
            If _formulaAmountRareorReg Is Nothing OrElse String.IsNullOrEmpty(_formulaAmountRareorReg.Value) Then
                FormulaAmountCd = "NOTH"
            ElseIf (_formulaAmountRareorReg) Then
                FormulaAmountCd = "RARE".AssignCode
            ElseIf Not _formulaAmountRareorReg Then

                FormulaAmountCd = "REG".AssignCode


            End If
            ' Same read-back as the breast milk flag; when the stored code yields no flag,
            ' OtherFormulaWeekNrSup clears both formula weeks.
            If Not FormulaAmountRareorReg.HasValue Then
                OtherFormulaWeekNrSup = Nothing

            End If

        End Set
    End Property

    ''' <summary>
    ''' Delegates to CheckIfSaveNeeded, so the result also counts child risk items and pending
    ''' deletions, not just this record's own flags.
    ''' </summary>
    Public Overrides Function CheckIfChanged() As Boolean
        Return CheckIfSaveNeeded()
    End Function


    ''' <summary>
    ''' Runs the base rules first and appends to the same results. Rule 9001 fires when
    ''' HealthCareProvider is blank or whitespace and NoHCPIn is not True; an unset NoHCPIn counts
    ''' as not True.
    ''' </summary>
    <SelfValidation()>
    Public Overrides Sub Validate(ByVal results As ValidationResults)

        MyBase.Validate(results)

        If String.IsNullOrWhiteSpace(_HealthCareProvider) Then
            If (Not _NoHCPIn.HasValue OrElse Not _NoHCPIn.Value) Then
                Dim keys = New List(Of String)
                keys.Add("Health Care Provider")
                results.AddResult(New WICValidationResult(keys, "9001", Me, "Health Care Provider", Nothing, Nothing))
            End If
        End If
        ' The feeding checks below run only while BreastFeedingPanelActive is False. Each week
        ' field gets at most one message, tested in this order: outside 0 to 52 inclusive gives
        ' 4407, more than _ageInWeeks gives 9562, and for regular-basis weeks, earlier than the
        ' matching first week gives 9564.
        If (Not BreastFeedingPanelActive) Then
            ' Rule 4421 applies only to category N, and only when both codes are filled:
            ' BFActionCd NEVR together with FormulaAmountCd NOTH. It is reported with an empty key
            ' list.
            If (_categoryType.IsEqual("N")) Then
                If (Not String.IsNullOrWhiteSpace(_bfActionCd) AndAlso Not String.IsNullOrWhiteSpace(_FormulaAmountCd)) Then
                    If (_bfActionCd.IsEqual("NEVR") AndAlso _FormulaAmountCd.IsEqual("NOTH")) Then
                        Dim keys = New List(Of String)
                        results.AddResult(New WICValidationResult(keys, "4421", Me, "Never BF and Formula None", Nothing, Nothing))
                    End If
                End If
            End If

            ' This checks the derived minimum in _OtherIntroducedWeekNr, not
            ' _OtherFoodIntroducedWeekNr itself. Example: with _ageInWeeks 10, a value of 12
            ' passes the range test and yields 9562, while 60 yields only 4407.
            If (_OtherIntroducedWeekNr.HasValue) Then
                If (_OtherIntroducedWeekNr.Value < 0 OrElse _OtherIntroducedWeekNr.Value > 52) Then
                    Dim keys = New List(Of String)
                    keys.Add("Baby fed other than Breast Milk")
                    results.AddResult(New WICValidationResult(keys, "4407", Me, "Baby fed other than Breast Milk", Nothing, Nothing))
                ElseIf _OtherIntroducedWeekNr.Value > _ageInWeeks Then
                    Dim keys = New List(Of String)
                    keys.Add("The age entered")
                    keys.Add("the current age for the baby fed something other than breast milk")
                    results.AddResult(New WICValidationResult(keys, "9562", Me, "Baby fed other than Breast Milk", Nothing, Nothing))
                End If
            End If

            If (_OtherIntroducedRegWeekNr.HasValue) Then
                If (_OtherIntroducedRegWeekNr.Value < 0 OrElse _OtherIntroducedRegWeekNr.Value > 52) Then
                    Dim keys = New List(Of String)
                    keys.Add("The age the baby was fed something other than Breast Milk on a regular basis")

                    results.AddResult(New WICValidationResult(keys, "4407", Me, "Baby fed other than Breast Milk on a regular basis", Nothing, Nothing))
                ElseIf _OtherIntroducedRegWeekNr.Value > _ageInWeeks Then
                    Dim keys = New List(Of String)
                    keys.Add("The age entered")
                    keys.Add("the current age for the baby fed something else on a regular basis")
                    results.AddResult(New WICValidationResult(keys, "9562", Me, "Baby fed other than Breast Milk on a regular basis", Nothing, Nothing))
                ElseIf (_OtherFoodIntroducedWeekNr.HasValue AndAlso _OtherIntroducedRegWeekNr.Value < _OtherFoodIntroducedWeekNr.Value) Then
                    Dim keys = New List(Of String)
                    keys.Add("The age entered for the baby as to when they were fed something else on a regular basis")
                    keys.Add("the age of when they were fed something other than breast milk")
                    results.AddResult(New WICValidationResult(keys, "9564", Me, "Baby fed other than Breast Milk on a regular basis", Nothing, Nothing))
                End If
            End If

            If (_FormulaIntroducedWeekNr.HasValue) Then
                If (_FormulaIntroducedWeekNr.Value < 0 OrElse _FormulaIntroducedWeekNr.Value > 52) Then
                    Dim keys = New List(Of String)
                    keys.Add("Baby first fed Formula")
                    results.AddResult(New WICValidationResult(keys, "4407", Me, "Baby first fed Formula", Nothing, Nothing))
                ElseIf _FormulaIntroducedWeekNr.Value > _ageInWeeks Then
                    Dim keys = New List(Of String)
                    keys.Add("The age entered")
                    keys.Add("the current age for the baby when first fed formula")
                    results.AddResult(New WICValidationResult(keys, "9562", Me, "Baby first fed Formula", Nothing, Nothing))
                End If
            End If

            If (_FormulaIntroducedRegWeekNr.HasValue) Then
                If (_FormulaIntroducedRegWeekNr.Value < 0 OrElse _FormulaIntroducedRegWeekNr.Value > 52) Then
                    Dim keys = New List(Of String)
                    keys.Add("Baby fed Formula on a regular basis")

                    results.AddResult(New WICValidationResult(keys, "4407", Me, "Baby fed Formula on a regular basis", Nothing, Nothing))
                ElseIf _FormulaIntroducedRegWeekNr > _ageInWeeks Then
                    Dim keys = New List(Of String)
                    keys.Add("The age entered")
                    keys.Add("the current age for the baby when first fed formula on a regular basis")
                    results.AddResult(New WICValidationResult(keys, "9562", Me, "Baby fed Formula on a regular basis", Nothing, Nothing))
                ElseIf _FormulaIntroducedWeekNr.HasValue AndAlso (_FormulaIntroducedRegWeekNr < _FormulaIntroducedWeekNr) Then

                    Dim keys = New List(Of String)
                    keys.Add("The age entered for the baby as to when they were fed formula on a regular basis")
                    keys.Add("the age of when they were first fed formula")
                    results.AddResult(New WICValidationResult(keys, "9564", Me, "Baby fed Formula on a regular basis", Nothing, Nothing))
                End If
            End If

            If (_BFTermWeekNr.HasValue) Then
                ' Stopping breastfeeding gets the same 0 to 52 and age tests as the other weeks,
                ' but no ordering test against another week.
                If Not (_BFTermWeekNr.Value >= 0 And _BFTermWeekNr.Value <= 52) Then
                    Dim keys = New List(Of String)
                    keys.Add("The age the baby completely stopped breastfeeding")
                    results.AddResult(New WICValidationResult(keys, "4407", Me, "Baby Completely stopped Breastfeeding", Nothing, Nothing))
                Else
                    If (_BFTermWeekNr.Value > _ageInWeeks) Then
                        Dim keys = New List(Of String)
                        keys.Add("The age entered")
                        keys.Add("the current age for the baby stopped being fed breast milk")
                        results.AddResult(New WICValidationResult(keys, "9562", Me, "Baby Completely stopped Breastfeeding", Nothing, Nothing))
                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts from the base conversion and overwrites participant, dates, feeding codes, the four
    ''' weeks, termination fields and audit stamps with this record's values. RecordedDtDate is
    ''' taken from RecordedDt.Date, the calendar date of the offset's own clock time, not from the
    ''' stored RecordedDtDate.
    ''' </summary>
    Public Overrides Function ConvertToBreastfeeding() As cBreastfeeding
        Dim _cbreastfeeding = MyBase.ConvertToBreastfeeding()
        _cbreastfeeding.Part_ID = Me.Part_ID
        _cbreastfeeding.RecordedDt = Me.RecordedDt
        _cbreastfeeding.RecordedDtAsSaved = Me.RecordedDtAsSaved
        _cbreastfeeding.RecordedDtDate = Me.RecordedDt.Date
        _cbreastfeeding.BreastMilkOtherCd = Me.BreastMilkOtherCd
        _cbreastfeeding.FormulaAmountCd = Me.FormulaAmountCd
        _cbreastfeeding.OtherFoodIntroducedWeekNr = Me.OtherFoodIntroducedWeekNr
        _cbreastfeeding.OtherIntroducedRegWeekNr = Me.OtherIntroducedRegWeekNr
        _cbreastfeeding.FormulaIntroducedWeekNr = Me.FormulaIntroducedWeekNr
        _cbreastfeeding.FormulaIntroducedRegWeekNr = Me.FormulaIntroducedRegWeekNr
        Dim weeks As Short?()
        ' Recomputes the earliest week as UpdateIntroducedWeekNr does. The copy's minimum
        ' therefore matches its four weeks even when they were assigned directly rather than
        ' through the Sup properties.
        weeks = {Me.OtherFoodIntroducedWeekNr, Me.OtherIntroducedRegWeekNr, Me.FormulaIntroducedWeekNr, Me.FormulaIntroducedRegWeekNr}
        _cbreastfeeding.OtherIntroducedWeekNr = weeks.Min()
        _cbreastfeeding.BFTermRsnCd = Me.BFTermRsnCd
        _cbreastfeeding.BFTermWeekNr = Me.BFTermWeekNr
        _cbreastfeeding.BFActionCd = Me.BFActionCd
        _cbreastfeeding.InsertStfpID = Me.InsertStfpID
        _cbreastfeeding.InsertDt = Me.InsertDt
        _cbreastfeeding.LocalInsertDt = Me.LocalInsertDt
        _cbreastfeeding.ModifyStfpID = Me.ModifyStfpID
        _cbreastfeeding.ModifyDt = Me.ModifyDt
        _cbreastfeeding.LocalModifiedDt = Me.LocalModifiedDt
        Return _cbreastfeeding
    End Function
#Region "Class Variables"

    ''' <summary>
    ''' These back the Overridable properties below. The constructor, Validate and the clone and
    ''' copy code read or write several of them directly, which bypasses any override of those
    ''' properties.
    ''' </summary>
    Private _ID As Guid
    Private _Part_ID As Guid
    Private _NutritionPracticesTextbox2 As String
    Private _BFActionCd As String
    Private _BFTermWeekNr As Short?
    Private _BFTermRsnCd As String
    Private _BFEverIn As Boolean?
    Private _NutritionPracticesTextbox1 As String
    Private _HealthMedicalTextbox1 As String
    Private _MedicalConditionIn As Boolean?
    Private _MomPrePregWeightLBS As Short?
    Private _MomCurrentWeightLBS As Short?
    Private _MomHeightInches As Byte?
    Private _DadWeightLBS As Short?
    Private _DadHeightInches As Byte?
    Private _ShotRecordDiscussIn As Boolean?
    Private _ShotRecordViewIn As Boolean?
    Private _DtaPNr As Byte?
    Private _OralHealthTextbox1 As String
    Private _LifeStyleTextbox1 As String
    Private _HouseholdSmokeIn As Boolean?
    Private _MomOnWICIn As Boolean?
    Private _MomEligibleWICIn As Boolean?
    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    Private _ModifyStfpID As Guid
    Private _ModifyDt As DateTime
    Private _RecordedDt As DateTimeOffset
    Private _RecordedDtAsSaved As DateTimeOffset
    Private _RecordedDtDate As Date
    Private _BreastMilkOtherCd As String
    Private _FormulaAmountCd As String
    Private _HealthCareProviderIn As Boolean?
    Private _HealthCareProvider As String
    Private _LifeStyleTextBox2 As String
    Private _NoHCPIn As Boolean?
    Private _FromBF As Boolean?
    Private _BreastMilkOtherIn As Boolean?
    Private _VitaminsIn As Boolean?
    Private _OtherIntroducedWeekNr As Short?
    Private _FormulaIntroducedWeekNr As Short?
    Private _OtherIntroducedRegWeekNr As Short?
    Private _FormulaIntroducedRegWeekNr As Short?
    Private _OtherFoodIntroducedWeekNr As Short?
    Private _NutritionPracticesTextbox3 As String
    Private _NutritionPracticesTextbox4 As String

    ''' <summary>
    ''' Child risk records owned by this interview, which CheckIfSaveNeeded, RemoveUnchanged and
    ''' CloneMe all walk. The initializer means it starts empty rather than Nothing.
    ''' </summary>
    Private _cInfantInterviewRiskList As ClientList(Of cInfantInterviewRisk) = New ClientList(Of cInfantInterviewRisk)
    ''' <summary>
    ''' Children taken out of the live list. Any entry here makes CheckIfSaveNeeded return True,
    ''' RemoveUnchanged drops entries flagged isNew, and CloneMe does not copy this list.
    ''' </summary>
    Private _cInfantInterviewRiskDeletedList As ClientList(Of cInfantInterviewRisk) = New ClientList(Of cInfantInterviewRisk)


#End Region
#Region "Default constructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Leaves every field at its default: no IDs, no dates, no XML or section settings, and
        ' both child lists empty. The seeded setup is done only by New(isNew, paticipantid).
        MyBase.New()
    End Sub
#End Region
#Region "Properties"
    Public Overridable Property ID As Guid
        Get
            Return _ID
        End Get
        Set(value As Guid)

            _ID = value

        End Set
    End Property

    Public Overridable Property Part_ID As Guid
        Get
            Return _Part_ID
        End Get
        Set(value As Guid)

            _Part_ID = value

        End Set
    End Property

    Public Overridable Property NutritionPracticesTextbox2 As String
        Get
            Return _NutritionPracticesTextbox2
        End Get
        Set(value As String)

            _NutritionPracticesTextbox2 = value

        End Set
    End Property

    Public Overridable Property BFActionCd As String
        Get
            Return _BFActionCd
        End Get
        Set(value As String)

            _BFActionCd = value

        End Set
    End Property

    Public Overridable Property BFTermWeekNr As Short?
        Get
            Return _BFTermWeekNr
        End Get
        Set(value As Short?)

            _BFTermWeekNr = value

        End Set
    End Property

    Public Overridable Property BFTermRsnCd As String
        Get
            Return _BFTermRsnCd
        End Get
        Set(value As String)

            _BFTermRsnCd = value

        End Set
    End Property

    Public Overridable Property BFEverIn As Boolean?
        Get
            Return _BFEverIn
        End Get
        Set(value As Boolean?)

            _BFEverIn = value

        End Set
    End Property

    Public Overridable Property NutritionPracticesTextbox1 As String
        Get
            Return _NutritionPracticesTextbox1
        End Get
        Set(value As String)

            _NutritionPracticesTextbox1 = value

        End Set
    End Property

    Public Overridable Property HealthMedicalTextbox1 As String
        Get
            Return _HealthMedicalTextbox1
        End Get
        Set(value As String)

            _HealthMedicalTextbox1 = value

        End Set
    End Property

    Public Overridable Property MedicalConditionIn As Boolean?
        Get
            Return _MedicalConditionIn
        End Get
        Set(value As Boolean?)

            _MedicalConditionIn = value

        End Set
    End Property

    Public Overridable Property MomPrePregWeightLBS As Short?
        Get
            Return _MomPrePregWeightLBS
        End Get
        Set(value As Short?)

            _MomPrePregWeightLBS = value

        End Set
    End Property

    Public Overridable Property MomCurrentWeightLBS As Short?
        Get
            Return _MomCurrentWeightLBS
        End Get
        Set(value As Short?)

            _MomCurrentWeightLBS = value

        End Set
    End Property

    Public Overridable Property MomHeightInches As Byte?
        Get
            Return _MomHeightInches
        End Get
        Set(value As Byte?)

            _MomHeightInches = value

        End Set
    End Property

    Public Overridable Property DadWeightLBS As Short?
        Get
            Return _DadWeightLBS
        End Get
        Set(value As Short?)

            _DadWeightLBS = value

        End Set
    End Property

    Public Overridable Property DadHeightInches As Byte?
        Get
            Return _DadHeightInches
        End Get
        Set(value As Byte?)

            _DadHeightInches = value

        End Set
    End Property

    Public Overridable Property ShotRecordDiscussIn As Boolean?
        Get
            Return _ShotRecordDiscussIn
        End Get
        Set(value As Boolean?)

            _ShotRecordDiscussIn = value

        End Set
    End Property

    Public Overridable Property ShotRecordViewIn As Boolean?
        Get
            Return _ShotRecordViewIn
        End Get
        Set(value As Boolean?)

            _ShotRecordViewIn = value

        End Set
    End Property

    Public Overridable Property DtaPNr As Byte?
        Get
            Return _DtaPNr
        End Get
        Set(value As Byte?)

            _DtaPNr = value

        End Set
    End Property

    Public Overridable Property OralHealthTextbox1 As String
        Get
            Return _OralHealthTextbox1
        End Get
        Set(value As String)

            _OralHealthTextbox1 = value

        End Set
    End Property

    Public Overridable Property LifeStyleTextbox1 As String
        Get
            Return _LifeStyleTextbox1
        End Get
        Set(value As String)

            _LifeStyleTextbox1 = value

        End Set
    End Property

    Public Overridable Property HouseholdSmokeIn As Boolean?
        Get
            Return _HouseholdSmokeIn
        End Get
        Set(value As Boolean?)

            _HouseholdSmokeIn = value

        End Set
    End Property

    Public Overridable Property MomOnWICIn As Boolean?
        Get
            Return _MomOnWICIn
        End Get
        Set(value As Boolean?)

            _MomOnWICIn = value

        End Set
    End Property

    Public Overridable Property MomEligibleWICIn As Boolean?
        Get
            Return _MomEligibleWICIn
        End Get
        Set(value As Boolean?)

            _MomEligibleWICIn = value

        End Set
    End Property

    Public Overridable Property InsertStfpID As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(value As Guid)

            _InsertStfpID = value

        End Set
    End Property

    Public Overridable Property InsertDt As DateTime
        Get
            Return _InsertDt
        End Get
        Set(value As DateTime)

            _InsertDt = value

        End Set
    End Property

    Public Overridable Property ModifyStfpID As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(value As Guid)

            _ModifyStfpID = value

        End Set
    End Property

    Public Overridable Property ModifyDt As DateTime
        Get
            Return _ModifyDt
        End Get
        Set(value As DateTime)

            _ModifyDt = value

        End Set
    End Property

    ''' <summary>
    ''' ShortDate reads and writes this property, and the constructor and ConvertToBreastfeeding
    ''' derive their date-only values from it.
    ''' </summary>
    Public Overridable Property RecordedDt As DateTimeOffset
        Get
            Return _RecordedDt
        End Get
        Set(value As DateTimeOffset)

            _RecordedDt = value

        End Set
    End Property

    Public Overridable Property RecordedDtAsSaved As DateTimeOffset
        Get
            Return _RecordedDtAsSaved
        End Get
        Set(value As DateTimeOffset)

            _RecordedDtAsSaved = value

        End Set
    End Property

    Public Overridable Property RecordedDtDate As Date
        Get
            Return _RecordedDtDate
        End Get
        Set(value As Date)

            _RecordedDtDate = value

        End Set
    End Property

    Public Overridable Property BreastMilkOtherCd As String
        Get
            Return _BreastMilkOtherCd
        End Get
        Set(value As String)

            _BreastMilkOtherCd = value

        End Set
    End Property

    Public Overridable Property FormulaAmountCd As String
        Get
            Return _FormulaAmountCd
        End Get
        Set(value As String)

            _FormulaAmountCd = value

        End Set
    End Property

    Public Overridable Property HealthCareProviderIn As Boolean?
        Get
            Return _HealthCareProviderIn
        End Get
        Set(value As Boolean?)

            _HealthCareProviderIn = value

        End Set
    End Property

    Public Overridable Property HealthCareProvider As String
        Get
            Return _HealthCareProvider
        End Get
        Set(value As String)

            _HealthCareProvider = value

        End Set
    End Property

    Public Overridable Property LifeStyleTextBox2 As String
        Get
            Return _LifeStyleTextBox2
        End Get
        Set(value As String)

            _LifeStyleTextBox2 = value

        End Set
    End Property

    Public Overridable Property NoHCPIn As Boolean?
        Get
            Return _NoHCPIn
        End Get
        Set(value As Boolean?)

            _NoHCPIn = value

        End Set
    End Property

    Public Overridable Property FromBF As Boolean?
        Get
            Return _FromBF
        End Get
        Set(value As Boolean?)

            _FromBF = value

        End Set
    End Property

    Public Overridable Property BreastMilkOtherIn As Boolean?
        Get
            Return _BreastMilkOtherIn
        End Get
        Set(value As Boolean?)

            _BreastMilkOtherIn = value

        End Set
    End Property

    Public Overridable Property VitaminsIn As Boolean?
        Get
            Return _VitaminsIn
        End Get
        Set(value As Boolean?)

            _VitaminsIn = value

        End Set
    End Property

    ''' <summary>
    ''' A value set here directly lasts only until the next Sup property write, because
    ''' UpdateIntroducedWeekNr then replaces it with the minimum of the four weeks.
    ''' </summary>
    Public Overridable Property OtherIntroducedWeekNr As Short?
        Get
            Return _OtherIntroducedWeekNr
        End Get
        Set(value As Short?)

            _OtherIntroducedWeekNr = value

        End Set
    End Property

    Public Overridable Property FormulaIntroducedWeekNr As Short?
        Get
            Return _FormulaIntroducedWeekNr
        End Get
        Set(value As Short?)

            _FormulaIntroducedWeekNr = value

        End Set
    End Property

    Public Overridable Property OtherIntroducedRegWeekNr As Short?
        Get
            Return _OtherIntroducedRegWeekNr
        End Get
        Set(value As Short?)

            _OtherIntroducedRegWeekNr = value

        End Set
    End Property

    Public Overridable Property FormulaIntroducedRegWeekNr As Short?
        Get
            Return _FormulaIntroducedRegWeekNr
        End Get
        Set(value As Short?)

            _FormulaIntroducedRegWeekNr = value

        End Set
    End Property

    Public Overridable Property OtherFoodIntroducedWeekNr As Short?
        Get
            Return _OtherFoodIntroducedWeekNr
        End Get
        Set(value As Short?)

            _OtherFoodIntroducedWeekNr = value

        End Set
    End Property

    Public Overridable Property NutritionPracticesTextbox3 As String
        Get
            Return _NutritionPracticesTextbox3
        End Get
        Set(value As String)

            _NutritionPracticesTextbox3 = value

        End Set
    End Property

    Public Overridable Property NutritionPracticesTextbox4 As String
        Get
            Return _NutritionPracticesTextbox4
        End Get
        Set(value As String)

            _NutritionPracticesTextbox4 = value

        End Set
    End Property

    Public Overridable Property cInfantInterviewRiskList As ClientList(Of cInfantInterviewRisk)
        Get
            Return _cInfantInterviewRiskList
        End Get
        Set(value As ClientList(Of cInfantInterviewRisk))

            ' Replacing the list hands the record a new set of children; this setter does not
            ' dispose the children of the previous list.
            _cInfantInterviewRiskList = value

        End Set
    End Property

    Public Overridable Property cInfantInterviewRiskDeletedList As ClientList(Of cInfantInterviewRisk)
        Get
            Return _cInfantInterviewRiskDeletedList
        End Get
        Set(value As ClientList(Of cInfantInterviewRisk))

            _cInfantInterviewRiskDeletedList = value

        End Set
    End Property


#End Region
#Region "Check changed function"
    ''' <summary>
    ''' This will compare the current and original values and if
    ''' they have changed, not equal, then it will return true.
    ''' </summary>
    ''' <returns>True or False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' True when this record is new or changed. Otherwise the children are scanned, and the
        ' scan stops at the first one that needs saving.
        Dim needed As Boolean = isNew OrElse isChanged

        If Not needed Then
            For Each item In _cInfantInterviewRiskList
                needed = item.CheckIfSaveNeeded()
                If needed Then
                    Exit For
                End If
            Next
        End If

        ' This is checked even when nothing else changed, so a record whose only change is a
        ' removed child still reports a save.
        needed = needed OrElse _cInfantInterviewRiskDeletedList.Count > 0

        Return needed
    End Function
    Public Overridable Function RemoveUnchanged() As Boolean
        ' Returns True only when this record, every child left in the list and the deleted list
        ' all have nothing to save. Children with nothing to save are removed along the way.
        Dim noChanges As Boolean = Not (isNew OrElse isChanged)

        ' child lists
        Dim childIndex As Integer = 0

        ' An index loop is used instead of For Each because items are removed during the walk.
        ' After RemoveAt, the next item moves into the same index, so the index advances only when
        ' a child is kept. Example: [A unchanged, B changed] removes A, keeps B at index 0 and
        ' ends with False.
        Do While childIndex <= _cInfantInterviewRiskList.Count - 1
            If _cInfantInterviewRiskList(childIndex).RemoveUnchanged() Then
                Dim child As cInfantInterviewRisk = _cInfantInterviewRiskList(childIndex)
                _cInfantInterviewRiskList.RemoveAt(childIndex)
                ' Removed children are disposed here, so a caller must not keep references to them
                ' after this call.
                child.Dispose()
            Else
                childIndex = childIndex + 1
                noChanges = False
            End If
        Loop

        childIndex = 0

        Do While childIndex <= _cInfantInterviewRiskDeletedList.Count - 1
            ' Deleted entries flagged isNew are dropped and disposed; any other deleted entry is
            ' kept and makes the result False.
            If _cInfantInterviewRiskDeletedList(childIndex).isNew Then
                Dim child As cInfantInterviewRisk = _cInfantInterviewRiskDeletedList(childIndex)
                _cInfantInterviewRiskDeletedList.RemoveAt(childIndex)
                child.Dispose()
            Else
                childIndex = childIndex + 1
                noChanges = False
            End If
        Loop

        Return noChanges
    End Function

    ''' <summary>
    ''' Copies each field of the Class Variables region through the property setters and clones each
    ''' child risk with its own CloneMe. Base-class state, the BMI, category, DTaP shadow and panel
    ''' fields, and the deleted list are not copied.
    ''' </summary>
    Public Overridable Function CloneMe() As cInterviewInfant

        Dim newObj As cInterviewInfant = New cInterviewInfant

        newObj.ID = _ID
        newObj.Part_ID = _Part_ID
        newObj.NutritionPracticesTextbox2 = _NutritionPracticesTextbox2
        newObj.BFActionCd = _BFActionCd
        newObj.BFTermWeekNr = _BFTermWeekNr
        newObj.BFTermRsnCd = _BFTermRsnCd
        newObj.BFEverIn = _BFEverIn
        newObj.NutritionPracticesTextbox1 = _NutritionPracticesTextbox1
        newObj.HealthMedicalTextbox1 = _HealthMedicalTextbox1
        newObj.MedicalConditionIn = _MedicalConditionIn
        newObj.MomPrePregWeightLBS = _MomPrePregWeightLBS
        newObj.MomCurrentWeightLBS = _MomCurrentWeightLBS
        newObj.MomHeightInches = _MomHeightInches
        newObj.DadWeightLBS = _DadWeightLBS
        newObj.DadHeightInches = _DadHeightInches
        newObj.ShotRecordDiscussIn = _ShotRecordDiscussIn
        newObj.ShotRecordViewIn = _ShotRecordViewIn
        newObj.DtaPNr = _DtaPNr
        newObj.OralHealthTextbox1 = _OralHealthTextbox1
        newObj.LifeStyleTextbox1 = _LifeStyleTextbox1
        newObj.HouseholdSmokeIn = _HouseholdSmokeIn
        newObj.MomOnWICIn = _MomOnWICIn
        newObj.MomEligibleWICIn = _MomEligibleWICIn
        newObj.InsertStfpID = _InsertStfpID
        newObj.InsertDt = _InsertDt
        newObj.ModifyStfpID = _ModifyStfpID
        newObj.ModifyDt = _ModifyDt
        newObj.RecordedDt = _RecordedDt
        newObj.RecordedDtAsSaved = _RecordedDtAsSaved
        newObj.RecordedDtDate = _RecordedDtDate
        newObj.BreastMilkOtherCd = _BreastMilkOtherCd
        newObj.FormulaAmountCd = _FormulaAmountCd
        newObj.HealthCareProviderIn = _HealthCareProviderIn
        newObj.HealthCareProvider = _HealthCareProvider
        newObj.LifeStyleTextBox2 = _LifeStyleTextBox2
        newObj.NoHCPIn = _NoHCPIn
        newObj.FromBF = _FromBF
        newObj.BreastMilkOtherIn = _BreastMilkOtherIn
        newObj.VitaminsIn = _VitaminsIn
        newObj.OtherIntroducedWeekNr = _OtherIntroducedWeekNr
        newObj.FormulaIntroducedWeekNr = _FormulaIntroducedWeekNr
        newObj.OtherIntroducedRegWeekNr = _OtherIntroducedRegWeekNr
        newObj.FormulaIntroducedRegWeekNr = _FormulaIntroducedRegWeekNr
        newObj.OtherFoodIntroducedWeekNr = _OtherFoodIntroducedWeekNr
        newObj.NutritionPracticesTextbox3 = _NutritionPracticesTextbox3
        newObj.NutritionPracticesTextbox4 = _NutritionPracticesTextbox4

        ' The clone's list starts empty from its field initializer, so afterwards it holds only
        ' these cloned children, in the same order.
        For Each child As cInfantInterviewRisk In _cInfantInterviewRiskList
            newObj.cInfantInterviewRiskList.Add(child.CloneMe())
        Next

        Return newObj

    End Function
#End Region
End Class
