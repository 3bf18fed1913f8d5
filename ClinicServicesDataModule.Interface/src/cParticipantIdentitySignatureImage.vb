' Holds a captured signature image for a benefit family, together with the reason code used when
' no signature is taken. The BenefitFamilyID constructor seeds a new record, and Validate requires
' a reason only while the NoSignatureChecked flag is on. CloneMe copies every field, the flag
' included, onto an empty instance. CheckIfSaveNeeded and RemoveUnchanged report from the
' inherited isNew and isChanged flags.
Imports System
Imports System.Collections.Generic
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
<HasSelfValidation(), Serializable()> _
Public Class cParticipantIdentitySignatureImage
    Inherits cWICBusinessObject
#Region "special"
    ''' <summary>
    ''' Validation changes data: the stored reason code is trimmed in place before the check. A
    ''' value of only spaces becomes an empty string and gives 9001, and a padded code such as " A "
    ''' is kept as "A" afterwards. With the flag off, the reason is neither trimmed nor checked.
    ''' </summary>
    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)
        If _noSignatureChecked Then
            If _NoSignatureReasonCd IsNot Nothing Then
                _NoSignatureReasonCd = _NoSignatureReasonCd.Trim()
            End If
            If String.IsNullOrEmpty(_NoSignatureReasonCd) Then
                Dim fields As New List(Of [String])()
                fields.Add("No Signature Reason")
                results.AddResult(New WICValidationResult(fields, "9001", Me, "No Signature Reason", Nothing, Nothing))
            End If
        End If
 
    End Sub

    ''' <summary>
    ''' Unlike the hearing constructor, there is no isNew argument here. The test reads the
    ''' inherited flag, so the ID, family link and dates are filled in only if the base type already
    ''' reports the object as new. CaptureDt is local time while InsertDt is UTC.
    ''' </summary>
    Public Sub New(BenefitFamilyID As Guid)
        If isNew Then
            _ID = System.Guid.NewGuid()
            _BFam_ID = BenefitFamilyID
            _CaptureDt = System.DateTime.Now
            _noSignatureChecked = False
            _InsertDt = DateTime.UtcNow
        End If
    End Sub

    ''' <summary>
    ''' Gates the no-signature rule in Validate; CloneMe copies it through the NoSignatureChecked
    ''' property.
    ''' </summary>
    Private _noSignatureChecked As Boolean = False
    Public Property NoSignatureChecked() As Boolean
        Get
            Return _noSignatureChecked
        End Get
        Set(value As Boolean)
            _noSignatureChecked = value
        End Set
    End Property
#End Region
#Region "standard"
    ''' <summary>
    ''' Leaves all fields at their defaults, including a null image and an unset CaptureDt; CloneMe
    ''' starts from here.
    ''' </summary>
    Public Sub New()
    End Sub

    Private _ID As Guid

    Private _BFam_ID As Guid

    ''' <summary>
    ''' Raw image bytes. The property hands out and takes in the array itself, so callers share it
    ''' with this object.
    ''' </summary>
    Private _CapturedImage As Byte()

    Private _CaptureDt As Nullable(Of DateTime)

    Private _SPP_ID As Nullable(Of Guid)

    Private _UserText As String

    Private _NoSignatureReasonCd As String

    Private _PersonType As String

    Private _InsertStfpId As Guid

    Private _InsertDt As DateTime

    Private _FMem_ID As Nullable(Of Guid)

    Private _ProofofIdentityCd As String

    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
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
        Set(ByVal value As Byte())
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

    Public Overridable Property FMem_ID() As Nullable(Of Guid)
        Get
            Return _FMem_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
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

    ''' <summary>
    ''' True for a record the inherited flags mark as new or changed; RemoveUnchanged returns the
    ''' opposite.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As [Boolean]
        Return isNew OrElse isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As [Boolean]
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' The image array reference is copied, not its bytes. The clone and the original therefore
    ''' share one array, and a change to its contents shows in both.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantIdentitySignatureImage
        Dim newObj As New cParticipantIdentitySignatureImage()
        newObj.ID = _ID
        newObj.BFam_ID = _BFam_ID
        newObj.CapturedImage = _CapturedImage
        newObj.CaptureDt = _CaptureDt
        newObj.SPP_ID = _SPP_ID
        newObj.UserText = _UserText
        newObj.NoSignatureReasonCd = _NoSignatureReasonCd
        newObj.NoSignatureChecked = _noSignatureChecked
        newObj.PersonType = _PersonType
        newObj.InsertStfpId = _InsertStfpId
        newObj.InsertDt = _InsertDt
        newObj.FMem_ID = _FMem_ID
        newObj.ProofofIdentityCd = _ProofofIdentityCd

        Return newObj
    End Function
#End Region
End Class
