' Stores a signature capture tied to a benefit family as a serializable business object on
' cWICBusinessObject. It holds the image bytes, capture time, optional related IDs, free text, a
' no-signature reason code, a person type, a proof-of-identity code and insert stamps. The
' one-argument constructor fills ID, family, capture time and insert time only when the inherited
' isNew flag is already True at that point. The parameterless constructor leaves fields at
' defaults for CloneMe. There are no modify stamps, and save checks rely on the inherited flags
' alone.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.ClinicServicesDataModule.[Interface].BusinessEntities
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

<Serializable(), HasSelfValidation()>
Public Class cParticipantViolationSignatureImage
    Inherits cWICBusinessObject

#Region "Constructor"
    ''' <summary>
    ''' No isNew parameter exists here, so the test reads the inherited member; if it is False
    ''' during construction, nothing is set and BenefitFamilyID is ignored.
    ''' </summary>
    Public Sub New(ByVal BenefitFamilyID As Guid)
        If isNew Then
            _ID = Guid.NewGuid
            _BFam_ID = BenefitFamilyID
            ' CaptureDt is taken in local time while InsertDt below is UTC, so comparing the two
            ' directly mixes time bases.
            _CaptureDt = DateTime.Now
            _InsertDt = System.DateTime.UtcNow

        End If
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Leaves every field at its default, including a Nothing image array.
    ''' </summary>
    Public Sub New()

    End Sub
    Private _ID As System.Guid
    Public Overridable Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As System.Guid)
            _ID = value
        End Set
    End Property

    Private _BFam_ID As System.Guid
    Public Overridable Property BFam_ID() As System.Guid
        Get
            Return _BFam_ID
        End Get
        Set(ByVal value As System.Guid)
            _BFam_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Raw image bytes held by reference; the getter hands out the same array, so changing its
    ''' contents changes this object's image.
    ''' </summary>
    Private _CapturedImage As Byte()
    Public Overridable Property CapturedImage() As Byte()
        Get
            Return _CapturedImage
        End Get
        Set(ByVal value As Byte())
            _CapturedImage = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable local time; stays Nothing unless the one-argument constructor ran with isNew True
    ''' or a caller set it.
    ''' </summary>
    Private _CaptureDt As System.Nullable(Of Date)
    Public Overridable Property CaptureDt() As System.Nullable(Of Date)
        Get
            Return _CaptureDt
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            _CaptureDt = value
        End Set
    End Property

    ''' <summary>
    ''' SPP_ID and FMem_ID are optional keys; Nothing means no link.
    ''' </summary>
    Private _SPP_ID As System.Nullable(Of System.Guid)
    Public Overridable Property SPP_ID() As System.Nullable(Of System.Guid)
        Get
            Return _SPP_ID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
            _SPP_ID = value
        End Set
    End Property

    Private _UserText As String
    Public Overridable Property UserText() As String
        Get
            Return _UserText
        End Get
        Set(ByVal value As String)
            _UserText = value
        End Set
    End Property

    Private _NoSignatureReasonCd As String
    Public Overridable Property NoSignatureReasonCd() As String
        Get
            Return _NoSignatureReasonCd
        End Get
        Set(ByVal value As String)
            _NoSignatureReasonCd = value
        End Set
    End Property

    Private _PersonType As String
    Public Overridable Property PersonType() As String
        Get
            Return _PersonType
        End Get
        Set(ByVal value As String)
            _PersonType = value
        End Set
    End Property

    Private _InsertStfpId As System.Guid
    Public Overridable Property InsertStfpId() As System.Guid
        Get
            Return _InsertStfpId
        End Get
        Set(ByVal value As System.Guid)
            _InsertStfpId = value
        End Set
    End Property

    Private _InsertDt As System.DateTime
    Public Overridable Property InsertDt() As System.DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As System.DateTime)
            _InsertDt = value
        End Set
    End Property

    Private _FMem_ID As System.Nullable(Of System.Guid)
    Public Overridable Property FMem_ID() As System.Nullable(Of System.Guid)
        Get
            Return _FMem_ID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
            _FMem_ID = value
        End Set
    End Property

    Private _ProofofIdentityCd As String
    Public Overridable Property ProofofIdentityCd() As String
        Get
            Return _ProofofIdentityCd
        End Get
        Set(ByVal value As String)
            _ProofofIdentityCd = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' True when either inherited flag is set.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        Return isNew OrElse isChanged

    End Function

    ''' <summary>
    ''' Negation of CheckIfSaveNeeded.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        Return Not (isNew OrElse isChanged)

    End Function

    ''' <summary>
    ''' Copies all twelve properties below onto an instance from the parameterless constructor.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantViolationSignatureImage

        Dim Obj As New cParticipantViolationSignatureImage()

        With Obj
            .ID = _ID
            .BFam_ID = _BFam_ID
            ' Copies the array reference, not the bytes, so the clone and the original share one
            ' image buffer.
            .CapturedImage = _CapturedImage
            .CaptureDt = _CaptureDt
            .SPP_ID = _SPP_ID
            .UserText = _UserText
            .NoSignatureReasonCd = _NoSignatureReasonCd
            .PersonType = _PersonType
            .InsertStfpId = _InsertStfpId
            .InsertDt = _InsertDt
            .FMem_ID = _FMem_ID
            .ProofofIdentityCd = _ProofofIdentityCd
        End With

        Return Obj

    End Function
#End Region

End Class
