' Carries one captured signature, or the reason none was taken, as a business object. It holds the
' image bytes, capture time, signee id, person type, proof of identity and free user text. It is a
' plain data holder: each property reads or writes its own private field, with no checks or
' derived values. One constructor leaves everything at defaults and the other fills every field at
' once.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Namespace Custom
    Public Class SignatureImage
        Inherits cWICBusinessObject

        ''' <summary>
        ''' Leaves every field at its default: an empty Guid for both ids, and Nothing for the
        ''' strings, the image and the capture time.
        ''' </summary>
        Sub New()
        End Sub

        ''' <summary>
        ''' Arguments are stored as given. The byte array is kept by reference, so later changes to
        ''' the caller's array show through CapturedImage.
        ''' </summary>
        Sub New(ByVal id As Guid, ByVal CapturedImage As Byte(), ByVal CaptureDt As DateTimeOffset?, ByVal UserText As String,
            ByVal PersonType As String, ByVal signee As Guid, ByVal proofOfIdentity As String, ByVal NoSignatureReasonCd As String)
            _id = id
            _CapturedImage = CapturedImage
            _CaptureDt = CaptureDt
            _UserText = UserText
            _PersonType = PersonType
            _signee = signee
            _proofOfIdentity = proofOfIdentity
            _NoSignatureReasonCd = NoSignatureReasonCd
        End Sub

        Private _CapturedImage As Byte()
        ''' <summary>
        ''' Nullable, so a missing capture time stays distinct from any real timestamp.
        ''' </summary>
        Private _CaptureDt As DateTimeOffset?
        Private _UserText As String
        Private _PersonType As String
        Private _NoSignatureReasonCd As String
        Private _signee As Guid
        Private _proofOfIdentity As String
        Private _id As Guid

        ''' <summary>
        ''' Every property is Overridable, so a subclass can replace how a value is read or stored.
        ''' </summary>
        Public Overridable Property ID() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                _id = value
            End Set
        End Property
        Public Overridable Property CapturedImage() As Byte()
            Get
                Return _CapturedImage
            End Get
            Set(ByVal value As Byte())
                _CapturedImage = value
            End Set
        End Property
        Public Overridable Property NoSignatureReasonCd() As String
            Get
                Return _NoSignatureReasonCd
            End Get
            Set(ByVal value As String)
                _NoSignatureReasonCd = value
            End Set
        End Property
        Public Overridable Property CaptureDt() As DateTimeOffset?
            Get
                Return _CaptureDt
            End Get
            Set(ByVal value As DateTimeOffset?)
                _CaptureDt = value
            End Set
        End Property
        Public Overridable Property UserText() As String
            Get
                Return _UserText
            End Get
            Set(ByVal value As String)
                _UserText = value
            End Set
        End Property

        Public Overridable Property PersonType() As String
            Get
                Return _PersonType
            End Get
            Set(ByVal value As String)
                _PersonType = value
            End Set
        End Property
        Public Overridable Property Signee() As Guid
            Get
                Return _signee
            End Get
            Set(ByVal value As Guid)
                _signee = value
            End Set
        End Property

        Public Overridable Property ProofOfIdentity() As String
            Get
                Return _proofOfIdentity
            End Get
            Set(ByVal value As String)
                _proofOfIdentity = value
            End Set
        End Property
    End Class
End Namespace
