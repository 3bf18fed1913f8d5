' Holds one pregnancy interview record on top of InterviewEvaluation: answers about past
' pregnancies, health care provider, nutrition, tobacco, alcohol and breastfeeding, plus a child
' list of cPregnantInterviewRisk entries and a companion list of deleted entries. The isNew
' constructor seeds identity, record date, audit values and base settings, and ShortDate keeps a
' month-first text form in step with RecordedDt. Validate appends provider and delivery-date rule
' results after the base class's own results. CheckIfSaveNeeded and RemoveUnchanged walk both
' child lists to decide whether anything must be saved and to prune untouched children. CloneMe
' builds a copy with deep-cloned live risk entries.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities


''' <summary>
''' Enterprise Library validation calls the method marked SelfValidation on types carrying
''' HasSelfValidation, so Validate below runs as part of validating this object; Serializable lets
''' binary serialization include every field, including both risk lists.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cInterviewPregnant
    Inherits InterviewEvaluation

    ''' <summary>
    ''' Backs LastADD and LastDeliveryDate and is separate from _LastPregnancyEndDt, which is the
    ''' value Validate checks; CloneMe copies it.
    ''' </summary>
    Private _lastADD As Date?

    ''' <summary>
    ''' When isNew is False nothing beyond the base constructor runs, so paticipantid is ignored and
    ''' ID stays Guid.Empty, exactly as with the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal paticipantid As Guid)
        MyBase.New()
        If isNew Then
            _ID = Guid.NewGuid
            _Part_ID = paticipantid
            ' DateTime.Now has local kind, so the implicit conversion to DateTimeOffset carries
            ' the machine's current UTC offset.
            _RecordedDt = DateTime.Now
            _recordDtDate = _RecordedDt.DateTime
            ' ShortDate formats RecordedDt, so this must follow the assignment above; run earlier,
            ' it would format the default DateTimeOffset and yield 01/01/0001.
            _recorddate = ShortDate

            ' The base record id is given the same Guid as ID, so both identify this record.
            _recordid = _ID
            XMLFileName = "Pregnancy.xml"
            DefaultSectionName = "Health/Medical"
            RelationshipName = "cPregnantInterviewRiskList"
            _category = "P"
            ' Audit times use UTC while RecordedDt uses the local clock; both staff ids get
            ' freshly generated GUIDs.
            _InsertDt = DateTime.UtcNow
            _InsertStfpID = Guid.NewGuid()
            _ModifyDt = DateTime.UtcNow
            _ModifyStfpID = Guid.NewGuid()


        End If
    End Sub

    ''' <summary>
    ''' Text form of RecordedDt. In a custom format the slash stands for the current culture's date
    ''' separator, so the fifth of March renders as 03/05/ plus the year where that separator is a
    ''' slash, and as 03.05. plus the year where it is a dot.
    ''' </summary>
    Public Property ShortDate() As String
        Get
            Return RecordedDt.ToString("MM/dd/yyyy")
        End Get
        Set(ByVal value As String)
            ' The getter's month-first text is read in that order, other text by TryParse with the
            ' current culture. If the text cannot be parsed, RecordedDt is set to
            ' DateTimeOffset.MinValue instead of keeping its previous value.
            Dim d As Date
            ' The exact month-first pattern is tried first so the getter's own output round-trips;
            ' plain TryParse alone would read 03/05 in a day-first culture as the third of May.
            If (Date.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, d) OrElse Date.TryParse(value, d)) Then
                ' The parsed Date has unspecified kind and no time part, so RecordedDt becomes
                ' local midnight with the machine's UTC offset.
                Me.RecordedDt = d
            Else
                Me.RecordedDt = DateTimeOffset.MinValue
            End If
        End Set
    End Property

    Public Property LastADD As Date?
        Get
            Return _lastADD
        End Get
        Set(ByVal value As Date?)
            _lastADD = value
        End Set
    End Property

    ''' <summary>
    ''' Empty string when LastADD has no value; otherwise the same month-first pattern and separator
    ''' rule as ShortDate.
    ''' </summary>
    Public Overloads ReadOnly Property LastDeliveryDate As String
        Get
            Dim d As String = String.Empty
            If _lastADD.HasValue Then
                d = _lastADD.Value.ToString("MM/dd/yyyy")
            End If
            Return d
        End Get
    End Property

    ''' <summary>
    ''' Records the current field values keyed by property name. Unlike SetDefaultValuesOnEdit it
    ''' includes HealthCareProvider and HealthCareProviderIn and has no BabyNr key; NoHCPIn,
    ''' TobaccoUseIn, ExclusiveBFIn and the audit fields appear in neither set.
    ''' </summary>
    Public Overloads Sub SetDefaultValues()


        DefaultValues.Add("Id", _ID)
        DefaultValues.Add("Part_ID", _Part_ID)
        DefaultValues.Add("RecordedDt", _RecordedDt)
        DefaultValues.Add("HealthCareProvider", _HealthCareProvider)
        DefaultValues.Add("HealthCareProviderIn", _HealthCareProviderIn)
        DefaultValues.Add("HealthMedicalTextbox1", _HealthMedicalTextbox1)
        DefaultValues.Add("FirstPregnancyIn", _FirstPregnancyIn)
        DefaultValues.Add("PreviousPregnancyNr", _PreviousPregnancyNr)
        DefaultValues.Add("PreviousLiveBirthNr", _PreviousLiveBirthNr)
        DefaultValues.Add("Pregnancy20WeekNr", _Pregnancy20WeekNr)
        DefaultValues.Add("LastPregnancyEndDt", _LastPregnancyEndDt)
        DefaultValues.Add("PregnancyFeelingCd", _PregnancyFeelingCd)
        DefaultValues.Add("FeelingNoAnswerCd", _FeelingNoAnswerCd)
        DefaultValues.Add("PrenatalCareBeganIn", _PrenatalCareBeganIn)
        DefaultValues.Add("CareAfter13WeekIn", _CareAfter13WeekIn)
        DefaultValues.Add("MedicalConditionIn", _MedicalConditionIn)
        DefaultValues.Add("HealthMedicalTextbox2", _HealthMedicalTextbox2)
        DefaultValues.Add("NutritionPracticesTextbox1", _NutritionPracticesTextbox1)
        DefaultValues.Add("VitaminBeforeCd", _VitaminBeforeCd)
        DefaultValues.Add("VitaminNowCd", _VitaminNowCd)
        DefaultValues.Add("HerbNowCd", _HerbNowCd)
        DefaultValues.Add("NutritionPracticesTextbox2", _NutritionPracticesTextbox2)
        DefaultValues.Add("CigarettesPerDayBeforeNr", _CigarettesPerDayBeforeNr)
        DefaultValues.Add("CigarettesPerDayNowNr", _CigarettesPerDayNowNr)
        DefaultValues.Add("HouseholdSmokeIn", _HouseholdSmokeIn)
        DefaultValues.Add("DrinksPerWeekBeforeNr", _DrinksPerWeekBeforeNr)
        DefaultValues.Add("DrinkingNowIn", _DrinkingNowIn)
        DefaultValues.Add("DrinksPerWeekNowNr", _DrinksPerWeekNowNr)
        DefaultValues.Add("LifeStyleTextbox1", _LifeStyleTextbox1)
        DefaultValues.Add("BFPreparationTextbox1", _BFPreparationTextbox1)
        DefaultValues.Add("BFInterestIn", _BFInterestIn)
        DefaultValues.Add("BFPreviousIn", _BFPreviousIn)
        DefaultValues.Add("BFMonthNr", _BFMonthNr)
        DefaultValues.Add("BFTermReasonCd", _BFTermReasonCd)
        DefaultValues.Add("BFPreparationTextbox2", _BFPreparationTextbox2)
        DefaultValues.Add("BFPCInterestIn", _BFPCInterestIn)
        DefaultValues.Add("SocialEnvironmentTextbox1", _SocialEnvironmentTextbox1)
        DefaultValues.Add("BFPreparationTextbox3", _BFPreparationTextbox3)

    End Sub

    ''' <summary>
    ''' Only Id, Part_ID and RecordedDt take current field values; every other key, including
    ''' BabyNr, which SetDefaultValues does not add, is paired with Nothing.
    ''' </summary>
    Public Overloads Sub SetDefaultValuesOnEdit()

        DefaultValues.Add("Id", _ID)
        DefaultValues.Add("Part_ID", _Part_ID)
        DefaultValues.Add("RecordedDt", _RecordedDt)
        DefaultValues.Add("HealthMedicalTextbox1", Nothing)
        DefaultValues.Add("BabyNr", Nothing)
        DefaultValues.Add("FirstPregnancyIn", Nothing)
        DefaultValues.Add("PreviousPregnancyNr", Nothing)
        DefaultValues.Add("PreviousLiveBirthNr", Nothing)
        DefaultValues.Add("Pregnancy20WeekNr", Nothing)
        DefaultValues.Add("LastPregnancyEndDt", Nothing)
        DefaultValues.Add("PregnancyFeelingCd", Nothing)
        DefaultValues.Add("FeelingNoAnswerCd", Nothing)
        DefaultValues.Add("PrenatalCareBeganIn", Nothing)
        DefaultValues.Add("CareAfter13WeekIn", Nothing)
        DefaultValues.Add("MedicalConditionIn", Nothing)
        DefaultValues.Add("HealthMedicalTextbox2", Nothing)
        DefaultValues.Add("NutritionPracticesTextbox1", Nothing)
        DefaultValues.Add("VitaminBeforeCd", Nothing)
        DefaultValues.Add("VitaminNowCd", Nothing)
        DefaultValues.Add("HerbNowCd", Nothing)
        DefaultValues.Add("NutritionPracticesTextbox2", Nothing)
        DefaultValues.Add("CigarettesPerDayBeforeNr", Nothing)
        DefaultValues.Add("CigarettesPerDayNowNr", Nothing)
        DefaultValues.Add("HouseholdSmokeIn", Nothing)
        DefaultValues.Add("DrinksPerWeekBeforeNr", Nothing)
        DefaultValues.Add("DrinkingNowIn", Nothing)
        DefaultValues.Add("DrinksPerWeekNowNr", Nothing)
        DefaultValues.Add("LifeStyleTextbox1", Nothing)
        DefaultValues.Add("BFPreparationTextbox1", Nothing)
        DefaultValues.Add("BFInterestIn", Nothing)
        DefaultValues.Add("BFPreviousIn", Nothing)
        DefaultValues.Add("BFMonthNr", Nothing)
        DefaultValues.Add("BFTermReasonCd", Nothing)
        DefaultValues.Add("BFPreparationTextbox2", Nothing)
        DefaultValues.Add("BFPCInterestIn", Nothing)
        DefaultValues.Add("SocialEnvironmentTextbox1", Nothing)
        DefaultValues.Add("BFPreparationTextbox3", Nothing)


    End Sub

    ''' <summary>
    ''' The change check is the full save check, so pending child edits or deletions also count as a
    ''' change.
    ''' </summary>
    Public Overrides Function CheckIfChanged() As Boolean

        Return CheckIfSaveNeeded()
        
    End Function

    <SelfValidation()>
    Public Overrides Sub Validate(ByVal results As ValidationResults)
        ' The base rules run first, so their results come before this class's results in the
        ' shared collection.
        MyBase.Validate(results)

        ' VR-2021 : Health Care Provider: The required consent field (text field) should not be blank, OR checkcox should not be checked
        If String.IsNullOrWhiteSpace(_HealthCareProvider) Then

            ' A missing NoHCPIn counts as unchecked. Example: provider text of only spaces with
            ' NoHCPIn Nothing or False adds error 9001; the same text with NoHCPIn True adds
            ' nothing. HealthCareProviderIn plays no part.
            If Not _NoHCPIn.HasValue OrElse _NoHCPIn.Value = False Then

                Dim tags As List(Of String) = New List(Of String)
                tags.Add("Health Care Provider")
                ' The tag list names the field shown with error 9001; the two Nothing arguments
                ' are passed through as given.
                results.AddResult(New WICValidationResult(tags, "9001", Me, "Health Care Provider", Nothing, Nothing))
            End If

        End If

        ' VR-1682 : Date of last delivery should not be > June 6, 2079 
        If _LastPregnancyEndDt.HasValue Then

            ' CDate parses the literal with the current culture, but because its month and day are
            ' both 06, day-first and month-first cultures read the same date. The comparison uses
            ' the calendar date of the stored value in its own offset, ignoring time of day.
            If _LastPregnancyEndDt.Value.Date > CDate("06/06/2079") Then
                Dim tags As List(Of String) = New List(Of String)
                tags.Add("Date of last birth")
                tags.Add("System Short Date")
                ' This limit check and the future-date check below both report code 9008 and
                ' differ only in their tags; a date past the limit is also today or later, so it
                ' receives both results.
                results.AddResult(New WICValidationResult(tags, "9008", Me, "Pregnant Interview", Nothing, Nothing))
            End If

            ' VR-1877 : Date of last delivery should not be today or a future date
            If _LastPregnancyEndDt.Value.Date >= Today.Date Then

                Dim tags As List(Of String) = New List(Of String)
                tags.Add("Date of last birth")
                tags.Add("Today's Date")
                results.AddResult(New WICValidationResult(tags, "9008", Me, "Pregnant Interview", Nothing, Nothing))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Leaves every field at its default and skips all setup done in the isNew branch; CloneMe
    ''' builds its copy with this constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#Region " Properties "

    ''' <summary>
    ''' Set by the isNew constructor or the ID setter; setting ID later does not update the base
    ''' record id assigned in the constructor.
    ''' </summary>
    Private _ID As Guid

    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property
    Private _Part_ID As Guid

    Public Overridable Property Part_ID() As Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal Value As Guid)
            _Part_ID = Value
        End Set
    End Property
    Private _HealthMedicalTextbox1 As String

    Public Overridable Property HealthMedicalTextbox1() As String
        Get
            Return _HealthMedicalTextbox1
        End Get
        Set(ByVal Value As String)
            _HealthMedicalTextbox1 = Value
        End Set
    End Property


    Private _FirstPregnancyIn As Boolean?

    Public Overridable Property FirstPregnancyIn() As Boolean?
        Get
            Return _FirstPregnancyIn
        End Get
        Set(ByVal Value As Boolean?)
            _FirstPregnancyIn = Value
        End Set
    End Property
    ''' <summary>
    ''' The Byte? counts here and below hold 0 to 255, or Nothing when no value has been stored.
    ''' </summary>
    Private _PreviousPregnancyNr As Byte?

    Public Overridable Property PreviousPregnancyNr() As Byte?
        Get
            Return _PreviousPregnancyNr
        End Get
        Set(ByVal Value As Byte?)
            _PreviousPregnancyNr = Value
        End Set
    End Property
    Private _PreviousLiveBirthNr As Byte?

    Public Overridable Property PreviousLiveBirthNr() As Byte?
        Get
            Return _PreviousLiveBirthNr
        End Get
        Set(ByVal Value As Byte?)
            _PreviousLiveBirthNr = Value
        End Set
    End Property
    Private _Pregnancy20WeekNr As Byte?

    Public Overridable Property Pregnancy20WeekNr() As Byte?
        Get
            Return _Pregnancy20WeekNr
        End Get
        Set(ByVal Value As Byte?)
            _Pregnancy20WeekNr = Value
        End Set
    End Property
    Private _PregnancyFeelingCd As String

    Public Overridable Property PregnancyFeelingCd() As String
        Get
            Return _PregnancyFeelingCd
        End Get
        Set(ByVal Value As String)
            _PregnancyFeelingCd = Value
        End Set
    End Property
    Private _FeelingNoAnswerCd As String

    Public Overridable Property FeelingNoAnswerCd() As String
        Get
            Return _FeelingNoAnswerCd
        End Get
        Set(ByVal Value As String)
            _FeelingNoAnswerCd = Value
        End Set
    End Property
    Private _PrenatalCareBeganIn As Boolean?

    Public Overridable Property PrenatalCareBeganIn() As Boolean?
        Get
            Return _PrenatalCareBeganIn
        End Get
        Set(ByVal Value As Boolean?)
            _PrenatalCareBeganIn = Value
        End Set
    End Property
    Private _CareAfter13WeekIn As Boolean?

    Public Overridable Property CareAfter13WeekIn() As Boolean?
        Get
            Return _CareAfter13WeekIn
        End Get
        Set(ByVal Value As Boolean?)
            _CareAfter13WeekIn = Value
        End Set
    End Property
    Private _MedicalConditionIn As Boolean?

    Public Overridable Property MedicalConditionIn() As Boolean?
        Get
            Return _MedicalConditionIn
        End Get
        Set(ByVal Value As Boolean?)
            _MedicalConditionIn = Value
        End Set
    End Property
    Private _HealthMedicalTextbox2 As String

    Public Overridable Property HealthMedicalTextbox2() As String
        Get
            Return _HealthMedicalTextbox2
        End Get
        Set(ByVal Value As String)
            _HealthMedicalTextbox2 = Value
        End Set
    End Property
    Private _NutritionPracticesTextbox1 As String

    Public Overridable Property NutritionPracticesTextbox1() As String
        Get
            Return _NutritionPracticesTextbox1
        End Get
        Set(ByVal Value As String)
            _NutritionPracticesTextbox1 = Value
        End Set
    End Property
    Private _VitaminBeforeCd As String

    Public Overridable Property VitaminBeforeCd() As String
        Get
            Return _VitaminBeforeCd
        End Get
        Set(ByVal Value As String)
            _VitaminBeforeCd = Value
        End Set
    End Property
    Private _VitaminNowCd As String

    Public Overridable Property VitaminNowCd() As String
        Get
            Return _VitaminNowCd
        End Get
        Set(ByVal Value As String)
            _VitaminNowCd = Value
        End Set
    End Property
    Private _HerbNowCd As String

    Public Overridable Property HerbNowCd() As String
        Get
            Return _HerbNowCd
        End Get
        Set(ByVal Value As String)
            _HerbNowCd = Value
        End Set
    End Property
    Private _NutritionPracticesTextbox2 As String

    Public Overridable Property NutritionPracticesTextbox2() As String
        Get
            Return _NutritionPracticesTextbox2
        End Get
        Set(ByVal Value As String)
            _NutritionPracticesTextbox2 = Value
        End Set
    End Property
    Private _CigarettesPerDayBeforeNr As Byte?

    Public Overridable Property CigarettesPerDayBeforeNr() As Byte?
        Get
            Return _CigarettesPerDayBeforeNr
        End Get
        Set(ByVal Value As Byte?)
            _CigarettesPerDayBeforeNr = Value
        End Set
    End Property
    Private _CigarettesPerDayNowNr As Byte?

    Public Overridable Property CigarettesPerDayNowNr() As Byte?
        Get
            Return _CigarettesPerDayNowNr
        End Get
        Set(ByVal Value As Byte?)
            _CigarettesPerDayNowNr = Value
        End Set
    End Property
    Private _HouseholdSmokeIn As Boolean?

    Public Overridable Property HouseholdSmokeIn() As Boolean?
        Get
            Return _HouseholdSmokeIn
        End Get
        Set(ByVal Value As Boolean?)
            _HouseholdSmokeIn = Value
        End Set
    End Property
    Private _DrinksPerWeekBeforeNr As Byte?

    Public Overridable Property DrinksPerWeekBeforeNr() As Byte?
        Get
            Return _DrinksPerWeekBeforeNr
        End Get
        Set(ByVal Value As Byte?)
            _DrinksPerWeekBeforeNr = Value
        End Set
    End Property
    Private _DrinkingNowIn As Boolean?

    Public Overridable Property DrinkingNowIn() As Boolean?
        Get
            Return _DrinkingNowIn
        End Get
        Set(ByVal Value As Boolean?)
            _DrinkingNowIn = Value
        End Set
    End Property
    Private _DrinksPerWeekNowNr As Byte?

    Public Overridable Property DrinksPerWeekNowNr() As Byte?
        Get
            Return _DrinksPerWeekNowNr
        End Get
        Set(ByVal Value As Byte?)
            _DrinksPerWeekNowNr = Value
        End Set
    End Property
    Private _LifeStyleTextbox1 As String

    Public Overridable Property LifeStyleTextbox1() As String
        Get
            Return _LifeStyleTextbox1
        End Get
        Set(ByVal Value As String)
            _LifeStyleTextbox1 = Value
        End Set
    End Property
    Private _BFPreparationTextbox1 As String

    Public Overridable Property BFPreparationTextbox1() As String
        Get
            Return _BFPreparationTextbox1
        End Get
        Set(ByVal Value As String)
            _BFPreparationTextbox1 = Value
        End Set
    End Property
    Private _BFInterestIn As Boolean?

    Public Overridable Property BFInterestIn() As Boolean?
        Get
            Return _BFInterestIn
        End Get
        Set(ByVal Value As Boolean?)
            _BFInterestIn = Value
        End Set
    End Property
    Private _BFPreviousIn As Boolean?

    Public Overridable Property BFPreviousIn() As Boolean?
        Get
            Return _BFPreviousIn
        End Get
        Set(ByVal Value As Boolean?)
            _BFPreviousIn = Value
        End Set
    End Property
    Private _BFMonthNr As Byte?

    Public Overridable Property BFMonthNr() As Byte?
        Get
            Return _BFMonthNr
        End Get
        Set(ByVal Value As Byte?)
            _BFMonthNr = Value
        End Set
    End Property
    Private _BFTermReasonCd As String

    Public Overridable Property BFTermReasonCd() As String
        Get
            Return _BFTermReasonCd
        End Get
        Set(ByVal Value As String)
            _BFTermReasonCd = Value
        End Set
    End Property
    Private _BFPreparationTextbox2 As String

    Public Overridable Property BFPreparationTextbox2() As String
        Get
            Return _BFPreparationTextbox2
        End Get
        Set(ByVal Value As String)
            _BFPreparationTextbox2 = Value
        End Set
    End Property
    Private _BFPCInterestIn As Boolean?

    Public Overridable Property BFPCInterestIn() As Boolean?
        Get
            Return _BFPCInterestIn
        End Get
        Set(ByVal Value As Boolean?)
            _BFPCInterestIn = Value
        End Set
    End Property
    Private _SocialEnvironmentTextbox1 As String

    Public Overridable Property SocialEnvironmentTextbox1() As String
        Get
            Return _SocialEnvironmentTextbox1
        End Get
        Set(ByVal Value As String)
            _SocialEnvironmentTextbox1 = Value
        End Set
    End Property
    ''' <summary>
    ''' The isNew constructor fills this and _ModifyStfpID with freshly generated GUIDs; CloneMe
    ''' copies them unchanged.
    ''' </summary>
    Private _InsertStfpID As Guid

    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As Guid)
            _InsertStfpID = Value
        End Set
    End Property
    Private _InsertDt As Date

    Public Overridable Property InsertDt() As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As Date)
            _InsertDt = Value
        End Set
    End Property
    Private _ModifyStfpID As Guid

    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal Value As Guid)
            _ModifyStfpID = Value
        End Set
    End Property
    Private _ModifyDt As Date

    Public Overridable Property ModifyDt() As Date
        Get
            Return _ModifyDt
        End Get
        Set(ByVal Value As Date)
            _ModifyDt = Value
        End Set
    End Property
    ''' <summary>
    ''' Only this date is read by the delivery-date rules in Validate; a value of Nothing skips all
    ''' of them.
    ''' </summary>
    Private _LastPregnancyEndDt As DateTimeOffset?

    Public Overridable Property LastPregnancyEndDt() As DateTimeOffset?
        Get
            Return _LastPregnancyEndDt
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _LastPregnancyEndDt = Value
        End Set
    End Property
    ''' <summary>
    ''' This and LastPregnancyEndDtDate are not read by any method here; CloneMe copies them.
    ''' </summary>
    Private _LastPregnancyEndDtAsSaved As DateTimeOffset?

    Public Overridable Property LastPregnancyEndDtAsSaved() As DateTimeOffset?
        Get
            Return _LastPregnancyEndDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _LastPregnancyEndDtAsSaved = Value
        End Set
    End Property
    Private _LastPregnancyEndDtDate As Date?

    Public Overridable Property LastPregnancyEndDtDate() As Date?
        Get
            Return _LastPregnancyEndDtDate
        End Get
        Set(ByVal Value As Date?)
            _LastPregnancyEndDtDate = Value
        End Set
    End Property
    Private _ExclusiveBFIn As Boolean?

    Public Overridable Property ExclusiveBFIn() As Boolean?
        Get
            Return _ExclusiveBFIn
        End Get
        Set(ByVal Value As Boolean?)
            _ExclusiveBFIn = Value
        End Set
    End Property
    ''' <summary>
    ''' Without the isNew branch this keeps the default DateTimeOffset value, which equals
    ''' DateTimeOffset.MinValue, the same value an unparseable ShortDate produces.
    ''' </summary>
    Private _RecordedDt As DateTimeOffset

    Public Overridable Property RecordedDt() As DateTimeOffset
        Get
            Return _RecordedDt
        End Get
        Set(ByVal Value As DateTimeOffset)
            _RecordedDt = Value
        End Set
    End Property
    Private _RecordedDtAsSaved As DateTimeOffset

    Public Overridable Property RecordedDtAsSaved() As DateTimeOffset
        Get
            Return _RecordedDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset)
            _RecordedDtAsSaved = Value
        End Set
    End Property
    Private _RecordedDtDate As Date

    Public Overridable Property RecordedDtDate() As Date
        Get
            Return _RecordedDtDate
        End Get
        Set(ByVal Value As Date)
            _RecordedDtDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Validate does not read this flag; the provider rule uses NoHCPIn.
    ''' </summary>
    Private _HealthCareProviderIn As Boolean?

    Public Overridable Property HealthCareProviderIn() As Boolean?
        Get
            Return _HealthCareProviderIn
        End Get
        Set(ByVal Value As Boolean?)
            _HealthCareProviderIn = Value
        End Set
    End Property
    Private _HealthCareProvider As String

    Public Overridable Property HealthCareProvider() As String
        Get
            Return _HealthCareProvider
        End Get
        Set(ByVal Value As String)
            _HealthCareProvider = Value
        End Set
    End Property
    ''' <summary>
    ''' When True, the provider rule accepts a blank HealthCareProvider; when Nothing or False it
    ''' does not.
    ''' </summary>
    Private _NoHCPIn As Boolean?

    Public Overridable Property NoHCPIn() As Boolean?
        Get
            Return _NoHCPIn
        End Get
        Set(ByVal Value As Boolean?)
            _NoHCPIn = Value
        End Set
    End Property
    Private _BFPreparationTextbox3 As String

    Public Overridable Property BFPreparationTextbox3() As String
        Get
            Return _BFPreparationTextbox3
        End Get
        Set(ByVal Value As String)
            _BFPreparationTextbox3 = Value
        End Set
    End Property
    Private _TobaccoUseIn As Boolean?

    Public Overridable Property TobaccoUseIn() As Boolean?
        Get
            Return _TobaccoUseIn
        End Get
        Set(ByVal Value As Boolean?)
            _TobaccoUseIn = Value
        End Set
    End Property

    ''' <summary>
    ''' Created at declaration, so it is never Nothing unless the setter assigns Nothing;
    ''' CheckIfSaveNeeded, RemoveUnchanged and CloneMe iterate it without a null check.
    ''' </summary>
    Private _cPregnantInterviewRiskList As New ClientList(Of cPregnantInterviewRisk)

    Public Overridable Property cPregnantInterviewRiskList() As ClientList(Of cPregnantInterviewRisk)
        Get
            Return _cPregnantInterviewRiskList
        End Get
        Set(ByVal value As ClientList(Of cPregnantInterviewRisk))
            _cPregnantInterviewRiskList = value
        End Set
    End Property
    ''' <summary>
    ''' Any entry here makes CheckIfSaveNeeded return True; RemoveUnchanged discards entries still
    ''' flagged new, and CloneMe does not copy this list.
    ''' </summary>
    Private _cPregnantInterviewRiskDeletedList As New ClientList(Of cPregnantInterviewRisk)

    Public Overridable Property cPregnantInterviewRiskDeletedList() As ClientList(Of cPregnantInterviewRisk)
        Get
            Return _cPregnantInterviewRiskDeletedList
        End Get
        Set(ByVal value As ClientList(Of cPregnantInterviewRisk))
            _cPregnantInterviewRiskDeletedList = value
        End Set
    End Property

#End Region

#Region " Child Check if Save is needed "
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' If the parent itself is new or changed, the answer is already True and the child scan is
        ' skipped.
        Dim x As Boolean = MyBase.isNew OrElse MyBase.isChanged


        If Not x Then
            For Each myCPregnantInterviewRisk As cPregnantInterviewRisk In _cPregnantInterviewRiskList
                ' x is overwritten on each pass, but the loop exits at the first True, so a later
                ' unchanged child cannot reset it. Example: with three unchanged-parent children
                ' where the second needs saving, the scan stops at the second and the result is
                ' True.
                x = myCPregnantInterviewRisk.CheckIfSaveNeeded()
                If x Then Exit For
            Next
        End If


        ' Pending deletions force a save even when the parent and all live children are unchanged.
        x = x OrElse _cPregnantInterviewRiskDeletedList.Count > 0

        Return x
    End Function
#End Region

#Region " Child Remove Unchanged Auxiliary Methods "
    Public Overridable Function RemoveUnchanged() As Boolean
        ' Starts True only when the parent is neither new nor changed; any child that has to stay
        ' turns it False.
        Dim x As Boolean = Not (MyBase.isNew OrElse MyBase.isChanged)


        Dim i As Integer = 0
        Dim myCPregnantInterviewRisk As cPregnantInterviewRisk
        While i <= _cPregnantInterviewRiskList.Count - 1
            ' A removable child is taken out without advancing i, because RemoveAt shifts the next
            ' child into slot i. Example: children A (kept) and B (removable): at i=0 A stays, i
            ' becomes 1 and x False; at i=1 B is removed, the count drops to 1 and the loop ends.
            If _cPregnantInterviewRiskList(i).RemoveUnchanged() Then
                myCPregnantInterviewRisk = _cPregnantInterviewRiskList(i)
                _cPregnantInterviewRiskList.RemoveAt(i)
                ' The child is disposed only after it has been removed from the list.
                myCPregnantInterviewRisk.Dispose()
            Else
                i += 1
                x = False
            End If
        End While
        i = 0
        While i <= _cPregnantInterviewRiskDeletedList.Count - 1
            ' Deleted entries still flagged new are discarded and disposed; any other entry stays
            ' and makes the result False.
            If _cPregnantInterviewRiskDeletedList(i).isNew Then
                myCPregnantInterviewRisk = _cPregnantInterviewRiskDeletedList(i)
                _cPregnantInterviewRiskDeletedList.RemoveAt(i)
                myCPregnantInterviewRisk.Dispose()
            Else
                i += 1
                x = False
            End If
        End While
        ' True only when the parent is unchanged, every live child was removed and the deleted
        ' list was emptied, the same contract this method applies to each child's result.
        Return x
    End Function
#End Region

#Region " Clone "

    Public Overridable Function CloneMe() As cInterviewPregnant
        Dim myClone As cInterviewPregnant = _
                New cInterviewPregnant
        ' Values go through the Overridable property setters, so overrides in a subclass run. Base
        ' state such as the new or changed flags, DefaultValues and the settings made in the isNew
        ' constructor branch is not copied here.
        myClone.ID = _ID
        myClone.Part_ID = _Part_ID
        myClone.HealthMedicalTextbox1 = _HealthMedicalTextbox1
        myClone.FirstPregnancyIn = _FirstPregnancyIn
        myClone.PreviousPregnancyNr = _PreviousPregnancyNr
        myClone.PreviousLiveBirthNr = _PreviousLiveBirthNr
        myClone.Pregnancy20WeekNr = _Pregnancy20WeekNr
        myClone.PregnancyFeelingCd = _PregnancyFeelingCd
        myClone.FeelingNoAnswerCd = _FeelingNoAnswerCd
        myClone.PrenatalCareBeganIn = _PrenatalCareBeganIn
        myClone.CareAfter13WeekIn = _CareAfter13WeekIn
        myClone.MedicalConditionIn = _MedicalConditionIn
        myClone.HealthMedicalTextbox2 = _HealthMedicalTextbox2
        myClone.NutritionPracticesTextbox1 = _NutritionPracticesTextbox1
        myClone.VitaminBeforeCd = _VitaminBeforeCd
        myClone.VitaminNowCd = _VitaminNowCd
        myClone.HerbNowCd = _HerbNowCd
        myClone.NutritionPracticesTextbox2 = _NutritionPracticesTextbox2
        myClone.CigarettesPerDayBeforeNr = _CigarettesPerDayBeforeNr
        myClone.CigarettesPerDayNowNr = _CigarettesPerDayNowNr
        myClone.HouseholdSmokeIn = _HouseholdSmokeIn
        myClone.DrinksPerWeekBeforeNr = _DrinksPerWeekBeforeNr
        myClone.DrinkingNowIn = _DrinkingNowIn
        myClone.DrinksPerWeekNowNr = _DrinksPerWeekNowNr
        myClone.LifeStyleTextbox1 = _LifeStyleTextbox1
        myClone.BFPreparationTextbox1 = _BFPreparationTextbox1
        myClone.BFInterestIn = _BFInterestIn
        myClone.BFPreviousIn = _BFPreviousIn
        myClone.BFMonthNr = _BFMonthNr
        myClone.BFTermReasonCd = _BFTermReasonCd
        myClone.BFPreparationTextbox2 = _BFPreparationTextbox2
        myClone.BFPCInterestIn = _BFPCInterestIn
        myClone.SocialEnvironmentTextbox1 = _SocialEnvironmentTextbox1
        myClone.InsertStfpID = _InsertStfpID
        myClone.InsertDt = _InsertDt
        myClone.ModifyStfpID = _ModifyStfpID
        myClone.ModifyDt = _ModifyDt
        myClone.LastPregnancyEndDt = _LastPregnancyEndDt
        myClone.LastPregnancyEndDtAsSaved = _LastPregnancyEndDtAsSaved
        myClone.LastPregnancyEndDtDate = _LastPregnancyEndDtDate
        myClone.ExclusiveBFIn = _ExclusiveBFIn
        myClone.RecordedDt = _RecordedDt
        myClone.RecordedDtAsSaved = _RecordedDtAsSaved
        myClone.RecordedDtDate = _RecordedDtDate
        myClone.HealthCareProviderIn = _HealthCareProviderIn
        myClone.HealthCareProvider = _HealthCareProvider
        myClone.NoHCPIn = _NoHCPIn
        myClone.BFPreparationTextbox3 = _BFPreparationTextbox3
        myClone.TobaccoUseIn = _TobaccoUseIn
        myClone.LastADD = _lastADD

        ' Each live risk entry is copied through its own CloneMe, so the clone never shares
        ' entries with this object; its deleted list starts empty.
        For Each myCPregnantInterviewRisk As cPregnantInterviewRisk In _cPregnantInterviewRiskList
            myClone.cPregnantInterviewRiskList.Add(myCPregnantInterviewRisk.CloneMe())
        Next


        Return myClone
    End Function

#End Region

End Class
