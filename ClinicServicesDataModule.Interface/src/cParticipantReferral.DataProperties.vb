' Holds the stored fields of a participant referral record as plain properties, and adds its
' save-tracking helpers. The referral has no child lists, so CheckIfSaveNeeded and RemoveUnchanged
' read only the base isNew and isChanged flags and always return opposite values. CloneMe builds a
' record through the parameterless constructor and copies all thirteen stored fields through their
' setters. The class's computed members, such as SignatureWarning, HasSignature and ShortDate,
' derive from these fields, so the copy reproduces them.
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities


Partial Public Class cParticipantReferral
    Inherits TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject

#Region "Private Variables"

    ''' <summary>
    ''' Primary key. It is generated only when the participant constructor sees isNew.
    ''' </summary>
    Private _ID As System.Guid
    Private _Part_ID As System.Guid
    ''' <summary>
    ''' Organization key. HasOrganization treats both no value and Guid.Empty as no organization,
    ''' and Organization_ID exposes it as a plain Guid.
    ''' </summary>
    Private _Org_ID As System.Nullable(Of System.Guid)
    ''' <summary>
    ''' Free text. No shown code checks or requires it.
    ''' </summary>
    Private _FollowupCd As String
    ''' <summary>
    ''' Validate requires this code to be non-empty.
    ''' </summary>
    Private _TypeCd As String
    ''' <summary>
    ''' Signature key. HasSignature treats both no value and Guid.Empty as unsigned, which feeds
    ''' SignatureWarning.
    ''' </summary>
    Private _SI_ID As System.Nullable(Of System.Guid)
    Private _InsertStfpID As System.Guid
    ''' <summary>
    ''' Stays at Date's minimum until assigned. No constructor here stamps it.
    ''' </summary>
    Private _InsertDt As Date
    Private _ModifyStfpID As System.Guid
    Private _ModifyDt As Date
    ''' <summary>
    ''' The participant constructor sets this from local DateTime.Now with the local offset.
    ''' ShortDate reads it and writes it back.
    ''' </summary>
    Private _RecordedDt As DateTimeOffset
    ''' <summary>
    ''' CloneMe copies this and RecordedDtDate, but nothing in the class derives them from
    ''' RecordedDt.
    ''' </summary>
    Private _RecordedDtAsSaved As DateTimeOffset
    Private _RecordedDtDate As Date

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Leaves every key empty, both nullable keys without a value and every code Nothing. CloneMe
    ''' builds its copy from here.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub

#End Region

#Region "Public Properties"

    Public Overridable Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As System.Guid)
            _ID = Value
        End Set
    End Property

    Public Overridable Property Part_ID() As System.Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal Value As System.Guid)
            _Part_ID = Value
        End Set
    End Property

    Public Overridable Property Org_ID() As System.Nullable(Of System.Guid)
        Get
            Return _Org_ID
        End Get
        Set(ByVal Value As System.Nullable(Of System.Guid))
            _Org_ID = Value
        End Set
    End Property

    Public Overridable Property FollowupCd() As String
        Get
            Return _FollowupCd
        End Get
        Set(ByVal Value As String)
            _FollowupCd = Value
        End Set
    End Property

    Public Overridable Property TypeCd() As String
        Get
            Return _TypeCd
        End Get
        Set(ByVal Value As String)
            _TypeCd = Value
        End Set
    End Property

    Public Overridable Property SI_ID() As System.Nullable(Of System.Guid)
        Get
            Return _SI_ID
        End Get
        Set(ByVal Value As System.Nullable(Of System.Guid))
            _SI_ID = Value
        End Set
    End Property

    Public Overridable Property InsertStfpID() As System.Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As System.Guid)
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

    Public Overridable Property ModifyStfpID() As System.Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal Value As System.Guid)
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

#End Region

#Region "Custom Methods"

    ''' <summary>
    ''' True for a new or changed record. There are no children to consult.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        CheckIfSaveNeeded = Me.isNew OrElse Me.isChanged
    End Function

    ''' <summary>
    ''' For example, a new record gives False here and True from CheckIfSaveNeeded.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        RemoveUnchanged = Not (Me.isNew OrElse Me.isChanged)
    End Function

    ''' <summary>
    ''' Copies the stored fields only. The result is an independent object with the same keys,
    ''' including ID.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantReferral
        CloneMe = New cParticipantReferral

        CloneMe.ID = Me._ID
        CloneMe.Part_ID = Me._Part_ID
        CloneMe.Org_ID = Me._Org_ID
        CloneMe.FollowupCd = Me._FollowupCd
        CloneMe.TypeCd = Me._TypeCd
        CloneMe.SI_ID = Me._SI_ID
        CloneMe.InsertStfpID = Me._InsertStfpID
        CloneMe.InsertDt = Me._InsertDt
        CloneMe.ModifyStfpID = Me._ModifyStfpID
        CloneMe.ModifyDt = Me._ModifyDt
        CloneMe.RecordedDt = Me._RecordedDt
        CloneMe.RecordedDtAsSaved = Me._RecordedDtAsSaved
        CloneMe.RecordedDtDate = Me._RecordedDtDate

    End Function

#End Region


End Class
