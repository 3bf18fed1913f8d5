' Holds one participant's interview answers, in a breastfeeding or non-breastfeeding variant,
' along with a child list of risk entries and a list of risks marked for deletion. The constructor
' that takes isNew stamps a new record with identifiers and the current time, and picks the XML
' file and default section from the type code. SetDefaultValues and SetDefaultValuesOnEdit fill
' the inherited DefaultValues collection from the current fields or with Nothing. Validate adds a
' provider check on top of the base rules. CheckIfSaveNeeded and RemoveUnchanged walk both risk
' lists together with the record's own isNew and isChanged flags, and CloneMe copies the answers
' and the live risks into a detached instance.
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

''' <summary>
''' Serializable and self-validating: the Enterprise Library validation runner finds the method
''' marked SelfValidation below and calls it with its results collection.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cInterviewPPBF
    Inherits InterviewEvaluation


#Region "Constructor"

    ''' <summary>
    ''' When isNew is False nothing runs, so every property keeps its default (Guid.Empty, Nothing,
    ''' the zero date) until a caller fills it. The type code must not be Nothing, because
    ''' type.Equals is called on it directly.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal paticipantid As Guid, ByVal type As String)
        If isNew Then
            _ID = System.Guid.NewGuid()
            _Part_ID = paticipantid
            ' DateTime.Now converts implicitly to a DateTimeOffset carrying the machine's local
            ' offset.
            _RecordedDt = DateTime.Now
            ' VB names are case-insensitive, so this is the backing field of RecordedDtDate.
            ' DateTime drops the offset and keeps only the local clock time.
            _recordDtDate = _RecordedDt.DateTime
            ' ShortDate formats RecordedDt, so this must come after RecordedDt is set, or it would
            ' format the default value.
            _recorddate = ShortDate
            _recordid = _ID
            ' The comparison is ordinal and case-sensitive: only "B" picks the breastfeeding
            ' layout, and any other code, "b" included, falls to the non-breastfeeding branch.
            ' Both branches use the same RelationshipName.
            If type.Equals("B") Then
                XMLFileName = "BFInterview.xml"
                DefaultSectionName = "Breastfeeding Support"
                _category = "B"
                RelationshipName = "cPPBFInterviewRiskList"
            Else
                XMLFileName = "NonBFInterview.xml"
                DefaultSectionName = "Health/Medical"
                _category = "N"
                RelationshipName = "cPPBFInterviewRiskList"
            End If
            ' The raw type code is kept as given, so ParticipantTypeCd may differ from _category
            ' when the code is neither "B" nor "N".
            _ParticipantTypeCd = type
            _InsertDt = Date.UtcNow
            _InsertStfpID = System.Guid.NewGuid()
            _ModifyDt = Date.UtcNow
            _ModifyStfpID = System.Guid.NewGuid()
        End If
    End Sub

    ''' <summary>
    ''' Copies the current values into DefaultValues under their property names. It adds and never
    ''' replaces, so each key can be present only once for each call.
    ''' </summary>
    Public Sub SetDefaultValues()
        Me.DefaultValues.Add("ID", _ID)
        Me.DefaultValues.Add("Part_ID", _Part_ID)
        Me.DefaultValues.Add("RecordedDt", _RecordedDt)

        ' health care provider
        Me.DefaultValues.Add("HealthCareProvider", _HealthCareProvider)
        Me.DefaultValues.Add("HealthCareProviderIn", _HealthCareProviderIn)

        ' support this visit around 
        Me.DefaultValues.Add("BFSupportTextbox1", _BFSupportTextbox1)
        Me.DefaultValues.Add("BFSupportTextbox2", _BFSupportTextbox2)
        Me.DefaultValues.Add("BFSupportTextbox3", _BFSupportTextbox3)
        Me.DefaultValues.Add("WorkIn", _WorkIn)
        Me.DefaultValues.Add("BFSupportTextbox4", _BFSupportTextbox4)

        ' medical & health history
        Me.DefaultValues.Add("HealthMedicalTextbox1", _HealthMedicalTextbox1)
        Me.DefaultValues.Add("BFPCInterestIn", _BFPCInterestIn)
        Me.DefaultValues.Add("HealthMedicalTextbox2", _HealthMedicalTextbox2)
        Me.DefaultValues.Add("MedicalConditionIn", _MedicalConditionIn)
        Me.DefaultValues.Add("FirstPregnancyIn", _FirstPregnancyIn)
        Me.DefaultValues.Add("PreviousPregnancyNr", _PreviousPregnancyNr)
        Me.DefaultValues.Add("PreviousLiveBirthNr", _PreviousLiveBirthNr)
        Me.DefaultValues.Add("Pregnancy20WeekNr", _Pregnancy20WeekNr)
        Me.DefaultValues.Add("ComplicationsIn", _ComplicationsIn)
        Me.DefaultValues.Add("HealthMedicalTextbox3", _HealthMedicalTextbox3)

        ' Nutrition and Health Practices
        Me.DefaultValues.Add("NutritionPracticesTextbox1", _NutritionPracticesTextbox1)
        Me.DefaultValues.Add("NutritionPracticesTextbox2", _NutritionPracticesTextbox2)
        Me.DefaultValues.Add("NutritionPracticesTextbox3", _NutritionPracticesTextbox3)
        Me.DefaultValues.Add("NutritionPracticesTextbox4", _NutritionPracticesTextbox4)

        'Lifestyle and psychosocial changes
        Me.DefaultValues.Add("CigarettesPerDayBeforeNr", _CigarettesPerDayBeforeNr)
        Me.DefaultValues.Add("CigarettesPerDayDuringNr", _CigarettesPerDayDuringNr)
        Me.DefaultValues.Add("CigarettesPerDayNowNr", _CigarettesPerDayNowNr)
        Me.DefaultValues.Add("HouseholdSmokeIn", _HouseholdSmokeIn)
        Me.DefaultValues.Add("DrinksPerWeekBeforeNr", _DrinksPerWeekBeforeNr)
        Me.DefaultValues.Add("DrinksPerWeekDuringNr", _DrinksPerWeekDuringNr)
        Me.DefaultValues.Add("DrinkingNowIn", _DrinkingNowIn)
        Me.DefaultValues.Add("DrinksPerWeekNowNr", _DrinksPerWeekNowNr)
        Me.DefaultValues.Add("LifeStyleTextbox1", _LifeStyleTextbox1)
        Me.DefaultValues.Add("SocialEnvironmentTextbox1", _SocialEnvironmentTextbox1)

        Me.DefaultValues.Add("DrinksPerDayNowNr", _DrinksPerDayNowNr)
        Me.DefaultValues.Add("BingeDrinkingIn", _BingeDrinkingIn)
    End Sub

    ''' <summary>
    ''' Adds the same answer keys with Nothing values, keeping only ID, Part_ID and RecordedDt. The
    ''' key set differs from SetDefaultValues: it adds BabyNr, which has no property in this class,
    ''' and has no health care provider keys.
    ''' </summary>
    Public Sub SetDefaultValuesOnEdit()
        Me.DefaultValues.Add("ID", _ID)
        Me.DefaultValues.Add("Part_ID", _Part_ID)
        Me.DefaultValues.Add("RecordedDt", _RecordedDt)

        Me.DefaultValues.Add("BFSupportTextbox1", Nothing)
        Me.DefaultValues.Add("BFSupportTextbox2", Nothing)
        Me.DefaultValues.Add("BFSupportTextbox3", Nothing)
        Me.DefaultValues.Add("WorkIn", Nothing)
        Me.DefaultValues.Add("BFSupportTextbox4", Nothing)

        ' medical & health history
        Me.DefaultValues.Add("HealthMedicalTextbox1", Nothing)
        Me.DefaultValues.Add("BFPCInterestIn", Nothing)
        Me.DefaultValues.Add("HealthMedicalTextbox2", Nothing)
        Me.DefaultValues.Add("MedicalConditionIn", Nothing)
        Me.DefaultValues.Add("FirstPregnancyIn", Nothing)
        Me.DefaultValues.Add("PreviousPregnancyNr", Nothing)
        Me.DefaultValues.Add("PreviousLiveBirthNr", Nothing)
        Me.DefaultValues.Add("Pregnancy20WeekNr", Nothing)
        Me.DefaultValues.Add("ComplicationsIn", Nothing)
        Me.DefaultValues.Add("BabyNr", Nothing)
        Me.DefaultValues.Add("HealthMedicalTextbox3", Nothing)

        ' Nutrition and Health Practices
        Me.DefaultValues.Add("NutritionPracticesTextbox1", Nothing)
        Me.DefaultValues.Add("NutritionPracticesTextbox2", Nothing)
        Me.DefaultValues.Add("NutritionPracticesTextbox3", Nothing)
        Me.DefaultValues.Add("NutritionPracticesTextbox4", Nothing)

        'Lifestyle and psychosocial changes
        Me.DefaultValues.Add("CigarettesPerDayBeforeNr", Nothing)
        Me.DefaultValues.Add("CigarettesPerDayDuringNr", Nothing)
        Me.DefaultValues.Add("CigarettesPerDayNowNr", Nothing)
        Me.DefaultValues.Add("HouseholdSmokeIn", Nothing)
        Me.DefaultValues.Add("DrinksPerWeekBeforeNr", Nothing)
        Me.DefaultValues.Add("DrinksPerWeekDuringNr", Nothing)
        Me.DefaultValues.Add("DrinkingNowIn", Nothing)
        Me.DefaultValues.Add("DrinksPerDayNowNr", Nothing)
        Me.DefaultValues.Add("DrinksPerWeekNowNr", Nothing)
        Me.DefaultValues.Add("BingeDrinkingIn", Nothing)
        Me.DefaultValues.Add("LifeStyleTextbox1", Nothing)
        Me.DefaultValues.Add("SocialEnvironmentTextbox1", Nothing)
    End Sub

    ''' <summary>
    ''' Round-trips RecordedDt as text. The "/" in the pattern is the current culture's date
    ''' separator, so in a culture that uses "-" the getter gives month-day-year with dashes, and
    ''' the setter's exact parse, using the same culture, still accepts it.
    ''' </summary>
    Public Property ShortDate() As String
        Get
            Return RecordedDt.ToString("MM/dd/yyyy")
        End Get
        Set(ByVal Value As String)
            ' The getter's month-first text is read in that order, other text by the current
            ' culture. Text that does not parse sets RecordedDt to DateTimeOffset.MinValue instead
            ' of throwing.
            Dim dt As Date
            If Date.TryParseExact(Value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, dt) OrElse Date.TryParse(Value, dt) Then
                ' A parsed Date normally has an unspecified kind. Assigning it to the
                ' DateTimeOffset property treats it as local time and attaches the local offset.
                RecordedDt = dt
            Else
                RecordedDt = DateTimeOffset.MinValue
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same test as CheckIfSaveNeeded, so it also counts changes in the risk lists, not
    ''' only this record's own flag.
    ''' </summary>
    Public Overrides Function CheckIfChanged() As Boolean
        Return CheckIfSaveNeeded()
    End Function

    ''' <summary>
    ''' Base rules run first, so their results stay in the collection even when the provider check
    ''' below returns early.
    ''' </summary>
    <SelfValidation()> _
    Public Overrides Sub Validate(ByVal results As ValidationResults)
        MyBase.Validate(results)

        If String.IsNullOrWhiteSpace(_HealthCareProvider) Then
            ' Only an explicit True waives the provider. Nothing and False both fall through to
            ' the error, so a blank provider with NoHCPIn left unset gives one result with code
            ' "9001".
            If _NoHCPIn.HasValue Then
                If _NoHCPIn.Value Then
                    Return
                End If
            End If
            Dim collFields As New List(Of String)()
            collFields.Add("Health Care Provider")
            results.AddResult(New WICValidationResult(collFields, "9001", Me, "Health Care Provider", Nothing, Nothing))
        End If
    End Sub

#End Region

#Region "constructors"

    ''' <summary>
    ''' Leaves everything at its defaults apart from the two risk lists, which their property
    ''' initializers create in either constructor. CloneMe relies on this.
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

#Region "Enumerated Lookups"

#End Region

#Region "Properties"
    Public Overridable Property ID() As Guid

    Public Overridable Property Part_ID() As Guid


    Public Overridable Property BFSupportTextbox1() As String

    Public Overridable Property BFSupportTextbox2() As String

    Public Overridable Property BFSupportTextbox3() As String

    Public Overridable Property WorkIn() As System.Nullable(Of Boolean)


    Public Overridable Property BFSupportTextbox4() As String


    Public Overridable Property HealthMedicalTextbox1() As String


    Public Overridable Property BFPCInterestIn() As System.Nullable(Of Boolean)

    Public Overridable Property HealthMedicalTextbox2() As String

    Public Overridable Property MedicalConditionIn() As System.Nullable(Of Boolean)

    Public Overridable Property FirstPregnancyIn() As System.Nullable(Of Boolean)

    ''' <summary>
    ''' Byte counts hold 0 to 255. Nothing means unanswered, which is kept apart from zero.
    ''' </summary>
    Public Overridable Property PreviousPregnancyNr() As System.Nullable(Of Byte)

    Public Overridable Property PreviousLiveBirthNr() As System.Nullable(Of Byte)

    Public Overridable Property Pregnancy20WeekNr() As System.Nullable(Of Byte)

    Public Overridable Property ComplicationsIn() As System.Nullable(Of Boolean)

    Public Overridable Property HealthMedicalTextbox3() As String


    Public Overridable Property NutritionPracticesTextbox1() As String


    Public Overridable Property NutritionPracticesTextbox2() As String


    Public Overridable Property NutritionPracticesTextbox3() As String


    Public Overridable Property NutritionPracticesTextbox4() As String

    Public Overridable Property CigarettesPerDayBeforeNr() As System.Nullable(Of Byte)

    Public Overridable Property CigarettesPerDayDuringNr() As System.Nullable(Of Byte)

    Public Overridable Property CigarettesPerDayNowNr() As System.Nullable(Of Byte)

    Public Overridable Property HouseholdSmokeIn() As System.Nullable(Of Boolean)

    Public Overridable Property DrinksPerWeekBeforeNr() As System.Nullable(Of Byte)

    Public Overridable Property DrinksPerWeekDuringNr() As System.Nullable(Of Byte)

    Public Overridable Property DrinkingNowIn() As System.Nullable(Of Boolean)

    Public Overridable Property DrinksPerWeekNowNr() As System.Nullable(Of Byte)

    Public Overridable Property LifeStyleTextbox1() As String


    Public Overridable Property SocialEnvironmentTextbox1() As String

    Public Overridable Property InsertStfpID() As Guid

    Public Overridable Property InsertDt() As Date

    Public Overridable Property ModifyStfpID() As Guid

    Public Overridable Property ModifyDt() As Date
    Public Overridable Property ParticipantTypeCd() As String

    ''' <summary>
    ''' The constructor fills RecordedDt, and ShortDate reads and writes it. RecordedDtAsSaved is
    ''' only copied here and never compared.
    ''' </summary>
    Public Overridable Property RecordedDt() As DateTimeOffset

    Public Overridable Property RecordedDtAsSaved() As DateTimeOffset

    Public Overridable Property RecordedDtDate() As Date
    Public Overridable Property HealthCareProviderIn() As System.Nullable(Of Boolean)

    Public Overridable Property HealthCareProvider() As String

    ''' <summary>
    ''' Read only by Validate, where True waives the required health care provider.
    ''' </summary>
    Public Overridable Property NoHCPIn() As System.Nullable(Of Boolean)

    Public Overridable Property DrinksPerDayNowNr() As System.Nullable(Of Byte)

    Public Overridable Property BingeDrinkingIn() As System.Nullable(Of Boolean)

    Public Overridable Property TobaccoUseIn() As System.Nullable(Of Boolean)

    ''' <summary>
    ''' Both lists are created inline, so they are never Nothing after either constructor. Code that
    ''' removes a risk is expected to move it to the deleted list so that a save still happens.
    ''' </summary>
    Public Overridable Property cPPBFInterviewRiskList() As ClientList(Of cPPBFInterviewRisk) = New ClientList(Of cPPBFInterviewRisk)()
    Public Overridable Property cPPBFInterviewRiskDeletedList() As ClientList(Of cPPBFInterviewRisk) = New ClientList(Of cPPBFInterviewRisk)()
#End Region

#Region "Methods"

    ''' <summary>
    ''' True when this record is new or changed, when any live risk reports a save is needed, or
    ''' when the deleted list holds any entry. With both lists empty, only the record's own flags
    ''' decide.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        Dim doSave = isNew OrElse isChanged

        If Not doSave Then
            ' Children are checked only when the record itself is clean, and the loop stops at the
            ' first child that needs saving.
            For Each crec In _cPPBFInterviewRiskList
                doSave = crec.CheckIfSaveNeeded()
                If doSave Then
                    Exit For
                End If
            Next
        End If

        ' Pending deletions force a save even when every live record is unchanged.
        doSave = doSave OrElse _cPPBFInterviewRiskDeletedList.Count > 0


        Return doSave
    End Function


    ''' <summary>
    ''' Prunes the risk lists and returns True only when the record itself is unchanged and no risk
    ''' entry survives in either list.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        Dim del = Not (isNew OrElse isChanged)

        Dim i = 0

        While i <= _cPPBFInterviewRiskList.Count - 1
            ' The index does not advance after a removal, because the next item shifts into slot
            ' i. Example with three risks where only the second is kept: i=0 removes the first,
            ' i=0 keeps the former second and moves to 1, i=1 removes the former third, leaving
            ' one entry and del False.
            If _cPPBFInterviewRiskList(i).RemoveUnchanged() Then
                Dim temp = _cPPBFInterviewRiskList(i)
                _cPPBFInterviewRiskList.RemoveAt(i)
                temp.Dispose()
            Else
                i = i + 1
                del = False
            End If
        End While

        i = 0

        ' Deleted entries still flagged new are dropped and disposed. Any other deleted entry
        ' stays and stops the record from counting as removable.
        While i <= _cPPBFInterviewRiskDeletedList.Count - 1
            If _cPPBFInterviewRiskDeletedList(i).isNew Then
                Dim temp = _cPPBFInterviewRiskDeletedList(i)
                _cPPBFInterviewRiskDeletedList.RemoveAt(i)
                temp.Dispose()
            Else
                i = i + 1
                del = False
            End If
        End While

        Return del
    End Function

    ''' <summary>
    ''' Builds a detached copy through the parameterless constructor, so XMLFileName,
    ''' DefaultSectionName, DefaultValues and other state set by the isNew constructor are not
    ''' carried over.
    ''' </summary>
    Public Overridable Function CloneMe() As cInterviewPPBF
        Dim cmp As New cInterviewPPBF()

        ' The clone keeps the same ID and Part_ID, so it names the same stored record rather than
        ' a new one.
        cmp.ID = _ID
        cmp.Part_ID = _Part_ID
        cmp.BFSupportTextbox1 = _BFSupportTextbox1
        cmp.BFSupportTextbox2 = _BFSupportTextbox2
        cmp.BFSupportTextbox3 = _BFSupportTextbox3
        cmp.WorkIn = _WorkIn
        cmp.BFSupportTextbox4 = _BFSupportTextbox4
        cmp.HealthMedicalTextbox1 = _HealthMedicalTextbox1
        cmp.BFPCInterestIn = _BFPCInterestIn
        cmp.HealthMedicalTextbox2 = _HealthMedicalTextbox2
        cmp.MedicalConditionIn = _MedicalConditionIn
        cmp.FirstPregnancyIn = _FirstPregnancyIn
        cmp.PreviousPregnancyNr = _PreviousPregnancyNr
        cmp.PreviousLiveBirthNr = _PreviousLiveBirthNr
        cmp.Pregnancy20WeekNr = _Pregnancy20WeekNr
        cmp.ComplicationsIn = _ComplicationsIn
        cmp.HealthMedicalTextbox3 = _HealthMedicalTextbox3
        cmp.NutritionPracticesTextbox1 = _NutritionPracticesTextbox1
        cmp.NutritionPracticesTextbox2 = _NutritionPracticesTextbox2
        cmp.NutritionPracticesTextbox3 = _NutritionPracticesTextbox3
        cmp.NutritionPracticesTextbox4 = _NutritionPracticesTextbox4
        cmp.CigarettesPerDayBeforeNr = _CigarettesPerDayBeforeNr
        cmp.CigarettesPerDayDuringNr = _CigarettesPerDayDuringNr
        cmp.CigarettesPerDayNowNr = _CigarettesPerDayNowNr
        cmp.HouseholdSmokeIn = _HouseholdSmokeIn
        cmp.DrinksPerWeekBeforeNr = _DrinksPerWeekBeforeNr
        cmp.DrinksPerWeekDuringNr = _DrinksPerWeekDuringNr
        cmp.DrinkingNowIn = _DrinkingNowIn
        cmp.DrinksPerWeekNowNr = _DrinksPerWeekNowNr
        cmp.LifeStyleTextbox1 = _LifeStyleTextbox1
        cmp.SocialEnvironmentTextbox1 = _SocialEnvironmentTextbox1
        cmp.InsertStfpID = _InsertStfpID
        cmp.InsertDt = _InsertDt
        cmp.ModifyStfpID = _ModifyStfpID
        cmp.ModifyDt = _ModifyDt
        cmp.ParticipantTypeCd = _ParticipantTypeCd
        cmp.RecordedDt = _RecordedDt
        cmp.RecordedDtAsSaved = _RecordedDtAsSaved
        cmp.RecordedDtDate = _RecordedDtDate
        cmp.HealthCareProviderIn = _HealthCareProviderIn
        cmp.HealthCareProvider = _HealthCareProvider
        cmp.NoHCPIn = _NoHCPIn
        cmp.DrinksPerDayNowNr = _DrinksPerDayNowNr
        cmp.BingeDrinkingIn = _BingeDrinkingIn
        cmp.TobaccoUseIn = _TobaccoUseIn
        ' Each live risk is copied through its own CloneMe. The deleted-risk list is not copied,
        ' so the clone starts with an empty one.
        For Each li In _cPPBFInterviewRiskList
            cmp.cPPBFInterviewRiskList.Add(li.CloneMe())
        Next

        Return cmp
    End Function

#End Region

End Class
