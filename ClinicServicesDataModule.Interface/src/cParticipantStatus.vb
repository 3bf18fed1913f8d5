' Holds one status entry for an application: a WIC status code, a change reason, the inserting
' staff id and the recorded time. Display properties turn the codes into descriptions by creating
' a new CodeService on each read. They turn the staff id into a user name with a new LoginService,
' falling back to the id that GetStfpID returns when none is stored. The two keyed constructors
' stamp a new ID, a local recorded time and a UTC insert time. Validate, run by the Enterprise
' Library validation block, requires a status code.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports System
Imports System.Collections.Generic
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.CodeController.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

<Serializable(), HasSelfValidation()> _
Public Class cParticipantStatus
   Inherits cWICBusinessObject


   ''' <summary>
   ''' CloneMe copies neither this flag, CanEditRow nor CertTermID, so a clone starts with False,
   ''' False and Guid.Empty.
   ''' </summary>
   Private _createdByEligibility As Boolean
   Private _editrow As Boolean
   Private _certTermId As Guid
   Private _ID As Guid
   Private _App_ID As Guid
   Private _WICStatusCd As String
   Private _ChangeReasonCd As String
   Private _InsertStfpID As Guid
   Private _InsertDt As DateTime
   Private _RecordedDt As DateTimeOffset
   Private _RecordedDtAsSaved As DateTimeOffset
   Private _RecordedDtDate As DateTime

   Public Property CreatedByEligibility() As Boolean
      Get
         Return _createdByEligibility
      End Get
      Set(ByVal value As Boolean)
         _createdByEligibility = value
      End Set
   End Property

   Public Property CanEditRow() As Boolean
      Get
         Return _editrow
      End Get
      Set(ByVal value As Boolean)
         _editrow = value
      End Set
   End Property

   Public Property CertTermID() As Guid
      Get
         Return _certTermId
      End Get
      Set(ByVal value As Guid)
         _certTermId = value
      End Set
   End Property

   <SelfValidation()> _
   Public Sub Validate(ByVal results As ValidationResults)
      ' Reads the overridable property rather than the field. A status made only of spaces is not
      ' empty, so it passes.
      If String.IsNullOrEmpty(WICStatusCd) Then
         Dim fields As List(Of String) = New List(Of String)()
         fields.Add("WIC Status")
         results.AddResult(New WICValidationResult(fields, "9001", Me, "", Nothing, Nothing))
      End If

   End Sub

   ''' <summary>
   ''' Guid.Empty means no inserting staff id is stored, so the method returns the name for the id
   ''' from GetStfpID instead. Both keyed constructors set the id to Guid.Empty, so a fresh row
   ''' reports that user until InsertStfpID is assigned.
   ''' </summary>
   Private Function GetUserName(id As Guid) As String
      Dim msg As String = String.Empty
      Dim login As ILoginService = New LoginService
      If id <> Guid.Empty Then
         msg = login.GetUserName(id)
      Else
         msg = login.GetUserName(login.GetStfpID)
      End If
      Return msg
   End Function

   ''' <summary>
   ''' Each read creates a LoginService and makes a lookup, so binding this to many rows means one
   ''' call per row.
   ''' </summary>
   Public ReadOnly Property InsertUserName
      Get
         Return GetUserName(_InsertStfpID)
      End Get
   End Property

   Public ReadOnly Property Status() As String
         Get
            Dim msg As String = String.Empty
            Dim codeSvc As CodeService = New CodeService

         ' Unlike Reason, this lookup runs even when the code is Nothing or empty. For those cases
         ' the result is whatever GetCodeDescription returns.
         msg = codeSvc.GetCodeDescription(CodeController.Enums.CodeTableName.WICStatus, _WICStatusCd)

            Return msg
         End Get
   End Property

   Public ReadOnly Property Reason() As String
      Get
         Dim msg As String = String.Empty
         Dim codeSvc As CodeService = New CodeService


         ' When the reason is empty or missing, this returns an empty string without calling the
         ' code service.
         If Not _ChangeReasonCd Is Nothing AndAlso Not String.IsNullOrEmpty(_ChangeReasonCd) Then
            msg = codeSvc.GetCodeDescription(CodeController.Enums.CodeTableName.WICChangeReason, _ChangeReasonCd)
         End If

         Return msg
      End Get
   End Property

   Public Sub New(ByVal isNew As Boolean, ByVal app_id As System.Guid)

      MyBase.New()

      If isNew Then
         _ID = System.Guid.NewGuid
         _App_ID = app_id
         ' DateTime.Now converts to a DateTimeOffset that carries the machine's local offset,
         ' while InsertDt is taken in UTC. The two can therefore show different calendar days for
         ' the same moment.
         _RecordedDt = System.DateTime.Now
         _InsertDt = System.DateTime.UtcNow
         _InsertStfpID = Guid.Empty

      End If
   End Sub

   ''' <summary>
   ''' The stored instant, with its offset, is converted to the machine's local clock time.
   ''' </summary>
   Public ReadOnly Property RecordedLocalDate() As DateTime
      Get
         Return _RecordedDt.LocalDateTime
      End Get
   End Property

   ''' <summary>
   ''' Does the same as the constructor above, except that App_ID stays Guid.Empty.
   ''' </summary>
   Public Sub New(ByVal isNew As Boolean)

      MyBase.New()

      If isNew Then
         _ID = System.Guid.NewGuid
         _RecordedDt = System.DateTime.Now
         _InsertDt = System.DateTime.UtcNow
         _InsertStfpID = Guid.Empty

      End If
   End Sub

   ''' <summary>
   ''' The .DateTime call drops the offset without converting, so this shows the date as recorded;
   ''' RecordedLocalDate converts first. For example, a value at 23:30 with offset -05:00, read on a
   ''' machine set to UTC, gives the same day here but the next day from RecordedLocalDate.
   ''' ToShortDateString uses the current culture's format.
   ''' </summary>
   Public ReadOnly Property RecordDtString() As String
      Get
         Return Me.RecordedDt.DateTime.ToShortDateString
      End Get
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

   Public Overridable Property App_ID() As Guid
      Get
         Return _App_ID
      End Get
      Set(ByVal value As Guid)
         _App_ID = value
      End Set
   End Property

   Public Overridable Property WICStatusCd() As String
      Get
         Return _WICStatusCd
      End Get
      Set(ByVal value As String)
         _WICStatusCd = value
      End Set
   End Property

   Public Overridable Property ChangeReasonCd() As String
      Get
         Return _ChangeReasonCd
      End Get
      Set(ByVal value As String)
         _ChangeReasonCd = value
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

   Public Overridable Property RecordedDt() As DateTimeOffset
      Get
         Return _RecordedDt
      End Get
      Set(ByVal value As DateTimeOffset)
         _RecordedDt = value
      End Set
   End Property

   Public Overridable Property RecordedDtAsSaved() As DateTimeOffset
      Get
         Return _RecordedDtAsSaved
      End Get
      Set(ByVal value As DateTimeOffset)
         _RecordedDtAsSaved = value
      End Set
   End Property

   Public Overridable Property RecordedDtDate() As DateTime
      Get
         Return _RecordedDtDate
      End Get
      Set(ByVal value As DateTime)
         _RecordedDtDate = value
      End Set
   End Property

   Public Overridable Function CheckIfSaveNeeded() As Boolean
      Return isNew OrElse isChanged
   End Function

   Public Overridable Function RemoveUnchanged() As Boolean
      Return Not (isNew OrElse isChanged)
   End Function

   Public Overridable Function CloneMe() As cParticipantStatus
      ' Copies nine fields but leaves out the three non-overridable ones declared at the top.
      Return New cParticipantStatus() With {.ID = _ID, .App_ID = _App_ID, .WICStatusCd = _WICStatusCd, .ChangeReasonCd = _ChangeReasonCd, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt, .RecordedDt = _RecordedDt, .RecordedDtAsSaved = _RecordedDtAsSaved, .RecordedDtDate = _RecordedDtDate}
   End Function


 End Class
