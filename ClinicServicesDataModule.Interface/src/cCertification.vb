' A serializable certification record for a clinic participant that holds its start,
' categorical-eligibility and certification end dates, an application type code and a list of
' terminations, and validates a proposed change to the end date. Most dates are kept three ways:
' the working offset value, an AsSaved offset and a plain DateTime. The ToUse properties choose
' between the first two. Enterprise Library calls Validate through the self-validation attributes;
' it reads ParticipantType, CurrParticipant, OriginalCEDt and CalendarCycle, so these must be set
' first, and it records its verdict in IsModifyCEDValid. CheckIfSaveNeeded, RemoveUnchanged and
' CloneMe walk the termination lists so that the record and its children are saved, pruned or
' copied together.
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.CodeController.Services
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators


''' <summary>
''' Represents a Certification of the Participant at a Clinic.
''' </summary>
<Serializable(), HasSelfValidation()> Public Class cCertification
    Inherits cWICBusinessObject

#Region "default constructor"


    ''' <summary>
    ''' Only when isNew is true does this give the record a fresh ID, the application id and UTC
    ''' insert and modify stamps; when it is false, app_id is ignored and every field keeps its
    ''' default until the caller fills it in.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal app_id As Guid)

        If isNew Then
            _ID = Guid.NewGuid
            _App_ID = app_id
            _InsertDt = DateTime.UtcNow
            _ModifyDt = DateTime.UtcNow
        End If
    End Sub

    ''' <summary>
    ''' Converts the stored offset start date to the machine's local time zone, so the clock time
    ''' can differ from StartDt.DateTime when the stored offset is not the local one.
    ''' </summary>
    Public ReadOnly Property StartLocalDate() As DateTime
        Get
            Return _StartDt.LocalDateTime
        End Get
    End Property

    ''' <summary>
    ''' The application type checks compare the raw code exactly, with no trimming and with case
    ''' sensitivity, so a code carrying trailing spaces matches none of them.
    ''' </summary>
    Public ReadOnly Property IsPreCertification() As Boolean
        Get
            Return (ApplicationTypeCd = "PREC")
        End Get
    End Property

    Public ReadOnly Property ApplicationType() As String
        Get
            Dim _appTypeDesc As String = String.Empty
            ' A new CodeService is created on every read, and the code is looked up with the fixed
            ' category value 30, so each access makes a fresh lookup and nothing is cached.
            _appTypeDesc = (New CodeService).GetCodeDescription(30, _ApplicationTypeCd)
            Return _appTypeDesc
        End Get
    End Property

    Public ReadOnly Property IsProvisionalCertification() As Boolean
        Get
            Return (ApplicationTypeCd = "PROV")
        End Get
    End Property

    Public ReadOnly Property IsRegular() As Boolean
        Get


            Return (ApplicationTypeCd = "REG")
        End Get
    End Property

    Public ReadOnly Property IsVOC() As Boolean
        Get
            Return (ApplicationTypeCd = "VOC")
        End Get
    End Property
#End Region


    Private _modifyCertificationEndDt As DateTimeOffset
    ''' <summary>
    ''' Holds the proposed replacement certification end date that Validate checks; while it keeps
    ''' its default value, the window, pregnancy and start-date checks on it are all skipped.
    ''' </summary>
    Public Overridable Property ModifyCertificationEndDt() As DateTimeOffset
        Get
            Return _modifyCertificationEndDt
        End Get
        Set(ByVal value As DateTimeOffset)
            _modifyCertificationEndDt = value
        End Set
    End Property

    Private _originalCertificationEndDt As DateTimeOffset
    Private _applicationType As String

    ''' <summary>
    ''' The Age of the Participant relative to the Certification
    ''' </summary>
    Private _partage As Integer
    Public Property ParticipantAge() As Integer
        Get
            Return _partage
        End Get
        Set(ByVal value As Integer)
            _partage = value
        End Set
    End Property
   
    Private _partType As String

    Public Property ParticipantType() As String

        Get
            Return _partType
        End Get
        Set(ByVal value As String)
            _partType = value
        End Set

    End Property

    Private _currPart As cParticipant
    ''' <summary>
    ''' Validate reads CurrentPregnancy from this participant only in the P branch, and only when a
    ''' modified end date differs from the current one.
    ''' </summary>
    Public Property CurrParticipant() As cParticipant

        Get
            Return _currPart
        End Get
        Set(ByVal value As cParticipant)
            _currPart = value
        End Set

    End Property
    ''' <summary>
    ''' The custom format's slashes are replaced by the current culture's date separator, so the
    ''' text is not fixed across cultures.
    ''' </summary>
    Public Overridable ReadOnly Property StartDtstring() As String
        Get
            Return _StartDt.ToString("MM/dd/yyyy")
        End Get

    End Property
    Public Overridable ReadOnly Property CertificationEndDtstring() As String
        Get
            Dim _CertificationEndDtstring_value As String = String.Empty
            ' Returns an empty string rather than formatting an unset default end date.
            If ((Not _CertificationEndDt.Equals(Nothing)) AndAlso (Not _CertificationEndDt.Equals(DateTime.MinValue))) Then
                _CertificationEndDtstring_value = _CertificationEndDt.ToString("MM/dd/yyyy")
            End If
            Return _CertificationEndDtstring_value
        End Get

    End Property
    Public Overridable ReadOnly Property CategoricalEligibilityEndDtstring() As String
        Get
            ' Formats the clock time as stored, ignoring the offset, and performs no unset check,
            ' so a default value is still formatted.
            Return _CategoricalEligibilityEndDt.DateTime.ToString("MM/dd/yyyy")
        End Get

    End Property

    Private _certificationSnapshot As cCertificationSnapshot
    Public Property CertificationSnapshot() As cCertificationSnapshot
        Get

            Return _certificationSnapshot
        End Get
        Set(ByVal value As cCertificationSnapshot)
            _certificationSnapshot = value
        End Set
    End Property
    Private _cedValid As Boolean = True
    Public Property CEDValid() As Boolean
        Get
            Return _cedValid
        End Get
        Set(ByVal value As Boolean)
            _cedValid = value
        End Set
    End Property

    ''' <summary>
    ''' Each participant-type branch in Validate resets this flag to true, and any failed rule sets
    ''' it to false. A type that falls to Case Else leaves the value from the previous run in place.
    ''' </summary>
    Private _isModifyCEDvalid As Boolean = True
    Public Property IsModifyCEDValid() As Boolean
        Get
            Return _isModifyCEDvalid
        End Get
    Set(ByVal value As Boolean)
        _isModifyCEDvalid = value
    End Set
    End Property


    ''' <summary>
    ''' When true, Validate skips the window and pregnancy rules and marks the modified end date
    ''' valid, although the two shared start-date checks still run afterwards.
    ''' </summary>
    Private _isInvestigatorFamily As Boolean = False
    Public Property IsInvestigtorFamily() As Boolean
        Get
            Return _isInvestigatorFamily
        End Get
        Set(ByVal value As Boolean)
            _isInvestigatorFamily = value
        End Set
    End Property

    ''' <summary>
    ''' When true, GetDate passes each window bound through GetMonthLastDay before Validate compares
    ''' the modified end date against it.
    ''' </summary>
    Private _calendarCycle As Boolean
    Public Property CalendarCycle() As Boolean
        Get
            Return _calendarCycle
        End Get
        Set(ByVal value As Boolean)
            _calendarCycle = value
        End Set
    End Property

    ''' <summary>
    ''' Picks the termination with the latest RecordedDt; ties go to the later InsertDt. Because the
    ''' tie test uses &lt;=, a full tie goes to whichever entry comes later in the list. For
    ''' example, if two entries share a RecordedDt and the second was inserted an hour later, the
    ''' second is returned. An empty list returns Nothing.
    ''' </summary>
    Public ReadOnly Property CurrentCertificationTerm() As cCertificationTermination
        Get
            Dim _actterm As cCertificationTermination = Nothing

            For Each _term As cCertificationTermination In cCertificationTerminationList
                If _actterm Is Nothing Then
                    _actterm = _term
                Else

                    If (_actterm.RecordedDt.CompareTo(_term.RecordedDt) < 0) Then

                        _actterm = _term
                    ElseIf (_actterm.RecordedDt.CompareTo(_term.RecordedDt) = 0) Then
                        If (_actterm.InsertDt.CompareTo(_term.InsertDt) <= 0) Then
                            _actterm = _term
                        End If
                    End If
                End If
            Next
            Return _actterm
        End Get

    End Property
    Public ReadOnly Property SignatureCaptureEnabled() As Boolean
        Get
            ' True only for a new record whose signature id is null or Guid.Empty; any loaded
            ' record, or one that already carries a signature id, disables capture.
            Return Me.isNew AndAlso (Not _SI_ID.HasValue OrElse (_SI_ID.HasValue AndAlso _SI_ID.Equals(Guid.Empty)))

        End Get
    End Property

    ''' <summary>
    ''' Returns the date unchanged unless CalendarCycle is set. In that case it returns what
    ''' GetMonthLastDay gives for the date part, which drops the time of day.
    ''' </summary>
    Private Function GetDate(theDate As DateTimeOffset) As DateTimeOffset
        Dim _theDate As DateTimeOffset = theDate
        If _calendarCycle Then
            _theDate = GetMonthLastDay(theDate.Date)
        End If
        Return _theDate
    End Function
    ''' <summary>
    ''' If the working value's clock time equals the saved value read in local time, the saved value
    ''' is returned with its original offset; any edit makes the working value win. For example, a
    ''' saved value that reads 8 AM local, with an unchanged working value of 8 AM, returns the
    ''' saved offset value.
    ''' </summary>
    Public ReadOnly Property CertificationEndDtToUse() As DateTimeOffset
        Get

            If CertificationEndDt.DateTime = CertificationEndDtAsSaved.LocalDateTime Then
                Return CertificationEndDtAsSaved
            Else
                Return CertificationEndDt
            End If

        End Get
    End Property

    ''' <summary>
    ''' Uses the same rule as CertificationEndDtToUse: the saved value is returned when its local
    ''' time matches the working value's clock time, and the working value otherwise.
    ''' </summary>
    Public ReadOnly Property CategoricalEligibilityEndDtToUse() As DateTimeOffset
        Get

            If CategoricalEligibilityEndDt.DateTime = CategoricalEligibilityEndDtAsSaved.LocalDateTime Then
                Return CategoricalEligibilityEndDtAsSaved
            Else
                Return CategoricalEligibilityEndDt
            End If

        End Get
    End Property
    ''' <summary>
    ''' Uses the same rule again for the start date, so an unchanged start keeps the offset it was
    ''' loaded with.
    ''' </summary>
    Public ReadOnly Property StartDtToUse() As DateTimeOffset
        Get

            If StartDt.DateTime = StartDtAsSaved.LocalDateTime Then
                Return StartDtAsSaved
            Else
                Return StartDt
            End If

        End Get
    End Property

    ''' <summary>
    ''' Enterprise Library calls this through the HasSelfValidation and SelfValidation attributes.
    ''' Every failure adds a WICValidationResult with a message number and two field labels, and
    ''' also clears IsModifyCEDValid; results are added rather than replaced, so one run can report
    ''' several rules.
    ''' </summary>
    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)

        If Not _isInvestigatorFamily Then
            Dim codevalue As String = ParticipantType.Trim()
            Select Case codevalue
                Case "P"
                    _isModifyCEDvalid = True
                    ' A modified end date left at its default means no change was requested, so
                    ' the window rules are skipped for this branch.
                    If Not (_modifyCertificationEndDt.Equals(Nothing) OrElse _modifyCertificationEndDt.Equals(DateTime.MinValue)) Then
                        ' Only a modified end date whose calendar day differs from the current end
                        ' date is range-checked; re-entering the same day passes.
                        If _modifyCertificationEndDt.Date.CompareTo(_CertificationEndDt.Date) <> 0 Then
                            ' The allowed window runs from one month before to one month after
                            ' OriginalCEDt. For example, an original end on the 15th allows dates
                            ' from the 15th of the previous month to the 15th of the next month,
                            ' or up to those months' GetMonthLastDay results under CalendarCycle.
                            ' Both sides are evaluated because And is used instead of AndAlso.
                            If Not (_modifyCertificationEndDt.Date >= GetDate(OriginalCEDt.AddMonths(-1).Date) And _modifyCertificationEndDt.Date <= GetDate(OriginalCEDt.AddMonths(1).Date)) Then

                                Dim fields As New List(Of String) From {"Modified Certification End Date", "+/- a month to the original Certification End Date"}
                                results.AddResult(New WICValidationResult(fields, "2255", Me, "DateLess", Nothing, Nothing))
                                _isModifyCEDvalid = False

                            End If

                            ' This pregnancy rule applies only to the P type, and only when the
                            ' participant has a current pregnancy with an expected delivery date.
                            If Me.CurrParticipant.CurrentPregnancy IsNot Nothing Then
                                If Me.CurrParticipant.CurrentPregnancy.ExpectedDeliveryDt IsNot Nothing Then

                                    Dim _diffedd As Integer = DateDiff(DateInterval.Weekday, CurrParticipant.CurrentPregnancy.ExpectedDeliveryDt.Value.DateTime, _modifyCertificationEndDt.DateTime)

                                    ' The limit is the expected delivery date plus 42 days, six
                                    ' weeks, taken as a plain DateTime without its offset.
                                    Dim eddplus6weeks As DateTime = CurrParticipant.CurrentPregnancy.ExpectedDeliveryDt.Value.DateTime.AddDays(42)
                                    Dim _datelimit As Integer = DatePart(DateInterval.Month, eddplus6weeks)

                                    ' A modified end date before the limit passes this rule. On or
                                    ' after the limit, it must fall in the same calendar month and
                                    ' year as the limit. For example, if the limit lands on the
                                    ' 10th, the 25th of that month passes but the 1st of the
                                    ' following month adds result 4991.
                                    If _modifyCertificationEndDt.Date >= eddplus6weeks.Date Then
                                        If DatePart(DateInterval.Year, _modifyCertificationEndDt.DateTime) = DatePart(DateInterval.Year, eddplus6weeks) Then
                                            If Not (DatePart(DateInterval.Month, _modifyCertificationEndDt.DateTime) = DatePart(DateInterval.Month, eddplus6weeks)) Then
                                                Dim fields4991Less As New List(Of String) From {"Certification Period", "the month after Expected Delivery Date plus 6 weeks"}
                                                results.AddResult(New WICValidationResult(fields4991Less, "4991", Me, "DateGreater", Nothing, Nothing))
                                                _isModifyCEDvalid = False

                                            End If
                                        Else
                                            ' A modified end date in a later year than the limit
                                            ' is always outside the limit's month, so it fails
                                            ' here without the month comparison.
                                            Dim fields4991Less As New List(Of String) From {"Certification Period", "the month after Expected Delivery Date plus 6 weeks"}
                                            results.AddResult(New WICValidationResult(fields4991Less, "4991", Me, "DateGreater", Nothing, Nothing))
                                            _isModifyCEDvalid = False

                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If

                ' The B type applies only the one-month window check, without the pregnancy rule.
                Case "B"

                    _isModifyCEDvalid = True
                    If Not (_modifyCertificationEndDt.Equals(Nothing) OrElse _modifyCertificationEndDt.Equals(DateTime.MinValue)) Then
                        If _modifyCertificationEndDt.Date.CompareTo(_CertificationEndDt.Date) <> 0 Then

                            If Not (_modifyCertificationEndDt.Date >= GetDate(OriginalCEDt.AddMonths(-1).Date) And _modifyCertificationEndDt.Date <= GetDate(OriginalCEDt.AddMonths(1).Date)) Then
                                Dim fields2255Less As New List(Of String) From {"Modified Certification End Date", "+/- a month to the original Certification End Date"}
                                results.AddResult(New WICValidationResult(fields2255Less, "2255", Me, "DateLess", Nothing, Nothing))
                                _isModifyCEDvalid = False

                            End If
                        End If
                    End If

                ' The N type applies the same one-month window check as B.
                Case "N"

                    _isModifyCEDvalid = True
                    If Not (_modifyCertificationEndDt.Equals(Nothing) OrElse _modifyCertificationEndDt.Equals(DateTime.MinValue)) Then
                        If _modifyCertificationEndDt.Date.CompareTo(_CertificationEndDt.Date) <> 0 Then

                            If Not (_modifyCertificationEndDt.Date >= GetDate(OriginalCEDt.AddMonths(-1).Date) And _modifyCertificationEndDt.Date <= GetDate(OriginalCEDt.AddMonths(1).Date)) Then
                                Dim fields2255Less As New List(Of String) From {"Modified Certification End Date", "+/1 a month to the original Certification End Date"}
                                results.AddResult(New WICValidationResult(fields2255Less, "2255", Me, "DateLess", Nothing, Nothing))
                                _isModifyCEDvalid = False

                            End If
                        End If
                    End If

                Case "I"
                    _isModifyCEDvalid = True

                    If Not (_modifyCertificationEndDt.Equals(Nothing) OrElse _modifyCertificationEndDt.Equals(DateTime.MinValue)) Then
                        If _modifyCertificationEndDt.Date.CompareTo(_CertificationEndDt.Date) <> 0 Then

                            If Not (_modifyCertificationEndDt.Date >= GetDate(OriginalCEDt.AddMonths(-1).Date) And _modifyCertificationEndDt.Date <= GetDate(OriginalCEDt.AddMonths(1).Date)) Then
                                Dim fields2255Less As New List(Of String) From {"Modified Certification End Date", "+/- a month to the original Certification End Date"}
                                results.AddResult(New WICValidationResult(fields2255Less, "2255", Me, "DateLess", Nothing, Nothing))
                                _isModifyCEDvalid = False

                            End If
                        End If
                    End If

                ' The C type applies the same one-month window check as B.
                Case "C"
                    _isModifyCEDvalid = True
                    If Not (_modifyCertificationEndDt.Equals(Nothing) OrElse _modifyCertificationEndDt.Equals(DateTime.MinValue)) Then
                        If _modifyCertificationEndDt.Date.CompareTo(_CertificationEndDt.Date) <> 0 Then

                            If Not (_modifyCertificationEndDt.Date >= GetDate(OriginalCEDt.AddMonths(-1).Date) And _modifyCertificationEndDt.Date <= GetDate(OriginalCEDt.AddMonths(1).Date)) Then
                                Dim fields As New List(Of String) From {"Modified Certification End Date", "+/- a month to the original Certification End Date"}
                                results.AddResult(New WICValidationResult(fields, "2255", Me, "DateLess", Nothing, Nothing))
                                _isModifyCEDvalid = False

                            End If
                        End If
                    End If

                ' Any other participant type adds no results here and leaves IsModifyCEDValid as
                ' it was.
                Case Else

            End Select

        Else
            _isModifyCEDvalid = True
        End If


        ' This check runs for every participant type, including investigator families: a start day
        ' later than the categorical eligibility end day adds 9008 and clears the flag.
        If _StartDt.Date > _CategoricalEligibilityEndDt.Date Then
            Dim fields2 As New List(Of String) From {"Certification Start Date", "Categorical Eligibility End Date"}
            results.AddResult(New WICValidationResult(fields2, "9008", Me, "DateMore", Nothing, Nothing))
            _isModifyCEDvalid = False
        End If
        ' A modified end date on or before the start day adds 9007. Equal days fail too, because
        ' the comparison is <=.
        If Not (_modifyCertificationEndDt.Equals(Nothing) OrElse _modifyCertificationEndDt.Equals(DateTime.MinValue)) Then
            If _modifyCertificationEndDt.Date <= _StartDt.Date Then
                Dim fields2 As New List(Of String) From {"Modified CED", "Certification Start Date"}
                results.AddResult(New WICValidationResult(fields2, "9007", Me, "DateLess", Nothing, Nothing))
                _isModifyCEDvalid = False
            End If

        End If
       
    End Sub

    ''' <summary>
    ''' Leaves ID empty and the stamps at default; CloneMe uses this constructor and then copies the
    ''' fields in itself.
    ''' </summary>
    Public Sub New()

    End Sub

    Private _ID As System.Guid

    Public Overridable Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As System.Guid)
            _ID = Value
        End Set
    End Property

    Private _StartDt As Global.System.DateTimeOffset

    Public Overridable Property StartDt() As Global.System.DateTimeOffset
        Get
            Return Me._StartDt
        End Get
        Set(ByVal Value As Global.System.DateTimeOffset)
            Me._StartDt = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the start date as it was loaded. StartDtToUse compares it with StartDt to decide which
    ''' offset to hand back.
    ''' </summary>
    Private _StartDtAsSaved As Global.System.DateTimeOffset

    Public Overridable Property StartDtAsSaved() As Global.System.DateTimeOffset
        Get
            Return Me._StartDtAsSaved
        End Get
        Set(ByVal Value As Global.System.DateTimeOffset)
            Me._StartDtAsSaved = Value
        End Set
    End Property

    Private _StartDtDate As Global.System.DateTime

    Public Overridable Property StartDtDate() As Global.System.DateTime
        Get
            Return Me._StartDtDate
        End Get
        Set(ByVal Value As Global.System.DateTime)
            Me._StartDtDate = Value
        End Set
    End Property

    Private _CategoricalEligibilityEndDt As Global.System.DateTimeOffset

    Public Overridable Property CategoricalEligibilityEndDt() As Global.System.DateTimeOffset
        Get
            Return Me._CategoricalEligibilityEndDt
        End Get
        Set(ByVal Value As Global.System.DateTimeOffset)
            Me._CategoricalEligibilityEndDt = Value
        End Set
    End Property

    Private _CategoricalEligibilityEndDtAsSaved As Global.System.DateTimeOffset

    Public Overridable Property CategoricalEligibilityEndDtAsSaved() As Global.System.DateTimeOffset
        Get
            Return Me._CategoricalEligibilityEndDtAsSaved
        End Get
        Set(ByVal Value As Global.System.DateTimeOffset)
            Me._CategoricalEligibilityEndDtAsSaved = Value
        End Set
    End Property

    Private _CategoricalEligibilityEndDtDate As Global.System.DateTime

    Public Overridable Property CategoricalEligibilityEndDtDate() As Global.System.DateTime
        Get
            Return Me._CategoricalEligibilityEndDtDate
        End Get
        Set(ByVal Value As Global.System.DateTime)
            Me._CategoricalEligibilityEndDtDate = Value
        End Set
    End Property

    ''' <summary>
    ''' The Is-type properties match this code exactly, and ApplicationType looks its description up
    ''' through CodeService.
    ''' </summary>
    Private _ApplicationTypeCd As String

    Public Overridable Property ApplicationTypeCd() As String
        Get
            Return Me._ApplicationTypeCd
        End Get
        Set(ByVal Value As String)
            Me._ApplicationTypeCd = Value
        End Set
    End Property

    Private _App_ID As System.Guid

    Public Overridable Property App_ID() As System.Guid
        Get
            Return _App_ID
        End Get
        Set(ByVal Value As System.Guid)
            _App_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' Nullable, and SignatureCaptureEnabled treats a null value and Guid.Empty alike, as no
    ''' signature.
    ''' </summary>
    Private _SI_ID As Global.System.Nullable(Of Guid)

    Public Overridable Property SI_ID() As Global.System.Nullable(Of Guid)
        Get
            Return Me._SI_ID
        End Get
        Set(ByVal Value As Global.System.Nullable(Of Guid))
            Me._SI_ID = Value
        End Set
    End Property

    Private _InsertStfpID As System.Guid

    Public Overridable Property InsertStfpID() As System.Guid
        Get
            Return Me._InsertStfpID
        End Get
        Set(ByVal Value As System.Guid)
            Me._InsertStfpID = Value
        End Set
    End Property

    Private _InsertDt As Global.System.DateTime

    Public Overridable Property InsertDt() As Global.System.DateTime
        Get
            Return Me._InsertDt
        End Get
        Set(ByVal Value As Global.System.DateTime)
            Me._InsertDt = Value
        End Set
    End Property

    Private _ModifyStfpID As System.Guid

    Public Overridable Property ModifyStfpID() As System.Guid
        Get
            Return Me._ModifyStfpID
        End Get
        Set(ByVal Value As System.Guid)
            Me._ModifyStfpID = Value
        End Set
    End Property

    Private _ModifyDt As Global.System.DateTime

    Public Overridable Property ModifyDt() As Global.System.DateTime
        Get
            Return Me._ModifyDt
        End Get
        Set(ByVal Value As Global.System.DateTime)
            Me._ModifyDt = Value
        End Set
    End Property

    ''' <summary>
    ''' The current end date. Validate range-checks a modified end date only when its day differs
    ''' from this one.
    ''' </summary>
    Private _CertificationEndDt As Global.System.DateTimeOffset

    Public Overridable Property CertificationEndDt() As Global.System.DateTimeOffset
        Get
            Return Me._CertificationEndDt
        End Get
        Set(ByVal Value As Global.System.DateTimeOffset)
            Me._CertificationEndDt = Value
        End Set
    End Property

    Private _CertificationEndDtAsSaved As Global.System.DateTimeOffset

    Public Overridable Property CertificationEndDtAsSaved() As Global.System.DateTimeOffset
        Get
            Return Me._CertificationEndDtAsSaved
        End Get
        Set(ByVal Value As Global.System.DateTimeOffset)
            Me._CertificationEndDtAsSaved = Value
        End Set
    End Property

    Private _CertificationEndDtDate As Global.System.DateTime

    Public Overridable Property CertificationEndDtDate() As Global.System.DateTime
        Get
            Return Me._CertificationEndDtDate
        End Get
        Set(ByVal Value As Global.System.DateTime)
            Me._CertificationEndDtDate = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the anchor for the plus or minus one month window in Validate; at its default the
    ''' window sits around the year-one date, and a real modified date falls outside it.
    ''' </summary>
    Private _OriginalCEDt As Global.System.DateTimeOffset

    Public Overridable Property OriginalCEDt() As Global.System.DateTimeOffset
        Get
            Return Me._OriginalCEDt
        End Get
        Set(ByVal Value As Global.System.DateTimeOffset)
            Me._OriginalCEDt = Value
        End Set
    End Property

    Private _OriginalCEDtAsSaved As Global.System.DateTimeOffset

    Public Overridable Property OriginalCEDtAsSaved() As Global.System.DateTimeOffset
        Get
            Return Me._OriginalCEDtAsSaved
        End Get
        Set(ByVal Value As Global.System.DateTimeOffset)
            Me._OriginalCEDtAsSaved = Value
        End Set
    End Property

    Private _OriginalCEDtDate As Global.System.DateTime

    Public Overridable Property OriginalCEDtDate() As Global.System.DateTime
        Get
            Return Me._OriginalCEDtDate
        End Get
        Set(ByVal Value As Global.System.DateTime)
            Me._OriginalCEDtDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list, so CurrentCertificationTerm, CheckIfSaveNeeded, RemoveUnchanged and
    ''' CloneMe can iterate it on a fresh record.
    ''' </summary>
    Private _cCertificationTerminationList As New ClientList(Of cCertificationTermination)

    Public Overridable Property cCertificationTerminationList() As ClientList(Of cCertificationTermination)
        Get
            Return Me._cCertificationTerminationList
        End Get
        Set(ByVal Value As ClientList(Of cCertificationTermination))
            Me._cCertificationTerminationList = Value
        End Set
    End Property

    ''' <summary>
    ''' Any entry here makes CheckIfSaveNeeded true. RemoveUnchanged drops the new entries from it
    ''' and keeps the rest.
    ''' </summary>
    Private _cCertificationTerminationDeletedList As New ClientList(Of cCertificationTermination)

    Public Overridable Property cCertificationTerminationDeletedList() As ClientList(Of cCertificationTermination)
        Get
            Return Me._cCertificationTerminationDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cCertificationTermination))
            Me._cCertificationTerminationDeletedList = Value
        End Set
    End Property

    ''' <summary>
    ''' True when this record is new or changed, or when any termination reports a save is needed.
    ''' The loop stops at the first such termination. A non-empty deleted list forces true even when
    ''' everything else is unchanged.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        CheckIfSaveNeeded = (Me.isNew OrElse Me.isChanged)

        If Not CheckIfSaveNeeded Then

            For Each _item As cCertificationTermination In _cCertificationTerminationList
                CheckIfSaveNeeded = _item.CheckIfSaveNeeded
                If CheckIfSaveNeeded Then
                    Exit For
                End If
            Next

        End If

        CheckIfSaveNeeded = CheckIfSaveNeeded _
        OrElse _cCertificationTerminationDeletedList.Count > 0

    End Function

    ''' <summary>
    ''' Returns true only if this record is neither new nor changed, every termination reported
    ''' itself unchanged, and the deleted list holds no entries that are not new. Terminations that
    ''' report unchanged are removed and disposed as a side effect, so calling this prunes the list.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        RemoveUnchanged = Not (Me.isNew OrElse Me.isChanged)

        Dim _counter As Integer = 0

        ' The index advances only when an item is kept, because RemoveAt shifts the next item into
        ' the current slot; advancing after a removal would skip that item.
        While _counter <= _cCertificationTerminationList.Count - 1
            If _cCertificationTerminationList(_counter).RemoveUnchanged Then
                ' The With block keeps a reference to the item, so it can still be disposed after
                ' RemoveAt has taken it out of the list.
                With _cCertificationTerminationList(_counter)
                    _cCertificationTerminationList.RemoveAt(_counter)
                    .Dispose()
                End With
            Else
                _counter += 1
                RemoveUnchanged = False
            End If
        End While

        _counter = 0

        While _counter <= _cCertificationTerminationDeletedList.Count - 1
            ' New entries in the deleted list are removed and disposed. Any entry that is not new
            ' stays and makes the result false.
            If _cCertificationTerminationDeletedList(_counter).isNew Then
                With _cCertificationTerminationDeletedList(_counter)
                    _cCertificationTerminationDeletedList.RemoveAt(_counter)
                    .Dispose()
                End With
            Else
                _counter += 1
                RemoveUnchanged = False
            End If
        End While


    End Function

    ''' <summary>
    ''' Copies the persisted fields and deep-clones each termination through its own CloneMe. The
    ''' participant, snapshot, modified end date, age, type, validity and calendar flags and the
    ''' deleted list are not copied, so the clone has their defaults.
    ''' </summary>
    Public Overridable Function CloneMe() As cCertification
        Dim clonedAccessor As New cCertification

        clonedAccessor.ID = _ID
        clonedAccessor.StartDt = _StartDt
        clonedAccessor.StartDtAsSaved = _StartDtAsSaved
        clonedAccessor.StartDtDate = _StartDtDate
        clonedAccessor.CategoricalEligibilityEndDt = _CategoricalEligibilityEndDt
        clonedAccessor.CategoricalEligibilityEndDtAsSaved = _CategoricalEligibilityEndDtAsSaved
        clonedAccessor.CategoricalEligibilityEndDtDate = _CategoricalEligibilityEndDtDate
        clonedAccessor.ApplicationTypeCd = _ApplicationTypeCd
        clonedAccessor.App_ID = _App_ID
        clonedAccessor.SI_ID = _SI_ID
        clonedAccessor.InsertStfpID = _InsertStfpID
        clonedAccessor.InsertDt = _InsertDt
        clonedAccessor.ModifyStfpID = _ModifyStfpID
        clonedAccessor.ModifyDt = _ModifyDt
        clonedAccessor.CertificationEndDt = _CertificationEndDt
        clonedAccessor.CertificationEndDtAsSaved = _CertificationEndDtAsSaved
        clonedAccessor.CertificationEndDtDate = _CertificationEndDtDate
        clonedAccessor.OriginalCEDt = _OriginalCEDt
        clonedAccessor.OriginalCEDtAsSaved = _OriginalCEDtAsSaved
        clonedAccessor.OriginalCEDtDate = _OriginalCEDtDate


        For Each _item As cCertificationTermination In _cCertificationTerminationList
            clonedAccessor.cCertificationTerminationList.Add(_item.CloneMe)
        Next

        Return clonedAccessor

    End Function

End Class
