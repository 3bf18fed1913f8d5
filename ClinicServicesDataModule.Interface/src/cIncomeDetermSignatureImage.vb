Option Explicit On
Option Strict On

Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

''' <summary>
''' Signature capture for a benefit family, or the recorded reason none was given when
''' NoSignatureChecked is set.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cIncomeDetermSignatureImage
    Inherits cWICBusinessObject


#Region " Data Members "

    Private _ID As Guid
    Private _BFam_ID As Guid
    ''' <summary>
    ''' No rule checks the image bytes. When NoSignatureChecked is False, Validate adds no result
    ''' even if this stays Nothing.
    ''' </summary>
    Private _CapturedImage As Byte()
    ''' <summary>
    ''' Nullable. The parameterless constructor leaves it Nothing. New(BenefitFamilyID) fills it
    ''' with local time only when isNew is True.
    ''' </summary>
    Private _CaptureDt As DateTime?
    Private _SPP_ID As Guid?
    Private _UserText As String
    ''' <summary>
    ''' Validate may rewrite this field with its trimmed value when NoSignatureChecked is True.
    ''' </summary>
    Private _NoSignatureReasonCd As String
    Private _PersonType As String
    Private _InsertStfpId As Guid
    Private _InsertDt As DateTime
    Private _FMem_ID As Guid?
    Private _ProofofIdentityCd As String
    ''' <summary>
    ''' Gates the only rule in Validate. It starts False, so a new object needs no reason unless
    ''' this is set.
    ''' </summary>
    Private _noSignatureChecked As Boolean = False

#End Region

    ''' <summary>
    ''' Leaves ID as Guid.Empty and every other field at its default. CloneMe relies on this and
    ''' then copies each field itself, so no fresh ID is generated for a clone.
    ''' </summary>
    Public Sub New()

    End Sub


#Region " Public Properties "

    Public Overridable Property ID() As Guid
        Get
            Return _ID

        End Get
        Set(ByVal Value As Guid)
            _ID = Value

        End Set
    End Property

    Public Overridable Property BFam_ID() As Guid
        Get
            Return _BFam_ID

        End Get
        Set(ByVal Value As Guid)
            _BFam_ID = Value

        End Set
    End Property

    Public Overridable Property CapturedImage() As [Byte]()
        Get
            Return _CapturedImage

        End Get
        Set(ByVal Value As [Byte]())
            _CapturedImage = Value

        End Set
    End Property

    Public Overridable Property CaptureDt() As DateTime?
        Get
            Return _CaptureDt

        End Get
        Set(ByVal Value As DateTime?)
            _CaptureDt = Value

        End Set
    End Property

    Public Overridable Property SPP_ID() As Guid?
        Get
            Return _SPP_ID

        End Get
        Set(ByVal Value As Guid?)
            _SPP_ID = Value

        End Set
    End Property

    Public Overridable Property UserText() As String
        Get
            Return _UserText

        End Get
        Set(ByVal Value As String)
            _UserText = Value

        End Set
    End Property

    Public Overridable Property NoSignatureReasonCd() As String
        Get
            Return _NoSignatureReasonCd

        End Get
        Set(ByVal Value As String)
            _NoSignatureReasonCd = Value

        End Set
    End Property

    Public Overridable Property PersonType() As String
        Get
            Return _PersonType

        End Get
        Set(ByVal Value As String)
            _PersonType = Value

        End Set
    End Property

    Public Overridable Property InsertStfpId() As Guid
        Get
            Return _InsertStfpId

        End Get
        Set(ByVal Value As Guid)
            _InsertStfpId = Value

        End Set
    End Property

    Public Overridable Property InsertDt() As DateTime
        Get
            Return _InsertDt

        End Get
        Set(ByVal Value As DateTime)
            _InsertDt = Value

        End Set
    End Property

    Public Overridable Property FMem_ID() As Guid?
        Get
            Return _FMem_ID

        End Get
        Set(ByVal Value As Guid?)
            _FMem_ID = Value

        End Set
    End Property

    Public Overridable Property ProofofIdentityCd() As String
        Get
            Return _ProofofIdentityCd

        End Get
        Set(ByVal Value As String)
            _ProofofIdentityCd = Value

        End Set
    End Property

#End Region


#Region " Public Functions "

    Public Overridable Function CheckIfSaveNeeded() As Boolean

        ' This record owns no child rows or deleted list, so the answer depends only on the base
        ' class isNew and isChanged flags.
        Return (Me.isNew OrElse Me.isChanged)

    End Function


    Public Overridable Function RemoveUnchanged() As Boolean

        ' With nothing to prune, this is always the exact negation of CheckIfSaveNeeded.
        Return Not (Me.isNew OrElse Me.isChanged)

    End Function


    ''' <summary>
    ''' The clone shares the same CapturedImage array, so changing its bytes affects both objects.
    ''' NoSignatureChecked is copied, so the clone's Validate keeps the reason check.
    ''' </summary>
    Public Overridable Function CloneMe() As cIncomeDetermSignatureImage


        Dim clonedCIncomeDetermSignatureImage As New cIncomeDetermSignatureImage

        ' The ID is copied, so the clone and the original carry the same key.
        clonedCIncomeDetermSignatureImage.ID = Me._ID
        clonedCIncomeDetermSignatureImage.BFam_ID = Me._BFam_ID
        clonedCIncomeDetermSignatureImage.CapturedImage = Me._CapturedImage
        clonedCIncomeDetermSignatureImage.CaptureDt = Me._CaptureDt
        clonedCIncomeDetermSignatureImage.SPP_ID = Me._SPP_ID
        clonedCIncomeDetermSignatureImage.UserText = Me._UserText
        clonedCIncomeDetermSignatureImage.NoSignatureReasonCd = Me._NoSignatureReasonCd
        clonedCIncomeDetermSignatureImage.PersonType = Me._PersonType
        clonedCIncomeDetermSignatureImage.InsertStfpId = Me._InsertStfpId
        clonedCIncomeDetermSignatureImage.InsertDt = Me._InsertDt
        clonedCIncomeDetermSignatureImage.FMem_ID = Me._FMem_ID
        clonedCIncomeDetermSignatureImage.ProofofIdentityCd = Me._ProofofIdentityCd
        ' Copied through the property, like every other field here, so the clone starts in the
        ' same no-signature state as the original.
        clonedCIncomeDetermSignatureImage.NoSignatureChecked = Me._noSignatureChecked

        Return clonedCIncomeDetermSignatureImage
    End Function

    <SelfValidation()> _
    Public Sub Validate(ByVal results As ValidationResults)
        ' A reason is required only when NoSignatureChecked is True; otherwise any reason text is
        ' left as it is.
        If _noSignatureChecked = True Then
            ' Trims the stored reason in place, so validating changes the value that gets saved,
            ' and a reason of only spaces counts as missing.
            If _NoSignatureReasonCd IsNot Nothing Then
                _NoSignatureReasonCd = _NoSignatureReasonCd.Trim()
            End If

            ' IsNullOrEmpty treats Nothing and the trimmed empty string alike. For example, a
            ' reason of "   " trims to "" and fails here, while " A " becomes "A" and passes.
            If String.IsNullOrEmpty(_NoSignatureReasonCd) Then
                Dim params As New List(Of String)
                params.Add("No Signature Reason")
                ' At most one result is added per call. It uses code 9001 with a single parameter
                ' naming the field.
                results.AddResult(New WICValidationResult(params, "9001", Me, "No Signature Reason", Nothing, Nothing))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fields are set only when isNew is True. CaptureDt is local time. InsertDt and InsertStfpId
    ''' are left unset.
    ''' </summary>
    Public Sub New(BenefitFamilyID As Guid)
        ' If isNew is False at this point, none of the fields below are set. The BenefitFamilyID
        ' argument is then dropped, and the ID stays Guid.Empty.
        If Me.isNew Then
            Me._ID = Guid.NewGuid
            Me._BFam_ID = BenefitFamilyID
            Me._CaptureDt = DateTime.Now
            ' Same value as the field initializer, so this only restates the default for a new
            ' record.
            Me._noSignatureChecked = False
        End If
    End Sub

    ''' <summary>
    ''' Setting True makes Validate trim the reason and require it. Setting False skips the check
    ''' and leaves any reason text untouched.
    ''' </summary>
    Public Property NoSignatureChecked As Boolean
        Get
            Return _noSignatureChecked
        End Get
        Set(value As Boolean)
            _noSignatureChecked = value
        End Set
    End Property
#End Region


End Class
