' Represents a comment attached to the Guid passed as PartID, which can be flagged as an alert
' with an expiration date. Validate runs through Enterprise Library self-validation and adds a
' result for a blank staff name or blank comment text. For an alert it also reports a missing
' expiration date or one earlier than the effective date. ShortDate exposes EffectiveDt as
' month/day/year text and parses edits back into it. The save, prune and clone methods depend only
' on the base isNew and isChanged flags.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
<Serializable()> <HasSelfValidation()> _
Public Class cComment

Inherits cWICBusinessObject

''' <summary>
''' The validation framework calls this because the class carries HasSelfValidation. The method only
''' appends results and does not stop at the first problem, so all failures are reported together.
''' </summary>
<SelfValidation()>
Public Sub Validate(ByVal results As ValidationResults)

	' Trim catches text made only of spaces, and testing IsNullOrEmpty first keeps Trim from being
	' called on Nothing.
	If (String.IsNullOrEmpty(_StaffFullNm) OrElse String.IsNullOrEmpty(_StaffFullNm.Trim())) Then

		Dim fields As New List(Of String)
		fields.Add("Staff Member")
		results.AddResult(New WICValidationResult(fields, "9001", CType(Me, Object), "Comments Alerts", Nothing, Nothing))
	End If


	' The expiration date is checked only when AlertIn is set, so a plain comment may have any
	' AlertExpireDt or none.
	If _AlertIn Then
		If Not _AlertExpireDt.HasValue Then
			Dim fields As New List(Of String)
			fields.Add("Expiration Date")
			results.AddResult(New WICValidationResult(fields, "9001", CType(Me, Object), "Comments Alerts", Nothing, Nothing))
		ElseIf _AlertExpireDt.Value.Date < _EffectiveDt.Date Then
			Dim fields As New List(Of String)
			fields.Add("Expiration Date")
			results.AddResult(New WICValidationResult(fields, "9025", CType(Me, Object), "Comments Alerts", Nothing, Nothing))
		End If
	End If

	If (String.IsNullOrEmpty(_CommentText) OrElse String.IsNullOrEmpty(_CommentText.Trim())) Then

		Dim fields As New List(Of String)
		fields.Add("Comment")
		results.AddResult(New WICValidationResult(fields, "9001", CType(Me, Object), "Comments Alerts", Nothing, Nothing))
	End If

End Sub
''' <summary>
''' The strings start empty rather than Nothing, so a new comment fails validation for blank text
''' and staff name until both are filled.
''' </summary>
Public Sub New(ByVal PartID As Guid)
	_ID = Guid.NewGuid()
	_CommentText = String.Empty
	_StaffFullNm = String.Empty
	_Part_ID = PartID
	' DateTime.Now converts to a DateTimeOffset that carries the machine's local offset.
	_EffectiveDt = DateTime.Now
End Sub

Public Property ShortDate() As String
	Get
		' In a custom format, each slash becomes the current culture's date separator, so a
		' culture that uses dots yields dotted text.
		Return EffectiveDt.ToString("MM/dd/yyyy")
	End Get
	Set(ByVal value As String)
		Dim shortdt As DateTime
		' Reads the getter's month-first text in that order, other text with the current culture,
		' and keeps only the date. The offset comes from the DateTime to DateTimeOffset conversion.
		If DateTime.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, shortdt) OrElse DateTime.TryParse(value, shortdt) Then
			' Rebuilding the date from year, month and day drops any time the text carried, so the
			' effective date is set to midnight of that day.
			EffectiveDt = New DateTime(shortdt.Year, shortdt.Month, shortdt.Day)
		Else
			EffectiveDt = DateTime.MinValue
		End If
	End Set
End Property

''' <summary>
''' Unlike the PartID constructor, this one assigns no ID, effective date or empty strings, so every
''' field keeps its default until it is set.
''' </summary>
Public Sub New()
End Sub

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

Private _Part_ID As Guid
Public Overridable Property Part_ID() As Guid
	Get
		Return _Part_ID
	End Get
	Set(ByVal value As Guid)
		_Part_ID = value
	End Set
End Property

Private _CommentText As String
Public Overridable Property CommentText() As String
	Get
		Return _CommentText
	End Get
	Set(ByVal value As String)
		_CommentText = value
	End Set
End Property

Private _AlertIn As Boolean
Public Overridable Property AlertIn() As Boolean
	Get
		Return _AlertIn
	End Get
	Set(ByVal value As Boolean)
		_AlertIn = value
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

Private _StaffFullNm As String
Public Overridable Property StaffFullNm() As String
	Get
		Return _StaffFullNm
	End Get
	Set(ByVal value As String)
		_StaffFullNm = value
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

Private _AlertExpireDt As Nullable(Of DateTimeOffset)
Public Overridable Property AlertExpireDt() As Nullable(Of DateTimeOffset)
	Get
		Return _AlertExpireDt
	End Get
	Set(ByVal value As Nullable(Of DateTimeOffset))
		_AlertExpireDt = value
	End Set
End Property

Private _AlertExpireDtAsSaved As Nullable(Of DateTimeOffset)
Public Overridable Property AlertExpireDtAsSaved() As Nullable(Of DateTimeOffset)
	Get
		Return _AlertExpireDtAsSaved
	End Get
	Set(ByVal value As Nullable(Of DateTimeOffset))
		_AlertExpireDtAsSaved = value
	End Set
End Property

Private _AlertExpireDtDate As Nullable(Of DateTime)
Public Overridable Property AlertExpireDtDate() As Nullable(Of DateTime)
	Get
		Return _AlertExpireDtDate
	End Get
	Set(ByVal value As Nullable(Of DateTime))
		_AlertExpireDtDate = value
	End Set
End Property
#End Region

#Region "Internal Methods"
''' <summary>
''' The result is True when the base class marks the comment as new or changed.
''' </summary>
Public Overridable Function CheckIfSaveNeeded() As Boolean
	Return MyBase.isNew OrElse MyBase.isChanged
End Function

''' <summary>
''' This is the exact negation of CheckIfSaveNeeded, so a comment can be pruned exactly when it has
''' nothing to save.
''' </summary>
Public Overridable Function RemoveUnchanged() As Boolean
	Return Not (MyBase.isNew OrElse MyBase.isChanged)
End Function

''' <summary>
''' Every data property is copied through the setters. Base-class flags come from the parameterless
''' constructor rather than from this comment.
''' </summary>
Public Overridable Function CloneMe() As cComment
	Return New cComment() With {
		.ID = _ID,
		.Part_ID = _Part_ID,
		.CommentText = _CommentText,
		.AlertIn = _AlertIn,
		.EffectiveDt = _EffectiveDt,
		.EffectiveDtAsSaved = _EffectiveDtAsSaved,
		.EffectiveDtDate = _EffectiveDtDate,
		.StaffFullNm = _StaffFullNm,
		.InsertStfpID = _InsertStfpID,
		.InsertDt = _InsertDt,
		.ModifyStfpID = _ModifyStfpID,
		.ModifyDt = _ModifyDt,
		.AlertExpireDt = _AlertExpireDt,
		.AlertExpireDtAsSaved = _AlertExpireDtAsSaved,
		.AlertExpireDtDate = _AlertExpireDtDate}
End Function
#End Region

End Class
