' Holds one participant's appeal hearing record as a validated business object: the appeal,
' hearing, outcome and closed dates, their type codes and audit stamps. The argument constructor
' seeds a new record. Validate is run through the Enterprise Library self-validation attributes
' and reports missing or inconsistent values with message codes. ShortDate lets a text field read
' and write the appeal date. CheckIfSaveNeeded and RemoveUnchanged both read the inherited isNew
' and isChanged flags, and CloneMe builds a field-by-field copy through the empty constructor.
Imports System
Imports System.Collections.Generic
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities


<HasSelfValidation(), Serializable()> _
Public Class cParticipantHearing
    Inherits cWICBusinessObject
    ''' <summary>
    ''' Only a True isNew argument fills in anything; with False every field keeps its default and
    ''' participantId is ignored. Inside this constructor the argument hides the inherited isNew
    ''' flag. Both codes start as empty strings, the appeal date as local now, and the insert and
    ''' modify stamps as UTC now.
    ''' </summary>
    Public Sub New(participantId As Guid, isNew As [Boolean])
        If isNew Then
            _ID = System.Guid.NewGuid()
            _Part_ID = participantId
            _HearingTypeCd = String.Empty
            _OutcomeTypeCd = String.Empty
            _AppealDt = DateTime.Now
            _InsertDt = DateTime.UtcNow
            _ModifyDt = DateTime.UtcNow

        End If
    End Sub
    ''' <summary>
    ''' Adds one result per broken rule and never stops early, so one pass can report up to four
    ''' results. If today is the 10th, an appeal date on the 11th gives 9550 and one on the 10th
    ''' passes. A MinValue appeal date, which ShortDate stores for unreadable text, skips this
    ''' check. A null or empty description gives 9001.
    ''' </summary>
    <SelfValidation()>
    Public Sub Validate(results As ValidationResults)
        If _AppealDt <> DateTime.MinValue AndAlso _AppealDt.Date > DateTime.Today Then
            Dim fields As New List(Of [String])()
            fields.Add("Appeal Date")
            results.AddResult(New WICValidationResult(fields, "9550", Me, "Appeal Date", Nothing, Nothing))
        End If
        If String.IsNullOrEmpty(_Description) OrElse _Description Is Nothing Then
            Dim fields As New List(Of [String])()
            fields.Add("Description")
            results.AddResult(New WICValidationResult(fields, "9001", Me, "Description", Nothing, Nothing))
        End If
        ' The hearing and outcome type codes are required only once their matching date is set.
        ' The argument constructor starts both codes as empty strings, so setting HearingDt or
        ' OutcomeDt without a code yields 9001.
        If _HearingDt.HasValue Then
            If String.IsNullOrEmpty(_HearingTypeCd) Then
                Dim fields As New List(Of [String])()
                fields.Add("Hearing Type")
                results.AddResult(New WICValidationResult(fields, "9001", Me, "Hearing Type", Nothing, Nothing))
            End If
        End If
        If _OutcomeDt.HasValue Then
            If String.IsNullOrEmpty(_OutcomeTypeCd) Then
                Dim fields As New List(Of [String])()
                fields.Add("Outcome Type")
                results.AddResult(New WICValidationResult(fields, "9001", Me, "Outcome Type", Nothing, Nothing))
            End If
        End If

    End Sub
    ''' <summary>
    ''' The getter writes the current culture's date separator in place of each slash, which is the
    ''' same way the exact parse in the setter reads it, so text the getter returns parses back to
    ''' the same day. Text that fails both parses stores MinValue rather than raising an error.
    ''' </summary>
    Public Property ShortDate() As String
        Get
            Return _AppealDt.ToString("MM/dd/yyyy")
        End Get
        Set(value As String)
            Dim dt As DateTime
            ' The getter's month-first text is read in that order, other text by the current
            ' culture. Only the calendar day is kept, so any time of day in the text is dropped.
            If DateTime.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, dt) OrElse DateTime.TryParse(value, dt) Then
                Me.AppealDt = dt.Date
            Else
                Me.AppealDt = DateTime.MinValue
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same text as the ShortDate getter, offered read-only.
    ''' </summary>
    Public ReadOnly Property AppealDtFormatted() As String
        Get
            Return _AppealDt.ToString("MM/dd/yyyy")
        End Get
    End Property
    ''' <summary>
    ''' Leaves every field at its default: empty Guids, Nothing strings, unset nullable dates and a
    ''' MinValue appeal date. CloneMe relies on this constructor before copying each field in.
    ''' </summary>
    Public Sub New()

    End Sub
    Private _ID As Guid

    Private _Part_ID As Guid

    Private _Description As String

    Private _HearingTypeCd As String

    Private _OutcomeTypeCd As String

    Private _OutcomeDescription As String

    Private _InsertStfpID As Guid

    Private _InsertDt As DateTime

    Private _ModifyStfpID As Guid

    Private _ModifyDt As DateTime

    ''' <summary>
    ''' AppealDt is the value Validate checks and ShortDate formats. Its AsSaved and Date
    ''' companions, like those of the hearing, closed and outcome dates below, are only stored,
    ''' exposed and copied by CloneMe; nothing in this class keeps them in step with the main value.
    ''' </summary>
    Private _AppealDt As DateTimeOffset

    Private _AppealDtAsSaved As DateTimeOffset

    Private _AppealDtDate As DateTime

    ''' <summary>
    ''' When this has a value, Validate requires HearingTypeCd.
    ''' </summary>
    Private _HearingDt As Nullable(Of DateTimeOffset)

    Private _HearingDtAsSaved As Nullable(Of DateTimeOffset)

    Private _HearingDtDate As Nullable(Of DateTime)

    ''' <summary>
    ''' No rule in Validate looks at the closed date.
    ''' </summary>
    Private _ClosedDt As Nullable(Of DateTimeOffset)

    Private _ClosedDtAsSaved As Nullable(Of DateTimeOffset)

    Private _ClosedDtDate As Nullable(Of DateTime)

    ''' <summary>
    ''' When this has a value, Validate requires OutcomeTypeCd.
    ''' </summary>
    Private _OutcomeDt As Nullable(Of DateTimeOffset)

    Private _OutcomeDtAsSaved As Nullable(Of DateTimeOffset)

    Private _OutcomeDtDate As Nullable(Of DateTime)


    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property Part_ID() As Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal value As Guid)
            _Part_ID = value
        End Set
    End Property

    Public Overridable Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Public Overridable Property HearingTypeCd() As String
        Get
            Return _HearingTypeCd
        End Get
        Set(ByVal value As String)
            _HearingTypeCd = value
        End Set
    End Property

    Public Overridable Property OutcomeTypeCd() As String
        Get
            Return _OutcomeTypeCd
        End Get
        Set(ByVal value As String)
            _OutcomeTypeCd = value
        End Set
    End Property

    Public Overridable Property OutcomeDescription() As String
        Get
            Return _OutcomeDescription
        End Get
        Set(ByVal value As String)
            _OutcomeDescription = value
        End Set
    End Property

    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As Guid)
            _InsertStfpID = value
        End Set
    End Property

    Public Overridable Property InsertDt() As DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As DateTime)
            _InsertDt = value
        End Set
    End Property

    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal value As Guid)
            _ModifyStfpID = value
        End Set
    End Property

    Public Overridable Property ModifyDt() As DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As DateTime)
            _ModifyDt = value
        End Set
    End Property

    Public Overridable Property AppealDt() As DateTimeOffset
        Get
            Return _AppealDt
        End Get
        Set(ByVal value As DateTimeOffset)
            _AppealDt = value
        End Set
    End Property

    Public Overridable Property AppealDtAsSaved() As DateTimeOffset
        Get
            Return _AppealDtAsSaved
        End Get
        Set(ByVal value As DateTimeOffset)
            _AppealDtAsSaved = value
        End Set
    End Property

    Public Overridable Property AppealDtDate() As DateTime
        Get
            Return _AppealDtDate
        End Get
        Set(ByVal value As DateTime)
            _AppealDtDate = value
        End Set
    End Property

    Public Overridable Property HearingDt() As Nullable(Of DateTimeOffset)
        Get
            Return _HearingDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _HearingDt = value
        End Set
    End Property

    Public Overridable Property HearingDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _HearingDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _HearingDtAsSaved = value
        End Set
    End Property

    Public Overridable Property HearingDtDate() As Nullable(Of DateTime)
        Get
            Return _HearingDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _HearingDtDate = value
        End Set
    End Property

    Public Overridable Property ClosedDt() As Nullable(Of DateTimeOffset)
        Get
            Return _ClosedDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _ClosedDt = value
        End Set
    End Property

    Public Overridable Property ClosedDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _ClosedDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _ClosedDtAsSaved = value
        End Set
    End Property

    Public Overridable Property ClosedDtDate() As Nullable(Of DateTime)
        Get
            Return _ClosedDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _ClosedDtDate = value
        End Set
    End Property

    Public Overridable Property OutcomeDt() As Nullable(Of DateTimeOffset)
        Get
            Return _OutcomeDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _OutcomeDt = value
        End Set
    End Property

    Public Overridable Property OutcomeDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _OutcomeDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _OutcomeDtAsSaved = value
        End Set
    End Property

    Public Overridable Property OutcomeDtDate() As Nullable(Of DateTime)
        Get
            Return _OutcomeDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _OutcomeDtDate = value
        End Set
    End Property

    ''' <summary>
    ''' True for a record that the inherited flags mark as new or changed.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As [Boolean]
        Return isNew OrElse isChanged
    End Function

    ''' <summary>
    ''' Negation of CheckIfSaveNeeded: True only for a record that is neither new nor changed.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As [Boolean]
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Copies every field, including the AsSaved and Date companions, into an instance made by the
    ''' empty constructor. The inherited isNew and isChanged flags are not set here, so the copy's
    ''' flags are whatever that constructor leaves.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantHearing
        Dim newObj As New cParticipantHearing()
        newObj.ID = _ID
        newObj.Part_ID = _Part_ID
        newObj.Description = _Description
        newObj.HearingTypeCd = _HearingTypeCd
        newObj.OutcomeTypeCd = _OutcomeTypeCd
        newObj.OutcomeDescription = _OutcomeDescription
        newObj.InsertStfpID = _InsertStfpID
        newObj.InsertDt = _InsertDt
        newObj.ModifyStfpID = _ModifyStfpID
        newObj.ModifyDt = _ModifyDt
        newObj.AppealDt = _AppealDt
        newObj.AppealDtAsSaved = _AppealDtAsSaved
        newObj.AppealDtDate = _AppealDtDate
        newObj.HearingDt = _HearingDt
        newObj.HearingDtAsSaved = _HearingDtAsSaved
        newObj.HearingDtDate = _HearingDtDate
        newObj.ClosedDt = _ClosedDt
        newObj.ClosedDtAsSaved = _ClosedDtAsSaved
        newObj.ClosedDtDate = _ClosedDtDate
        newObj.OutcomeDt = _OutcomeDt
        newObj.OutcomeDtAsSaved = _OutcomeDtAsSaved
        newObj.OutcomeDtDate = _OutcomeDtDate

        Return newObj
    End Function

End Class
