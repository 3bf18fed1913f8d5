' Holds one history entry for a serialized inventory item as plain fields behind overridable
' properties. The constructor that takes isNew seeds a fresh entry with its key, participant,
' transaction type and timestamps, while the parameterless one leaves every field at its default
' for loading or cloning. Validate is picked up through the self-validation attributes and reports
' a missing due date. CheckIfSaveNeeded and RemoveUnchanged both read only the base isNew and
' isChanged flags, and CloneMe copies the stored fields into a new instance.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

<Serializable(), Global.Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
Public Class cSerializedInventoryItemHistory
    Inherits cWICBusinessObject

    ''' <summary>
    ''' Not set by either constructor and not copied by CloneMe, so it is False on every new or
    ''' cloned instance until a caller sets it.
    ''' </summary>
    Private _itemadded As Boolean
    'Primary Key
    Private _ID As Guid
    ''' <summary>
    ''' The recorded and due dates each have three separate fields; nothing in this class keeps a
    ''' value, its AsSaved copy and its Date part in step, so each must be set on its own.
    ''' </summary>
    Private _RecordedDt As DateTimeOffset
    Private _RecordedDtAsSaved As DateTimeOffset
    Private _RecordedDtDate As Date
    Private _SII_ID As Guid
    Private _Part_ID As Guid?
    Private _Comment As String
    Private _TransactionTypeCd As String
    Private _InsertStfpID As Guid
    Private _InsertDt As Date
    Private _ModifyStfpID As Guid
    Private _ModifyDt As Date
    Private _DueDt As DateTimeOffset?
    Private _DueDtAsSaved As DateTimeOffset?
    Private _DueDtDate As Date?

    ''' <summary>
    ''' When isNew is False the participant and transaction type arguments are ignored and every
    ''' field keeps its default value.
    ''' </summary>
    Public Sub New(isNew As Boolean, paticipantid As Guid, transactiontype As String)
        MyBase.New()
        If isNew Then
            _ID = System.Guid.NewGuid()
            _Part_ID = paticipantid
            ' DateTime.Now converts to DateTimeOffset with the machine's local offset, whereas the
            ' insert and modify dates below are stored as UTC DateTime values.
            _RecordedDt = DateTime.Now
            _TransactionTypeCd = transactiontype
            _InsertDt = DateTime.UtcNow
            ' The insert and modify staff ids each get a new random Guid here rather than any
            ' value passed in.
            _InsertStfpID = System.Guid.NewGuid()
            _ModifyDt = DateTime.UtcNow
            _ModifyStfpID = System.Guid.NewGuid()
        End If
    End Sub

    Public Property ItemAdded() As Boolean
        Get
            Return _itemadded
        End Get
        Set(value As Boolean)
            _itemadded = value
        End Set
    End Property

    <Global.Microsoft.Practices.EnterpriseLibrary.Validation.Validators.SelfValidation()> _
    Public Sub Validate(ByVal results As Global.Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults)
        ' Only DueDt is checked; DueDtAsSaved and DueDtDate play no part. A null DueDt adds
        ' exactly one result naming the "Due Date" field, and any other value adds nothing.
        If Not _DueDt.HasValue Then
            Dim fieldlist As New List(Of String)
            fieldlist.Add("Due Date")
            results.AddResult(New WICValidationResult(fieldlist,
                                     "9001",
                                      Me,
                                     "Due Date",
                                     Nothing,
                                     Nothing))
        End If

    End Sub

    ' Name/Value Property Data
    Public Sub New()
        ' CloneMe relies on this constructor, so a clone gets none of the defaults that the isNew
        ' constructor assigns.
        MyBase.New()
    End Sub

    'Primary Key 
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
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

    Public Overridable Property RecordedDtDate() As Date
        Get
            Return _RecordedDtDate
        End Get
        Set(ByVal Value As Date)
            _RecordedDtDate = Value
        End Set
    End Property

    Public Overridable Property SII_ID() As Guid
        Get
            Return _SII_ID
        End Get
        Set(ByVal Value As Guid)
            _SII_ID = Value
        End Set
    End Property

    Public Overridable Property Part_ID() As Guid?
        Get
            Return _Part_ID
        End Get
        Set(ByVal Value As Guid?)
            _Part_ID = Value
        End Set
    End Property

    Public Overridable Property Comment() As String
        Get
            Return _Comment
        End Get
        Set(ByVal Value As String)
            _Comment = Value
        End Set
    End Property

    Public Overridable Property TransactionTypeCd() As String
        Get
            Return _TransactionTypeCd
        End Get
        Set(ByVal Value As String)
            _TransactionTypeCd = Value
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

    Public Overridable Property InsertDt() As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As Date)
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

    Public Overridable Property ModifyDt() As Date
        Get
            Return _ModifyDt
        End Get
        Set(ByVal Value As Date)
            _ModifyDt = Value
        End Set
    End Property

    Public Overridable Property DueDt() As DateTimeOffset?
        Get
            Return _DueDt
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _DueDt = Value
        End Set
    End Property

    Public Overridable Property DueDtAsSaved() As DateTimeOffset?
        Get
            Return _DueDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _DueDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property DueDtDate() As Date?
        Get
            Return _DueDtDate
        End Get
        Set(ByVal Value As Date?)
            _DueDtDate = Value
        End Set
    End Property

    ''' <summary>
    ''' There are no child lists to walk, so the answer rests solely on this object's own new or
    ''' changed state.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        'beginning with self

        Dim isSaveNeeded As Boolean = Me.isNew OrElse Me.isChanged
        Return isSaveNeeded
    End Function

    ''' <summary>
    ''' Always the exact negation of CheckIfSaveNeeded, so True means an owning list can drop this
    ''' entry without losing anything to save.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        'beginning with self
        Dim isRemoveUnchanged As Boolean = Not (Me.isNew OrElse Me.isChanged)
        Return isRemoveUnchanged
    End Function

    ''' <summary>
    ''' Every field except the ItemAdded flag is copied; Guid, Date and the nullable DateTimeOffset
    ''' fields are value types and so are copied by value, and the Comment string is immutable, so
    ''' the clone shares no mutable state with this object.
    ''' </summary>
    Public Overridable Function CloneMe() As cSerializedInventoryItemHistory

        'create a new object
        Dim cloned As New cSerializedInventoryItemHistory

        'first clone the base data
        cloned.ID = Me._ID
        cloned.RecordedDt = Me._RecordedDt
        cloned.RecordedDtAsSaved = Me._RecordedDtAsSaved
        cloned.RecordedDtDate = Me._RecordedDtDate
        cloned.SII_ID = Me._SII_ID
        cloned.Part_ID = Me._Part_ID
        cloned.Comment = Me._Comment
        cloned.TransactionTypeCd = Me._TransactionTypeCd
        cloned.InsertStfpID = Me._InsertStfpID
        cloned.InsertDt = Me._InsertDt
        cloned.ModifyStfpID = Me._ModifyStfpID
        cloned.ModifyDt = Me._ModifyDt
        cloned.DueDt = Me._DueDt
        cloned.DueDtAsSaved = Me._DueDtAsSaved
        cloned.DueDtDate = Me._DueDtDate

        Return cloned
    End Function
End Class
