' Holds a captured signature image for a benefit family or, when no signature is taken, the reason
' code for its absence. The Enterprise Library validation block runs Validate because the class
' carries HasSelfValidation and the method carries SelfValidation. Validate checks the reason code
' only while NoSignatureChecked is True. The family constructor stamps a new ID and a UTC capture
' time, the parameterless one leaves the fields at their defaults, and CloneMe copies every field.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports System
Imports System.Collections.Generic
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable(), HasSelfValidation()> _
Public Class cParticipantReferralSignatureImage
   Inherits cWICBusinessObject


   ''' <summary>
   ''' Controls Validate: while this is False, a missing reason is never reported, whatever
   ''' NoSignatureReasonCd holds.
   ''' </summary>
   Private _noSignatureChecked As Boolean = False
   Private _ID As System.Guid
   Private _BFam_ID As System.Guid
   ''' <summary>
   ''' Raw image bytes. This can be Nothing when no signature was captured, since no constructor
   ''' sets it.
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

   <SelfValidation()> _
        Public Sub Validate(ByVal results As ValidationResults)
      ' Example: with the flag set and a reason of three spaces, the trim leaves an empty string,
      ' so one result naming "No Signature Reason" with code 9001 is added.
      If _noSignatureChecked Then
         ' The trim writes back to the field, so validating also changes the stored reason. Any
         ' later read of NoSignatureReasonCd returns the trimmed value.
         If _NoSignatureReasonCd IsNot Nothing Then
            _NoSignatureReasonCd = _NoSignatureReasonCd.Trim
         End If
         If String.IsNullOrEmpty(_NoSignatureReasonCd) Then
            Dim fields As List(Of String) = New List(Of String)()
            fields.Add("No Signature Reason")
            results.AddResult(New WICValidationResult(fields, "9001", Me, "No Signature Reason", Nothing, Nothing))
         End If
      End If
   End Sub


   ''' <summary>
   ''' This constructor has no isNew argument. The block below depends on the object's own isNew
   ''' flag as it stands after base construction.
   ''' </summary>
   Public Sub New(ByVal BenefitFamilyID As System.Guid)

      MyBase.New()

      If isNew Then
         _ID = System.Guid.NewGuid
         _BFam_ID = BenefitFamilyID
         ' CaptureDt is taken in UTC and wrapped in Nullable, while InsertDt and InsertStfpId are
         ' left at their defaults by this constructor.
         _CaptureDt = System.DateTime.UtcNow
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

   Public Sub New()

      MyBase.New()
      _noSignatureChecked = False

   End Sub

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
   ''' Uses the same rule as the sibling classes: save when the object is new or changed.
   ''' RemoveUnchanged is its exact negation.
   ''' </summary>
   Public Overridable Function CheckIfSaveNeeded() As Boolean
      Return isNew OrElse isChanged
   End Function

   Public Overridable Function RemoveUnchanged() As Boolean
      Return Not (isNew OrElse isChanged)
   End Function

   ''' <summary>
   ''' NoSignatureChecked is copied, so a clone keeps the reason check. CapturedImage is an
   ''' array, so the clone shares the same bytes rather than holding a copy.
   ''' </summary>
   Public Overridable Function CloneMe() As cParticipantReferralSignatureImage
      Return New cParticipantReferralSignatureImage() With {.ID = _ID, .BFam_ID = _BFam_ID, .CapturedImage = _CapturedImage, .CaptureDt = _CaptureDt, .SPP_ID = _SPP_ID, .UserText = _UserText, .NoSignatureReasonCd = _NoSignatureReasonCd, .PersonType = _PersonType, .InsertStfpId = _InsertStfpId, .InsertDt = _InsertDt, .FMem_ID = _FMem_ID, .ProofofIdentityCd = _ProofofIdentityCd, .NoSignatureChecked = _noSignatureChecked}
   End Function

End Class
