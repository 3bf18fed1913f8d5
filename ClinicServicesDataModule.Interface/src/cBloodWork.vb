' Holds one participant's blood work record and checks it. The entity region stores the raw
' fields. The business-logic region adds derived and linked properties on top of them and feeds
' Enterprise Library self-validation. Range limits and the deferral period come from system
' parameters, which are fetched lazily through one cached SystemParameterService and kept per
' instance. Several wrapper properties change other fields when set: clearing blood taken wipes
' the collection date and deferral, marking results deferred nulls both readings, and a non-YES
' lead-test answer nulls the lead level. Validate reads the stored fields and the limits and adds
' a coded WICValidationResult for each rule that fails.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.SystemParameterController.Services
Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities

''' <summary>
''' HasSelfValidation tells the Enterprise Library validation block to look for methods marked
''' SelfValidation, so Validate below runs whenever this type is validated through that block.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cBloodWork
    Inherits cWICBusinessObject
#Region " Business Logic "

    ''' <summary>
    ''' Set by the HemoglobinValue and HematocritValue setters, these flags reflect only the most
    ''' recent assignment through those setters, not the whole history since load.
    ''' </summary>
    Private _HematocritChanged As Boolean
    Private _HemoglobinChanged As Boolean
    ''' <summary>
    ''' Backing value for SmokerIn; its getter may switch this to True on read when a packs-per-day
    ''' code is present on an unchanged record.
    ''' </summary>
    Private _smokeIn As Boolean
    ''' <summary>
    ''' Written by the RemainingDays setter and by DeferredIn; the RemainingDays getter computes its
    ''' result afresh rather than reading this field.
    ''' </summary>
    Private _remainingDays As String

    ''' <summary>
    ''' Each parameter is loaded on first use by its matching Min, Max or deferral property and
    ''' reused for the life of this instance; the Min and Max of one pair share a single cached
    ''' parameter.
    ''' </summary>
    Private _BloodLeadLevelError As cSystemParameter
    Private _BloodWorkDaysDeferral As cSystemParameter
    Private _BloodHemoglobinWarning As cSystemParameter
    Private _BloodHemoglobinError As cSystemParameter
    Private _BloodHematocritWarning As cSystemParameter
    Private _BloodHematocritError As cSystemParameter
    ''' <summary>
    ''' Created lazily by the SystemParameterService property and shared by every parameter lookup.
    ''' </summary>
    Private _sysParamsService As SystemParameterService


#Region "Validation"
    <SelfValidation()> _
    Public Sub Validate(ByVal results As Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults)

        'Per WIC_EligibilityModule : Rules -> Bloodwork_Rules
        'Bloodwork_ErrorCheck-Rule1
        If _BloodWorkTakenIn Then

            'RULE 9001 : Blood Work Date Required
            If Not _CollectionDt.HasValue Then
                ' A missing date yields only this required-field result; the future-date check
                ' sits in the Else branch because there is no value to compare.
                Dim errorFields As New List(Of String)
                errorFields.Add("Blood Work Date")
                results.AddResult(New WICValidationResult(errorFields, "9001", Me, "Blood", Nothing, Nothing))
            Else

                ' Both sides are reduced to their calendar date, so any time later today passes,
                ' while a collection date of tomorrow at 00:01 fails with 9059. The
                ' DateTimeOffset's own date is used, with no conversion to local time.
                If _CollectionDt.Value.Date > Date.Now.Date Then
                    'Add Blood Work Date Can Not Be After Today's Date error
                    Dim errorFields As New List(Of String)
                    errorFields.Add("Blood Work Date")
                    errorFields.Add("Today's Date")
                    results.AddResult(New WICValidationResult(errorFields, "9059", Me, "Blood", Nothing, Nothing))
                End If
            End If

            If _Hemoglobin.HasValue Then
                ' The limits are nullable, so each comparison yields Nothing when its bound is
                ' missing; Nothing OrElse False stays Nothing, and the If treats that as False.
                ' With illustrative bounds of 9 and 20, a reading of 8.5 raises the error and 20
                ' does not; with only a max set, only the upper bound is checked, and with neither
                ' set no error is raised.
                Dim errorHemoglobin As Nullable(Of Boolean) = _Hemoglobin.Value > BloodHemoglobinErrorMax OrElse _Hemoglobin.Value < BloodHemoglobinErrorMin
                If errorHemoglobin Then

                    'Add The Fatal Error (hemoglobin)
                    Dim errorFields As New List(Of String)
                    errorFields.Add("Hemoglobin")
                    ' The limits travel as message text; a missing bound becomes an empty string,
                    ' because Nullable.ToString returns empty when there is no value.
                    errorFields.Add(BloodHemoglobinErrorMin.ToString)
                    errorFields.Add(BloodHemoglobinErrorMax.ToString)
                    results.AddResult(New WICValidationResult(errorFields, "9013", Me, "Blood", Nothing, Nothing))

                End If
            End If

            ' Checked separately from hemoglobin, so one pass can report two 9013 results that
            ' differ only in their first field.
            If _Hematocrit.HasValue Then
                Dim errorHematocrit As Nullable(Of Boolean) = _Hematocrit.Value > BloodHematocritErrorMax OrElse _Hematocrit.Value < BloodHematocritErrorMin
                If errorHematocrit Then

                    'Add The Fatal Error (Hematocrit)
                    Dim errorFields As New List(Of String)

                    errorFields.Add("Hematocrit")
                    errorFields.Add(BloodHematocritErrorMin.ToString)
                    errorFields.Add(BloodHematocritErrorMax.ToString)
                    results.AddResult(New WICValidationResult(errorFields, "9013", Me, "Blood", Nothing, Nothing))
                End If
            End If

        End If

        ' Lead level sits outside the BloodWorkTakenIn block, so it is range-checked even when
        ' blood work is marked as not taken. It uses the same nullable-bound logic as hemoglobin.
        If _LeadLevel.HasValue Then
            Dim errorLeadLevel As Nullable(Of Boolean) = _LeadLevel.Value > BloodLeadLevelErrorMax OrElse _LeadLevel.Value < BloodLeadLevelErrorMin
            If errorLeadLevel Then

                'Add The Error (LeadLevel)
                Dim errorFields As New List(Of String)

                errorFields.Add("Lead Level")
                errorFields.Add(BloodLeadLevelErrorMin.ToString)
                errorFields.Add(BloodLeadLevelErrorMax.ToString)
                results.AddResult(New WICValidationResult(errorFields, "9013", Me, "Blood", Nothing, Nothing))
            End If
        End If

        'Per WIC_EligibilityModule : Rules -> Bloodwork_Rules
        'Bloodwork_ErrorCheck-Rule20
        If SmokerIn AndAlso String.IsNullOrEmpty(_PacksPerDayCd) Then
            Dim errorFields As New List(Of String)
            errorFields.Add("Packs/Day")
            results.AddResult(New WICValidationResult(errorFields, "9001", Me, "Blood", Nothing, Nothing))
        End If

        'Per WIC_EligibilityModule : Rules -> Bloodwork_Rules
        'Bloodwork_ErrorCheck-Rule24
        'NOTE: If the user has this as false (ie not detected by database), but has in the past
        'recorded that they don't know, and then goes back and fills in the hematocrit or hemoglobin
        'then that will mark them as IsChanged, and not IsNew.  This does not allow us to clear out
        'the bad record.
        If Not _Hemoglobin.HasValue And Not _Hematocrit.HasValue And
            String.IsNullOrEmpty(_NoTestPerformedCd) And
            String.IsNullOrEmpty(_LeadTestinLastYearCd) And
            String.IsNullOrEmpty(_LeadLevelHighCd) And
            Not _LeadLevel.HasValue And
            Not _DeferredResultsIn Then
            ' Reached only when there is no reading, no reason code, no lead answer, no lead level
            ' and no deferral; any one of them suppresses the error. Codes are tested with
            ' IsNullOrEmpty, so whitespace-only text counts as an answer.
            Dim errorFields As New List(Of String)
            ' A single field entry names every alternative, so the message lists them together.
            errorFields.Add("Hemoglobin or Hematocrit or No Test Performed Reason or Tested For Lead In The Last Year or Lead Level 10 or Higher or Results Deferred")
            results.AddResult(New WICValidationResult(errorFields, "9001", Me, "Blood", Nothing, Nothing))
        End If
    End Sub
#End Region
    'Set the blood tests taken to true and default collection dt to Now
    Public Sub New(ByVal PartID As Guid, ByVal Altitude As String, ByVal staffpersonid As Guid)
        ' New records get a fresh ID and start with blood taken, so the date-required rule applies
        ' immediately.
        MyBase.New()
        _ID = System.Guid.NewGuid
        _Part_ID = PartID
        _AltitudeCd = Altitude
        _BloodWorkTakenIn = True
        ' String codes start empty rather than Nothing, so code comparisons and IsNullOrEmpty
        ' checks see empty text on a new record.
        _LeadLevelHighCd = String.Empty
        _LeadTestinLastYearCd = String.Empty
        _NoTestPerformedCd = String.Empty
        _PacksPerDayCd = String.Empty
        ' RecordedDt and CollectionDt take local time including the clock time, while InsertDt is
        ' stored in UTC.
        _RecordedDt = Date.Now
        _CollectionDt = Date.Now
        _InsertStfpID = staffpersonid
        _InsertDt = Date.UtcNow

    End Sub

    'Map BWIC Blood record from EBD<->RecordedDt. add a shortloate if needed
    Public Property ShortDate As String
        Get
            ' In both this format and the exact parse below, the slash stands for the current
            ' culture's date separator, so text produced here parses back.
            Return RecordedDt.ToString("MM/dd/yyyy")
        End Get
        Set(ByVal value As String)
            ' If the exact MM/dd/yyyy pattern fails, a general parse in the current culture is
            ' tried, so other recognisable date text is also accepted.
            Dim t As Date
            ' A successful parse keeps only the date part. Text that cannot be parsed sets
            ' RecordedDt to DateTimeOffset.MinValue instead of leaving the old value in place.
            If Date.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, t) OrElse Date.TryParse(value, t) Then
                RecordedDt = t.Date
            Else
                RecordedDt = DateTimeOffset.MinValue
            End If
        End Set
    End Property
    Public Property SmokerIn As Boolean
        Get
            ' For a record not marked changed, a stored packs code implies smoker, so a loaded
            ' record reads as a smoker without the flag ever being set. Once the record is
            ' changed, the stored flag alone decides.
            If Not isChanged AndAlso Not String.IsNullOrEmpty(PacksPerDayCd) Then
                _smokeIn = True
            End If
            Return _smokeIn
        End Get
        Set(ByVal value As Boolean)
            _smokeIn = value

            ' Turning smoking off clears the packs code, which also stops the getter from
            ' switching the flag back on for an unchanged record.
            If Not value Then
                PacksPerDayCd = String.Empty
            End If
        End Set
    End Property
    Public ReadOnly Property ClinicAltitude As String
        Get
            Dim ret As String = String.Empty
            If Not String.IsNullOrEmpty(_AltitudeCd) Then
                ' A new CodeService is created on every read; with no altitude code, the lookup is
                ' skipped and an empty string is returned.
                Dim srv As New CodeController.Services.CodeService
                ret = srv.GetCodeDescription(26, _AltitudeCd)
            End If
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' True when the record reports a lead level of 10 or higher (LeadLevelHighCd answered YES).
    ''' </summary>
    Public ReadOnly Property HasRisk As Boolean
        Get
            ' Ignores case and surrounding spaces, so " yes " counts; Nothing and empty text both
            ' give False.
            Return _LeadLevelHighCd IsNot Nothing AndAlso _LeadLevelHighCd.Trim.ToUpper = "YES"
        End Get
    End Property

    ''' <summary>
    ''' True when blood was collected on or after afterDate (by day) and a hemoglobin or
    ''' hematocrit value was recorded.
    ''' </summary>
    Public Function BloodWorkValuesAfter(ByVal afterDate As Date) As Boolean
        ' Returns False when no collection date is stored, even if readings exist.
        Return _CollectionDt.HasValue AndAlso _CollectionDt.Value.Date >= afterDate.Date AndAlso (_Hemoglobin.HasValue OrElse _Hematocrit.HasValue)
    End Function

    Public Property NotBloodWorkTakenIn As Boolean
        Get
            ' Reads and writes BloodWorkTakenIn directly, so setting this does not run
            ' BloodTakenIn's clearing and defaulting steps.
            Return Not BloodWorkTakenIn
        End Get
        Set(ByVal value As Boolean)
            BloodWorkTakenIn = Not value
        End Set
    End Property

    Public Overridable Property HemoglobinValue As Nullable(Of Decimal)
        Get
            If _Hemoglobin.HasValue Then
                ' Only the returned value is rounded, to two places with banker's rounding: 12.345
                ' gives 12.34 and 12.355 gives 12.36. The stored value keeps full precision.
                Return Decimal.Round(_Hemoglobin.Value, 2)
            Else
                Return _Hemoglobin
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            ' The flag is recomputed on every set. It becomes True when presence changes or the
            ' values differ, and False otherwise, so assigning the same value twice leaves it
            ' False. Decimal equality ignores trailing zeros, so 12.5 replacing 12.50 is not a
            ' change.
            _HemoglobinChanged = False
            If (value.HasValue And Not _Hemoglobin.HasValue) Or (Not value.HasValue And _Hemoglobin.HasValue) Then
                _HemoglobinChanged = True
            End If
            If value.HasValue And _Hemoglobin.HasValue Then
                If Not value.Value = _Hemoglobin.Value Then
                    _HemoglobinChanged = True
                End If
            End If
            _Hemoglobin = value
        End Set
    End Property

    ''' <summary>
    ''' Callers can reset this directly; the plain Hemoglobin property writes the field without
    ''' touching this flag.
    ''' </summary>
    Public Property HemoglobinChanged As Boolean
        Get
            Return _HemoglobinChanged
        End Get
        Set(ByVal value As Boolean)
            _HemoglobinChanged = value
        End Set
    End Property

    Public Overridable Property HematocritValue As Nullable(Of Decimal)
        Get
            If _Hematocrit.HasValue Then
                Return Decimal.Round(_Hematocrit.Value, 2)
            Else
                Return _Hematocrit
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            ' Same change rule as HemoglobinValue: Nothing to 40 or 40 to 41 sets the flag, while
            ' 40 to 40.0 leaves it False.
            _HematocritChanged = False
            If (value.HasValue And Not _Hematocrit.HasValue) Or (Not value.HasValue And _Hematocrit.HasValue) Then
                _HematocritChanged = True
            End If
            If value.HasValue And _Hematocrit.HasValue Then
                If Not value.Value = _Hematocrit.Value Then
                    _HematocritChanged = True
                End If
            End If
            _Hematocrit = value
        End Set
    End Property
    Public Property HematocritChanged As Boolean
        Get
            Return _HematocritChanged
        End Get
        Set(ByVal value As Boolean)
            _HematocritChanged = value
        End Set
    End Property
    Public Property DeferredIn As Boolean
        Get
            ' Alias of DeferredResultsIn whose setter adds side effects.
            Return DeferredResultsIn
        End Get
        Set(ByVal value As Boolean)
            DeferredResultsIn = value
            ' Deferring wipes both readings through the Value setters, so their change flags
            ' become True if a reading was present. Setting False leaves the readings and the
            ' remaining-days text alone.
            If value Then
                Me.HemoglobinValue = Nothing
                Me.HematocritValue = Nothing
                ' The stored text is written, but the RemainingDays getter recomputes from the
                ' current state each time it is read.
                RemainingDays = GetRemainingDays()
            End If
        End Set
    End Property
    'Map BWIC Blood record from EBD<->specimencollectiondt. 
    Public Property BloodTakenIn As Boolean
        Get
            Return BloodWorkTakenIn
        End Get
        Set(ByVal value As Boolean)

            BloodWorkTakenIn = value
            ' Marking blood not taken clears the date and drops deferral; because DeferredIn is
            ' set to False, the readings are not cleared here.
            If Not value Then
                CollectionDt = Nothing
                Me.DeferredIn = False
            Else
                ' Taking blood removes any no-test reason. An existing collection date is kept;
                ' otherwise today's date at midnight is used.
                NoTestPerformedCd = String.Empty
                If Not CollectionDt.HasValue Then

                    CollectionDt = Date.Now.Date
                End If
            End If
        End Set
    End Property
    Public Property LeadTestLastYearCd As String
        Get
            Return LeadTestinLastYearCd
        End Get
        Set(ByVal value As String)
            LeadTestinLastYearCd = value
            ' Compared after trimming and upper-casing, so only a YES answer keeps the lead level;
            ' empty text, NO or anything else clears it. The value must not be Nothing, because it
            ' is trimmed.
            If LeadTestinLastYearCd.Trim.ToUpper <> "YES" Then
                LeadLevel = Nothing
            End If
        End Set
    End Property
    Public Property RemainingDays() As String
        Get
            Return GetRemainingDays()
        End Get
        Set(ByVal value As String)
            _remainingDays = value
        End Set
    End Property
    ''' <summary>
    ''' Returns empty text unless results are deferred and a deferral period is configured. Elapsed
    ''' days count calendar days from RecordedDt's date to today. With a 30-day deferral recorded 12
    ''' days ago the result is "18"; once more than 30 days have passed, it stays at "0".
    ''' </summary>
    Private Function GetRemainingDays() As String
        Dim rm As String = String.Empty
        If DeferredIn Then
            ' A RecordedDt left at MinValue by ShortDate gives a very large elapsed count, so the
            ' result is "0".
            Dim daysElapsed As Integer = DateDiff(DateInterval.Day, RecordedDt.Date, Date.Now.Date)
            If (BloodWorkDaysDeferral.HasValue) Then

                Dim remainingnumberofdays = BloodWorkDaysDeferral.Value - daysElapsed
                If remainingnumberofdays >= 0 Then
                    rm = remainingnumberofdays.ToString()
                Else
                    rm = "0"
                End If

            End If
        End If
        Return rm
    End Function
    Private ReadOnly Property SystemParameterService() As SystemParameterService
        Get
            If _sysParamsService Is Nothing Then
                _sysParamsService = New SystemParameterService
            End If
            Return _sysParamsService
        End Get
    End Property

    Public ReadOnly Property BloodLeadLevelErrorMin() As Nullable(Of Decimal)
        Get
            ' The parameter is loaded once, and later reads of either bound reuse it. PairMin or
            ' PairMax may be Nothing, which Validate treats as no bound on that side.
            If _BloodLeadLevelError Is Nothing Then _BloodLeadLevelError = SystemParameterService.GetSystemParameter("ClinicServices.BloodLeadLevelError")
            Return _BloodLeadLevelError.PairMin
        End Get
    End Property
    Public ReadOnly Property BloodLeadLevelErrorMax() As Nullable(Of Decimal)
        Get
            If _BloodLeadLevelError Is Nothing Then _BloodLeadLevelError = SystemParameterService.GetSystemParameter("ClinicServices.BloodLeadLevelError")
            Return _BloodLeadLevelError.PairMax
        End Get
    End Property

    Public ReadOnly Property BloodWorkDaysDeferral() As Nullable(Of Integer)
        Get
            ' IntegerValue may be Nothing, in which case GetRemainingDays returns empty text.
            If _BloodWorkDaysDeferral Is Nothing Then _BloodWorkDaysDeferral = SystemParameterService.GetSystemParameter("ClinicServices.BloodWorkDaysDeferral")
            Return _BloodWorkDaysDeferral.IntegerValue
        End Get
    End Property

    ''' <summary>
    ''' Loaded and cached like the error bounds, but from its own parameter.
    ''' </summary>
    Public ReadOnly Property BloodHemoglobinWarningMin() As Nullable(Of Decimal)
        Get
            If _BloodHemoglobinWarning Is Nothing Then _BloodHemoglobinWarning = SystemParameterService.GetSystemParameter("ClinicServices.BloodHemoglobinWarning")
            Return _BloodHemoglobinWarning.PairMin
        End Get
    End Property
    Public ReadOnly Property BloodHemoglobinWarningMax() As Nullable(Of Decimal)
        Get
            If _BloodHemoglobinWarning Is Nothing Then _BloodHemoglobinWarning = SystemParameterService.GetSystemParameter("ClinicServices.BloodHemoglobinWarning")
            Return _BloodHemoglobinWarning.PairMax
        End Get
    End Property

    ''' <summary>
    ''' Lower and upper limits used by Validate for the hemoglobin range result.
    ''' </summary>
    Public ReadOnly Property BloodHemoglobinErrorMin() As Nullable(Of Decimal)
        Get
            If _BloodHemoglobinError Is Nothing Then _BloodHemoglobinError = SystemParameterService.GetSystemParameter("ClinicServices.BloodHemoglobinError")
            Return _BloodHemoglobinError.PairMin
        End Get
    End Property
    Public ReadOnly Property BloodHemoglobinErrorMax() As Nullable(Of Decimal)
        Get
            If _BloodHemoglobinError Is Nothing Then _BloodHemoglobinError = SystemParameterService.GetSystemParameter("ClinicServices.BloodHemoglobinError")
            Return _BloodHemoglobinError.PairMax
        End Get
    End Property
    Public ReadOnly Property BloodHematocritWarningMin() As Nullable(Of Decimal)
        Get
            If _BloodHematocritWarning Is Nothing Then _BloodHematocritWarning = SystemParameterService.GetSystemParameter("ClinicServices.BloodHematocritWarning")
            Return _BloodHematocritWarning.PairMin
        End Get
    End Property
    Public ReadOnly Property BloodHematocritWarningMax() As Nullable(Of Decimal)
        Get
            If _BloodHematocritWarning Is Nothing Then _BloodHematocritWarning = SystemParameterService.GetSystemParameter("ClinicServices.BloodHematocritWarning")
            Return _BloodHematocritWarning.PairMax
        End Get
    End Property
    ''' <summary>
    ''' Lower and upper limits used by Validate for the hematocrit range result.
    ''' </summary>
    Public ReadOnly Property BloodHematocritErrorMin() As Nullable(Of Decimal)
        Get
            If _BloodHematocritError Is Nothing Then _BloodHematocritError = SystemParameterService.GetSystemParameter("ClinicServices.BloodHematocritError")
            Return _BloodHematocritError.PairMin
        End Get
    End Property
    Public ReadOnly Property BloodHematocritErrorMax() As Nullable(Of Decimal)
        Get
            If _BloodHematocritError Is Nothing Then _BloodHematocritError = SystemParameterService.GetSystemParameter("ClinicServices.BloodHematocritError")
            Return _BloodHematocritError.PairMax
        End Get
    End Property
#End Region

#Region " Entity "

    ''' <summary>
    ''' Plain stored state; the business-logic members above read and write these fields directly in
    ''' several places, bypassing the Overridable properties.
    ''' </summary>
    Private _ID As Guid
    Private _Part_ID As Guid
    Private _Hemoglobin As Nullable(Of Decimal)
    Private _Hematocrit As Nullable(Of Decimal)
    Private _NoTestPerformedCd As String
    Private _LeadTestinLastYearCd As String
    ''' <summary>
    ''' RecordedDt, its AsSaved copy and its Date form are three independent stored values; nothing
    ''' in this class keeps them in step, and the same holds for the CollectionDt trio.
    ''' </summary>
    Private _RecordedDt As DateTimeOffset
    Private _RecordedDtAsSaved As DateTimeOffset
    Private _RecordedDtDate As Date
    Private _LeadLevelHighCd As String
    Private _LeadLevel As Nullable(Of Decimal)
    Private _DeferredResultsIn As Boolean
    Private _BloodWorkTakenIn As Boolean
    Private _Notes As String
    Private _AltitudeCd As String
    Private _PacksPerDayCd As String
    Private _InsertStfpID As Guid
    Private _InsertDt As Date
    Private _ModifyStfpID As Guid
    Private _ModifyDt As Date
    Private _CollectionDt As Nullable(Of DateTimeOffset)
    Private _CollectionDtAsSaved As Nullable(Of DateTimeOffset)
    Private _CollectionDtDate As Nullable(Of Date)

    ''' <summary>
    ''' Leaves all fields at their defaults, so string codes are Nothing and the ID is Guid.Empty,
    ''' unlike the parameterised constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Overridable Property ID As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property Part_ID As Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal value As Guid)
            _Part_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Raw access to the reading, with no rounding and no change tracking, unlike HemoglobinValue.
    ''' </summary>
    Public Overridable Property Hemoglobin As Nullable(Of Decimal)
        Get
            Return _Hemoglobin
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _Hemoglobin = value
        End Set
    End Property

    Public Overridable Property Hematocrit As Nullable(Of Decimal)
        Get
            Return _Hematocrit
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _Hematocrit = value
        End Set
    End Property

    Public Overridable Property NoTestPerformedCd As String
        Get
            Return _NoTestPerformedCd
        End Get
        Set(ByVal value As String)
            _NoTestPerformedCd = value
        End Set
    End Property

    Public Overridable Property LeadTestinLastYearCd As String
        Get
            Return _LeadTestinLastYearCd
        End Get
        Set(ByVal value As String)
            _LeadTestinLastYearCd = value
        End Set
    End Property

    Public Overridable Property RecordedDt As DateTimeOffset
        Get
            Return _RecordedDt
        End Get
        Set(ByVal value As DateTimeOffset)
            _RecordedDt = value
        End Set
    End Property

    Public Overridable Property RecordedDtAsSaved As DateTimeOffset
        Get
            Return _RecordedDtAsSaved
        End Get
        Set(ByVal value As DateTimeOffset)
            _RecordedDtAsSaved = value
        End Set
    End Property

    Public Overridable Property RecordedDtDate As Date
        Get
            Return _RecordedDtDate
        End Get
        Set(ByVal value As Date)
            _RecordedDtDate = value
        End Set
    End Property

    Public Overridable Property LeadLevelHighCd As String
        Get
            Return _LeadLevelHighCd
        End Get
        Set(ByVal value As String)
            _LeadLevelHighCd = value
        End Set
    End Property

    ''' <summary>
    ''' Setting LeadTestLastYearCd to any non-YES answer writes Nothing here.
    ''' </summary>
    Public Overridable Property LeadLevel As Nullable(Of Decimal)
        Get
            Return _LeadLevel
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _LeadLevel = value
        End Set
    End Property

    Public Overridable Property DeferredResultsIn As Boolean
        Get
            Return _DeferredResultsIn
        End Get
        Set(ByVal value As Boolean)
            _DeferredResultsIn = value
        End Set
    End Property

    ''' <summary>
    ''' Plain flag; BloodTakenIn is the setter that also adjusts the collection date, deferral and
    ''' no-test reason.
    ''' </summary>
    Public Overridable Property BloodWorkTakenIn As Boolean
        Get
            Return _BloodWorkTakenIn
        End Get
        Set(ByVal value As Boolean)
            _BloodWorkTakenIn = value
        End Set
    End Property

    Public Overridable Property Notes As String
        Get
            Return _Notes
        End Get
        Set(ByVal value As String)
            _Notes = value
        End Set
    End Property

    Public Overridable Property AltitudeCd As String
        Get
            Return _AltitudeCd
        End Get
        Set(ByVal value As String)
            _AltitudeCd = value
        End Set
    End Property

    Public Overridable Property PacksPerDayCd As String
        Get
            Return _PacksPerDayCd
        End Get
        Set(ByVal value As String)
            _PacksPerDayCd = value
        End Set
    End Property

    Public Overridable Property InsertStfpID As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As Guid)
            _InsertStfpID = value
        End Set
    End Property

    Public Overridable Property InsertDt As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As Date)
            _InsertDt = value
        End Set
    End Property

    Public Overridable Property ModifyStfpID As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal value As Guid)
            _ModifyStfpID = value
        End Set
    End Property

    Public Overridable Property ModifyDt As Date
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As Date)
            _ModifyDt = value
        End Set
    End Property

    ''' <summary>
    ''' Validate requires this when blood work is taken and rejects a date after today.
    ''' </summary>
    Public Overridable Property CollectionDt As Nullable(Of DateTimeOffset)
        Get
            Return _CollectionDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _CollectionDt = value
        End Set
    End Property

    Public Overridable Property CollectionDtAsSaved As Nullable(Of DateTimeOffset)
        Get
            Return _CollectionDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _CollectionDtAsSaved = value
        End Set
    End Property

    Public Overridable Property CollectionDtDate As Nullable(Of Date)
        Get
            Return _CollectionDtDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            _CollectionDtDate = value
        End Set
    End Property

    ''' <summary>
    ''' True for records marked by the inherited isNew or isChanged flags; RemoveUnchanged returns
    ''' exactly the opposite.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return isNew OrElse isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function

    Public Overridable Function CloneMe() As cBloodWork
        ' Copies every entity field through the plain properties, so the clone's change flags stay
        ' False. Its smoker flag, remaining-days text and cached parameters start at their
        ' defaults and are reloaded on demand.
        Return New cBloodWork() With {
            .ID = _ID,
            .Part_ID = _Part_ID,
            .Hemoglobin = _Hemoglobin,
            .Hematocrit = _Hematocrit,
            .NoTestPerformedCd = _NoTestPerformedCd,
            .LeadTestinLastYearCd = _LeadTestinLastYearCd,
            .RecordedDt = _RecordedDt,
            .RecordedDtAsSaved = _RecordedDtAsSaved,
            .RecordedDtDate = _RecordedDtDate,
            .LeadLevelHighCd = _LeadLevelHighCd,
            .LeadLevel = _LeadLevel,
            .DeferredResultsIn = _DeferredResultsIn,
            .BloodWorkTakenIn = _BloodWorkTakenIn,
            .Notes = _Notes,
            .AltitudeCd = _AltitudeCd,
            .PacksPerDayCd = _PacksPerDayCd,
            .InsertStfpID = _InsertStfpID,
            .InsertDt = _InsertDt,
            .ModifyStfpID = _ModifyStfpID,
            .ModifyDt = _ModifyDt,
            .CollectionDt = _CollectionDt,
            .CollectionDtAsSaved = _CollectionDtAsSaved,
            .CollectionDtDate = _CollectionDtDate}
    End Function
#End Region

End Class
