Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
''' <summary>
''' Signature captured when a pump is issued, or the reason none was given. Self-validation requires
''' a reason whenever NoSignatureChecked is set.
''' </summary>
<Serializable(), HasSelfValidation()> _
Public Class cBreastPumpSignatureImage
    Inherits cWICBusinessObject

    ''' <summary>
    ''' Decides whether Validate checks anything; while it stays False, Validate adds no result,
    ''' whatever the image or reason holds.
    ''' </summary>
    Private _noSignatureChecked As Boolean = False
    Private _ID As System.Guid
    Private _BFam_ID As System.Guid
    ''' <summary>
    ''' The setter stores the array it is given, so the caller and this object share one array.
    ''' </summary>
    Private _CapturedImage As Byte()
    ''' <summary>
    ''' Nullable so a record built through the parameterless constructor has no capture time until
    ''' one is loaded or set.
    ''' </summary>
    Private _CaptureDt As System.Nullable(Of System.DateTime)
    Private _SPP_ID As System.Nullable(Of System.Guid)
    Private _UserText As String
    Private _NoSignatureReasonCd As String
    Private _PersonType As String
    Private _InsertStfpId As System.Guid
    Private _InsertDt As System.DateTime
    Private _FMem_ID As System.Nullable(Of System.Guid)
    Private _ProofofIdentityCd As String

    ''' <summary>
    ''' Only the no-signature reason is checked here; a missing image or capture date adds no
    ''' result, so a signature with neither passes when NoSignatureChecked is False.
    ''' </summary>
    <SelfValidation()> Public Sub Validate(ByVal results As ValidationResults)

        'retrieve the property value to validate
        If _noSignatureChecked Then
            ' Validation trims the stored reason in place, so after it runs the property returns
            ' the trimmed text. A reason of only spaces trims to empty and fails.
            If (_NoSignatureReasonCd IsNot Nothing) Then
                _NoSignatureReasonCd = _NoSignatureReasonCd.Trim()
            End If
            ' IsNullOrEmpty covers both a reason that was never set and one that trimmed away; for
            ' example "   " becomes "" on the trim above and fails with 9001.
            If String.IsNullOrEmpty(_NoSignatureReasonCd) Then
                Dim fields As New List(Of String)()
                fields.Add("No Signature Reason")
                results.AddResult(New WICValidationResult(fields, "9001", Me, "No Signature Reason", Nothing, Nothing))
            End If
        End If

    End Sub
    ''' <summary>
    ''' Fields are set only when the base object reports itself new. CaptureDt takes local time.
    ''' </summary>
    Public Sub New(ByVal BenefitFamilyID As System.Guid)
        ' When the base object does not report itself new, the constructor sets nothing, so ID and
        ' BFam_ID stay Guid.Empty, CaptureDt stays Nothing and the BenefitFamilyID argument is
        ' ignored.
        If Me.isNew Then
            _ID = Guid.NewGuid()
            _BFam_ID = BenefitFamilyID
            _CaptureDt = Date.Now()
            _noSignatureChecked = False

        End If

    End Sub
    Public Property NoSignatureChecked() As Boolean
        Get
            Return _noSignatureChecked
        End Get
        Set(ByVal value As Boolean)
            _noSignatureChecked = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its default; CloneMe uses this constructor and then assigns each field
    ''' itself.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Overridable Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As System.Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property BFam_ID() As System.Guid
        Get
            Return _BFam_ID
        End Get
        Set(ByVal value As System.Guid)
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

    Public Overridable Property CaptureDt() As System.Nullable(Of System.DateTime)
        Get
            Return _CaptureDt
        End Get
        Set(ByVal value As System.Nullable(Of System.DateTime))
            _CaptureDt = value
        End Set
    End Property

    Public Overridable Property SPP_ID() As System.Nullable(Of System.Guid)
        Get
            Return _SPP_ID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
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

    Public Overridable Property InsertStfpId() As System.Guid
        Get
            Return _InsertStfpId
        End Get
        Set(ByVal value As System.Guid)
            _InsertStfpId = value
        End Set
    End Property

    Public Overridable Property InsertDt() As System.DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As System.DateTime)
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

    ''' <summary>
    ''' The object holds no child objects, so its own isNew and isChanged flags alone decide the
    ''' result.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        If (Me.isNew OrElse Me.isChanged) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the inverse of CheckIfSaveNeeded: True only when the image is neither new nor
    ''' changed.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        If (Me.isNew OrElse Me.isChanged) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Copies each of the thirteen fields declared in this class; the base object's new and changed
    ''' flags are not assigned, so the clone has whatever state a fresh instance gets.
    ''' </summary>
    Public Overridable Function CloneMe() As cBreastPumpSignatureImage
        Dim clone As New cBreastPumpSignatureImage()
        clone.ID = Me._ID
        clone.BFam_ID = Me._BFam_ID
        ' Arrays are reference types, so the clone shares the same byte array. Changing a byte
        ' through either object shows in both.
        clone.CapturedImage = Me._CapturedImage
        clone.CaptureDt = Me._CaptureDt
        clone.SPP_ID = Me._SPP_ID
        clone.UserText = Me._UserText
        ' The reason is copied as stored now, so if Validate has already run, the clone gets the
        ' trimmed text.
        clone.NoSignatureReasonCd = Me._NoSignatureReasonCd
        clone.PersonType = Me._PersonType
        clone.InsertStfpId = Me._InsertStfpId
        clone.InsertDt = Me._InsertDt
        clone.FMem_ID = Me._FMem_ID
        clone.ProofofIdentityCd = Me._ProofofIdentityCd
        ' Copying the checkbox value means the clone passes or fails Validate the same way as this
        ' object for the same reason text.
        clone.NoSignatureChecked = Me._noSignatureChecked
        Return clone
    End Function

End Class
