' Carries one captured signature record as a serializable business entity: the image bytes, the
' capture time, an optional no-signature reason and identity codes, and the keys it belongs to.
' The argument-taking constructor seeds a fresh record, but only when the base class reports the
' object as new. CheckIfSaveNeeded and RemoveUnchanged read the same base flags and always return
' opposite answers, so callers can split records into ones to persist and ones to drop. CloneMe
' builds a field-for-field copy through the public setters.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<HasSelfValidation()>
<Serializable()> Public Class cCertificationSignatureImage
    Inherits TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject

#Region " Constructors "
    ''' <summary>
    ''' Gives a new record its own key, the supplied BFam_ID and the current local time as its
    ''' capture time. If the base does not flag the object as new, the argument is ignored and all
    ''' three stay at their defaults: an empty Guid, an empty Guid and Nothing.
    ''' </summary>
    Public Sub New(ByVal BenefitFamilyID As System.Guid)
        MyBase.New()
        _noSignatureChecked = False
        If MyBase.isNew Then
            _ID = System.Guid.NewGuid
            Me._BFam_ID = BenefitFamilyID
            Me._CaptureDt = Date.Now
        End If
    End Sub
    ''' <summary>
    ''' Leaves every value at its default. CloneMe uses this constructor, and so can any loader that
    ''' fills the properties afterwards.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _noSignatureChecked = False
    End Sub
#End Region

#Region " Properties "


    Private _noSignatureChecked As Boolean

    Private _ID As Guid

    Private _BFam_ID As Guid
    Private _CapturedImage As Byte()
    ''' <summary>
    ''' Nullable, so a record with no capture time can be told apart from one stamped with a real
    ''' date.
    ''' </summary>
    Private _CaptureDt As Nullable(Of DateTime)
    Private _SPP_ID As Nullable(Of Guid)
    Private _UserText As String
    Private _NoSignatureReasonCd As String
    Private _PersonType As String
    Private _InsertStfpId As Guid
    Private _InsertDt As DateTime


    Private _FMem_ID As System.Nullable(Of System.Guid)
    Private _ProofofIdentityCd As String

    Public Overridable Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As System.Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property BFam_ID() As Guid
        Get
            Return _BFam_ID
        End Get
        Set(ByVal value As Guid)
            _BFam_ID = value
        End Set
    End Property
    Public Overridable Property CapturedImage() As Byte()
        Get
            Return _CapturedImage
        End Get
        Set(ByVal value() As Byte)
            _CapturedImage = value
        End Set
    End Property
    Public Overridable Property CaptureDt() As Nullable(Of DateTime)
        Get
            Return _CaptureDt
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _CaptureDt = value
        End Set
    End Property
    Public Overridable Property SPP_ID() As Nullable(Of Guid)
        Get
            Return _SPP_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _SPP_ID = value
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
    Public Overridable Property NoSignatureReasonCd() As String
        Get
            Return _NoSignatureReasonCd
        End Get
        Set(ByVal value As String)
            _NoSignatureReasonCd = value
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
    Public Overridable Property InsertStfpId() As Guid
        Get
            Return _InsertStfpId
        End Get
        Set(ByVal value As Guid)
            _InsertStfpId = value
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


    Public Overridable Property FMem_ID() As System.Nullable(Of System.Guid)
        Get
            Return _FMem_ID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
            _FMem_ID = value
        End Set
    End Property
    Public Overridable Property ProofofIdentityCd() As String
        Get
            Return _ProofofIdentityCd
        End Get
        Set(ByVal value As String)
            _ProofofIdentityCd = value
        End Set
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' True when the base flags the object as new or changed. For example, an untouched record that
    ''' is not new gives False here and True from RemoveUnchanged.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return MyBase.isNew OrElse MyBase.isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (MyBase.isNew OrElse MyBase.isChanged)
    End Function

    ''' <summary>
    ''' The copy goes through the Overridable setters, so subclass overrides run while it is filled.
    ''' CapturedImage is an array, so both objects share the same byte array, and writing into one's
    ''' bytes shows in the other. This object's new/changed flags are not copied; the copy has
    ''' whatever state the base constructor and setters give it.
    ''' </summary>
    Public Overridable Function CloneMe() As cCertificationSignatureImage
        Dim _certificationSignatureImage As New cCertificationSignatureImage
        With _certificationSignatureImage
            .ID = Me._ID
            .BFam_ID = Me._BFam_ID
            .CapturedImage = Me._CapturedImage
            .CaptureDt = Me._CaptureDt
            .SPP_ID = Me._SPP_ID
            .UserText = Me._UserText
            .NoSignatureReasonCd = Me._NoSignatureReasonCd
            .PersonType = Me._PersonType
            .InsertStfpId = Me._InsertStfpId
            .InsertDt = Me._InsertDt
            .FMem_ID = Me._FMem_ID
            .ProofofIdentityCd = Me._ProofofIdentityCd
        End With
        Return _certificationSignatureImage
    End Function

#End Region

End Class
