' Holds a participant's waitlist entry: an expected priority number, an effective date in three
' forms, and insert and modify audit fields. The only constructor is parameterless and sets
' nothing, so every value, ID included, is assigned through the properties after construction. The
' save checks and CloneMe follow the same rules as the sibling classes.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable(), HasSelfValidation()> _
Public Class cParticipantWaitlist
   Inherits cWICBusinessObject


   ''' <summary>
   ''' CloneMe does not copy this flag, so a clone starts with False.
   ''' </summary>
   Private _createdByEligibility As Boolean
   Private _ID As Guid
   Private _Part_ID As Guid
   ''' <summary>
   ''' Declared as Byte, so it holds 0 to 255. Converting a larger number with CByte throws an
   ''' OverflowException before the setter runs.
   ''' </summary>
   Private _ExpectedPriorityNr As Byte
   Private _InsertStfpID As Guid
   Private _InsertDt As DateTime
   Private _ModifyStfpID As Guid
   Private _ModifyDt As DateTime
   ''' <summary>
   ''' EffectiveDt, EffectiveDtAsSaved and EffectiveDtDate are separate fields. Nothing here keeps
   ''' them in step, so a caller that changes one must set the others itself if they are to agree.
   ''' </summary>
   Private _EffectiveDt As DateTimeOffset
   Private _EffectiveDtAsSaved As DateTimeOffset
   Private _EffectiveDtDate As DateTime

   Public Property CreatedByEligibility() As Boolean
      Get
         Return _createdByEligibility
      End Get
      Set(ByVal value As Boolean)
         _createdByEligibility = value
      End Set
   End Property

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

   Public Overridable Property Part_ID() As Guid
      Get
         Return _Part_ID
      End Get
      Set(ByVal value As Guid)
         _Part_ID = value
      End Set
   End Property

   Public Overridable Property ExpectedPriorityNr() As Byte
      Get
         Return _ExpectedPriorityNr
      End Get
      Set(ByVal value As Byte)
         _ExpectedPriorityNr = value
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

   Public Overridable Property EffectiveDt() As DateTimeOffset
      Get
         Return _EffectiveDt
      End Get
      Set(ByVal value As DateTimeOffset)
         _EffectiveDt = value
      End Set
   End Property

   Public Overridable Property EffectiveDtAsSaved() As DateTimeOffset
      Get
         Return _EffectiveDtAsSaved
      End Get
      Set(ByVal value As DateTimeOffset)
         _EffectiveDtAsSaved = value
      End Set
   End Property

   Public Overridable Property EffectiveDtDate() As DateTime
      Get
         Return _EffectiveDtDate
      End Get
      Set(ByVal value As DateTime)
         _EffectiveDtDate = value
      End Set
   End Property

   ''' <summary>
   ''' Returns True when the object is new or changed. RemoveUnchanged returns exactly the opposite.
   ''' </summary>
   Public Overridable Function CheckIfSaveNeeded() As Boolean
      Return isNew OrElse isChanged
   End Function

   Public Overridable Function RemoveUnchanged() As Boolean
      Return Not (isNew OrElse isChanged)
   End Function

   ''' <summary>
   ''' Copies ten of the eleven fields, all through the overridable setters.
   ''' </summary>
   Public Overridable Function CloneMe() As cParticipantWaitlist
      Return New cParticipantWaitlist() With {.ID = _ID, .Part_ID = _Part_ID, .ExpectedPriorityNr = _ExpectedPriorityNr, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt, .ModifyStfpID = _ModifyStfpID, .ModifyDt = _ModifyDt, .EffectiveDt = _EffectiveDt, .EffectiveDtAsSaved = _EffectiveDtAsSaved, .EffectiveDtDate = _EffectiveDtDate}
   End Function

End Class
