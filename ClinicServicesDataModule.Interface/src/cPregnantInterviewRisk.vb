Imports TALMEBEX.Infrastructure.Interface
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

''' <summary>
''' Row tying the record passed in as pregnantid (IP_ID) to the one passed in as riskid (PRC_ID). It
''' is saved only when CheckIfSaveNeeded returns True.
''' </summary>
<Serializable, HasSelfValidation()> _
Public Class cPregnantInterviewRisk
    Inherits cWICBusinessObject


	Private _ID As Guid
	Private _IP_ID As Guid
	Private _PRC_ID As Guid
	Private _RiskCd As String
	Private _RiskList As String
	Private _InsertStfpID As Guid
	Private _InsertDt As DateTime
	Private _ModifyStfpID As Guid
	Private _ModifyDt As DateTime

    ''' <summary>
    ''' This new constructor is used to properly initialize the object.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal pregnantid As Guid, ByVal riskid As Guid)
        ' When isNew is False nothing is set and the ids passed in are dropped, so this overload
        ' then behaves like the parameterless rehydration constructor.
        If isNew = True Then
            Me._ID = Guid.NewGuid
            Me._IP_ID = pregnantid
            Me._PRC_ID = riskid
            ' Insert and modify times come from separate UtcNow calls, so they can differ by a few
            ' ticks. Compare them with a tolerance, not for equality.
            Me._InsertDt = DateTime.UtcNow
            Me._InsertStfpID = Guid.NewGuid
            Me._ModifyDt = DateTime.UtcNow
            Me._ModifyStfpID = Guid.NewGuid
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
	''' Access to the IP_ID property.
	''' </summary>
    Public Overridable Property IP_ID As Guid
        Get
            Return Me._IP_ID
        End Get
        Set(value As Guid)
            Me._IP_ID = value
        End Set
    End Property

	''' <summary>
	''' Access to the PRC_ID property.
	''' </summary>
    Public Overridable Property PRC_ID As Guid
        Get
            Return Me._PRC_ID
        End Get
        Set(value As Guid)
            Me._PRC_ID = value
        End Set
    End Property

	''' <summary>
	''' Access to the RiskCd property.
	''' </summary>
    Public Overridable Property RiskCd As String
        Get
            Return Me._RiskCd
        End Get
        Set(value As String)
            Me._RiskCd = value
        End Set
    End Property

	''' <summary>
	''' Access to the RiskList property.
	''' </summary>
    Public Overridable Property RiskList As String
        Get
            Return Me._RiskList
        End Get
        Set(value As String)
            Me._RiskList = value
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
    ''' True for a new row or a changed one. Or does not short-circuit, so both base flags are
    ''' always read.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

		Return Me.isNew Or Me.isChanged

    End Function

    ''' <summary>
    ''' This is the exact negation of CheckIfSaveNeeded. Keep the two in step, or rows could be both
    ''' saved and removed, or neither.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

		Return Not (Me.isNew Or Me.isChanged)

    End Function

    ''' <summary>
    ''' Creates an exact copy of this object.
    ''' </summary>
    ''' <remarks>The clone does not know that it is a clone; you must mark it as "new" to inform the system.
	''' </remarks>
    Public Overridable Function CloneMe() As cPregnantInterviewRisk

		' The clone is built with the parameterless constructor, so no new ID is made and the
		' clone shares this object's key. Only the fields listed are copied; nothing on the base
		' class is set here.
		Dim retVal As cPregnantInterviewRisk = New cPregnantInterviewRisk
        retVal.ID = Me._ID
        retVal.IP_ID = Me._IP_ID
        retVal.PRC_ID = Me._PRC_ID
        retVal.RiskCd = Me._RiskCd
        retVal.RiskList = Me._RiskList
        retVal.InsertStfpID = Me._InsertStfpID
        retVal.InsertDt = Me._InsertDt
        retVal.ModifyStfpID = Me._ModifyStfpID
        retVal.ModifyDt = Me._ModifyDt
        Return retVal

    End Function

End Class
