' Holds one child interview record: provider, breastfeeding and feeding history, parent weights
' and heights, shot-record answers, TV hours, household smoking and free-text sections, plus an
' owned list of cChildInterviewRisk entries and a list of deleted ones. Nullable Rare/Reg flags
' are translated to and from stored code strings, and they decide which of two stored week columns
' each Sup property reads and writes. Each Sup write then recomputes OtherIntroducedWeekNr as the
' earliest of the four week columns. Validate checks ranges against the child's age, and
' ConvertToBreastfeeding copies the feeding fields into a cBreastfeeding. CheckIfSaveNeeded,
' RemoveUnchanged and CloneMe walk the risk list.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.Contract
Imports TALMEBEX.Infrastructure.Interface.WICExtensions

''' <summary>
''' Serializable covers the in-memory non-db fields as well as the backing fields. HasSelfValidation
''' lets the Enterprise Library validator find and run the Validate method marked SelfValidation
''' below.
''' </summary>
<Serializable()>
<HasSelfValidation>
Public Class cInterviewChild
    Inherits InterviewEvaluation

#Region "Constructor"
    ''' <summary>
    ''' With isNew False nothing is assigned here, and the fields keep their defaults apart from the
    ''' two risk lists created by their initializers. With True a fresh record is stamped for the
    ''' given participant.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal paticipantid As Guid)
        If isNew Then
            Me._ID = Guid.NewGuid
            Me._BFActionCd = String.Empty
            Me._Part_ID = paticipantid
            ' RecordedDt must be set before the next two lines, because both the date copy and
            ' ShortDate are derived from it.
            Me._RecordedDt = DateTime.Now
            ' DateTimeOffset.DateTime keeps the local clock time including the time of day, but
            ' drops the offset.
            Me._recordDtDate = Me._RecordedDt.DateTime
            ' ShortDate formats the RecordedDt just assigned. For example, the 5th of March gives
            ' 03/05 followed by the separator and the four-digit year.
            Me._recorddate = ShortDate
            Me._recordid = Me._ID
            ' Set the continuity of care XML file
            Me.XMLFileName = "Child.xml"
            ' Set the default section name
            Me.DefaultSectionName = "Health/Medical"
            ' Set the category
            Me._category = "C"
            'Set the relationship name
            Me.RelationshipName = "cChildInterviewRiskList"
            ' Insert and modify stamps use UTC while RecordedDt uses the local clock. Both staff
            ' id fields receive freshly generated Guids here.
            Me._InsertDt = DateTime.UtcNow
            Me._InsertStfpID = Guid.NewGuid
            Me._ModifyDt = DateTime.UtcNow
            Me._ModifyStfpID = Guid.NewGuid
        End If
    End Sub
#End Region

#Region "Non-db vars"
    ''' <summary>
    ''' These fields live only in memory: neither default-value list nor ConvertToBreastfeeding
    ''' includes them, and CloneMe does not copy them.
    ''' </summary>
    Private _motherCurrentBmi As Decimal?
    Private _fatherCurrentBmi As Decimal?
    ''' <summary>
    ''' Holds the last DTaP value seen by DTapNrValue, so its getter can still return it when
    ''' _DtaPNr has no value.
    ''' </summary>
    Private _dtapnrvalue As Byte?
    ''' <summary>
    ''' Hold the last derived Rare/Reg flags. The getters below re-derive them from the stored codes
    ''' on each read and leave them unchanged only for unrecognised codes.
    ''' </summary>
    Private _breastMilkOtherRareorReg As Boolean?
    Private _formulaAmountRareorReg As Boolean?
    Private _breastMilkOtherInControl As Boolean
    Private _breastFeedingPanelActive As Boolean
#End Region

#Region "Non-db properties"
    ''' <summary>
    ''' Nothing in this class computes this value from MomCurrentWeightLBS and MomHeightInches; it
    ''' is stored exactly as set.
    ''' </summary>
    Public Property BioMotherCurrentBmi() As Decimal?
        Get
            Return _motherCurrentBmi
        End Get
        Set(ByVal value As Decimal?)
            _motherCurrentBmi = value
        End Set
    End Property

    ''' <summary>
    ''' When True, Validate skips every breastfeeding, stop-age and feeding-age check.
    ''' </summary>
    Public Property BreastFeedingPanelActive() As Boolean
        Get
            Return _breastFeedingPanelActive
        End Get
        Set(ByVal value As Boolean)
            _breastFeedingPanelActive = value
        End Set
    End Property

    ''' <summary>
    ''' Binds the same backing field as BreastMilkOtherIn, but this setter also runs
    ''' UpdateBreastMilkOtherIn. Answering anything but True here therefore clears the dependent
    ''' feeding answers, while BreastMilkOtherIn's own setter does not.
    ''' </summary>
    Public Property BreastMilkOtherInControl() As Boolean?
        Get
            Return Me._BreastMilkOtherIn
        End Get
        Set(ByVal value As Boolean?)
            Me._BreastMilkOtherIn = value
            UpdateBreastMilkOtherIn()
        End Set
    End Property

    Public Property BioFatherCurrentBmi() As Decimal?
        Get
            Return _fatherCurrentBmi
        End Get
        Set(ByVal value As Decimal?)
            _fatherCurrentBmi = value
        End Set
    End Property

    ''' <summary>
    ''' Overloads hides the base class member with the same name and signature. The getter formats
    ''' RecordedDt, and the "/" in the pattern becomes the current culture's date separator.
    ''' </summary>
    Public Overloads Property ShortDate() As String
        Get
            Return RecordedDt.ToString("MM/dd/yyyy")
        End Get
        Set(ByVal value As String)
            ' The getter's month-first text is read in that order, other text by the current
            ' culture. Text that does not parse sets RecordedDt to DateTimeOffset.MinValue instead
            ' of keeping the previous one.
            Dim datevalue As DateTime
            If DateTime.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, datevalue) OrElse DateTime.TryParse(value, datevalue) Then
                ' A parsed DateTime carries no offset, so assigning it to the DateTimeOffset
                ' property applies the local time zone offset.
                RecordedDt = datevalue
            Else
                RecordedDt = DateTimeOffset.MinValue
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter prefers _DtaPNr and refreshes the cache from it. When _DtaPNr is empty it returns
    ''' the cached value, so a value cleared through DtaPNr directly still appears here until this
    ''' setter runs again.
    ''' </summary>
    Public Property DTapNrValue() As Byte?
        Get
            If Me._DtaPNr.HasValue = True Then
                _dtapnrvalue = _DtaPNr
            End If
            Return _dtapnrvalue
        End Get
        Set(ByVal value As Byte?)
            _dtapnrvalue = value
            ' The setter keeps _DtaPNr in step with the cache and writes an empty nullable when
            ' value is Nothing.
            If value.HasValue Then
                Me._DtaPNr = New Byte?(value.Value)
            Else
                Me._DtaPNr = New Byte?
            End If
        End Set
    End Property

    ''' <summary>
    ''' Presents one week number taken from two stored columns, chosen by BreastMilkOtherRareorReg:
    ''' True reads _OtherFoodIntroducedWeekNr, False reads _OtherIntroducedRegWeekNr, and Nothing
    ''' yields Nothing. For example, code REG with _OtherIntroducedRegWeekNr at 12 returns 12;
    ''' switching the flag to True shows the other column instead.
    ''' </summary>
    Public Property OtherIntroducedWeekNrSup() As Int16?
        Get
            If _OtherFoodIntroducedWeekNr Is Nothing AndAlso _OtherIntroducedRegWeekNr Is Nothing Then
                Return Nothing
            End If

            If BreastMilkOtherRareorReg Is Nothing Then
                Return Nothing
            ElseIf BreastMilkOtherRareorReg = True Then
                Return _OtherFoodIntroducedWeekNr
            Else
                Return _OtherIntroducedRegWeekNr
            End If
        End Get
        Set(ByVal value As Int16?)
            ' With no value or no flag, both columns are cleared, so a write never leaves a week
            ' behind in the column that is not selected.
            If value Is Nothing OrElse BreastMilkOtherRareorReg Is Nothing Then
                Me._OtherFoodIntroducedWeekNr = Nothing
                Me._OtherIntroducedRegWeekNr = Nothing
            Else
                ' The selected column takes the value and the other is cleared, so at most one of
                ' the pair is filled. For example, flag False with value 8 leaves the Reg column
                ' at 8 and the other-food column at Nothing.
                If BreastMilkOtherRareorReg = True Then
                    Me._OtherFoodIntroducedWeekNr = value
                    Me._OtherIntroducedRegWeekNr = Nothing
                Else
                    Me._OtherIntroducedRegWeekNr = value
                    Me._OtherFoodIntroducedWeekNr = Nothing
                End If
            End If
            ' The summary week has to be recomputed after either column changes, otherwise
            ' OtherIntroducedWeekNr would still show the old minimum.
            UpdateIntroducedWeekNr()
        End Set
    End Property

    ''' <summary>
    ''' Clears both Sup weeks and both Rare/Reg flags when BreastMilkOtherIn is empty or False, and
    ''' does nothing when it is True. Clearing the weeks first empties all four week columns and
    ''' sets OtherIntroducedWeekNr to Nothing. The flag setters then store NOTH in both codes, and
    ''' their own week clearing finds nothing left to clear.
    ''' </summary>
    Public Sub UpdateBreastMilkOtherIn()
        If BreastMilkOtherIn Is Nothing OrElse Not BreastMilkOtherIn Then
            OtherIntroducedWeekNrSup = Nothing
            OtherFormulaWeekNrSup = Nothing
            BreastMilkOtherRareorReg = Nothing
            FormulaAmountRareorReg = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Stores the earliest of the four week columns in OtherIntroducedWeekNr. Enumerable.Min over
    ''' nullable values skips Nothing and returns Nothing only when all four are empty; for example,
    ''' {Nothing, 10, 6, Nothing} gives 6.
    ''' </summary>
    Public Sub UpdateIntroducedWeekNr()
        Dim allages() As Int16? = {FormulaIntroducedWeekNr, FormulaIntroducedRegWeekNr, OtherFoodIntroducedWeekNr, OtherIntroducedRegWeekNr}
        OtherIntroducedWeekNr = allages.Min()
    End Sub

    ''' <summary>
    ''' Formula counterpart of OtherIntroducedWeekNrSup: FormulaAmountRareorReg True selects
    ''' _FormulaIntroducedWeekNr, False selects _FormulaIntroducedRegWeekNr, and Nothing yields
    ''' Nothing.
    ''' </summary>
    Public Property OtherFormulaWeekNrSup() As Int16?
        Get
            If _FormulaIntroducedWeekNr Is Nothing AndAlso _FormulaIntroducedRegWeekNr Is Nothing Then
                Return Nothing
            End If
            If FormulaAmountRareorReg Is Nothing Then
                Return Nothing
            ElseIf FormulaAmountRareorReg = True Then
                Return _FormulaIntroducedWeekNr
            Else
                Return _FormulaIntroducedRegWeekNr
            End If
        End Get
        Set(ByVal value As Int16?)
            ' Same clearing rule as the other-food pair: no value or no flag empties both formula
            ' columns.
            If value Is Nothing OrElse FormulaAmountRareorReg Is Nothing Then
                Me._FormulaIntroducedWeekNr = Nothing
                Me._FormulaIntroducedRegWeekNr = Nothing
            Else
                If FormulaAmountRareorReg = True Then
                    Me._FormulaIntroducedWeekNr = value
                    Me._FormulaIntroducedRegWeekNr = Nothing
                Else
                    Me._FormulaIntroducedRegWeekNr = value
                    Me._FormulaIntroducedWeekNr = Nothing
                End If
            End If
            ' Formula weeks also feed the summary. A formula week of 3 below an other-food week of
            ' 9 makes OtherIntroducedWeekNr 3.
            UpdateIntroducedWeekNr()
        End Set
    End Property
    ''' <summary>
    ''' Derives the flag from _BreastMilkOtherCd: empty or NOTH gives Nothing, RARE gives True and
    ''' REG gives False. Any other code matches none of these, so the getter returns whatever flag
    ''' was cached last.
    ''' </summary>
    Public Property BreastMilkOtherRareorReg() As Boolean?
        Get
            If Me._BreastMilkOtherCd Is Nothing OrElse String.IsNullOrEmpty(Me._BreastMilkOtherCd) OrElse IsEqual(Me._BreastMilkOtherCd, "NOTH") Then

                Me._breastMilkOtherRareorReg = Nothing
            Else
                If IsEqual(Me._BreastMilkOtherCd, "RARE") Then
                    Me._breastMilkOtherRareorReg = True
                Else
                    If IsEqual(Me._BreastMilkOtherCd, "REG") Then
                        Me._breastMilkOtherRareorReg = False
                    End If
                End If
            End If
            Return Me._breastMilkOtherRareorReg
        End Get
        Set(ByVal value As Boolean?)
            Me._breastMilkOtherRareorReg = value
            ' A Boolean's string form is never empty, so HasValue alone decides this branch. A
            ' flag of Nothing stores the NOTH code rather than an empty string.
            If Not Me._breastMilkOtherRareorReg.HasValue OrElse String.IsNullOrEmpty(CType(Me._breastMilkOtherRareorReg.Value, String)) Then
                Me._BreastMilkOtherCd = "NOTH"
            Else
                If Me._breastMilkOtherRareorReg = True Then
                    ' True and False store the codes that WICExtensions.AssignCode returns for
                    ' RARE and REG.
                    Me._BreastMilkOtherCd = WICExtensions.AssignCode("RARE")
                Else
                    If Me._breastMilkOtherRareorReg = False Then
                        Me._BreastMilkOtherCd = WICExtensions.AssignCode("REG")
                    End If
                End If
            End If
            ' The flag is read back through the getter, so the week pair is cleared whenever the
            ' stored code does not map to a flag, not only when value was Nothing.
            If BreastMilkOtherRareorReg Is Nothing Then
                OtherIntroducedWeekNrSup = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same mapping for FormulaAmountCd, read and written through that property rather
    ''' than its field: empty or NOTH gives Nothing, RARE gives True, REG gives False, and other
    ''' codes keep the cached flag.
    ''' </summary>
    Public Property FormulaAmountRareorReg() As Boolean?
        Get
            If Me.FormulaAmountCd Is Nothing OrElse String.IsNullOrEmpty(Me.FormulaAmountCd) OrElse IsEqual(Me.FormulaAmountCd, "NOTH") Then
                Me._formulaAmountRareorReg = Nothing
            Else
                If IsEqual(Me.FormulaAmountCd, "RARE") Then
                    Me._formulaAmountRareorReg = True
                Else
                    If IsEqual(Me.FormulaAmountCd, "REG") Then
                        Me._formulaAmountRareorReg = False
                    End If
                End If
            End If
            Return Me._formulaAmountRareorReg
        End Get
        Set(ByVal value As Boolean?)
            Me._formulaAmountRareorReg = value
            If Not Me._formulaAmountRareorReg.HasValue OrElse String.IsNullOrEmpty(CType(Me._formulaAmountRareorReg.Value, String)) Then
                Me.FormulaAmountCd = "NOTH"
            Else
                If Me._formulaAmountRareorReg = True Then
                    Me.FormulaAmountCd = WICExtensions.AssignCode("RARE")
                Else
                    If Me._formulaAmountRareorReg = False Then
                        Me.FormulaAmountCd = WICExtensions.AssignCode("REG")
                    End If
                End If
            End If
            ' Clearing the flag also clears both formula week columns through
            ' OtherFormulaWeekNrSup, which then recomputes the summary week.
            If FormulaAmountRareorReg Is Nothing Then
                OtherFormulaWeekNrSup = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Records the current ID, participant, recorded time and form answers in the base
    ''' DefaultValues collection, each under its property name. Unlike SetDefaultValuesOnEdit, this
    ''' method also records both health care provider fields.
    ''' </summary>
    Public Sub SetDefaultValues()
        MyBase.DefaultValues.Add("ID", Me._ID)
        MyBase.DefaultValues.Add("Part_ID", Me._Part_ID)
        MyBase.DefaultValues.Add("RecordedDt", Me._RecordedDt)

        'Default pre-existing form fields
        MyBase.DefaultValues.Add("HealthCareProvider", Me._HealthCareProvider)
        MyBase.DefaultValues.Add("HealthCareProviderIn", Me._HealthCareProviderIn)

        MyBase.DefaultValues.Add("BFActionCd", Me._BFActionCd)
        MyBase.DefaultValues.Add("BFTermWeekNr", Me._BFTermWeekNr)
        MyBase.DefaultValues.Add("BFTermRsnCd", Me._BFTermRsnCd)
        MyBase.DefaultValues.Add("BFEverIn", Me._BFEverIn)
        MyBase.DefaultValues.Add("NutritionPracticesTextbox1", Me._NutritionPracticesTextbox1)
        MyBase.DefaultValues.Add("NutritionPracticesTextbox2", Me._NutritionPracticesTextbox2)
        MyBase.DefaultValues.Add("HealthMedicalTextbox1", Me._HealthMedicalTextbox1)
        MyBase.DefaultValues.Add("MedicalConditionIn", Me._MedicalConditionIn)
        MyBase.DefaultValues.Add("MomCurrentWeightLBS", Me._MomCurrentWeightLBS)
        MyBase.DefaultValues.Add("MomHeightInches", Me._MomHeightInches)
        MyBase.DefaultValues.Add("DadWeightLBS", Me._DadWeightLBS)
        MyBase.DefaultValues.Add("DadHeightInches", Me._DadHeightInches)
        MyBase.DefaultValues.Add("ShotRecordDiscussIn", Me._ShotRecordDiscussIn)
        MyBase.DefaultValues.Add("ShotRecordViewIn", Me._ShotRecordViewIn)
        MyBase.DefaultValues.Add("DtaPNr", Me._DtaPNr)
        MyBase.DefaultValues.Add("OralHealthTextbox1", Me._OralHealthTextbox1)
        MyBase.DefaultValues.Add("LifeStyleTextbox1", Me._LifeStyleTextbox1)
        MyBase.DefaultValues.Add("TVHourNr", Me._TVHourNr)
        MyBase.DefaultValues.Add("HouseholdSmokeIn", Me._HouseholdSmokeIn)
        MyBase.DefaultValues.Add("SocialEnvironmentTextbox1", Me._SocialEnvironmentTextbox1)
    End Sub

    ''' <summary>
    ''' Records identity and recorded time the same way as SetDefaultValues, but pairs each form
    ''' field with Nothing. The two health care provider entries are not added here at all.
    ''' </summary>
    Public Sub SetDefaultValuesOnEdit()
        MyBase.DefaultValues.Add("ID", Me._ID)
        MyBase.DefaultValues.Add("Part_ID", Me._Part_ID)
        MyBase.DefaultValues.Add("RecordedDt", Me._RecordedDt)

        'Elminate pre-existing form fields

        MyBase.DefaultValues.Add("BFActionCd", Nothing)
        MyBase.DefaultValues.Add("BFTermWeekNr", Nothing)
        MyBase.DefaultValues.Add("BFTermRsnCd", Nothing)
        MyBase.DefaultValues.Add("BFEverIn", Nothing)
        MyBase.DefaultValues.Add("NutritionPracticesTextbox1", Nothing)
        MyBase.DefaultValues.Add("NutritionPracticesTextbox2", Nothing)
        MyBase.DefaultValues.Add("HealthMedicalTextbox1", Nothing)
        MyBase.DefaultValues.Add("MedicalConditionIn", Nothing)
        MyBase.DefaultValues.Add("MomCurrentWeightLBS", Nothing)
        MyBase.DefaultValues.Add("MomHeightInches", Nothing)
        MyBase.DefaultValues.Add("DadWeightLBS", Nothing)
        MyBase.DefaultValues.Add("DadHeightInches", Nothing)
        MyBase.DefaultValues.Add("ShotRecordDiscussIn", Nothing)
        MyBase.DefaultValues.Add("ShotRecordViewIn", Nothing)
        MyBase.DefaultValues.Add("DtaPNr", Nothing)
        MyBase.DefaultValues.Add("OralHealthTextbox1", Nothing)
        MyBase.DefaultValues.Add("LifeStyleTextbox1", Nothing)
        MyBase.DefaultValues.Add("TVHourNr", Nothing)
        MyBase.DefaultValues.Add("HouseholdSmokeIn", Nothing)
        MyBase.DefaultValues.Add("SocialEnvironmentTextbox1", Nothing)
    End Sub

#End Region

#Region "Overrides"
    ''' <summary>
    ''' Delegates to CheckIfSaveNeeded, so unsaved risks or pending risk deletions count as a change
    ''' to this record.
    ''' </summary>
    Public Overrides Function CheckIfChanged() As Boolean
        Return Me.CheckIfSaveNeeded
    End Function

    ''' <summary>
    ''' Runs base validation first, then adds WICValidationResult entries. Each entry carries a list
    ''' of message parameters, a message code, this object as the target and a field label.
    ''' </summary>
    <SelfValidation()>
    Public Overrides Sub Validate(ByVal results As ValidationResults)
        MyBase.Validate(results)

        'HealthCareProvider
        If String.IsNullOrWhiteSpace(Me._HealthCareProvider) Then
            ' The provider name is required only when NoHCPIn is not True. For example, a blank
            ' name with NoHCPIn set to Nothing or False adds code 9001.
            If Not Me._NoHCPIn.HasValue OrElse Not Me._NoHCPIn.Value Then
                Dim cEnt As New List(Of String)
                cEnt.Add("Health Care Provider")
                results.AddResult(New WICValidationResult(cEnt, "9001", CType(Me, Object), "Health Care Provider", Nothing, Nothing))
            End If
        End If

        'TVHourNr
        If Me._TVHourNr.HasValue Then
            ' The allowed range is 0 to 24 inclusive; a value of 25 adds code 4419.
            If Me._TVHourNr.Value < 0 OrElse Me._TVHourNr.Value > 24 Then
                Dim cEnt As New List(Of String)
                cEnt.Add("Number of TV hours")
                results.AddResult(New WICValidationResult(cEnt, "4419", CType(Me, Object), "Number of TV hours", Nothing, Nothing))
            End If
        End If

        ' All the breastfeeding checks below run only while BreastFeedingPanelActive is False.
        If BreastFeedingPanelActive = False Then
            'BFTermWeekNr
            If Me._BFActionCd IsNot Nothing Then
                ' String.Equals is exact and case-sensitive here, so only TERM starts the
                ' stop-breastfeeding checks, and a code of Nothing skips them.
                If Me._BFActionCd.Equals("TERM") Then
                    ' Both the stop week and the reason are required, and each missing one adds
                    ' its own 9001 result.
                    If Not Me._BFTermWeekNr.HasValue Then
                        Dim cEnt As New List(Of String)
                        cEnt.Add("Age of participant when he/she completely stopped breastfeeding or being fed breast milk")
                        results.AddResult(New WICValidationResult(cEnt, "9001", CType(Me, Object), "Age of participant when he/she completely stopped breastfeeding or being fed breast milk", Nothing, Nothing))
                    End If
                    'BFTermRsnCd
                    If Me._BFTermRsnCd Is Nothing OrElse String.IsNullOrEmpty(Me._BFTermRsnCd) Then
                        Dim cEnt As New List(Of String)
                        cEnt.Add("The main reason for stopping breastfeeding")
                        results.AddResult(New WICValidationResult(cEnt, "9001", CType(Me, Object), "The main reason for stopping breastfeeding", Nothing, Nothing))
                    End If
                    If _BFTermWeekNr.HasValue Then
                        ' The week range is 0 to 260 inclusive. Outside it, code 9013 is added
                        ' with 0 and 260 as the bound parameters, and the age comparison is
                        ' skipped.
                        If Not (Me._BFTermWeekNr.Value >= 0 And Me._BFTermWeekNr.Value <= 260) Then
                            Dim cEnt As New List(Of String)
                            cEnt.Add("Age of Child Completely Stop Brestfeeding")
                            cEnt.Add("0")
                            cEnt.Add("260")
                            results.AddResult(New WICValidationResult(cEnt, "9013", CType(Me, Object), "Age of Child Completely Stop Brestfeeding", Nothing, Nothing))
                        Else
                            ' A week inside the range but beyond _ageInWeeks adds 9562; for
                            ' example, 30 when _ageInWeeks is 20.
                            If Me._BFTermWeekNr.Value > _ageInWeeks Then
                                Dim clist As New List(Of String)

                                clist.Add("The age entered")
                                clist.Add("the current age for the child completely stopped breastfeeding or being fed breast milk")
                                results.AddResult(New WICValidationResult(clist, "9562", CType(Me, Object), "Age of Child Completely Stop Brestfeeding", Nothing, Nothing))

                            End If
                        End If
                    End If
                End If
            End If

            'OtherIntroducedWeekNr

            If Me.OtherIntroducedWeekNrSup.HasValue Then
                ' Reads through OtherIntroducedWeekNrSup, so only the column chosen by
                ' BreastMilkOtherRareorReg is checked and the other column is ignored. A value
                ' outside 0 to 260 adds 4409; otherwise, a value above _ageInWeeks adds 9562.
                If Me.OtherIntroducedWeekNrSup.Value < 0 OrElse Me.OtherIntroducedWeekNrSup.Value > 260 Then
                    Dim cEnt As New List(Of String)
                    cEnt.Add("The age the child was fed something other than Breast Milk")
                    results.AddResult(New WICValidationResult(cEnt, "4409", CType(Me, Object), "Child fed other than Breast Milk", Nothing, Nothing))
                Else
                    If Me.OtherIntroducedWeekNrSup.Value > _ageInWeeks Then
                        Dim clist As New List(Of String)
                        clist.Add("The age entered")
                        clist.Add("the current age for the child fed something other than Breast Milk")
                        results.AddResult(New WICValidationResult(clist, "9562", CType(Me, Object), "Child fed other than Breast Milk", Nothing, Nothing))

                    End If
                End If
            End If

            'FormulaIntroducedWeekNr
            If Me.OtherFormulaWeekNrSup.HasValue Then
                ' The formula week gets the same two checks through OtherFormulaWeekNrSup, again
                ' only for the column that FormulaAmountRareorReg selects.
                If Me.OtherFormulaWeekNrSup.Value < 0 OrElse Me.OtherFormulaWeekNrSup.Value > 260 Then
                    Dim cEnt As New List(Of String)
                    cEnt.Add("Child first fed Formula")
                    results.AddResult(New WICValidationResult(cEnt, "4409", CType(Me, Object), "Baby first fed Formula", Nothing, Nothing))
                Else
                    If Me.OtherFormulaWeekNrSup.Value > _ageInWeeks Then
                        Dim clist As New List(Of String)
                        clist.Add("The age entered")
                        clist.Add("the current age for the child when first fed formula")
                        results.AddResult(New WICValidationResult(clist, "9562", CType(Me, Object), "Baby first fed Formula", Nothing, Nothing))
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Starts from the base conversion, then overwrites the participant, recorded times, feeding
    ''' codes and weeks, stop-breastfeeding fields and audit stamps with this record's values.
    ''' </summary>
    Public Overrides Function ConvertToBreastfeeding() As cBreastfeeding
        Dim cEnt As cBreastfeeding = MyBase.ConvertToBreastfeeding()

        With cEnt
            'Set values here
            .Part_ID = Me.Part_ID
            .RecordedDt = Me.RecordedDt
            .RecordedDtAsSaved = Me.RecordedDtAsSaved
            ' RecordedDtDate takes the date part of RecordedDt's own clock time, dropping both the
            ' time of day and the offset.
            .RecordedDtDate = Me.RecordedDt.Date

            .BreastMilkOtherCd = Me.BreastMilkOtherCd
            .FormulaAmountCd = Me.FormulaAmountCd
            .OtherFoodIntroducedWeekNr = Me.OtherFoodIntroducedWeekNr
            .OtherIntroducedRegWeekNr = Me.OtherIntroducedRegWeekNr
            .FormulaIntroducedWeekNr = Me.FormulaIntroducedWeekNr
            .FormulaIntroducedRegWeekNr = Me.FormulaIntroducedRegWeekNr
            ' The summary week is recomputed from the four columns rather than copied, so it
            ' matches them even if OtherIntroducedWeekNr was set directly. It follows the same Min
            ' rule as UpdateIntroducedWeekNr, and the order of the array does not change the
            ' minimum.
            .OtherIntroducedWeekNr = (New Int16?() {Me.OtherFoodIntroducedWeekNr, Me.OtherIntroducedRegWeekNr, Me.FormulaIntroducedWeekNr, Me.FormulaIntroducedRegWeekNr}).Min
            .BFTermRsnCd = Me.BFTermRsnCd
            .BFTermWeekNr = Me.BFTermWeekNr
            .BFActionCd = Me.BFActionCd
            .InsertStfpID = Me.InsertStfpID
            .InsertDt = Me.InsertDt
            .LocalInsertDt = Me.LocalInsertDt
            .ModifyStfpID = Me.ModifyStfpID
            .ModifyDt = Me.ModifyDt
            .LocalModifiedDt = Me.LocalModifiedDt
        End With

        Return cEnt
    End Function

#End Region

#Region "Original Methods"

    ''' <summary>
    ''' Assigns nothing beyond the field initializers. CloneMe uses this constructor and then fills
    ''' in each property.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region
#Region "Original Properties"


    Public Overridable Property ID() As System.Guid
        Get
            Return Me._ID
        End Get
        Set(ByVal Value As System.Guid)
            Me._ID = Value
        End Set
    End Property

    Public Overridable Property Part_ID() As System.Guid
        Get
            Return Me._Part_ID
        End Get
        Set(ByVal Value As System.Guid)
            Me._Part_ID = Value
        End Set
    End Property

    Public Overridable Property BFActionCd() As String
        Get
            Return Me._BFActionCd
        End Get
        Set(ByVal Value As String)
            Me._BFActionCd = Value
        End Set
    End Property

    Public Overridable Property BFTermWeekNr() As System.Nullable(Of Short)
        Get
            Return Me._BFTermWeekNr
        End Get
        Set(ByVal Value As System.Nullable(Of Short))
            Me._BFTermWeekNr = Value
        End Set
    End Property

    Public Overridable Property BFTermRsnCd() As String
        Get
            Return Me._BFTermRsnCd
        End Get
        Set(ByVal Value As String)
            Me._BFTermRsnCd = Value
        End Set
    End Property

    Public Overridable Property BFEverIn() As System.Nullable(Of Boolean)
        Get
            Return Me._BFEverIn
        End Get
        Set(ByVal Value As System.Nullable(Of Boolean))
            Me._BFEverIn = Value
        End Set
    End Property

    Public Overridable Property NutritionPracticesTextbox1() As String
        Get
            Return Me._NutritionPracticesTextbox1
        End Get
        Set(ByVal Value As String)
            Me._NutritionPracticesTextbox1 = Value
        End Set
    End Property

    Public Overridable Property NutritionPracticesTextbox2() As String
        Get
            Return Me._NutritionPracticesTextbox2
        End Get
        Set(ByVal Value As String)
            Me._NutritionPracticesTextbox2 = Value
        End Set
    End Property

    Public Overridable Property HealthMedicalTextbox1() As String
        Get
            Return Me._HealthMedicalTextbox1
        End Get
        Set(ByVal Value As String)
            Me._HealthMedicalTextbox1 = Value
        End Set
    End Property

    Public Overridable Property MedicalConditionIn() As System.Nullable(Of Boolean)
        Get
            Return Me._MedicalConditionIn
        End Get
        Set(ByVal Value As System.Nullable(Of Boolean))
            Me._MedicalConditionIn = Value
        End Set
    End Property

    Public Overridable Property MomCurrentWeightLBS() As System.Nullable(Of Short)
        Get
            Return Me._MomCurrentWeightLBS
        End Get
        Set(ByVal Value As System.Nullable(Of Short))
            Me._MomCurrentWeightLBS = Value
        End Set
    End Property

    Public Overridable Property MomHeightInches() As System.Nullable(Of Byte)
        Get
            Return Me._MomHeightInches
        End Get
        Set(ByVal Value As System.Nullable(Of Byte))
            Me._MomHeightInches = Value
        End Set
    End Property

    Public Overridable Property DadWeightLBS() As System.Nullable(Of Short)
        Get
            Return Me._DadWeightLBS
        End Get
        Set(ByVal Value As System.Nullable(Of Short))
            Me._DadWeightLBS = Value
        End Set
    End Property

    Public Overridable Property DadHeightInches() As System.Nullable(Of Byte)
        Get
            Return Me._DadHeightInches
        End Get
        Set(ByVal Value As System.Nullable(Of Byte))
            Me._DadHeightInches = Value
        End Set
    End Property
    Public Overridable Property ShotRecordDiscussIn As System.Nullable(Of Boolean)
        Get
            Return Me._ShotRecordDiscussIn
        End Get
        Set(ByVal Value As System.Nullable(Of Boolean))
            Me._ShotRecordDiscussIn = Value
        End Set
    End Property

    Public Overridable Property ShotRecordViewIn() As System.Nullable(Of Boolean)
        Get
            Return Me._ShotRecordViewIn
        End Get
        Set(ByVal Value As System.Nullable(Of Boolean))
            Me._ShotRecordViewIn = Value
        End Set
    End Property

    Public Overridable Property DtaPNr() As System.Nullable(Of Byte)
        Get
            Return Me._DtaPNr
        End Get
        Set(ByVal Value As System.Nullable(Of Byte))
            Me._DtaPNr = Value
        End Set
    End Property

    Public Overridable Property OralHealthTextbox1() As String
        Get
            Return Me._OralHealthTextbox1
        End Get
        Set(ByVal Value As String)
            Me._OralHealthTextbox1 = Value
        End Set
    End Property

    Public Overridable Property LifeStyleTextbox1() As String
        Get
            Return Me._LifeStyleTextbox1
        End Get
        Set(ByVal Value As String)
            Me._LifeStyleTextbox1 = Value
        End Set
    End Property

    Public Overridable Property TVHourNr() As System.Nullable(Of Byte)
        Get
            Return Me._TVHourNr
        End Get
        Set(ByVal Value As System.Nullable(Of Byte))
            Me._TVHourNr = Value
        End Set
    End Property


    Public Overridable Property HouseholdSmokeIn() As System.Nullable(Of Boolean)
        Get
            Return Me._HouseholdSmokeIn
        End Get
        Set(ByVal Value As System.Nullable(Of Boolean))
            Me._HouseholdSmokeIn = Value
        End Set
    End Property

    Public Overridable Property SocialEnvironmentTextbox1() As String
        Get
            Return Me._SocialEnvironmentTextbox1
        End Get
        Set(ByVal Value As String)
            Me._SocialEnvironmentTextbox1 = Value
        End Set
    End Property
    Public Overridable Property InsertStfpID() As Guid
        Get
            Return Me._InsertStfpID
        End Get
        Set(ByVal Value As Guid)
            Me._InsertStfpID = Value
        End Set
    End Property

    Public Overridable Property InsertDt() As DateTime
        Get
            Return Me._InsertDt
        End Get
        Set(ByVal Value As DateTime)
            Me._InsertDt = Value
        End Set
    End Property

    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return Me._ModifyStfpID
        End Get
        Set(ByVal Value As Guid)
            Me._ModifyStfpID = Value
        End Set
    End Property

    Public Overridable Property ModifyDt() As DateTime
        Get
            Return Me._ModifyDt
        End Get
        Set(ByVal Value As DateTime)
            Me._ModifyDt = Value
        End Set
    End Property

    Public Overridable Property RecordedDt() As DateTimeOffset
        Get
            Return Me._RecordedDt
        End Get
        Set(ByVal Value As DateTimeOffset)
            Me._RecordedDt = Value
        End Set
    End Property

    ''' <summary>
    ''' No code in this class assigns this value except its own setter and CloneMe, so it stays at
    ''' its default unless a caller loads it.
    ''' </summary>
    Public Overridable Property RecordedDtAsSaved() As DateTimeOffset
        Get
            Return Me._RecordedDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset)
            Me._RecordedDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property RecordedDtDate() As Date
        Get
            Return Me._RecordedDtDate
        End Get
        Set(ByVal Value As Date)
            Me._RecordedDtDate = Value
        End Set
    End Property

    Public Overridable Property DentistIn() As System.Nullable(Of Boolean)
        Get
            Return Me._DentistIn
        End Get
        Set(ByVal Value As System.Nullable(Of Boolean))
            Me._DentistIn = Value
        End Set
    End Property

    Public Overridable Property HealthCareProviderIn() As System.Nullable(Of Boolean)
        Get
            Return Me._HealthCareProviderIn
        End Get
        Set(ByVal Value As System.Nullable(Of Boolean))
            Me._HealthCareProviderIn = Value
        End Set
    End Property

    Public Overridable Property HealthCareProvider() As String
        Get
            Return Me._HealthCareProvider
        End Get
        Set(ByVal Value As String)
            Me._HealthCareProvider = Value
        End Set
    End Property

    ''' <summary>
    ''' This setter is plain: writing here leaves the four week columns unchanged, and the next Sup
    ''' write or UpdateIntroducedWeekNr call overwrites the value with their minimum.
    ''' </summary>
    Public Overridable Property OtherIntroducedWeekNr() As System.Nullable(Of Short)
        Get
            Return Me._OtherIntroducedWeekNr
        End Get
        Set(ByVal Value As System.Nullable(Of Short))
            Me._OtherIntroducedWeekNr = Value
        End Set
    End Property

    Public Overridable Property OtherIntroducedRegWeekNr() As System.Nullable(Of Short)
        Get
            Return Me._OtherIntroducedRegWeekNr
        End Get
        Set(ByVal Value As System.Nullable(Of Short))
            Me._OtherIntroducedRegWeekNr = Value
        End Set
    End Property

    Public Overridable Property FormulaIntroducedWeekNr() As System.Nullable(Of Short)
        Get
            Return Me._FormulaIntroducedWeekNr
        End Get
        Set(ByVal Value As System.Nullable(Of Short))
            Me._FormulaIntroducedWeekNr = Value
        End Set
    End Property

    Public Overridable Property NoHCPIn() As System.Nullable(Of Boolean)
        Get
            Return Me._NoHCPIn
        End Get
        Set(ByVal Value As System.Nullable(Of Boolean))
            Me._NoHCPIn = Value
        End Set
    End Property


    Public Overridable Property FromBF() As System.Nullable(Of Boolean)
        Get
            Return Me._FromBF
        End Get
        Set(ByVal Value As System.Nullable(Of Boolean))
            Me._FromBF = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the raw code changes what BreastMilkOtherRareorReg and OtherIntroducedWeekNrSup
    ''' return, but it runs none of the week-clearing logic.
    ''' </summary>
    Public Overridable Property BreastMilkOtherCd() As String
        Get
            Return Me._BreastMilkOtherCd
        End Get
        Set(ByVal Value As String)
            Me._BreastMilkOtherCd = Value
        End Set
    End Property

    ''' <summary>
    ''' This setter is plain; use BreastMilkOtherInControl when the dependent feeding answers must
    ''' be cleared as well.
    ''' </summary>
    Public Overridable Property BreastMilkOtherIn() As System.Nullable(Of Boolean)
        Get
            Return Me._BreastMilkOtherIn
        End Get
        Set(ByVal Value As System.Nullable(Of Boolean))
            Me._BreastMilkOtherIn = Value
        End Set
    End Property

    Public Overridable Property VitaminsIn() As System.Nullable(Of Boolean)
        Get
            Return Me._VitaminsIn
        End Get
        Set(ByVal Value As System.Nullable(Of Boolean))
            Me._VitaminsIn = Value
        End Set
    End Property

    Public Overridable Property OtherFoodIntroducedWeekNr() As System.Nullable(Of Short)
        Get
            Return Me._OtherFoodIntroducedWeekNr
        End Get
        Set(ByVal Value As System.Nullable(Of Short))
            Me._OtherFoodIntroducedWeekNr = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the raw code changes what FormulaAmountRareorReg and OtherFormulaWeekNrSup return,
    ''' without clearing either formula week column.
    ''' </summary>
    Public Overridable Property FormulaAmountCd() As String
        Get
            Return Me._FormulaAmountCd
        End Get
        Set(ByVal Value As String)
            Me._FormulaAmountCd = Value
        End Set
    End Property

    Public Overridable Property FormulaIntroducedRegWeekNr() As System.Nullable(Of Short)
        Get
            Return Me._FormulaIntroducedRegWeekNr
        End Get
        Set(ByVal Value As System.Nullable(Of Short))
            Me._FormulaIntroducedRegWeekNr = Value
        End Set
    End Property

    ''' <summary>
    ''' Owned child risks: CheckIfSaveNeeded and RemoveUnchanged walk this list, and CloneMe copies
    ''' it entry by entry.
    ''' </summary>
    Public Overridable Property cChildInterviewRiskList() As ClientList(Of cChildInterviewRisk)
        Get
            Return Me._cChildInterviewRiskList
        End Get
        Set(ByVal Value As ClientList(Of cChildInterviewRisk))
            Me._cChildInterviewRiskList = Value
        End Set
    End Property

    ''' <summary>
    ''' Risks removed from the record. Any entry here makes CheckIfSaveNeeded return True, and
    ''' RemoveUnchanged drops only the entries still marked isNew.
    ''' </summary>
    Public Overridable Property cChildInterviewRiskDeletedList() As ClientList(Of cChildInterviewRisk)
        Get
            Return Me._cChildInterviewRiskDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cChildInterviewRisk))
            Me._cChildInterviewRiskDeletedList = Value
        End Set
    End Property

    ''' <summary>
    ''' Backing fields for the properties above. The default-value lists, Validate and CloneMe read
    ''' these fields directly, bypassing any property logic.
    ''' </summary>
    Private _ID As Guid
    Private _Part_ID As Guid
    Private _BFActionCd As String
    Private _BFTermWeekNr As System.Nullable(Of Short)
    Private _BFTermRsnCd As String
    Private _BFEverIn As System.Nullable(Of Boolean)
    Private _NutritionPracticesTextbox1 As String
    Private _NutritionPracticesTextbox2 As String
    Private _HealthMedicalTextbox1 As String
    Private _MedicalConditionIn As System.Nullable(Of Boolean)
    Private _MomCurrentWeightLBS As System.Nullable(Of Short)
    Private _MomHeightInches As System.Nullable(Of Byte)
    Private _DadWeightLBS As System.Nullable(Of Short)
    Private _DadHeightInches As System.Nullable(Of Byte)
    Private _ShotRecordDiscussIn As System.Nullable(Of Boolean)
    Private _ShotRecordViewIn As System.Nullable(Of Boolean)
    Private _DtaPNr As System.Nullable(Of Byte)
    Private _OralHealthTextbox1 As String
    Private _LifeStyleTextbox1 As String
    Private _TVHourNr As System.Nullable(Of Byte)
    Private _HouseholdSmokeIn As System.Nullable(Of Boolean)
    Private _SocialEnvironmentTextbox1 As String

    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    Private _ModifyStfpID As Guid
    Private _ModifyDt As DateTime

    ''' <summary>
    ''' _RecordedDt keeps its offset, while _RecordedDtDate is a separate date value that this class
    ''' does not refresh when RecordedDt changes.
    ''' </summary>
    Private _RecordedDt As DateTimeOffset
    Private _RecordedDtAsSaved As DateTimeOffset
    Private _RecordedDtDate As Date

    Private _DentistIn As System.Nullable(Of Boolean)
    Private _HealthCareProviderIn As System.Nullable(Of Boolean)
    Private _HealthCareProvider As String
    Private _OtherIntroducedWeekNr As System.Nullable(Of Short)
    Private _OtherIntroducedRegWeekNr As System.Nullable(Of Short)
    Private _FormulaIntroducedWeekNr As System.Nullable(Of Short)
    Private _NoHCPIn As System.Nullable(Of Boolean)
    Private _FromBF As System.Nullable(Of Boolean)
    Private _BreastMilkOtherCd As String
    Private _BreastMilkOtherIn As System.Nullable(Of Boolean)
    Private _VitaminsIn As System.Nullable(Of Boolean)
    Private _OtherFoodIntroducedWeekNr As System.Nullable(Of Short)
    Private _FormulaAmountCd As String
    Private _FormulaIntroducedRegWeekNr As System.Nullable(Of Short)
    ''' <summary>
    ''' Both lists start empty rather than Nothing, so the loops below can run on a record built by
    ''' either constructor.
    ''' </summary>
    Private _cChildInterviewRiskList As New ClientList(Of cChildInterviewRisk)
    Private _cChildInterviewRiskDeletedList As New ClientList(Of cChildInterviewRisk)

    'Methods
    ' A virtual method that represents the need for Save in MOC hierarcy that contains this entity. 
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' A save is needed when this record is new or changed. Otherwise the risks are checked in
        ' order, and the first one that needs a save ends the search.
        Dim returnvalue As Boolean = isNew OrElse isChanged
        Dim obj As cChildInterviewRisk
        If returnvalue = False Then
            For Each obj In _cChildInterviewRiskList
                returnvalue = obj.CheckIfSaveNeeded
                If returnvalue = True Then
                    Exit For
                End If
            Next
        End If
        ' Any pending deletion also forces a save, even when nothing else has changed.
        returnvalue = returnvalue OrElse _cChildInterviewRiskDeletedList.Count > 0
        Return returnvalue
    End Function

    ''' <summary>
    ''' Prunes whatever would not need saving and reports whether this record itself can be dropped.
    ''' It returns True only when this record is neither new nor changed, every risk was removed and
    ''' no deletion is left.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Dim returnvalue As Boolean = Not (isNew OrElse isChanged)
        Dim i As Integer = 0
        Dim obj As cChildInterviewRisk
        ' The index advances only when an item stays, because RemoveAt shifts the next item into
        ' position i. For example, [A unchanged, B changed] removes A, keeps B at index 0 and ends
        ' the loop with i at 1.
        While i <= Me._cChildInterviewRiskList.Count - 1
            If Me._cChildInterviewRiskList.Item(i).RemoveUnchanged Then
                obj = Me._cChildInterviewRiskList.Item(i)
                Me._cChildInterviewRiskList.RemoveAt(i)
                ' Each pruned risk is disposed right after it leaves the list.
                obj.Dispose()
            Else
                i = i + 1
                returnvalue = False
            End If
        End While
        i = 0
        While i <= Me._cChildInterviewRiskDeletedList.Count - 1
            ' A deleted risk that is still new was never stored, so there is nothing to delete and
            ' it is discarded. Deletions of stored risks remain in the list and keep the result
            ' False.
            If Me._cChildInterviewRiskDeletedList.Item(i).isNew Then
                obj = Me._cChildInterviewRiskDeletedList.Item(i)
                Me._cChildInterviewRiskDeletedList.RemoveAt(i)
                obj.Dispose()
            Else
                i = i + 1
                returnvalue = False
            End If
        End While
        Return returnvalue
    End Function

    ''' <summary>
    ''' Copies each backing field through its setter into an instance built by the parameterless
    ''' constructor, so the copy keeps the same ID and no Sup or flag logic runs. The non-db fields,
    ''' the deleted list and the settings made only by the isNew constructor, such as XMLFileName,
    ''' are not carried over.
    ''' </summary>
    Public Overridable Function CloneMe() As cInterviewChild
        Dim newClass As New cInterviewChild
        newClass.ID = Me._ID
        newClass.Part_ID = Me._Part_ID
        newClass.BFActionCd = Me._BFActionCd
        newClass.BFTermWeekNr = Me._BFTermWeekNr
        newClass.BFTermRsnCd = Me._BFTermRsnCd
        newClass.BFEverIn = Me._BFEverIn
        newClass.NutritionPracticesTextbox1 = Me._NutritionPracticesTextbox1
        newClass.NutritionPracticesTextbox2 = Me._NutritionPracticesTextbox2
        newClass.HealthMedicalTextbox1 = Me._HealthMedicalTextbox1
        newClass.MedicalConditionIn = Me._MedicalConditionIn
        newClass.MomCurrentWeightLBS = Me._MomCurrentWeightLBS
        newClass.MomHeightInches = Me._MomHeightInches
        newClass.DadWeightLBS = Me._DadWeightLBS
        newClass.DadHeightInches = Me._DadHeightInches
        newClass.ShotRecordDiscussIn = Me._ShotRecordDiscussIn
        newClass.ShotRecordViewIn = Me._ShotRecordViewIn
        newClass.DtaPNr = Me._DtaPNr
        newClass.OralHealthTextbox1 = Me._OralHealthTextbox1
        newClass.LifeStyleTextbox1 = Me._LifeStyleTextbox1
        newClass.TVHourNr = Me._TVHourNr
        newClass.HouseholdSmokeIn = Me._HouseholdSmokeIn
        newClass.SocialEnvironmentTextbox1 = Me._SocialEnvironmentTextbox1
        newClass.InsertStfpID = Me._InsertStfpID
        newClass.InsertDt = Me._InsertDt
        newClass.ModifyStfpID = Me._ModifyStfpID
        newClass.ModifyDt = Me._ModifyDt
        newClass.RecordedDt = Me._RecordedDt
        newClass.RecordedDtAsSaved = Me._RecordedDtAsSaved
        newClass.RecordedDtDate = Me._RecordedDtDate
        newClass.DentistIn = Me._DentistIn
        newClass.HealthCareProviderIn = Me._HealthCareProviderIn
        newClass.HealthCareProvider = Me._HealthCareProvider
        newClass.OtherIntroducedWeekNr = Me._OtherIntroducedWeekNr
        newClass.OtherIntroducedRegWeekNr = Me._OtherIntroducedRegWeekNr
        newClass.FormulaIntroducedWeekNr = Me._FormulaIntroducedWeekNr
        newClass.NoHCPIn = Me._NoHCPIn
        newClass.FromBF = Me._FromBF
        newClass.BreastMilkOtherCd = Me._BreastMilkOtherCd
        newClass.BreastMilkOtherIn = Me._BreastMilkOtherIn
        newClass.VitaminsIn = Me._VitaminsIn
        newClass.OtherFoodIntroducedWeekNr = Me._OtherFoodIntroducedWeekNr
        newClass.FormulaAmountCd = Me._FormulaAmountCd
        newClass.FormulaIntroducedRegWeekNr = Me._FormulaIntroducedRegWeekNr
        ' Each risk is added as the result of its own CloneMe call, so the copy does not share
        ' risk instances with this record.
        For Each cInterviewChildrisk As cChildInterviewRisk In Me._cChildInterviewRiskList
            newClass.cChildInterviewRiskList.Add(cInterviewChildrisk.CloneMe())
        Next
        Return newClass
    End Function
#End Region
End Class
