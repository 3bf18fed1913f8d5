' Holds one income source line of a determination: its amount, the period it covers and how it was
' proved, plus provisional-certification settings that loosen the proof rule. The parent calls
' CheckIfSaveNeeded and RemoveUnchanged, which look only at the inherited isNew and isChanged
' flags, and CloneMe when it copies itself. Validate requires a source, then proof unless the
' income provisional answer is YES with a positive month limit, then an amount and period whenever
' a source is present. Amount and FormattedAmount are string views of IncomeAmt, and only
' FormattedAmount writes back to it.
Option Explicit On
Option Strict On

Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators


<Serializable()> _
<HasSelfValidation()> _
Public Class cIncomeDetermDetail
    Inherits cWICBusinessObject


    ''' <summary>
    ''' cIncomeDetermDetail constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

#Region " Data Members "

    Private _ID As Guid
    ''' <summary>
    ''' Set by the four-argument constructor to the ID of the determination this row belongs to.
    ''' </summary>
    Private _IncD_ID As Guid
    Private _IncomeSourceCd As String
    Private _IncomeAmt As Decimal?
    Private _DetermMethodCd As String
    Private _DetermPeriodCd As String
    Private _Notes As String
    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    Private _ModifyDt As DateTime
    Private _ModifyStfpId As Guid
    Private _amount As String
    Private _precertification As String
    ''' <summary>
    ''' The provisional answer and month limit for income are read by Validate; the address pair is
    ''' only stored and exposed.
    ''' </summary>
    Private _provisionalCertificationfornoProofOfIncome As String
    Private _provisionalProofOfResidence As String
    Private _noProofAddrMaxMonths As Integer
    Private _noProofIncomeMaxMonths As Integer

#End Region


#Region " Public Properties "

    Public Overridable Property ID() As Guid
        Get
            Return _ID

        End Get
        Set(ByVal Value As Guid)
            _ID = Value

        End Set
    End Property

    Public Overridable Property IncD_ID() As Guid
        Get
            Return _IncD_ID

        End Get
        Set(ByVal Value As Guid)
            _IncD_ID = Value

        End Set
    End Property

    Public Overridable Property IncomeSourceCd() As String
        Get
            Return _IncomeSourceCd

        End Get
        Set(ByVal Value As String)
            _IncomeSourceCd = Value

        End Set
    End Property

    Public Overridable Property IncomeAmt() As Decimal?
        Get
            Return _IncomeAmt

        End Get
        Set(ByVal Value As Decimal?)
            _IncomeAmt = Value

        End Set
    End Property

    Public Overridable Property DetermMethodCd() As String
        Get
            Return _DetermMethodCd

        End Get
        Set(ByVal Value As String)
            _DetermMethodCd = Value

        End Set
    End Property

    Public Overridable Property DetermPeriodCd() As String
        Get
            Return _DetermPeriodCd

        End Get
        Set(ByVal Value As String)
            _DetermPeriodCd = Value

        End Set
    End Property

    Public Overridable Property Notes() As String
        Get
            Return _Notes

        End Get
        Set(ByVal Value As String)
            _Notes = Value

        End Set
    End Property

    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID

        End Get
        Set(ByVal Value As Guid)
            _InsertStfpID = Value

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

    Public Overridable Property ModifyDt() As DateTime
        Get
            Return _ModifyDt

        End Get
        Set(ByVal Value As DateTime)
            _ModifyDt = Value

        End Set
    End Property

    Public Overridable Property ModifyStfpId() As Guid
        Get
            Return _ModifyStfpId

        End Get
        Set(ByVal Value As Guid)
            _ModifyStfpId = Value

        End Set
    End Property

#End Region


#Region " Public Functions "

    ''' <summary>
    ''' Used by the parent's CheckIfSaveNeeded; a row has no children, so only its own flags count.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        Return (Me.isNew OrElse Me.isChanged)

    End Function


    ''' <summary>
    ''' Exact opposite of CheckIfSaveNeeded; when it returns True the parent takes the row off its
    ''' list and disposes it.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        Return Not (Me.isNew OrElse Me.isChanged)

    End Function


    ''' <summary>
    ''' Copies only the stored fields; the provisional answers and month limits are left empty or 0,
    ''' so the clone's Validate always requires proof.
    ''' </summary>
    Public Overridable Function CloneMe() As cIncomeDetermDetail


        Dim clonedCIncomeDetermDetail As New cIncomeDetermDetail

        clonedCIncomeDetermDetail.ID = Me._ID
        clonedCIncomeDetermDetail.IncD_ID = Me._IncD_ID
        clonedCIncomeDetermDetail.IncomeSourceCd = Me._IncomeSourceCd
        clonedCIncomeDetermDetail.IncomeAmt = Me._IncomeAmt
        clonedCIncomeDetermDetail.DetermMethodCd = Me._DetermMethodCd
        clonedCIncomeDetermDetail.DetermPeriodCd = Me._DetermPeriodCd
        clonedCIncomeDetermDetail.Notes = Me._Notes
        clonedCIncomeDetermDetail.InsertStfpID = Me._InsertStfpID
        clonedCIncomeDetermDetail.InsertDt = Me._InsertDt
        clonedCIncomeDetermDetail.ModifyDt = Me._ModifyDt
        clonedCIncomeDetermDetail.ModifyStfpId = Me._ModifyStfpId

        Return clonedCIncomeDetermDetail
    End Function

    ''' <summary>
    ''' Creates a new row with a fresh ID under the given determination and an insert time in UTC;
    ''' ModifyDt and the staff IDs stay at their defaults.
    ''' </summary>
    Public Sub New(incomeDeterminationID As Guid, proofOfIncome As String, proofAddress As String, proofAddrMonth As Integer, proofIncomeMaxMonth As Integer)

        Me._ID = Guid.NewGuid
        Me._IncD_ID = incomeDeterminationID
        Me._InsertDt = DateTime.UtcNow
        Me._provisionalCertificationfornoProofOfIncome = proofOfIncome
        Me._provisionalProofOfResidence = proofAddress
        Me._noProofAddrMaxMonths = proofAddrMonth
        Me._noProofIncomeMaxMonths = proofIncomeMaxMonth
    End Sub

    ''' <summary>
    ''' Validate required fields are populated
    ''' </summary>
    ''' <param name="results"></param>
    ''' <remarks></remarks>
    <SelfValidation()> _
    Public Sub Validate(ByVal results As ValidationResults)

        ' Source is always required; the amount and period checks below run only once a source is
        ' present, so an empty row reports just this and possibly proof.
        If String.IsNullOrEmpty(_IncomeSourceCd) Then
            Dim params As New List(Of String)
            params.Add("Sources")
            results.AddResult(New WICValidationResult(params, "9001", Me, "Sources", Nothing, Nothing))
        End If
        ' Proof may be left blank only when the income provisional answer reads YES after trimming
        ' and upper-casing and NoProofIncomeMaxMonths is above 0; " yes " with 3 months needs no
        ' proof, YES with 0 months does, and any other answer or Nothing always does.
        If _provisionalCertificationfornoProofOfIncome IsNot Nothing Then
            If String.Equals(_provisionalCertificationfornoProofOfIncome.Trim.ToUpper.ToString, "YES") Then
                If _noProofIncomeMaxMonths <= 0 Then
                    If String.IsNullOrEmpty(_DetermMethodCd) Then
                        Dim params As New List(Of String)
                        params.Add("Proof")
                        results.AddResult(New WICValidationResult(params, "9001", Me, "Proof", Nothing, Nothing))

                    End If
                End If

            Else
                If String.IsNullOrEmpty(_DetermMethodCd) Then
                    Dim params As New List(Of String)
                    params.Add("Proof")
                    results.AddResult(New WICValidationResult(params, "9001", Me, "Proof", Nothing, Nothing))

                End If
            End If
        Else

            If String.IsNullOrEmpty(_DetermMethodCd) Then
                Dim params As New List(Of String)
                params.Add("Proof")
                results.AddResult(New WICValidationResult(params, "9001", Me, "Proof", Nothing, Nothing))

            End If
        End If

        ' An amount of 0 counts as present; only an empty IncomeAmt is reported.
        If Not String.IsNullOrEmpty(_IncomeSourceCd) Then
            If Not _IncomeAmt.HasValue Then
                Dim params As New List(Of String)
                params.Add("Amount")
                results.AddResult(New WICValidationResult(params, "9001", Me, "Amount", Nothing, Nothing))
            End If
        End If

        If Not String.IsNullOrEmpty(_IncomeSourceCd) Then
            If String.IsNullOrEmpty(_DetermPeriodCd) Then
                Dim params As New List(Of String)
                params.Add("Period")
                results.AddResult(New WICValidationResult(params, "9001", Me, "Period", Nothing, Nothing))
            End If

        End If

        Return
    End Sub
    Public Property NoProofAddrMaxMonths As Integer
        Get
            Return _noProofAddrMaxMonths
        End Get
        Set(value As Integer)
            _noProofAddrMaxMonths = value
        End Set
    End Property
    Public Property NoProofIncomeMaxMonths As Integer
        Get
            Return _noProofIncomeMaxMonths
        End Get
        Set(value As Integer)
            _noProofIncomeMaxMonths = value
        End Set
    End Property
    ''' <summary>
    ''' Reads refresh the cached text from IncomeAmt in the current culture; when IncomeAmt is empty
    ''' the last text written here is returned unchanged, and writes never update IncomeAmt.
    ''' </summary>
    Public Property Amount As String
        Get
            If _IncomeAmt.HasValue Then

                _amount = _IncomeAmt.Value.ToString
            End If
            Return _amount
        End Get
        Set(value As String)
            _amount = value
        End Set
    End Property

    ' Enhancement #103989 - Add formatting to the money/dollar amounts 
    ' Change some math to formatting, add as new Property so not to disturb existing
    ' All UI labels do their own formatting on decimal-to-string;
    ' this property does the formatting in one spot, instead of at the UI level.
    Public Property FormattedAmount As String
        Get
            ' Returns Nothing when there is no amount; the dollar sign is added as fixed text
            ' whatever the current culture.
            Dim fmDecimal As String = Nothing
            If _IncomeAmt.HasValue Then
                fmDecimal = _IncomeAmt.Value.ToString("#,##0.#0") ' '12,345.67
                fmDecimal = "$" + fmDecimal ' '$12,345.67
            End If

            Return fmDecimal
        End Get
        Set(value As String)
            ' if someone writes a string into this property, then parse it as decimal, & save to Income  
            _IncomeAmt = Nothing
            ' Empty or unparsable text leaves IncomeAmt empty rather than keeping the old value;
            ' "$1,234.50" becomes 1234.50, with the group separator read by the current culture.
            Dim amt = 0D
            If Not String.IsNullOrEmpty(value) Then
                ' NOTE: Decimal.TryParse() will fail on "$", so strip it from the string first. 
                If Decimal.TryParse(value.Replace("$", ""), amt) Then ' PARSE INPUT STRING
                    _IncomeAmt = amt        ' SET DECIMAL VALUE
                End If
            End If
        End Set
    End Property

    Public Property PreCertification As String
        Get
            Return _precertification
        End Get
        Set(value As String)
            _precertification = value
        End Set
    End Property
    ''' <summary>
    ''' Validate compares this answer with YES without regard to case or surrounding spaces.
    ''' </summary>
    Public Property ProvisionalCertificationfornoProofOfIncome As String
        Get
            Return _provisionalCertificationfornoProofOfIncome
        End Get
        Set(value As String)
            _provisionalCertificationfornoProofOfIncome = value
        End Set
    End Property
    Public Property ProvisionalProofOfResidence As String
        Get
            Return _provisionalProofOfResidence
        End Get
        Set(value As String)
            _provisionalProofOfResidence = value
        End Set
    End Property

#End Region

End Class
