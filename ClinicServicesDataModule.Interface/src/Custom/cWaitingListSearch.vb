' Represents one waiting-list row, with display helpers and save bookkeeping layered on
' cWICBusinessObject. The bracketed properties hold the stored columns. LAClinic, Category, Name
' and EffectiveDtString derive display text from those columns, and Name and EffectiveDtString
' also overwrite their backing fields on every read. CheckIfSaveNeeded and RemoveUnchanged read
' the inherited isNew and isChanged flags, and cWaitingListSearchDatasetEntity calls them to
' decide what to keep. cWaitingListUpdateParticipant is a separate small carrier pairing a
' participant ID with an action text.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

Namespace Custom
<Serializable()> _
 <HasSelfValidationAttribute()> _
Public Class cWaitingListSearch
    Inherits cWICBusinessObject

#Region "Local Datastores"
    ''' <summary>
    ''' Name compares this case-insensitively with YES to choose the first-name-first order.
    ''' </summary>
    Private _displayName As String
    Private _effectiveDtString As String
    Private _name As String

    'From cWaitingListSearchDetailView
    Private _laid As Guid
    Private _clinicid As Guid

#End Region

#Region "Separated Daterange"
    ''' <summary>
    ''' Joins agency and clinic numbers with a hyphen; a missing nullable value formats as empty
    ''' text, so agency 12 with no clinic gives 12-.
    ''' </summary>
    Public ReadOnly Property LAClinic() As String
        Get
            Return _FFLocalAgencyID.ToString & "-" & _FFclinicId.ToString
        End Get
    End Property

    ''' <summary>
    ''' Returns Participanttypecd unchanged.
    ''' </summary>
    Public ReadOnly Property Category() As String
        Get
            Return _Participanttypecd
        End Get
    End Property

#End Region

#Region "Constructors and Properties"
    Public Property DisplayName() As String
        Get
            Return _displayName
        End Get
        Set(ByVal value As String)
            _displayName = value
        End Set
    End Property

    Public Property La_ID() As Guid
        Get
            Return _laid
        End Get
        Set(ByVal value As Guid)
            _laid = value
        End Set
    End Property

    Public Property clinic_ID() As Guid
        Get
            Return _clinicid
        End Get
        Set(ByVal value As Guid)
            _clinicid = value
        End Set
    End Property

    ''' <summary>
    ''' Recomputes on every read and stores the result in _name. When DisplayName is YES in any
    ''' case, the order is first, middle, last, with a comma and the suffix added only when a suffix
    ''' is present. Otherwise the order is last, comma, suffix, first, middle, and the comma is
    ''' written even without a suffix. Missing parts join as empty text. Example: first F, middle M,
    ''' last L and no suffix give F M L under YES and L, F M otherwise.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            If _displayName IsNot Nothing AndAlso _displayName.ToUpper().Equals("YES") Then
                _name = _Firstname + " " + _Middlename + " " + _Lastname
                If (Not _Lastnamesuffix Is Nothing) Then _name = _name + "," + _Lastnamesuffix
            Else
                _name = _Lastname + "," + _Lastnamesuffix + " " + _Firstname + " " + _Middlename
            End If
            ' Truncates to 60 characters: a 65-character result keeps its first 60, and one of
            ' exactly 60 is unchanged.
            If (_name.Length >= 60) Then _name = _name.Substring(0, 60)
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' Whenever EffectiveDt has a value, the getter replaces the stored text with that date in the
    ''' MM/dd/yyyy pattern. A value given through the setter is therefore returned only while
    ''' EffectiveDt is empty.
    ''' </summary>
    Public Property EffectiveDtString() As String
        Get
            If _EffectiveDt.ToString() <> String.Empty Then _effectiveDtString = _EffectiveDt.Value.ToString("MM/dd/yyyy")
            Return _effectiveDtString
        End Get
        Set(ByVal value As String)
            _effectiveDtString = value
        End Set
    End Property

    'Can be set during save action to designate if this record can be updated with this save.
    Private _canUpdate As Boolean
    Public Property CanUpdate() As Boolean
        Get
            Return _canUpdate
        End Get
        Set(ByVal value As Boolean)
            _canUpdate = value
        End Set
    End Property

    ''' <summary>
    ''' Runs the cWICBusinessObject constructor first; every stored column starts as Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' True when the inherited state is new or changed. RemoveUnchanged returns exactly the
    ''' opposite, so the dataset entity either keeps each row for saving or drops it, never both.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return (isNew OrElse isChanged)
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function
#End Region

#Region "cWaitingListSearch as passed in from DB"
    ''' <summary>
    ''' Each stored column is a plain Overridable property over a nullable or string field. CloneMe
    ''' assigns them through these properties, so any override runs during cloning.
    ''' </summary>
    Public Overridable Property [BfamId]() As Guid?
        Get
            Return Me._BfamId
        End Get
        Set(ByVal Value As Guid?)
            Me._BfamId = Value
        End Set
    End Property
    Private _BfamId As Guid?

    Public Overridable Property [PartID]() As Guid?
        Get
            Return Me._PartID
        End Get
        Set(ByVal Value As Guid?)
            Me._PartID = Value
        End Set
    End Property
    Private _PartID As Guid?

    Public Overridable Property [FFFamilyID]() As Integer?
        Get
            Return Me._FFFamilyID
        End Get
        Set(ByVal Value As Integer?)
            Me._FFFamilyID = Value
        End Set
    End Property
    Private _FFFamilyID As Integer?

    Public Overridable Property [FFclinicId]() As Integer?
        Get
            Return Me._FFclinicId
        End Get
        Set(ByVal Value As Integer?)
            Me._FFclinicId = Value
        End Set
    End Property
    Private _FFclinicId As Integer?

    Public Overridable Property [FFLocalAgencyID]() As Integer?
        Get
            Return Me._FFLocalAgencyID
        End Get
        Set(ByVal Value As Integer?)
            Me._FFLocalAgencyID = Value
        End Set
    End Property
    Private _FFLocalAgencyID As Integer?

    Public Overridable Property [FFmemberID]() As Integer?
        Get
            Return Me._FFmemberID
        End Get
        Set(ByVal Value As Integer?)
            Me._FFmemberID = Value
        End Set
    End Property
    Private _FFmemberID As Integer?

    Public Overridable Property [Firstname]() As String
        Get
            Return Me._Firstname
        End Get
        Set(ByVal Value As String)
            Me._Firstname = Value
        End Set
    End Property
    Private _Firstname As String

    Public Overridable Property [Lastname]() As String
        Get
            Return Me._Lastname
        End Get
        Set(ByVal Value As String)
            Me._Lastname = Value
        End Set
    End Property
    Private _Lastname As String

    Public Overridable Property [Middlename]() As String
        Get
            Return Me._Middlename
        End Get
        Set(ByVal Value As String)
            Me._Middlename = Value
        End Set
    End Property
    Private _Middlename As String

    Public Overridable Property [Lastnamesuffix]() As String
        Get
            Return Me._Lastnamesuffix
        End Get
        Set(ByVal Value As String)
            Me._Lastnamesuffix = Value
        End Set
    End Property
    Private _Lastnamesuffix As String

    Public Overridable Property [Participanttypecd]() As String
        Get
            Return Me._Participanttypecd
        End Get
        Set(ByVal Value As String)
            Me._Participanttypecd = Value
        End Set
    End Property
    Private _Participanttypecd As String

    Public Overridable Property [Priority]() As Integer?
        Get
            Return Me._Priority
        End Get
        Set(ByVal Value As Integer?)
            Me._Priority = Value
        End Set
    End Property
    Private _Priority As Integer?

    Public Overridable Property [EffectiveDt]() As DateTimeOffset?
        Get
            Return Me._EffectiveDt
        End Get
        Set(ByVal Value As DateTimeOffset?)
            Me._EffectiveDt = Value
        End Set
    End Property
    Private _EffectiveDt As DateTimeOffset?
    ''' <summary>
    ''' Separate from EffectiveDt; nothing in this class keeps the two in step.
    ''' </summary>
    Public Overridable Property [EffectiveDtAsSaved]() As DateTimeOffset?
        Get
            Return Me._EffectiveDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            Me._EffectiveDtAsSaved = Value
        End Set
    End Property
    Private _EffectiveDtAsSaved As DateTimeOffset?
    ''' <summary>
    ''' Date-only companion to EffectiveDt; EffectiveDtString reads EffectiveDt, not this.
    ''' </summary>
    Public Overridable Property [EffectiveDtDate]() As Date?
        Get
            Return Me._EffectiveDtDate
        End Get
        Set(ByVal Value As Date?)
            Me._EffectiveDtDate = Value
        End Set
    End Property
    Private _EffectiveDtDate As Date?

    Public Overridable Property [EndDate]() As DateTimeOffset?
        Get
            Return Me._EndDate
        End Get
        Set(ByVal Value As DateTimeOffset?)
            Me._EndDate = Value
        End Set
    End Property
    Private _EndDate As DateTimeOffset?

    Public Overridable Property [EndDateAsSaved]() As DateTimeOffset?
        Get
            Return Me._EndDateAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            Me._EndDateAsSaved = Value
        End Set
    End Property
    Private _EndDateAsSaved As DateTimeOffset?

    Public Overridable Property [EndDateDate]() As Date?
        Get
            Return Me._EndDateDate
        End Get
        Set(ByVal Value As Date?)
            Me._EndDateDate = Value
        End Set
    End Property
    Private _EndDateDate As Date?

    'BR022
    Public Overridable Property [DeceasedIn]() As Boolean?
        Get
            Return Me._DeceasedIn
        End Get
        Set(ByVal Value As Boolean?)
            Me._DeceasedIn = Value
        End Set
    End Property
    Private _DeceasedIn As Boolean?

    Public Overridable Property [OverageIn]() As Boolean?
        Get
            Return Me._OverageIn
        End Get
        Set(ByVal Value As Boolean?)
            Me._OverageIn = Value
        End Set
    End Property
    Private _OverageIn As Boolean?

    Public Overridable Property [ResultCount]() As Integer?
        Get
            Return Me._ResultCount
        End Get
        Set(ByVal Value As Integer?)
            Me._ResultCount = Value
        End Set
    End Property
    Private _ResultCount As Integer?

    Public Overridable Property [BFam_InvestigatorCd]() As String
        Get
            Return Me._BFam_InvestigatorCd
        End Get
        Set(ByVal Value As String)
            Me._BFam_InvestigatorCd = Value
        End Set
    End Property
    Private _BFam_InvestigatorCd As String

    Public Overridable Property [VOC]() As String
        Get
            Return Me._VOC
        End Get
        Set(ByVal Value As String)
            Me._VOC = Value
        End Set
    End Property
    Private _VOC As String

#Region "Clone Support"
    ''' <summary>
    ''' Builds a new row and copies every stored column through its property. DisplayName, La_ID,
    ''' clinic_ID, CanUpdate and the cached display strings are not copied. Nothing inherited from
    ''' cWICBusinessObject is set, so the clone's new and changed state is whatever a fresh instance
    ''' gets from its constructor.
    ''' </summary>
    Public Overridable Function CloneMe() As cWaitingListSearch
        Dim mine As New cWaitingListSearch
        'from displayed datarows
        mine.[BfamId] = Me._BfamId
        mine.[PartID] = Me._PartID
        mine.[FFFamilyID] = Me._FFFamilyID
        mine.[FFclinicId] = Me._FFclinicId
        mine.[FFLocalAgencyID] = Me._FFLocalAgencyID
        mine.[FFmemberID] = Me._FFmemberID
        mine.[Firstname] = Me._Firstname
        mine.[Lastname] = Me._Lastname
        mine.[Middlename] = Me._Middlename
        mine.[Lastnamesuffix] = Me._Lastnamesuffix
        mine.[Participanttypecd] = Me._Participanttypecd
        mine.[Priority] = Me._Priority
        mine.[EffectiveDt] = Me._EffectiveDt
        mine.[EffectiveDtAsSaved] = Me._EffectiveDtAsSaved
        mine.[EffectiveDtDate] = Me._EffectiveDtDate
        mine.[EndDate] = Me._EndDate
        mine.[EndDateAsSaved] = Me._EndDateAsSaved
        mine.[EndDateDate] = Me._EndDateDate
        mine.[DeceasedIn] = Me._DeceasedIn
        mine.[OverageIn] = Me._OverageIn
        mine.[ResultCount] = Me._ResultCount
        mine.[BFam_InvestigatorCd] = Me._BFam_InvestigatorCd
        mine.[VOC] = Me._VOC

        Return mine
    End Function
#End Region
#End Region

End Class


#Region "Support Classes"
''' <summary>
''' Serializable pair of a participant ID and an action text; no values of Action are checked here.
''' </summary>
<Serializable()> _
Public Class cWaitingListUpdateParticipant
#Region "Properties"
    Private _Part_ID As System.Guid
    Public Property Part_ID() As System.Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal value As System.Guid)
            _Part_ID = value
        End Set
    End Property

    Private _action As String
    Public Property Action() As String
        Get
            Return _action
        End Get
        Set(ByVal value As String)
            _action = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Calls Object's constructor; Part_ID starts as Guid.Empty and Action as Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

End Class
#End Region

End Namespace
