''' <summary>
''' Holds one captured signature for a BFam_ID: the image bytes, optional SPP_ID and FMem_ID links,
''' text for user text, a no-signature reason, a person type and a proof-of-identity code, an insert
''' stamp, and a capture time kept as a nullable DateTimeOffset with AsSaved and Date companions.
''' The BenefitFamilyID constructor fills a new object's key fields, and the parameterless one
''' leaves everything unset. CloneMe copies fields without going through the BenefitFamilyID
''' constructor. The save-check pair reads the inherited isNew and isChanged flags.
''' </summary>
<Serializable(), Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
Public Class cSignatureImage
    Inherits Infrastructure.Interface.BusinessEntities.cWICBusinessObject
#Region " Member Variables "
    Private _ID As Guid
    Private _BFam_ID As Guid
    ''' <summary>
    ''' Stored by reference: both the setter and CloneMe pass the same array on, so changing an
    ''' element through one holder changes it for every holder.
    ''' </summary>
    Private _CapturedImage() As Byte
    Private _SPP_ID As Nullable(Of Guid)
    Private _UserText As String
    Private _NoSignatureReasonCd As String
    Private _PersonType As String
    Private _FMem_ID As Nullable(Of Guid)
    Private _ProofofIdentityCd As String
    Private _InsertStfpId As Guid
    Private _InsertDt As Date
    Private _CaptureDt As Nullable(Of DateTimeOffset)
    Private _CaptureDtAsSaved As Nullable(Of DateTimeOffset)
    Private _CaptureDtDate As Nullable(Of Date)
#End Region
#Region " Constructors "
    ''' <summary>
    ''' Fills the fields only when the inherited isNew property reads True at this point, which
    ''' depends on how the base class sets it before this body runs. In that case the object gets a
    ''' fresh Guid, the given family key, and the current local time with its offset as CaptureDt.
    ''' When isNew is False, BenefitFamilyID is ignored.
    ''' </summary>
    Public Sub New(ByVal BenefitFamilyID As Guid)
        If Me.isNew Then
            _ID = Guid.NewGuid
            _BFam_ID  = BenefitFamilyID
            _CaptureDt = New Nullable(Of DateTimeOffset)(System.DateTimeOffset.Now)
        End If
    End Sub
    ''' <summary>
    ''' Leaves CaptureDt as Nothing and ID unset. CloneMe builds its copy from this constructor, so
    ''' the copy keeps the original ID.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region
#Region " Properties "
    Public Overridable Property ID() As Guid
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Guid)
            Me._ID = value
        End Set
    End Property
    Public Overridable Property BFam_ID() As Guid
        Get
            Return Me._BFam_ID
        End Get
        Set(ByVal value As Guid)
            Me._BFam_ID = value
        End Set
    End Property
    Public Overridable Property CapturedImage() As Byte()
        Get
            Return Me._CapturedImage
        End Get
        Set(ByVal value As Byte())
            Me._CapturedImage = value
        End Set
    End Property
	Public Overridable Property SPP_ID() As Nullable(Of Guid)
		Get
			Return Me._SPP_ID
		End Get
		Set(ByVal value As Nullable(Of Guid))
			Me._SPP_ID = value
		End Set
	End Property
    Public Overridable Property UserText() As String
        Get
            Return Me._UserText
        End Get
        Set(ByVal value As String)
            Me._UserText = value
        End Set
    End Property
    Public Overridable Property NoSignatureReasonCd() As String
        Get
            Return Me._NoSignatureReasonCd
        End Get
        Set(ByVal value As String)
            Me._NoSignatureReasonCd = value
        End Set
    End Property
    Public Overridable Property PersonType() As String
        Get
            Return Me._PersonType
        End Get
        Set(ByVal value As String)
            Me._PersonType = value
        End Set
    End Property
	Public Overridable Property FMem_ID() As Nullable(Of Guid)
        Get
			Return Me._FMem_ID
		End Get
		Set(ByVal value As Nullable(Of Guid))
			Me._FMem_ID = value
		End Set
    End Property
    Public Overridable Property ProofofIdentityCd() As String
        Get
            Return Me._ProofofIdentityCd
        End Get
        Set(ByVal value As String)
            Me._ProofofIdentityCd = value
        End Set
    End Property
    Public Overridable Property InsertStfpId() As Guid
        Get
            Return Me._InsertStfpId
        End Get
        Set(ByVal value As Guid)
            Me._InsertStfpId = value
        End Set
    End Property
    Public Overridable Property InsertDt() As Date
        Get
            Return Me._InsertDt
        End Get
        Set(ByVal value As Date)
            Me._InsertDt = value
        End Set
    End Property
	Public Overridable Property CaptureDt() As Nullable(Of DateTimeOffset)
		Get
			Return Me._CaptureDt
		End Get
		Set(ByVal value As Nullable(Of DateTimeOffset))
			Me._CaptureDt = value
		End Set
	End Property
	Public Overridable Property CaptureDtAsSaved() As Nullable(Of DateTimeOffset)
		Get
			Return Me._CaptureDtAsSaved
		End Get
		Set(ByVal value As Nullable(Of DateTimeOffset))
			Me._CaptureDtAsSaved = value
		End Set
	End Property
	Public Overridable Property CaptureDtDate() As Nullable(Of Date)
		Get
			Return Me._CaptureDtDate
		End Get
		Set(ByVal value As Nullable(Of Date))
			Me._CaptureDtDate = value
		End Set
	End Property
#End Region
#Region " Methods "
    ''' <summary>
    ''' Returns True when isNew or isChanged is set, and RemoveUnchanged returns exactly the
    ''' opposite; with both flags False this gives False and RemoveUnchanged gives True.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return Me.isNew OrElse Me.isChanged
    End Function
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (Me.isNew OrElse Me.isChanged)
    End Function
    ''' <summary>
    ''' Copies all fourteen fields, so the clone keeps the original's ID, capture times and family
    ''' key rather than the fresh values the BenefitFamilyID constructor would assign. CapturedImage
    ''' ends up shared with the original.
    ''' </summary>
    Public Overridable Function CloneMe() As cSignatureImage
        Dim Clone As New cSignatureImage
        With Me
            Clone.ID = ._ID
            Clone.BFam_ID = ._BFam_ID
            Clone.CapturedImage = ._CapturedImage
            Clone.SPP_ID = ._SPP_ID
            Clone.UserText = ._UserText
            Clone.NoSignatureReasonCd = ._NoSignatureReasonCd
            Clone.PersonType = ._PersonType
            Clone.FMem_ID = ._FMem_ID
            Clone.ProofofIdentityCd = ._ProofofIdentityCd
            Clone.InsertStfpId = ._InsertStfpId
            Clone.InsertDt = ._InsertDt
            Clone.CaptureDt = ._CaptureDt
            Clone.CaptureDtAsSaved = ._CaptureDtAsSaved
            Clone.CaptureDtDate = ._CaptureDtDate
        End With
        Return Clone
    End Function
#End Region
End Class
