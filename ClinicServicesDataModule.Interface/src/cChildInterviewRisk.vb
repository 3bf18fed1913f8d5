' Holds one risk entry that gets an ID generated here and stores the Guids passed as childid and
' riskid in IC_ID and PRC_ID, along with a risk code, risk list text and insert and modify stamps.
' Whether it needs saving or pruning comes only from the base class's isNew and isChanged flags,
' and CloneMe copies every data property into a fresh object.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable()> <HasSelfValidation()> _
Public Class cChildInterviewRisk

Inherits cWICBusinessObject

#Region "Create New"

''' <summary>
''' With isNew False nothing is set, so every field keeps its default, the same as with the
''' parameterless constructor. With True the entry gets a fresh ID, the two link IDs and UTC insert
''' and modify times.
''' </summary>
Public Sub New(ByVal isNew As Boolean, ByVal childid As Guid, ByVal riskid As Guid)
	If isNew Then
		Me._ID = Guid.NewGuid()
		Me._IC_ID = childid
		Me._PRC_ID = riskid

		Me._InsertDt = DateTime.UtcNow
		Me._InsertStfpID = Guid.NewGuid()
		Me._ModifyDt = DateTime.UtcNow
		Me._ModifyStfpID = Guid.NewGuid()
	End If
End Sub

Public Sub New()
End Sub

#End Region

#Region "Data Properties"
Private _ID As Guid
Public Overridable Property ID() As Guid
	Get
		Return _ID
	End Get
	Set(ByVal value As Guid)
		_ID = value
	End Set
End Property

Private _IC_ID As Guid
Public Overridable Property IC_ID() As Guid
	Get
		Return _IC_ID
	End Get
	Set(ByVal value As Guid)
		_IC_ID = value
	End Set
End Property

Private _PRC_ID As Guid
Public Overridable Property PRC_ID() As Guid
	Get
		Return _PRC_ID
	End Get
	Set(ByVal value As Guid)
		_PRC_ID = value
	End Set
End Property

Private _RiskCd As String
Public Overridable Property RiskCd() As String
	Get
		Return _RiskCd
	End Get
	Set(ByVal value As String)
		_RiskCd = value
	End Set
End Property

Private _RiskList As String
Public Overridable Property RiskList() As String
	Get
		Return _RiskList
	End Get
	Set(ByVal value As String)
		_RiskList = value
	End Set
End Property

Private _InsertStfpID As Guid
Public Overridable Property InsertStfpID() As Guid
	Get
		Return _InsertStfpID
	End Get
	Set(ByVal value As Guid)
		_InsertStfpID = value
	End Set
End Property

Private _InsertDt As DateTime
Public Overridable Property InsertDt() As DateTime
	Get
		Return _InsertDt
	End Get
	Set(ByVal value As DateTime)
		_InsertDt = value
	End Set
End Property

Private _ModifyStfpID As Guid
Public Overridable Property ModifyStfpID() As Guid
	Get
		Return _ModifyStfpID
	End Get
	Set(ByVal value As Guid)
		_ModifyStfpID = value
	End Set
End Property

Private _ModifyDt As DateTime
Public Overridable Property ModifyDt() As DateTime
	Get
		Return _ModifyDt
	End Get
	Set(ByVal value As DateTime)
		_ModifyDt = value
	End Set
End Property
#End Region

#Region "Methods"
''' <summary>
''' The result is True when either base flag, isNew or isChanged, is set.
''' </summary>
Public Overridable Function CheckIfSaveNeeded() As Boolean
	Return MyBase.isNew OrElse MyBase.isChanged
End Function

''' <summary>
''' This is the exact negation of CheckIfSaveNeeded, so a caller can drop the entry exactly when it
''' has nothing to save.
''' </summary>
Public Overridable Function RemoveUnchanged() As Boolean
	Return Not (MyBase.isNew OrElse MyBase.isChanged)
End Function

''' <summary>
''' The copy is built through the parameterless constructor and the overridable setters. Base-class
''' state such as isNew and isChanged is whatever that constructor leaves, not taken from this
''' object.
''' </summary>
Public Overridable Function CloneMe() As cChildInterviewRisk
	Return New cChildInterviewRisk() With {
		.ID = _ID,
		.IC_ID = _IC_ID,
		.PRC_ID = _PRC_ID,
		.RiskCd = _RiskCd,
		.RiskList = _RiskList,
		.InsertStfpID = _InsertStfpID,
		.InsertDt = _InsertDt,
		.ModifyStfpID = _ModifyStfpID,
		.ModifyDt = _ModifyDt}
End Function
#End Region

End Class
