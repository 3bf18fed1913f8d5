''' <summary>
''' Stores one row of values under a PEBTI_ID key: a decimal Quantity, an optional PCon_ID, a
''' direct-ship flag, insert details, and two dates each kept in three forms (a DateTimeOffset, an
''' AsSaved DateTimeOffset and a plain Date). The properties only read and write their fields, and
''' nothing keeps the three forms of a date in step, so a caller that changes one must set the
''' others itself. CheckIfSaveNeeded and RemoveUnchanged read the inherited isNew and isChanged
''' flags. CloneMe builds a field-by-field copy.
''' </summary>
<Serializable(), Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
Public Class cParticipantEBTIssueFood
	Inherits Infrastructure.Interface.BusinessEntities.cWICBusinessObject
    Private _ID As Guid
    Private _PEBTI_ID As Guid
    Private _Quantity As Decimal
    ''' <summary>
    ''' Nullable, so an absent PCon_ID can be told apart from any Guid value, unlike the
    ''' non-nullable ID and PEBTI_ID.
    ''' </summary>
    Private _PCon_ID As Nullable(Of Guid)
    Private _FirstUseDt As Nullable(Of DateTimeOffset)
    Private _FirstUseDtAsSaved As Nullable(Of DateTimeOffset)
    Private _FirstUseDtDate As Nullable(Of Date)
    Private _LastUseDt As Nullable(Of DateTimeOffset)
    Private _LastUseDtAsSaved As Nullable(Of DateTimeOffset)
    Private _LastUseDtDate As Nullable(Of Date)
    Private _DirectShipIn As Boolean
    Private _InsertStfpID As Guid
    Private _InsertDt As System.DateTime
    Public Sub New()
	End Sub
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property
    Public Overridable Property PEBTI_ID() As Guid
        Get
            Return _PEBTI_ID
        End Get
        Set(ByVal value As Guid)
            _PEBTI_ID = value
        End Set
    End Property
    Public Overridable Property Quantity() As Decimal
        Get
            Return _Quantity
        End Get
        Set(ByVal value As Decimal)
            _Quantity = value
        End Set
    End Property
    Public Overridable Property PCon_ID() As Nullable(Of Guid)
        Get
            Return _PCon_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _PCon_ID = value
        End Set
    End Property
    Public Overridable Property FirstUseDt() As Nullable(Of DateTimeOffset)
        Get
            Return _FirstUseDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _FirstUseDt = value
        End Set
    End Property
    Public Overridable Property FirstUseDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _FirstUseDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _FirstUseDtAsSaved = value
        End Set
    End Property
    Public Overridable Property FirstUseDtDate() As Nullable(Of Date)
        Get
            Return _FirstUseDtDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            _FirstUseDtDate = value
        End Set
    End Property
    Public Overridable Property LastUseDt() As Nullable(Of DateTimeOffset)
        Get
            Return _LastUseDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _LastUseDt = value
        End Set
    End Property
    Public Overridable Property LastUseDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _LastUseDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _LastUseDtAsSaved = value
        End Set
    End Property
    Public Overridable Property LastUseDtDate() As Nullable(Of Date)
        Get
            Return _LastUseDtDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            _LastUseDtDate = value
        End Set
    End Property
    Public Overridable Property DirectShipIn() As Boolean
        Get
            Return _DirectShipIn
        End Get
        Set(ByVal value As Boolean)
            _DirectShipIn = value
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
    Public Overridable Property InsertDt() As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As Date)
            _InsertDt = value
        End Set
    End Property
    ''' <summary>
    ''' Returns True when the inherited isNew or isChanged flag is set; for example, isNew False
    ''' with isChanged True gives True.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return Me.isNew OrElse Me.isChanged
    End Function
    ''' <summary>
    ''' Always the exact negation of CheckIfSaveNeeded, so for any flag state exactly one of the two
    ''' returns True; with both flags False this one returns True.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (Me.isNew OrElse Me.isChanged)
    End Function
    ''' <summary>
    ''' Copies all thirteen backing fields through the Overridable setters, so any subclass override
    ''' of a setter runs on the copy. The copy comes from the parameterless constructor, and this
    ''' method assigns none of the inherited state such as isNew or isChanged.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantEBTIssueFood
        Dim Clone As New cParticipantEBTIssueFood
        With Me
            Clone.ID = ._ID
            Clone.PEBTI_ID = ._PEBTI_ID
            Clone.Quantity = ._Quantity
            Clone.PCon_ID = ._PCon_ID
            Clone.FirstUseDt = ._FirstUseDt
            Clone.FirstUseDtAsSaved = ._FirstUseDtAsSaved
            Clone.FirstUseDtDate = ._FirstUseDtDate
            Clone.LastUseDt = ._LastUseDt
            Clone.LastUseDtAsSaved = ._LastUseDtAsSaved
            Clone.LastUseDtDate = ._LastUseDtDate
            Clone.DirectShipIn = ._DirectShipIn
            Clone.InsertStfpID = ._InsertStfpID
            Clone.InsertDt = ._InsertDt
        End With
        Return Clone
    End Function
End Class
