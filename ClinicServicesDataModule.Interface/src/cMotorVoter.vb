' Records a benefit family's two voter-registration answers, keyed by BFam_ID. The answers are
' nullable booleans, so an unanswered question stays distinct from No. IsRegistered and
' IsFormCompleted expose each answer as a fixed text key for list selection and convert the key
' back on assignment. Validate reports each question that is still unanswered. The constructor
' that takes isNew chains to the one that takes the family ID, then stamps the identity and time
' fields.
Option Infer Off

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports Microsoft.Practices.EnterpriseLibrary.Validation
<Serializable(), HasSelfValidation()> _
Public Class cMotorVoter
    Inherits cWICBusinessObject

    Private _ID As Guid
    Private _BFam_ID As Guid
    Private _RegisteredIn? As Boolean
    Private _FormCompletedIn? As Boolean
    Private _InsertStfpID As Guid
    Private _InsertDt As Date
    Private _ModifyStfpID As Guid
    Private _ModifyDt As Date
    Private _RecordedDt As DateTimeOffset
    Private _RecordedDtAsSaved As DateTimeOffset

    Private _RecordedDtDate As Date


    ''' <summary>
    ''' Stores only the family ID; the ID, the dates and both answers keep their defaults.
    ''' </summary>
    Public Sub New(ByVal benefitFamilyId As Guid)

        _BFam_ID = benefitFamilyId

    End Sub


    Public Sub New(ByVal isNew As Boolean, ByVal benefitFamilyId As Guid)

        Me.New(benefitFamilyId)

        ' RecordedDt takes local time at the local offset, while InsertDt and ModifyDt are stamped
        ' in UTC.
        If isNew Then
            _ID = Guid.NewGuid
            _RecordedDt = DateTime.Now
            _InsertDt = DateTime.UtcNow
            _ModifyDt = DateTime.UtcNow

        End If

    End Sub


    ''' <summary>
    ''' The key (id) will be ""no selection", "YES" or "NO" nothing else
    ''' </summary>
    Public Property IsRegistered() As String
        Get

            ' Returns one of three keys: empty text when unanswered, "YES " with one trailing
            ' space for True, and "NO  " with two trailing spaces for False. Callers must match
            ' the padding exactly.
            Dim key As String = String.Empty

            If _RegisteredIn IsNot Nothing Then
                If _RegisteredIn.Value Then
                    key = "YES "
                Else
                    key = "NO  "
                End If

            End If

            Return key

        End Get

        Set(ByVal value As String)

            ' Any non-empty text other than exactly "YES " stores False, so "YES" without the
            ' space, or "yes ", records No. Null or empty text clears the answer.
            If Not String.IsNullOrEmpty(value) Then
                _RegisteredIn = (value = "YES ")
            Else
                _RegisteredIn = Nothing
            End If

        End Set
    End Property


    Public Property IsFormCompleted() As String
        Get

            Dim key As String = String.Empty

            If _FormCompletedIn IsNot Nothing Then
                If _FormCompletedIn.Value Then
                    key = "YES "
                Else
                    key = "NO  "
                End If
            End If

            Return key

        End Get

        Set(ByVal value As String)

            ' Follows the same rule as IsRegistered: only the exact padded "YES " means True.
            If Not String.IsNullOrEmpty(value) Then
                _FormCompletedIn = (value = "YES ")
            Else
                _FormCompletedIn = Nothing
            End If

        End Set
    End Property


    Public ReadOnly Property FormattedRecordDt() As String
        Get
            ' Formats the recorded date as month/day/year with the current culture's separator. On
            ' an instance from the parameterless constructor it shows the default value of
            ' DateTimeOffset.
            Return _RecordedDt.ToString("MM/dd/yyyy")
        End Get

    End Property

    <SelfValidation()> _
    Public Sub Validate(ByVal results As ValidationResults)


        ' Each unanswered question adds its own 9001 result keyed by the question text, so both
        ' can be reported in one pass. A False answer counts as answered.
        If _RegisteredIn Is Nothing Then

            Dim columns As New List(Of String)

            columns.Add("Are you registered to vote where you currently live?")

            results.AddResult(New WICValidationResult(columns, "9001", Me, "Are you registered to vote where you currently live?", Nothing, Nothing))

        End If

        If _FormCompletedIn Is Nothing Then

            Dim columns As New List(Of String)

            columns.Add("Was a voter registration form completed today?")

            results.AddResult(New WICValidationResult(columns, "9001", Me, "Was a voter registration form completed today?", Nothing, Nothing))

        End If

    End Sub

    ''' <summary>
    ''' Leaves BFam_ID as Guid.Empty and both answers unanswered; CloneMe builds its copy from this
    ''' constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property


    Public Overridable Property BFam_ID() As Guid
        Get
            Return _BFam_ID
        End Get
        Set(ByVal Value As Guid)
            _BFam_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this directly bypasses the text keys; a value of Nothing here is what Validate flags
    ''' as unanswered.
    ''' </summary>
    Public Overridable Property RegisteredIn() As System.Nullable(Of Boolean)
        Get
            Return _RegisteredIn
        End Get
        Set(ByVal Value As System.Nullable(Of Boolean))
            _RegisteredIn = Value
        End Set
    End Property

    Public Overridable Property FormCompletedIn() As System.Nullable(Of Boolean)
        Get
            Return _FormCompletedIn
        End Get
        Set(ByVal Value As System.Nullable(Of Boolean))
            _FormCompletedIn = Value
        End Set
    End Property

    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As Guid)
            _InsertStfpID = Value
        End Set
    End Property

    Public Overridable Property InsertDt() As DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As DateTime)
            _InsertDt = Value
        End Set
    End Property

    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal Value As Guid)
            _ModifyStfpID = Value
        End Set
    End Property

    Public Overridable Property ModifyDt() As DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal Value As DateTime)
            _ModifyDt = Value
        End Set
    End Property


    Public Overridable Property RecordedDt() As DateTimeOffset
        Get
            Return _RecordedDt
        End Get
        Set(ByVal Value As DateTimeOffset)
            _RecordedDt = Value
        End Set
    End Property

    Public Overridable Property RecordedDtAsSaved() As DateTimeOffset
        Get
            Return _RecordedDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset)
            _RecordedDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property RecordedDtDate As DateTime
        Get
            Return _RecordedDtDate
        End Get
        Set(ByVal value As DateTime)
            _RecordedDtDate = value
        End Set
    End Property

    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return isNew OrElse isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function


    ''' <summary>
    ''' Copies all eleven backing fields through the Overridable setters, so an unanswered question
    ''' stays unanswered on the clone.
    ''' </summary>
    Public Overridable Function CloneMe() As cMotorVoter

        Return New cMotorVoter With {.ID = _ID, .BFam_ID = _BFam_ID, .RegisteredIn = _RegisteredIn, .FormCompletedIn = _FormCompletedIn, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt, .ModifyStfpID = _ModifyStfpID, .ModifyDt = _ModifyDt, .RecordedDt = _RecordedDt, .RecordedDtAsSaved = _RecordedDtAsSaved, .RecordedDtDate = _RecordedDtDate}

    End Function

End Class
