' Holds the stored fields of a participant identity record as plain get/set properties over
' private backing fields, and no setter checks or converts its value. The constructors, Validate,
' CheckIfSaveNeeded, RemoveUnchanged and CloneMe of the same partial class read and write these
' fields. That declaration also creates the two program lists exposed at the end. Every property
' is Overridable, so a derived type may wrap any of them.
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities


Partial Public Class cParticipantIdentity
    Inherits TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject

#Region "Private Variables"

    ''' <summary>
    ''' Primary key. It stays Guid.Empty until the isnew constructor generates one, or until a
    ''' caller or CloneMe assigns it.
    ''' </summary>
    Private _ID As System.Guid
    ''' <summary>
    ''' Participant key. Both participantId constructors set it.
    ''' </summary>
    Private _Part_ID As System.Guid
    ''' <summary>
    ''' Validate requires this code unless provisional proof applies. When CollectReasonForAffidivit
    ''' is set, an "AFFD" value also turns on the affidavit reason and signature checks.
    ''' </summary>
    Private _ProofOfIdentityCd As String
    ''' <summary>
    ''' Validate requires it only in the affidavit case described for ProofOfIdentityCd.
    ''' </summary>
    Private _AffiidavitReasonCd As String
    ''' <summary>
    ''' Validate always requires it. A value that trims and upper-cases to "NO" makes the
    ''' confirmation date and medical reason required.
    ''' </summary>
    Private _PhysicallySeenCd As String
    ''' <summary>
    ''' Validate requires it only when PhysicallySeenCd is "NO".
    ''' </summary>
    Private _MedicalReasonCd As String
    ''' <summary>
    ''' Signature key. Validate treats both no value and Guid.Empty as a missing signature.
    ''' </summary>
    Private _SI_ID As System.Nullable(Of System.Guid)
    ''' <summary>
    ''' The isnew constructor sets this from its staffpersonid argument.
    ''' </summary>
    Private _InsertStfpID As System.Guid
    ''' <summary>
    ''' The isnew constructor stamps this with UTC time, not local time.
    ''' </summary>
    Private _InsertDt As Date
    ''' <summary>
    ''' No constructor shown sets this, so it stays Guid.Empty until assigned.
    ''' </summary>
    Private _ModifyStfpID As System.Guid
    ''' <summary>
    ''' The isnew constructor stamps this in UTC, like InsertDt.
    ''' </summary>
    Private _ModifyDt As Date
    ''' <summary>
    ''' Nothing means the identity is not confirmed. Validate rejects a calendar date later than
    ''' today, and requires a value when PhysicallySeenCd is "NO".
    ''' </summary>
    Private _ConfirmationDt As System.Nullable(Of System.DateTimeOffset)
    ''' <summary>
    ''' CloneMe copies this and ConfirmationDtDate, but nothing in the class keeps either of them in
    ''' step with ConfirmationDt.
    ''' </summary>
    Private _ConfirmationDtAsSaved As System.Nullable(Of System.DateTimeOffset)
    Private _ConfirmationDtDate As System.Nullable(Of System.DateTime)
    ''' <summary>
    ''' The isnew constructor sets this from local DateTime.Now, which carries the local offset. The
    ''' ShortDate setter writes a midnight value or DateTimeOffset.MinValue.
    ''' </summary>
    Private _RecordedDt As DateTimeOffset
    ''' <summary>
    ''' CloneMe copies this and RecordedDtDate, but nothing in the class derives them from
    ''' RecordedDt.
    ''' </summary>
    Private _RecordedDtAsSaved As DateTimeOffset
    Private _RecordedDtDate As Date
    Private _UseHIECd As String

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Leaves every Guid empty and every code Nothing, unlike the isnew constructor, which sets the
    ''' codes to empty strings. CloneMe builds its copy through this constructor.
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

    Public Overridable Property ProofOfIdentityCd() As String
        Get
            Return _ProofOfIdentityCd
        End Get
        Set(ByVal Value As String)
            _ProofOfIdentityCd = Value
        End Set
    End Property

    Public Overridable Property AffiidavitReasonCd() As String
        Get
            Return _AffiidavitReasonCd
        End Get
        Set(ByVal Value As String)
            _AffiidavitReasonCd = Value
        End Set
    End Property

    Public Overridable Property PhysicallySeenCd() As String
        Get
            Return _PhysicallySeenCd
        End Get
        Set(ByVal Value As String)
            _PhysicallySeenCd = Value
        End Set
    End Property

    Public Overridable Property MedicalReasonCd() As String
        Get
            Return _MedicalReasonCd
        End Get
        Set(ByVal Value As String)
            _MedicalReasonCd = Value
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

    Public Overridable Property ConfirmationDt() As System.Nullable(Of System.DateTimeOffset)
        Get
            Return _ConfirmationDt
        End Get
        Set(ByVal Value As System.Nullable(Of System.DateTimeOffset))
            _ConfirmationDt = Value
        End Set
    End Property

    Public Overridable Property ConfirmationDtAsSaved() As System.Nullable(Of System.DateTimeOffset)
        Get
            Return _ConfirmationDtAsSaved
        End Get
        Set(ByVal Value As System.Nullable(Of System.DateTimeOffset))
            _ConfirmationDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property ConfirmationDtDate() As System.Nullable(Of System.DateTime)
        Get
            Return _ConfirmationDtDate
        End Get
        Set(ByVal Value As System.Nullable(Of System.DateTime))
            _ConfirmationDtDate = Value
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

    Public Overridable Property UseHIECd() As String
        Get
            Return _UseHIECd
        End Get
        Set(ByVal Value As String)
            _UseHIECd = Value
        End Set
    End Property

    ''' <summary>
    ''' The backing list is created empty when the object is built. CheckIfSaveNeeded,
    ''' RemoveUnchanged and CloneMe all iterate it without a null check, so it must not be set to
    ''' Nothing.
    ''' </summary>
    Public Overridable Property cParticipantProgramList() As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantProgram)
        Get
            Return _cParticipantProgramList
        End Get
        Set(ByVal Value As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantProgram))
            _cParticipantProgramList = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds programs removed from the record. Any entry makes CheckIfSaveNeeded True,
    ''' RemoveUnchanged drops entries that are still new, and CloneMe does not copy this list.
    ''' </summary>
    Public Overridable Property cParticipantProgramDeletedList() As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantProgram)
        Get
            Return _cParticipantProgramDeletedList
        End Get
        Set(ByVal Value As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantProgram))
            _cParticipantProgramDeletedList = Value
        End Set
    End Property

#End Region

End Class
