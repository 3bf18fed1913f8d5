' Carries the outcome of an eligibility check for one participant: ID, type, name, result text, an
' eligible flag, whether action was taken and an expected priority number. Enterprise Library
' validation finds Validate through the self-validation attributes. Validate flags a waiting-list
' result that was acted on but has no expected priority number.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace Custom

<HasSelfValidation()> _
Public Class EligibilityCheckResult
#Region "Consts"
    Private Const ELIGIBLE As String = "Eligible"
    Private Const ELIGIBLE_FOR_WAITLIST As String = "Eligible for Waiting List"
    Private Const INELIGIBLE_WITH_CERT As String = "Ineligible, with certification"
    Private Const INELIGIBLE_WITHOUT_CERT As String = "Ineligible, no certification"
#End Region

#Region "Constructors/Properties"

#Region "Constructors"
    Public Sub New()
        'Do nothing
    End Sub

    ''' <summary>
    ''' Leaves PartType Nothing; the five-argument overload also sets it. ActionTaken starts False
    ''' and ExpectedPriorityNumber starts empty in both overloads.
    ''' </summary>
    Public Sub New(ByVal partId As Guid, _
                   ByVal isEligible As Boolean, _
                   ByVal name As String, _
                   ByVal result As String)
        _part_id = partId
        _isEligible = isEligible
        _name = name
        _result = result
    End Sub

    Public Sub New(ByVal partId As Guid, _
                   ByVal isEligible As Boolean, _
                   ByVal name As String, _
                   ByVal partType As String, _
                   ByVal result As String)
        _part_id = partId
        _isEligible = isEligible
        _name = name
        _result = result
        _partType = partType
    End Sub

#End Region

#Region "Properties"
    Private _part_id As Guid
    Public Property Part_ID() As System.Guid
        Get
            Return _part_id
        End Get
        Set(ByVal value As System.Guid)
            _part_id = value
        End Set
    End Property

    Private _partType As String
    Public Property PartType() As String
        Get
            Return _partType
        End Get
        Set(ByVal value As String)
            _partType = value
        End Set
    End Property

    Private _result As String
    Public Property Result() As String
        Get
            Return _result
        End Get
        Set(ByVal value As String)
            _result = value
        End Set
    End Property

    Private _isEligible As Boolean
    Public Property IsEligible() As Boolean
        Get
            Return _isEligible
        End Get
        Set(ByVal value As Boolean)
            _isEligible = value
        End Set
    End Property

    Private _actionTaken As Boolean
    Public Property ActionTaken() As Boolean
        Get
            Return _actionTaken
        End Get
        Set(ByVal value As Boolean)
            _actionTaken = value
        End Set
    End Property

    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty string rather than Nothing; Validate treats both alike through
    ''' String.IsNullOrEmpty.
    ''' </summary>
    Private _expectedPriorityNumber As String = String.Empty
    Public Property ExpectedPriorityNumber() As String
        Get
            Return _expectedPriorityNumber
        End Get
        Set(ByVal value As String)
            _expectedPriorityNumber = value
        End Set
    End Property

#End Region

#End Region

#Region "Custom Validation"
    ''' <summary>
    ''' Adds one result, code 9001 keyed on Expected Priority Number, only when all three conditions
    ''' hold: Result equals the waiting-list text, ActionTaken is True, and ExpectedPriorityNumber
    ''' is null or empty. IsEligible is not consulted, so the rule applies whatever that flag holds.
    ''' Example: Result Eligible for Waiting List, ActionTaken True and an empty number give one
    ''' error. Any non-empty number, or ActionTaken False, gives none.
    ''' </summary>
    <SelfValidation()> _
    Public Sub Validate(ByVal results As ValidationResults)
        If (_result = ELIGIBLE_FOR_WAITLIST AndAlso _actionTaken AndAlso String.IsNullOrEmpty(_expectedPriorityNumber)) Then
            Dim root As New List(Of String)
            root.Add("Expected Priority Number")
            results.AddResult(New WICValidationResult(root, _
                                                      "9001", _
                                                      Me, _
                                                      "Eligibility Check Result", _
                                                      Nothing, _
                                                      Nothing))
        End If

    End Sub

#End Region

End Class

End Namespace
