' Holds one captured signature for a family, keyed by its ID and BFam_ID, with the image bytes,
' the capture time, optional links and a no-signature reason code. NoSignatureChecked decides
' whether Validate, run through the Enterprise Library self-validation attributes, demands a
' reason code; when it is False, no rule is checked at all. The family constructor sets the key,
' the family and a UTC capture time on a new object. CheckIfSaveNeeded and RemoveUnchanged read
' the base new and changed flags.
Imports System
Imports TALMEBEX.Infrastructure
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports Microsoft.Practices.EnterpriseLibrary.Validation

<HasSelfValidation(), Serializable()>
Public Class cFamilyReferralSignatureImage
    Inherits Infrastructure.[Interface].BusinessEntities.cWICBusinessObject

#Region " Class Members "

    ''' <summary>
    ''' CloneMe copies this flag, so a clone keeps the reason check.
    ''' </summary>
    Private _noSignatureChecked As Boolean = False

    Private _ID As Guid
    Private _BFam_ID As Guid
    Private _CapturedImage As Byte()
    Private _CaptureDt As Nullable(Of Date)
    Private _SPP_ID As Nullable(Of Guid)
    Private _UserText As String
    Private _NoSignatureReasonCd As String
    Private _PersonType As String
    Private _InsertStfpId As Guid
    Private _InsertDt As Date
    Private _FMem_ID As Nullable(Of Guid)
    Private _ProofofIdentityCd As String

#End Region

    ''' <summary>
    ''' Has only one rule: with the flag set, a reason code that is Nothing, empty or only spaces
    ''' adds a "9001" result naming "No Signature Reason". A missing image is not checked here.
    ''' </summary>
    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)

        '  Null Reason Code
        If _noSignatureChecked Then
            If Not _NoSignatureReasonCd Is Nothing Then
                ' Trimming writes back to the field, so running Validate changes the stored code,
                ' and a code of only spaces becomes empty and fails the next test.
                _NoSignatureReasonCd = _NoSignatureReasonCd.Trim
            End If
            If String.IsNullOrEmpty(_NoSignatureReasonCd) Then
                Dim members As New List(Of String)
                members.Add("No Signature Reason")
                results.AddResult(New WICValidationResult(members, "9001", Me, "No Signature Reason", Nothing, Nothing))
            End If
        End If

    End Sub

    Public Sub New(ByVal BenefitFamilyID As Guid)

        MyBase.new()

        ' Depends on the base isNew flag; an object the base does not mark new keeps an empty ID
        ' and family and a Nothing CaptureDt.
        If MyBase.isNew Then
            _ID = Guid.NewGuid
            _BFam_ID = BenefitFamilyID
            ' UtcNow gives UTC time, unlike the local time cFamilyReferral stores in RecordedDt,
            ' so the two should only be compared after converting.
            _CaptureDt = Date.UtcNow

            _noSignatureChecked = False
        End If

    End Sub

    ''' <summary>
    ''' Setting this True makes Validate require NoSignatureReasonCd; it is not tied to
    ''' CapturedImage anywhere in this class.
    ''' </summary>
    Public Property NoSignatureChecked As Boolean
        Get
            Return _noSignatureChecked

        End Get
        Set(value As Boolean)
            _noSignatureChecked = value

        End Set
    End Property

#Region " Properties "

    Public Sub New()
        MyBase.new()
    End Sub


    Public Overridable Property ID As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property BFam_ID As Guid
        Get
            Return _BFam_ID
        End Get
        Set(ByVal value As Guid)
            _BFam_ID = value
        End Set
    End Property

    ''' <summary>
    ''' The getter and setter pass the array reference, so a caller who changes the returned bytes
    ''' changes this object's image too.
    ''' </summary>
    Public Overridable Property CapturedImage As Byte()
        Get
            Return _CapturedImage
        End Get
        Set(ByVal value As Byte())
            _CapturedImage = value
        End Set
    End Property

    Public Overridable Property CaptureDt As Nullable(Of Date)
        Get
            Return _CaptureDt
        End Get
        Set(ByVal value As Nullable(Of Date))
            _CaptureDt = value
        End Set
    End Property

    Public Overridable Property SPP_ID As Nullable(Of Guid)
        Get
            Return _SPP_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _SPP_ID = value
        End Set
    End Property

    Public Overridable Property UserText As String
        Get
            Return _UserText
        End Get
        Set(ByVal value As String)
            _UserText = value
        End Set
    End Property

    Public Overridable Property NoSignatureReasonCd As String
        Get
            Return _NoSignatureReasonCd
        End Get
        Set(ByVal value As String)
            _NoSignatureReasonCd = value
        End Set
    End Property

    Public Overridable Property PersonType As String
        Get
            Return _PersonType
        End Get
        Set(ByVal value As String)
            _PersonType = value
        End Set
    End Property

    Public Overridable Property InsertStfpId As Guid
        Get
            Return _InsertStfpId
        End Get
        Set(ByVal value As Guid)
            _InsertStfpId = value
        End Set
    End Property

    Public Overridable Property InsertDt As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As Date)
            _InsertDt = value
        End Set
    End Property

    Public Overridable Property FMem_ID As Nullable(Of Guid)
        Get
            Return _FMem_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _FMem_ID = value
        End Set
    End Property

    Public Overridable Property ProofofIdentityCd As String
        Get
            Return _ProofofIdentityCd
        End Get
        Set(ByVal value As String)
            _ProofofIdentityCd = value
        End Set
    End Property

#End Region

    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return MyBase.isNew OrElse MyBase.isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        ' Always the negation of CheckIfSaveNeeded, so an object is either kept for saving or
        ' marked for removal, never both.
        Return Not (MyBase.isNew OrElse MyBase.isChanged)
    End Function

    Public Overridable Function CloneMe() As cFamilyReferralSignatureImage
        Dim ClonedBusinessObject As New cFamilyReferralSignatureImage()
        ClonedBusinessObject.ID = Me._ID
        ClonedBusinessObject.BFam_ID = Me._BFam_ID
        ' Only the array reference is copied, so the clone and this object share one byte array.
        ClonedBusinessObject.CapturedImage = Me._CapturedImage
        ClonedBusinessObject.CaptureDt = Me._CaptureDt
        ClonedBusinessObject.SPP_ID = Me._SPP_ID
        ClonedBusinessObject.UserText = Me._UserText
        ClonedBusinessObject.NoSignatureReasonCd = Me._NoSignatureReasonCd
        ClonedBusinessObject.PersonType = Me._PersonType
        ClonedBusinessObject.InsertStfpId = Me._InsertStfpId
        ClonedBusinessObject.InsertDt = Me._InsertDt
        ClonedBusinessObject.FMem_ID = Me._FMem_ID
        ClonedBusinessObject.ProofofIdentityCd = Me._ProofofIdentityCd
        ClonedBusinessObject.NoSignatureChecked = Me._noSignatureChecked

        Return ClonedBusinessObject
    End Function
End Class
