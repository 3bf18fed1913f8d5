' Holds one risk entry linked to a parent record by IPPBF_ID and to a risk by PRC_ID. It is a
' serializable business object marked for the Enterprise Library validation block. The
' three-argument constructor fills in the keys and audit fields for a new row, while the
' parameterless one leaves every field at its default so it can be loaded or cloned.
' CheckIfSaveNeeded and RemoveUnchanged read the same isNew and isChanged flags and return
' opposite results, and CloneMe builds a copy field by field through the property setters.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable(), HasSelfValidation()> _
Public Class cPPBFInterviewRisk
   Inherits cWICBusinessObject

   Private _ID As Guid
   Private _IPPBF_ID As Guid
   Private _PRC_ID As Guid
   Private _RiskCd As String
   Private _RiskList As String
   Private _InsertStfpID As Guid
   Private _InsertDt As DateTime
   Private _ModifyStfpID As Guid
   Private _ModifyDt As DateTime

   ''' <summary>
   ''' Here isNew is the argument, not the object's own flag. If False is passed, the object keeps
   ''' Guid.Empty for ID and both keys and DateTime.MinValue for both dates, and bfid and riskid are
   ''' never stored.
   ''' </summary>
   Public Sub New(ByVal isNew As Boolean, ByVal bfid As System.Guid, riskid As Guid)
      MyBase.New()
      If isNew Then
         _ID = System.Guid.NewGuid
         _IPPBF_ID = bfid
         _PRC_ID = riskid

         ' RiskCd stays Nothing while RiskList starts as an empty string, so code reading these
         ' two must handle different empty values.
         _RiskList = String.Empty
         ' Today.Date is the local date with the time at midnight, so the insert and modify dates
         ' of rows created on the same day compare equal.
         _InsertDt = Today.Date
         _InsertStfpID = Guid.NewGuid
         _ModifyDt = Today.Date
         _ModifyStfpID = Guid.NewGuid

      End If

   End Sub

   Public Sub New()

      MyBase.New()

   End Sub

   Public Overridable Property ID() As Guid
      Get
         Return _ID
      End Get
      Set(ByVal value As Guid)
         _ID = value
      End Set
   End Property

   Public Overridable Property IPPBF_ID() As Guid
      Get
         Return _IPPBF_ID
      End Get
      Set(ByVal value As Guid)
         _IPPBF_ID = value
      End Set
   End Property

   Public Overridable Property PRC_ID() As Guid
      Get
         Return _PRC_ID
      End Get
      Set(ByVal value As Guid)
         _PRC_ID = value
      End Set
   End Property

   Public Overridable Property RiskCd() As String
      Get
         Return _RiskCd
      End Get
      Set(ByVal value As String)
         _RiskCd = value
      End Set
   End Property

   Public Overridable Property RiskList() As String
      Get
         Return _RiskList
      End Get
      Set(ByVal value As String)
         _RiskList = value
      End Set
   End Property

   Public Overridable Property InsertStfpID() As Guid
      Get
         Return _InsertStfpID
      End Get
      Set(ByVal value As Guid)
         _InsertStfpID = value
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

   Public Overridable Property ModifyStfpID() As Guid
      Get
         Return _ModifyStfpID
      End Get
      Set(ByVal value As Guid)
         _ModifyStfpID = value
      End Set
   End Property

   Public Overridable Property ModifyDt() As DateTime
      Get
         Return _ModifyDt
      End Get
      Set(ByVal value As DateTime)
         _ModifyDt = value
      End Set
   End Property

   ''' <summary>
   ''' Returns True when the object is new or changed. RemoveUnchanged returns exactly the opposite,
   ''' so a caller can use either one to split a list into rows to save and rows to drop.
   ''' </summary>
   Public Overridable Function CheckIfSaveNeeded() As Boolean
      Return isNew OrElse isChanged
   End Function

   Public Overridable Function RemoveUnchanged() As Boolean
      Return Not (isNew OrElse isChanged)
   End Function

   ''' <summary>
   ''' The copy is made with the parameterless constructor, so its isNew and isChanged state comes
   ''' from that constructor and not from this object. The two strings are shared, which is harmless
   ''' because strings are immutable.
   ''' </summary>
   Public Overridable Function CloneMe() As cPPBFInterviewRisk
      Return New cPPBFInterviewRisk() With {.ID = _ID, .IPPBF_ID = _IPPBF_ID, .PRC_ID = _PRC_ID, .RiskCd = _RiskCd, .RiskList = _RiskList, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt, .ModifyStfpID = _ModifyStfpID, .ModifyDt = _ModifyDt}
   End Function

End Class
