' Holds one risk detail under a risk header: the risk code, its optional priority, whether it was
' entered manually or carried over from an earlier record, and audit stamps. Display properties
' derive text from these fields, and DisplaySeqNr looks the code up through RiskService on every
' read. Constructors called with isNew True assign a new ID and UTC insert and modify times. The
' parameterless constructor leaves everything at defaults for rehydration.
Imports TALMEBEX.Infrastructure.Interface
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.RiskController.Services
Imports TALMEBEX.RiskController.Interface.BusinessEntities

<Serializable, HasSelfValidation()> _
Public Class cRiskDet
    Inherits cWICBusinessObject


    ''' <summary>
    ''' Display values with no persisted counterpart; only _name can be set by a constructor, and
    ''' CloneMe copies none of the three.
    ''' </summary>
    Private _assignedDuringCertification As String
    Private _riskHeaderRecordDt As String
    Private _name As String
	Private _ID As Guid
	Private _ParticipantRiskCd As String
	Private _ParticipantRiskPrtyNr As Nullable(Of Int16)
	Private _ManuallyEnteredIn As Boolean
	Private _RskH_ID As Guid
	Private _InsertStfpID As Guid
	Private _InsertDt As DateTime
	Private _ModifyStfpID As Guid
	Private _ModifyDt As DateTime
	''' <summary>
	''' Stays Nothing unless the seven-argument constructor or the property setter assigns it.
	''' </summary>
	Private _CopiedFromPreviousIn As Nullable(Of Boolean)
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    ''' <summary>
    ''' PadLeft(0) returns the code unchanged, so this sorts on the raw code; reading it while the
    ''' code is Nothing raises NullReferenceException.
    ''' </summary>
    Public ReadOnly Property Risksort() As String
        Get
            Return _ParticipantRiskCd.PadLeft(0)
        End Get
    End Property
    ''' <summary>
    ''' Builds a new RiskService and looks the code up on every read. It returns that risk's
    ''' DisplaySeqNr, or 0 when no risk is found, so sorting a list by this property makes one
    ''' lookup per access.
    ''' </summary>
    Public ReadOnly Property DisplaySeqNr() As Integer
        Get
            Dim srv As New RiskService
            Dim risk As cParticipantRiskCode = srv.GetRisk(ParticipantRiskCd)
            Dim returnvalue As Integer = 0
            If risk IsNot Nothing Then
                returnvalue = risk.DisplaySeqNr
            End If
            Return returnvalue
        End Get
    End Property

    ''' <summary>
    ''' Turns ManuallyEnteredIn into display text: "No" for a manual entry, "Yes" otherwise. A
    ''' rehydrated object whose flag was never set therefore shows "Yes".
    ''' </summary>
    Public ReadOnly Property AutoAssigned() As String
        Get
            'ManuallyEnteredIn
            'True = manual, false = auto
            Dim retVal As String = Nothing
            If ManuallyEnteredIn = True Then
                retVal = "No"
            Else
                retVal = "Yes"
            End If
            Return retVal
        End Get
    End Property

    Public Property AssignedDuringCertification() As String
        Get
            Return _assignedDuringCertification
        End Get
        Set(value As String)
            _assignedDuringCertification = value
        End Set
    End Property
    ''' <summary>
    ''' Formats InsertDt exactly as stored. The constructors stamp it in UTC, so for those objects
    ''' the text shows the UTC date, which near midnight can differ from the local date.
    ''' </summary>
    Public ReadOnly Property InsertDtFormatted() As String
        Get
            Return _InsertDt.ToString("MM/dd/yyyy")
        End Get
    End Property
    Public Property RiskHeaderRecordDt() As String
        Get
            Return _riskHeaderRecordDt
        End Get
        Set(value As String)
            _riskHeaderRecordDt = value
        End Set
    End Property
    ''' <summary>
    ''' This new constructor is used to properly initialize the object.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal riskCode As String, ByVal priority As Nullable(Of Short), ByVal riskHeaderId As Guid, ByVal manuallyEntered As Boolean)
		' With isNew False nothing is assigned, so the object is the same as one from the
		' parameterless constructor. InsertStfpID and ModifyStfpID remain Guid.Empty in every
		' constructor.
		If isNew = True Then
            Me._ID = Guid.NewGuid
            Me._RskH_ID = riskHeaderId
            Me._ParticipantRiskCd = riskCode
            Me._ParticipantRiskPrtyNr = priority
            Me._ManuallyEnteredIn = manuallyEntered
            ' Insert and modify times come from two separate UtcNow reads, so they can differ
            ' slightly.
            Me._InsertDt = DateTime.UtcNow
            Me._ModifyDt = DateTime.UtcNow
		End If
    End Sub

    ''' <summary>
    ''' Same initialisation as the five-argument overload, plus the display name.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal riskCode As String, ByVal priority As Nullable(Of Short), ByVal riskHeaderId As Guid, ByVal name As String, ByVal manuallyEntered As Boolean)
        If isNew = True Then
            Me._ID = Guid.NewGuid
            Me._RskH_ID = riskHeaderId
            Me._ParticipantRiskCd = riskCode
            Me._ParticipantRiskPrtyNr = priority
            Me._ManuallyEnteredIn = manuallyEntered
            Me._name = name
            Me._InsertDt = DateTime.UtcNow
            Me._ModifyDt = DateTime.UtcNow
        End If
    End Sub
    ''' <summary>
    ''' Same as the six-argument overload, and the only constructor that makes CopiedFromPreviousIn
    ''' non-null, setting it to the carriedOver value.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal riskCode As String, ByVal priority As Nullable(Of Short), ByVal riskHeaderId As Guid, ByVal name As String, ByVal manuallyEntered As Boolean, ByVal carriedOver As Boolean)
        If isNew = True Then
            Me._ID = Guid.NewGuid
            Me._RskH_ID = riskHeaderId
            Me._ParticipantRiskCd = riskCode
            Me._ParticipantRiskPrtyNr = priority
            Me._ManuallyEnteredIn = manuallyEntered
            Me._name = name
            Me._CopiedFromPreviousIn = carriedOver
            Me._InsertDt = DateTime.UtcNow
            Me._ModifyDt = DateTime.UtcNow
        End If
    End Sub
    ''' <summary>
    ''' This new constructor DOES NOT set any data on the object and is used to indicate the caller wants to rehydrate the object.
    ''' </summary>
    Public Sub New()

    End Sub

	''' <summary>
	''' Access to the ID property.
	''' </summary>
    Public Overridable Property ID As Guid
        Get
            Return Me._ID
        End Get
        Set(value As Guid)
            Me._ID = value
        End Set
    End Property

	''' <summary>
	''' Access to the ParticipantRiskCd property.
	''' </summary>
    Public Overridable Property ParticipantRiskCd As String
        Get
            Return Me._ParticipantRiskCd
        End Get
        Set(value As String)
            Me._ParticipantRiskCd = value
        End Set
    End Property

	''' <summary>
	''' Access to the ParticipantRiskPrtyNr property.
	''' </summary>
    Public Overridable Property ParticipantRiskPrtyNr As Nullable(Of Short)
        Get
            Return Me._ParticipantRiskPrtyNr
        End Get
        Set(value As Nullable(Of Short))
            Me._ParticipantRiskPrtyNr = value
        End Set
    End Property

	''' <summary>
	''' Access to the ManuallyEnteredIn property.
	''' </summary>
    Public Overridable Property ManuallyEnteredIn As Boolean
        Get
            Return Me._ManuallyEnteredIn
        End Get
        Set(value As Boolean)
            Me._ManuallyEnteredIn = value
        End Set
    End Property

	''' <summary>
	''' Access to the RskH_ID property.
	''' </summary>
    Public Overridable Property RskH_ID As Guid
        Get
            Return Me._RskH_ID
        End Get
        Set(value As Guid)
            Me._RskH_ID = value
        End Set
    End Property

	''' <summary>
	''' Access to the InsertStfpID property.
	''' </summary>
    Public Overridable Property InsertStfpID As Guid
        Get
            Return Me._InsertStfpID
        End Get
        Set(value As Guid)
            Me._InsertStfpID = value
        End Set
    End Property

	''' <summary>
	''' Access to the InsertDt property.
	''' </summary>
    Public Overridable Property InsertDt As DateTime
        Get
            Return Me._InsertDt
        End Get
        Set(value As DateTime)
            Me._InsertDt = value
        End Set
    End Property

	''' <summary>
	''' Access to the ModifyStfpID property.
	''' </summary>
    Public Overridable Property ModifyStfpID As Guid
        Get
            Return Me._ModifyStfpID
        End Get
        Set(value As Guid)
            Me._ModifyStfpID = value
        End Set
    End Property

	''' <summary>
	''' Access to the ModifyDt property.
	''' </summary>
    Public Overridable Property ModifyDt As DateTime
        Get
            Return Me._ModifyDt
        End Get
        Set(value As DateTime)
            Me._ModifyDt = value
        End Set
    End Property

	''' <summary>
	''' Access to the CopiedFromPreviousIn property.
	''' </summary>
    Public Overridable Property CopiedFromPreviousIn As Nullable(Of Boolean)
        Get
            Return Me._CopiedFromPreviousIn
        End Get
        Set(value As Nullable(Of Boolean))
            Me._CopiedFromPreviousIn = value
        End Set
    End Property

    ''' <summary>
    ''' True when the base class marks the object as new or changed; RemoveUnchanged returns the
    ''' exact opposite so callers can filter out unchanged rows.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

		Return Me.isNew Or Me.isChanged

    End Function

    Public Overridable Function RemoveUnchanged() As Boolean

		Return Not (Me.isNew Or Me.isChanged)

    End Function

    ''' <summary>
    ''' Creates an exact copy of this object.
    ''' </summary>
    ''' <remarks>The clone does not know that it is a clone; you must mark it as "new" to inform the system.
	''' </remarks>
    Public Overridable Function CloneMe() As cRiskDet

		' Copies every persisted field, including ID and the nullable priority and carried-over
		' flag. Name, AssignedDuringCertification and RiskHeaderRecordDt are not copied and stay
		' Nothing on the clone.
		Dim retVal As cRiskDet = New cRiskDet
        retVal.ID = Me._ID
        retVal.ParticipantRiskCd = Me._ParticipantRiskCd
        retVal.ParticipantRiskPrtyNr = Me._ParticipantRiskPrtyNr
        retVal.ManuallyEnteredIn = Me._ManuallyEnteredIn
        retVal.RskH_ID = Me._RskH_ID
        retVal.InsertStfpID = Me._InsertStfpID
        retVal.InsertDt = Me._InsertDt
        retVal.ModifyStfpID = Me._ModifyStfpID
        retVal.ModifyDt = Me._ModifyDt
        retVal.CopiedFromPreviousIn = Me._CopiedFromPreviousIn
        Return retVal

    End Function

End Class
