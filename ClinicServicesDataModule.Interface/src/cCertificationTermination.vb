' Models the termination of the certification identified by Cert_ID, with an optional
' reinstatement. Each date exists as the edited value, an AsSaved copy and a plain Date field. The
' ToUse properties return the saved value when the edited one shows the same local clock time.
' Validate runs through Enterprise Library self-validation and checks the termination reason and
' effective date, more strictly for new records; it checks the reinstatement only when
' Reasonneeded is set. Display properties turn stored codes and staff IDs into text by calling
' CodeService or LoginService on each read.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities.WICValidationResult
Imports TALMEBEX.CodeController.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Infrastructure.Interface
<Serializable()> <HasSelfValidation()> _
Public Class cCertificationTermination

Inherits cWICBusinessObject

#Region "Create New"
''' <summary>
''' With isNew False nothing is assigned, so the object matches one built by the parameterless
''' constructor. With True it gets a fresh ID, the recorded time at the local offset, insert and
''' modify stamps in UTC, an empty reason code and no reinstate date.
''' </summary>
Public Sub New(ByVal isNew As Boolean, ByVal certID As Guid)
	If isNew Then
		Me._ID = Guid.NewGuid()
		Me._Cert_ID = certID
		Me._RecordedDt = DateTimeOffset.Now
		' The empty reason makes validation report ReasonRequired until a code is set.
		Me._CertTermReasonCd = String.Empty
		Me._ReinstateDt = New Nullable(Of DateTimeOffset)
		Me._InsertDt = DateTime.UtcNow
		Me._ModifyDt = DateTime.UtcNow
	End If
End Sub

Public Sub New()
End Sub

#End Region

#Region "Properties"
''' <summary>
''' This is a plain flag with no effect inside this class, and CloneMe does not copy it.
''' </summary>
Private _reinstateState As Boolean

Public Property ReinstateState() As Boolean
	Get
		Return _reinstateState
	End Get
	Set(ByVal value As Boolean)
		_reinstateState = value
	End Set
End Property

''' <summary>
''' The value is converted to the machine's local time before the date is taken, so the day can
''' differ from the stored one. For example, 02:00 at offset +00:00 seen from -05:00 becomes 21:00
''' on the previous day.
''' </summary>
Public ReadOnly Property RecordedLocalDate() As DateTime
	Get
		Return _RecordedDt.LocalDateTime.Date
	End Get
End Property

   Private _createdByEligibility As Boolean
   Public Property CreatedByEligibility As Boolean
       Get
           Return _createdByEligibility
       End Get
       Set(ByVal value As Boolean)
           _createdByEligibility = value
       End Set
   End Property

   Private _recordedtstring As String
   Public Overridable Property RecordedDtString() As String
       Get
           ' A DateTimeOffset never formats to empty text, so every read reformats _RecordedDt as
           ' month/day/year and replaces anything stored through the setter.
           If _RecordedDt.ToString <> String.Empty Then _recordedtstring = _RecordedDt.ToString("MM/dd/yyyy")
           Return _recordedtstring
       End Get
       Set(ByVal value As String)
           _recordedtstring = value
       End Set
   End Property

   Public ReadOnly Property CertTermReason As String
       Get
           Dim returnVal As String = String.Empty
           Dim svc As CodeService = New CodeService
           ' Each read creates a CodeService and looks up the description of _CertTermReasonCd,
           ' passing the number 39. Nothing is cached, so every read costs a service call.
           Return svc.GetCodeDescription(39, _CertTermReasonCd)

       End Get
   End Property

Private _originalCertTerm As String = Nothing
Public Property OriginalCertTermReasonCd() As String
	Get
		' The getter falls back to the base class's recorded original value for CertTermReasonCd.
		' Once the setter has stored a value that is not Nothing, that value takes precedence on
		' every later read.
		Dim returnVal As Object = MyBase.OriginalValues("CertTermReasonCd")
		If _originalCertTerm IsNot Nothing Then
			returnVal = _originalCertTerm
		End If
		Return CStr(returnVal)
	End Get
	Set(ByVal value As String)
		_originalCertTerm = value
	End Set
End Property

   Public ReadOnly Property CertReinstateReason As String
       Get
           Dim returnVal As String = String.Empty
           Dim svc As CodeService = New CodeService
           ' This follows the same lookup pattern as CertTermReason, using _ReinstateReasonCd and
           ' the number 115.
           Return svc.GetCodeDescription(115, _ReinstateReasonCd)

       End Get
   End Property

Private _insertstaff As String
Public Property InsertStaff() As String
	Get
		' The inserting staff name is resolved on every read, so a value set through the setter is
		' overwritten.
		_insertstaff = GetUserName(Me._InsertStfpID)
		Return _insertstaff
	End Get
	Set(ByVal value As String)
		_insertstaff = value
	End Set
End Property

Private _reinstateStaff As String
Public Property ReinstateInsertStaff() As String
	Get
		' A name is looked up only when a reinstating staff ID exists. Otherwise the getter
		' returns the last value set or fetched, which starts as Nothing.
		If _ReinstateStfpID.HasValue Then
			_reinstateStaff = GetUserName(Me._ReinstateStfpID.Value)
		End If
		Return _reinstateStaff
	End Get
	Set(ByVal value As String)
		_reinstateStaff = value
	End Set
End Property

''' <summary>
''' Nothing in this class reads the dating range values, and CloneMe does not copy them.
''' </summary>
Private _datingrangemin As Integer
Public Property DatingRangeMin() As Integer
	Get
		Return _datingrangemin
	End Get
	Set(ByVal value As Integer)
		_datingrangemin = value
	End Set
End Property
   Private _datingrangemax As Integer
   Public Property DatingRangeMax() As Integer
       Get
           Return _datingrangemax
       End Get
       Set(ByVal value As Integer)
           _datingrangemax = value
       End Set
   End Property

   Private Function GetUserName(ByVal id As Guid) As String
       Dim returnVal As String = String.Empty
       Dim svc As ILoginService = New LoginService
       Return svc.GetUserName(id)
   End Function

   Private _modifyeffectivedt As Date
   Public Overridable Property ModifyEffectiveDt() As Date
       Get
           Return _modifyeffectivedt
       End Get
       Set(ByVal value As Date)
           _modifyeffectivedt = value
       End Set
   End Property

   Private _certificationEndDt As DateTimeOffset
   Public Overridable Property CertificationEndDt() As DateTimeOffset
       Get
           Return _certificationEndDt
       End Get
       Set(ByVal value As DateTimeOffset)
           _certificationEndDt = value
       End Set
   End Property

   ''' <summary>
   ''' When this is True, Validate also requires and checks the reinstate date and reason. When it
   ''' is False, those fields are not validated at all.
   ''' </summary>
   Private _reasonneeded As Boolean = False
   Public Overridable Property Reasonneeded() As Boolean
       Get
           Return _reasonneeded
       End Get
       Set(ByVal value As Boolean)
           _reasonneeded = value
       End Set
   End Property

   Public ReadOnly Property EffectiveDtToUse As DateTimeOffset
       Get
           ' The edited value's clock time, ignoring its offset, is compared with the saved value
           ' converted to local time. For example, 14:00 saved at +00:00 on a machine at -05:00
           ' gives 09:00. If EffectiveDt reads 09:00, the saved value is returned with its
           ' original offset, so an untouched date keeps the offset it was stored with.
           If EffectiveDt.DateTime = Me.EffectiveDtAsSaved.LocalDateTime Then
               Return EffectiveDtAsSaved
           Else
               Return EffectiveDt
           End If
       End Get
   End Property

   Public ReadOnly Property RecordedDtToUse As DateTimeOffset
       Get
           ' This applies the same rule as EffectiveDtToUse to the recorded date.
           If RecordedDt.DateTime = Me.RecordedDtAsSaved.LocalDateTime Then
               Return RecordedDtAsSaved
           Else
               Return RecordedDt
           End If
       End Get
   End Property

   Public ReadOnly Property ReinstateDtToUse As Nullable(Of DateTimeOffset)
       Get
           ' With no saved reinstate date, the current one is returned as it is, and it may be
           ' Nothing.
           If Not Me.ReinstateDtAsSaved.HasValue Then
               Return ReinstateDt
           Else
               If ReinstateDt.HasValue Then
                   ' The saved value is used only when both values exist and show the same local
                   ' clock time. A cleared or edited reinstate date returns the current value.
                   If ReinstateDt.Value.DateTime = Me.ReinstateDtAsSaved.Value.LocalDateTime Then
                       Return ReinstateDtAsSaved
                   End If
               End If
               Return ReinstateDt
           End If

       End Get
   End Property

#End Region

#Region "Internal Methods"


<SelfValidation()> _
Public Sub Validate(ByVal results As ValidationResults)
	'Done for historical purposes-  to account for certificaiton terms recorded before we implemented the effetive date
	If Not Me.isNew Then
		If Me._CertTermReasonCd = String.Empty Then
			Dim fields As New List(Of String)
			fields.Add("Termination Reason")
			results.AddResult(New WICValidationResult(fields, "9001", CType(Me, Object), "ReasonRequired", Nothing, Nothing))
		End If

		' An unset DateTimeOffset has a date part equal to DateTime.MinValue, and that value is
		' read here as no date entered.
		If Me._EffectiveDt.Date.Equals(DateTime.MinValue) Then
			Dim fields As New List(Of String)
			fields.Add("Effective Date")
			results.AddResult(New WICValidationResult(fields, "9001", CType(Me, Object), "DateRequired", Nothing, Nothing))
		End If

	Else
		If Me._CertTermReasonCd = String.Empty Then
			Dim fields As New List(Of String)
			fields.Add("Termination Reason")
			results.AddResult(New WICValidationResult(fields, "9001", CType(Me, Object), "ReasonRequired", Nothing, Nothing))
		End If

		If Me._EffectiveDt.Date.Equals(DateTime.MinValue) Then
			Dim fields As New List(Of String)
			fields.Add("Effective Date")
			results.AddResult(New WICValidationResult(fields, "9001", CType(Me, Object), "DateRequired", Nothing, Nothing))
		ElseIf _EffectiveDt.Date < DateTime.Now.Date Then
			Dim fields As New List(Of String)
			fields.Add("Effective Date")
			results.AddResult(New WICValidationResult(fields, "9025", CType(Me, Object), "EffDateRequired", Nothing, Nothing))
		End If
	End If
       ' This check runs for every record. Nothing in this class sets CertificationEndDt; left at
       ' its minimum default, any real effective date is later than it and adds result 4220.
       If Me._EffectiveDt.Date > Me.CertificationEndDt.Date Then
           Dim fields As New List(Of String)
           fields.Add("Effective Date")
           fields.Add("Certification End Date")
           results.AddResult(New WICValidationResult(fields, "4220", CType(Me, Object), "DateLessReinstate", Nothing, Nothing))
       End If

       ' The reinstatement is checked only when Reasonneeded is True, whether or not the record is
       ' new.
       If _reasonneeded = True Then
           If Me._ReinstateDt IsNot Nothing Then
               ' A reinstate date may be today or earlier but not in the future. It must also fall
               ' on or after the effective date and on or before the certification end date, and
               ' all three failures can be reported together.
               If Me._ReinstateDt.Value.Date > DateTime.Now.Date Then
                   Dim fields As New List(Of String)
                   fields.Add("Reinstate Date")
                   fields.Add("Today")
                   results.AddResult(New WICValidationResult(fields, "9024", CType(Me, Object), "DateLessToday", Nothing, Nothing))
               End If
               If Me._ReinstateDt.Value.Date < Me._EffectiveDt.Date Then
                   Dim fields As New List(Of String)
                   fields.Add("Reinstate Date")
                   fields.Add("Effective Date")
                   results.AddResult(New WICValidationResult(fields, "9022", CType(Me, Object), "DateGreaterReinstate", Nothing, Nothing))
               End If
               If Me._ReinstateDt.Value.Date > Me.CertificationEndDt.Date Then
                   Dim fields As New List(Of String)
                   fields.Add("Reinstate Date")
                   fields.Add("Certification End Date")
                   results.AddResult(New WICValidationResult(fields, "9008", CType(Me, Object), "DateLessReinstate", Nothing, Nothing))
               End If
           Else
               ' This branch is reached when Reasonneeded is set but no reinstate date exists.
               Dim fields As New List(Of String)
               fields.Add("Reinstate Date")
               results.AddResult(New WICValidationResult(fields, "9001", CType(Me, Object), "ReinstateRequired", Nothing, Nothing))
           End If

           ' VB string equality treats Nothing as equal to String.Empty, so a missing reason code
           ' is reported the same way as a blank one.
           If Me._ReinstateReasonCd = String.Empty Then
               Dim fields As New List(Of String)
               fields.Add("Reinstate Reason")
               results.AddResult(New WICValidationResult(fields, "9001", CType(Me, Object), "ReasonReinstateRequired", Nothing, Nothing))
           End If
       End If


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

Private _Cert_ID As Guid
Public Overridable Property Cert_ID() As Guid
	Get
		Return _Cert_ID
	End Get
	Set(ByVal value As Guid)
		_Cert_ID = value
	End Set
End Property

Private _CertTermReasonCd As String
Public Overridable Property CertTermReasonCd() As String
	Get
		Return _CertTermReasonCd
	End Get
	Set(ByVal value As String)
		_CertTermReasonCd = value
	End Set
End Property

Private _RecordedDt As DateTimeOffset
Public Overridable Property RecordedDt() As DateTimeOffset
	Get
		Return _RecordedDt
	End Get
	Set(ByVal value As DateTimeOffset)
		_RecordedDt = value
	End Set
End Property

Private _RecordedDtAsSaved As DateTimeOffset
Public Overridable Property RecordedDtAsSaved() As DateTimeOffset
	Get
		Return _RecordedDtAsSaved
	End Get
	Set(ByVal value As DateTimeOffset)
		_RecordedDtAsSaved = value
	End Set
End Property

Private _RecordedDtDate As DateTime
Public Overridable Property RecordedDtDate() As DateTime
	Get
		Return _RecordedDtDate
	End Get
	Set(ByVal value As DateTime)
		_RecordedDtDate = value
	End Set
End Property

Private _EffectiveDt As DateTimeOffset
Public Overridable Property EffectiveDt() As DateTimeOffset
	Get
		Return _EffectiveDt
	End Get
	Set(ByVal value As DateTimeOffset)
		_EffectiveDt = value
	End Set
End Property

Private _EffectiveDtAsSaved As DateTimeOffset
Public Overridable Property EffectiveDtAsSaved() As DateTimeOffset
	Get
		Return _EffectiveDtAsSaved
	End Get
	Set(ByVal value As DateTimeOffset)
		_EffectiveDtAsSaved = value
	End Set
End Property

Private _EffectiveDtDate As DateTime
Public Overridable Property EffectiveDtDate() As DateTime
	Get
		Return _EffectiveDtDate
	End Get
	Set(ByVal value As DateTime)
		_EffectiveDtDate = value
	End Set
End Property

Private _Stfp_ID As Nullable(Of Guid)
Public Overridable Property Stfp_ID() As Nullable(Of Guid)
	Get
		Return _Stfp_ID
	End Get
	Set(ByVal value As Nullable(Of Guid))
		_Stfp_ID = value
	End Set
End Property

Private _ReinstateReasonCd As String
Public Overridable Property ReinstateReasonCd() As String
	Get
		Return _ReinstateReasonCd
	End Get
	Set(ByVal value As String)
		_ReinstateReasonCd = value
	End Set
End Property

Private _ReinstateDt As Nullable(Of DateTimeOffset)
Public Overridable Property ReinstateDt() As Nullable(Of DateTimeOffset)
	Get
		Return _ReinstateDt
	End Get
	Set(ByVal value As Nullable(Of DateTimeOffset))
		_ReinstateDt = value
	End Set
End Property

Private _ReinstateDtAsSaved As Nullable(Of DateTimeOffset)
Public Overridable Property ReinstateDtAsSaved() As Nullable(Of DateTimeOffset)
	Get
		Return _ReinstateDtAsSaved
	End Get
	Set(ByVal value As Nullable(Of DateTimeOffset))
		_ReinstateDtAsSaved = value
	End Set
End Property

Private _ReinstateDtDate As Nullable(Of DateTime)
Public Overridable Property ReinstateDtDate() As Nullable(Of DateTime)
	Get
		Return _ReinstateDtDate
	End Get
	Set(ByVal value As Nullable(Of DateTime))
		_ReinstateDtDate = value
	End Set
End Property

Private _ReinstateStfpID As Nullable(Of Guid)
Public Overridable Property ReinstateStfpID() As Nullable(Of Guid)
	Get
		Return _ReinstateStfpID
	End Get
	Set(ByVal value As Nullable(Of Guid))
		_ReinstateStfpID = value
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
''' The result is True when the base class flags the termination as new or changed.
''' </summary>
Public Overridable Function CheckIfSaveNeeded() As Boolean
	Return MyBase.isNew OrElse MyBase.isChanged
End Function

''' <summary>
''' This is the exact negation of CheckIfSaveNeeded, so callers can prune exactly the entries that
''' have nothing to save.
''' </summary>
Public Overridable Function RemoveUnchanged() As Boolean
	Return Not (MyBase.isNew OrElse MyBase.isChanged)
End Function

''' <summary>
''' Only the persisted data properties are copied, through the setters. ReinstateState,
''' CreatedByEligibility, the dating range, ModifyEffectiveDt, CertificationEndDt, Reasonneeded and
''' any override of the original reason code start fresh in the copy, so they must be set again
''' before a clone is validated.
''' </summary>
Public Overridable Function CloneMe() As cCertificationTermination
	Return New cCertificationTermination() With {
		.ID = _ID,
		.Cert_ID = _Cert_ID,
		.CertTermReasonCd = _CertTermReasonCd,
		.RecordedDt = _RecordedDt,
		.RecordedDtAsSaved = _RecordedDtAsSaved,
		.RecordedDtDate = _RecordedDtDate,
		.EffectiveDt = _EffectiveDt,
		.EffectiveDtAsSaved = _EffectiveDtAsSaved,
		.EffectiveDtDate = _EffectiveDtDate,
		.Stfp_ID = _Stfp_ID,
		.ReinstateReasonCd = _ReinstateReasonCd,
		.ReinstateDt = _ReinstateDt,
		.ReinstateDtAsSaved = _ReinstateDtAsSaved,
		.ReinstateDtDate = _ReinstateDtDate,
		.ReinstateStfpID = _ReinstateStfpID,
		.InsertStfpID = _InsertStfpID,
		.InsertDt = _InsertDt,
		.ModifyStfpID = _ModifyStfpID,
		.ModifyDt = _ModifyDt}
End Function
#End Region

End Class
