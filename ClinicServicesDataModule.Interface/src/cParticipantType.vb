' Holds one participant category entry for a participant, with its recorded time and inserting
' staff id. The keyed constructor stamps a new ID, the participant key and a local recorded time,
' and leaves the category empty, so a fresh object fails Validate until a category code is set.
' Category and InsertUserName look up display text through CodeService and LoginService on each
' read. DisplayRecordedDt formats the stored date.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports System
Imports System.Collections.Generic
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.CodeController.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services


<Serializable(), HasSelfValidation()> _
  Public Class cParticipantType
   Inherits cWICBusinessObject

   Private _ID As Guid
   Private _Part_ID As Guid
   Private _ParticipantTypeCD As String
   Private _InsertStfpID As Guid
   Private _InsertDt As DateTime
   Private _RecordedDt As DateTimeOffset
   Private _RecordedDtAsSaved As DateTimeOffset
   Private _RecordedDtDate As DateTime

   ''' <summary>
   ''' This constructor has no isNew argument, so the block depends on the object's own isNew flag
   ''' after base construction. InsertDt is not set here and stays DateTime.MinValue.
   ''' </summary>
   Public Sub New(ByVal ParticipantID As Guid)

      MyBase.New()

      If isNew Then
         _ID = System.Guid.NewGuid
         _Part_ID = ParticipantID
         ' DateTime.Now converts to a DateTimeOffset carrying the machine's local offset.
         _RecordedDt = System.DateTime.Now
         _InsertStfpID = Guid.Empty
         _ParticipantTypeCD = String.Empty
      End If

   End Sub

   <SelfValidation()> _
   Public Sub Validate(ByVal results As ValidationResults)

      ' The first test catches Nothing and "". The Else branch catches whitespace such as "  ",
      ' which Trim reduces to "". Both add the same result with code 9001 and key
      ' "ParticipantType". Unlike the signature image's Validate, the stored code is not trimmed.
      If String.IsNullOrEmpty(_ParticipantTypeCD) Then
         Dim fields As List(Of String) = New List(Of String)()
         fields.Add("Participant Category")
         results.AddResult(New WICValidationResult(fields, "9001", Me, "ParticipantType", Nothing, Nothing))
      Else
         If String.IsNullOrEmpty(_ParticipantTypeCD.Trim) Then
            Dim fields As List(Of String) = New List(Of String)()
            fields.Add("Participant Category")
            results.AddResult(New WICValidationResult(fields, "9001", Me, "ParticipantType", Nothing, Nothing))
         End If
      End If
   End Sub

   Public ReadOnly Property DisplayRecordedDt() As String
      Get
         ' In this custom format "/" becomes the current culture's date separator. The date is the
         ' stored clock date and is not converted to local time.
         Return Me.RecordedDt.ToString("MM/dd/yyyy")
      End Get
   End Property

   Public ReadOnly Property InsertUserName() As String
      Get
         Dim msg As String = String.Empty
         Dim login As ILoginService = New LoginService

         ' Uses the same fallback as cParticipantStatus: an empty id shows the name for
         ' GetStfpID's id. The keyed constructor always sets Guid.Empty, so every new object
         ' starts this way.
         If Not InsertStfpID = Guid.Empty Then
            msg = login.GetUserName(InsertStfpID)
         Else
            msg = login.GetUserName(login.GetStfpID)
         End If

         Return msg
      End Get
   End Property


   Public ReadOnly Property Category() As String
      Get
         Dim msg As String = String.Empty

         Dim codeSvc As CodeService = New CodeService

         ' An empty code returns an empty string with no lookup. A whitespace-only code still goes
         ' to the lookup unchanged.
         If Not String.IsNullOrEmpty(_ParticipantTypeCD) Then
            msg = codeSvc.GetCodeDescription(CodeController.Enums.CodeTableName.ParticipantCategory, _ParticipantTypeCD)
         End If

         Return msg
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

   Public Overridable Property Part_ID() As Guid
      Get
         Return _Part_ID
      End Get
      Set(ByVal value As Guid)
         _Part_ID = value
      End Set
   End Property

   Public Overridable Property ParticipantTypeCD() As String
      Get
         Return _ParticipantTypeCD
      End Get
      Set(ByVal value As String)
         _ParticipantTypeCD = value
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

   ''' <summary>
   ''' Returns True when the object is new or changed. RemoveUnchanged is its exact negation.
   ''' </summary>
   Public Overridable Function CheckIfSaveNeeded() As Boolean
      Return isNew OrElse isChanged
   End Function

   Public Overridable Function RemoveUnchanged() As Boolean
      Return Not (isNew OrElse isChanged)
   End Function

   ''' <summary>
   ''' Copies all eight fields through the overridable setters.
   ''' </summary>
   Public Overridable Function CloneMe() As cParticipantType
      Return New cParticipantType() With {.ID = _ID, .Part_ID = _Part_ID, .ParticipantTypeCD = _ParticipantTypeCD, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt, .RecordedDt = _RecordedDt, .RecordedDtAsSaved = _RecordedDtAsSaved, .RecordedDtDate = _RecordedDtDate}
   End Function


End Class
