' Holds one participant's adjunct eligibility record, keyed by its own ID, the income
' determination ID and the participant ID. The record covers program participation flags, a
' Medical Assistance ID, the proof code and insert and modify audit fields. Besides these
' persisted fields it carries display and form state that self-validation reads. Validate runs
' through the self-validation attributes and adds "9001" results for a missing proof code or a
' missing Medical Assistance ID. CheckIfSaveNeeded and RemoveUnchanged report the base class's new
' and changed state, and CloneMe copies the persisted fields.
Imports System
Imports System.Collections.Generic
Imports TALMEBEX.CodeController.Services
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
<Serializable()> _
<HasSelfValidation()> _
Public Class cAdjunctEligibility
    Inherits cWICBusinessObject

    ''' <summary>
    ''' Overloaded constructor
    ''' </summary>
    Sub New(ByVal partId As System.Guid, ByVal incomeDeterminationID As System.Guid, ByVal staffpersonid As System.Guid, ByVal isNew As Boolean)
        ' Only a new record gets a fresh ID, the two keys, both timestamps from Date.UtcNow and
        ' the inserting staff ID. With isNew False every field keeps its default and the arguments
        ' are ignored. ModifyStfpID is never set here.
        If isNew Then
            _ID = Guid.NewGuid
            _IncD_ID = incomeDeterminationID
            _Part_ID = partId
            _InsertDt = Date.UtcNow
            _ModifyDt = Date.UtcNow
            _InsertStfpID = staffpersonid
        End If
    End Sub

#Region "Public Properties"

    Public Property ParticipantName() As String
        Get
            Return _participantName
        End Get
        Set(ByVal value As String)
            _participantName = value
        End Set
    End Property

    Public Property ValueChanged() As Boolean
        Get
            Return _valueChanged
        End Get
        Set(ByVal value As Boolean)
            _valueChanged = value
        End Set
    End Property

    Public Property CanShow() As Boolean
        Get
            Return _canshow
        End Get
        Set(ByVal value As Boolean)
            _canshow = value
        End Set
    End Property

    Public Property ProofAdjunctEligibility() As String
        Get
            Return _proofAdjunctEligibility
        End Get
        Set(ByVal value As String)
            _proofAdjunctEligibility = value
        End Set
    End Property

    Public Property ParticipantTypeCode() As String
        Get
            Return _participantTypeCode
        End Get
        Set(ByVal value As String)
            _participantTypeCode = value
        End Set
    End Property


    Public Property Age() As Integer
        Get
            Return _age
        End Get
        Set(ByVal value As Integer)
            _age = value
        End Set
    End Property

    ''' <summary>
    ''' Validate checks the proof-code rule only when this is 0.
    ''' </summary>
    Public Property ProofAdjMaxMonth() As Integer
        Get
            Return _proofAdjMaxMonth
        End Get
        Set(ByVal value As Integer)
            _proofAdjMaxMonth = value
        End Set
    End Property
    ''' <summary>
    ''' Validate calls Equals on this value to compare it with "No", so it must be set before
    ''' validation runs.
    ''' </summary>
    Public Property AdjunctEligibilityProof() As String
        Get
            Return _adjunctEligibilityProof
        End Get
        Set(ByVal value As String)
            _adjunctEligibilityProof = value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' function Validate, It checks the conditions of ProofofAdjunctEligibility set to 'No' and ProofOfAdjunctEligibility code was not selected
    ''' then Prints the ValidationResult message.
    ''' Another condition on Medical Assistance ID. when MedicalIn Is True ID Should Not be Null.
    ''' </summary>
    <SelfValidation()> _
    Public Sub Validate(ByVal results As ValidationResults)
        ' The proof rule applies only when the form answer is "No" and ProofAdjMaxMonth is 0.
        ' Example: "No", 0, FoodStampIn True and an empty ProofOfAdjunctEligCd add one "Proof"
        ' result.
        If _adjunctEligibilityProof.Equals("No") AndAlso _proofAdjMaxMonth = 0 Then
            ' Any one of the four programs triggers the rule, and a StateProgramIn of Nothing
            ' counts as not enrolled.
            If _MedicalAssistanceIn OrElse _FoodStampIn OrElse _TANFIn OrElse (_StateProgramIn.HasValue AndAlso _StateProgramIn.Value.Equals(True)) Then
                If (_ProofOfAdjunctEligCd Is Nothing) OrElse (String.IsNullOrEmpty(_ProofOfAdjunctEligCd)) Then
                    Dim fields As New List(Of String)
                    fields.Add("Proof")
                    results.AddResult(New WICValidationResult(fields, "9001", Me, "Proof", Nothing, Nothing))
                End If
            End If
        End If
        ' Checked independently of the proof rule, so one call can add both results. OrElse keeps
        ' Trim from running on Nothing, and an ID made only of spaces also fails.
        If _MedicalAssistanceIn Then
            If (String.IsNullOrEmpty(_MedicalAssistanceID)) OrElse (String.IsNullOrEmpty(_MedicalAssistanceID.Trim)) Then
                Dim fields As New List(Of String)
                fields.Add("MA ID")
                results.AddResult(New WICValidationResult(fields, "9001", Me, "MA ID", Nothing, Nothing))
            End If

        End If

    End Sub

#Region "Private variables"


    ''' <summary>
    ''' Variable participantName
    ''' </summary>
    Private _participantName As String
    ''' <summary>
    ''' Exposed through ProofAdjunctEligibility; Validate does not read this field and reads
    ''' _adjunctEligibilityProof instead.
    ''' </summary>
    Private _proofAdjunctEligibility As String
    Private _participantTypeCode As String
    Private _age As Integer
    Private _proofAdjMaxMonth As Integer
    Private _adjunctEligibilityProof As String
    'Tracks the change in the dropdown list
    Private _valueChanged As Boolean
    'Shows the dropdown list only once in the same window
    Private _canshow As Boolean

#End Region


    ''' <summary>
    ''' Leaves the ID, keys and timestamps at their defaults; CloneMe starts from this constructor
    ''' and copies them in afterwards.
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


    Private _IncD_ID As System.Guid
    Public Overridable Property IncD_ID() As System.Guid
        Get
            Return _IncD_ID
        End Get
        Set(ByVal value As System.Guid)
            _IncD_ID = value
        End Set
    End Property


    Private _Part_ID As System.Guid
    Public Overridable Property Part_ID() As System.Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal value As System.Guid)
            _Part_ID = value
        End Set
    End Property


    Private _TANFIn As Boolean
    Public Overridable Property TANFIn() As Boolean
        Get
            Return _TANFIn
        End Get
        Set(ByVal value As Boolean)
            _TANFIn = value
        End Set
    End Property


    Private _FoodStampIn As Boolean
    Public Overridable Property FoodStampIn() As Boolean
        Get
            Return _FoodStampIn
        End Get
        Set(ByVal value As Boolean)
            _FoodStampIn = value
        End Set
    End Property


    Private _MedicalAssistanceIn As Boolean
    Public Overridable Property MedicalAssistanceIn() As Boolean
        Get
            Return _MedicalAssistanceIn
        End Get
        Set(ByVal value As Boolean)
            _MedicalAssistanceIn = value
        End Set
    End Property


    Private _MedicalAssistanceID As String
    Public Overridable Property MedicalAssistanceID() As String
        Get
            Return _MedicalAssistanceID
        End Get
        Set(ByVal value As String)
            _MedicalAssistanceID = value
        End Set
    End Property


    Private _ProofOfAdjunctEligCd As String
    Public Overridable Property ProofOfAdjunctEligCd() As String
        Get
            Return _ProofOfAdjunctEligCd
        End Get
        Set(ByVal value As String)
            _ProofOfAdjunctEligCd = value
        End Set
    End Property


    ''' <summary>
    ''' Tri-state value, and only an explicit True counts as enrolled in Validate.
    ''' </summary>
    Private _StateProgramIn As System.Nullable(Of Boolean)
    Public Overridable Property StateProgramIn() As System.Nullable(Of Boolean)
        Get
            Return _StateProgramIn
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            _StateProgramIn = value
        End Set
    End Property


    Private _InsertStfpID As System.Guid
    Public Overridable Property InsertStfpID() As System.Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As System.Guid)
            _InsertStfpID = value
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


    Private _ModifyStfpID As System.Guid
    Public Overridable Property ModifyStfpID() As System.Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal value As System.Guid)
            _ModifyStfpID = value
        End Set
    End Property


    Private _ModifyDt As System.DateTime
    Public Overridable Property ModifyDt() As System.DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As System.DateTime)
            _ModifyDt = value
        End Set
    End Property


    ''' <summary>
    ''' Delegates to the isNew and isChanged flags from cWICBusinessObject, and RemoveUnchanged
    ''' returns the exact opposite.
    ''' </summary>
    Public Overridable Overloads Function CheckIfSaveNeeded() As Boolean
        Return isNew OrElse isChanged
    End Function

    Public Overridable Overloads Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Copies the persisted fields, including ID, so the clone shares the source's identity.
    ''' ParticipantName, ParticipantTypeCode, Age, the proof form fields, ValueChanged and CanShow
    ''' stay at their defaults on the clone.
    ''' </summary>
    Public Overridable Overloads Function CloneMe() As cAdjunctEligibility
        Dim objDupeAdjunctEligibility = New cAdjunctEligibility
        With objDupeAdjunctEligibility
            .ID = _ID
            .IncD_ID = _IncD_ID
            .Part_ID = _Part_ID
            .TANFIn = _TANFIn
            .FoodStampIn = _FoodStampIn
            .MedicalAssistanceIn = _MedicalAssistanceIn
            .MedicalAssistanceID = _MedicalAssistanceID
            .ProofOfAdjunctEligCd = _ProofOfAdjunctEligCd
            .StateProgramIn = _StateProgramIn
            .InsertStfpID = _InsertStfpID
            .InsertDt = _InsertDt
            .ModifyStfpID = _ModifyStfpID
            .ModifyDt = _ModifyDt
        End With
        Return objDupeAdjunctEligibility
    End Function
End Class
