' Holds one breast pump issuance record tied to a pregnancy, together with the serialized
' inventory selection, its disposition details and a child list of supply entries. Screen-level
' values such as category, type, item, due date and disposition codes sit beside the persisted
' columns. Validate reads both groups and reports missing or inconsistent fields through the
' Enterprise Library self-validation hook. CheckIfSaveNeeded and RemoveUnchanged walk the supply
' list and its deleted list, so a caller can decide whether anything must be written and prune
' entries that need no write. CloneMe copies the persisted columns and clones each supply.
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
''' <summary>
''' HasSelfValidation makes the Enterprise Library validator look for methods marked SelfValidation,
''' so Validate below runs whenever this object is validated through that block. Serializable lets
''' the whole object, including its supply lists, be serialized.
''' </summary>
<Serializable(), HasSelfValidation()> _
Public Class cBreastPump
    Inherits cWICBusinessObject
    Private _participant As cParticipant
    ''' <summary>
    ''' When this category id is Guid.Empty, Validate skips the type, serial number, signature, due
    ''' date, reason, identity and contact checks, so leaving it empty turns off most required-field
    ''' rules.
    ''' </summary>
    Private _categoryid As System.Guid
    Private _nonsercategoryid As System.Guid
    Private _typeid As System.Guid
    Private _seritemid As System.Guid
    ''' <summary>
    ''' Validate reads this as the disposition date: it must not fall before the record day or after
    ''' today, and it must be given together with a disposition code.
    ''' </summary>
    Private _serhistoryRecordedDt As System.Nullable(Of System.DateTime)
    ''' <summary>
    ''' Validate requires this due date whenever a category is chosen, and it must fall on a later
    ''' calendar day than the record date.
    ''' </summary>
    Private _serhistoryDueDt As System.Nullable(Of System.DateTime)
    Private _serhistoryComment As String
    Private _serhistoryTransactionTypeCd As String
    Private _dispositiontranstypecd As String
    Private _dispositioncd As String
    Private _rentalcompany As String
    ''' <summary>
    ''' This table and the flag below are only stored and returned; no method in this class reads
    ''' either of them.
    ''' </summary>
    Private _SIIHistoryValues As System.Collections.Hashtable
    Private _savedOriginalHistoryvalues As Boolean = False
    ''' <summary>
    ''' This list is created at declaration, so an object built by either constructor never starts
    ''' with a null list.
    ''' </summary>
    Private _cfilteredHistoryList As ClientList(Of cSerializedInventoryItemHistory) = New ClientList(Of cSerializedInventoryItemHistory)()
    Private _ID As System.Guid
    Private _Preg_ID As System.Guid
    ''' <summary>
    ''' This is the record time with its offset. The date checks in Validate use only its calendar
    ''' day, and ShortDate reads and writes it as text.
    ''' </summary>
    Private _RecordedDt As System.DateTimeOffset
    Private _RecordedDtAsSaved As System.DateTimeOffset
    Private _RecordedDtDate As System.DateTime
    Private _SIIHIssued_ID As System.Nullable(Of System.Guid)
    Private _IssueReasonCd As String
    Private _SI_ID As System.Nullable(Of System.Guid)
    Private _SIIHDisposition_ID As System.Nullable(Of System.Guid)
    Private _ProofofIdentityCd As String
    Private _Contact1 As String
    Private _Contact2 As String
    Private _Contact3 As String
    Private _InsertStfpID As System.Guid
    Private _InsertDt As System.DateTime
    Private _ModifyStfpID As System.Guid
    Private _ModifyDt As System.DateTime
    Private _cBFSupplyList As ClientList(Of cBFSupply) = New ClientList(Of cBFSupply)()
    ''' <summary>
    ''' These are supplies queued for deletion. Any entry here makes CheckIfSaveNeeded report True,
    ''' and RemoveUnchanged discards the entries whose isNew flag is set.
    ''' </summary>
    Private _cBFSupplyDeletedList As ClientList(Of cBFSupply) = New ClientList(Of cBFSupply)()

    ''' <summary>
    ''' Only when isNew is True does this fill the key, pregnancy and issued ids and stamp the
    ''' times. With False every field stays at its default, so the caller must load it. The record
    ''' time uses local Date.Now while the insert and modify times use UtcNow, and both staff ids
    ''' are set to fresh random Guids.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal pregnancyid As System.Guid, ByVal issuedid As System.Guid)
        If isNew Then
            _ID = Guid.NewGuid()
            _Preg_ID = pregnancyid
            _SIIHIssued_ID = issuedid
            _RecordedDt = Date.Now
            _InsertDt = Date.UtcNow
            _InsertStfpID = Guid.NewGuid()
            _ModifyDt = Date.UtcNow
            _ModifyStfpID = Guid.NewGuid()
        End If
    End Sub

    Public Property SIIHistoryValues() As System.Collections.Hashtable
        Get
            Return _SIIHistoryValues
        End Get
        Set(ByVal value As System.Collections.Hashtable)
            _SIIHistoryValues = value
        End Set
    End Property

    Public Property SavedOriginalHistoryValues() As Boolean
        Get
            Return _savedOriginalHistoryvalues
        End Get
        Set(ByVal value As Boolean)
            _savedOriginalHistoryvalues = value
        End Set
    End Property

    Public Property Participant() As cParticipant
        Get
            Return _participant
        End Get
        Set(ByVal value As cParticipant)
            _participant = value
        End Set
    End Property

    Public Property SerCategoryId() As System.Guid
        Get
            Return _categoryid
        End Get
        Set(ByVal value As System.Guid)
            _categoryid = value
        End Set
    End Property

    Public Property NonSerCategoryId() As System.Guid
        Get
            Return _nonsercategoryid
        End Get
        Set(ByVal value As System.Guid)
            _nonsercategoryid = value
        End Set
    End Property

    Public Property DispositionTransactionTypeCd() As String
        Get
            Return _dispositiontranstypecd
        End Get
        Set(ByVal value As String)
            _dispositiontranstypecd = value
        End Set
    End Property

    Public Property DispositionCd() As String
        Get
            Return _dispositioncd
        End Get
        Set(ByVal value As String)
            _dispositioncd = value
        End Set
    End Property

    Public Property TypeId() As System.Guid
        Get
            Return _typeid
        End Get
        Set(ByVal value As System.Guid)
            _typeid = value
        End Set
    End Property

    Public Property ItemId() As System.Guid
        Get
            Return _seritemid
        End Get
        Set(ByVal value As System.Guid)
            _seritemid = value
        End Set
    End Property

    ''' <summary>
    ''' The getter drops the time of day. The setter reads the getter's month-first text in that
    ''' order and other text by the current culture, and text that does not parse sets
    ''' DateTimeOffset.MinValue instead of throwing.
    ''' </summary>
    Public Property ShortDate() As String
        Get
            ' The slash in this custom format is the current culture's date separator, so the text
            ' round-trips through the setter's exact parse under the same culture.
            Return Me.RecordedDt.ToString("MM/dd/yyyy")
        End Get
        Set(ByVal value As String)
            Dim dDate As Date
            If Date.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, dDate) OrElse Date.TryParse(value, dDate) Then
                Me.RecordedDt = dDate
            Else
                Me.RecordedDt = DateTimeOffset.MinValue
            End If
        End Set
    End Property

    Public Property SerInvHistoryRecordedDt() As System.Nullable(Of System.DateTime)
        Get
            Return _serhistoryRecordedDt
        End Get
        Set(ByVal value As System.Nullable(Of System.DateTime))
            _serhistoryRecordedDt = value
        End Set
    End Property

    Public Property SerInvHistoryDueDt() As System.Nullable(Of System.DateTime)
        Get
            Return _serhistoryDueDt
        End Get
        Set(ByVal value As System.Nullable(Of System.DateTime))
            _serhistoryDueDt = value
        End Set
    End Property

    Public Property SerInvHistoryComment() As String
        Get
            Return _serhistoryComment
        End Get
        Set(ByVal value As String)
            _serhistoryComment = value
        End Set
    End Property

    Public Property SerInvHistoryTransactionTypeCd() As String
        Get
            Return _serhistoryTransactionTypeCd
        End Get
        Set(ByVal value As String)
            _serhistoryTransactionTypeCd = value
        End Set
    End Property

    Public Property RentalCompany() As String
        Get
            Return _rentalcompany
        End Get
        Set(ByVal value As String)
            _rentalcompany = value
        End Set
    End Property

    ''' <summary>
    ''' Adds one result to results for each broken rule and never throws, so several problems are
    ''' reported together. The checks run in order: required serialized-item fields, signature,
    ''' required issuance fields and due-date order, then the disposition date rules. The final
    ''' block may return early once it has reported a missing disposition date.
    ''' </summary>
    <SelfValidation()> Public Sub Validate(ByVal results As ValidationResults)


        'retrieve the property value to validate
        If (Not _categoryid.Equals(System.Guid.Empty)) Then

            ' Type and serial number are chained. A missing type reports only Type, and Serial
            ' Number is reported only after a type has been chosen, so the user sees one missing
            ' field at a time.
            If (_typeid.Equals(System.Guid.Empty)) Then
                Dim fields As New List(Of String)()
                fields.Add("Type")
                results.AddResult(New WICValidationResult(fields, "9001", Me, "Type", Nothing, Nothing))
            End If

            If (Not _typeid.Equals(System.Guid.Empty) AndAlso _seritemid.Equals(System.Guid.Empty)) Then
                Dim fields As New List(Of String)()
                fields.Add("Serial Number")
                results.AddResult(New WICValidationResult(fields, "9001", Me, "Serial Number", Nothing, Nothing))
            End If
            
        End If

        ' Signature is required once category, type and item are all chosen. The SI_ID test
        ' catches two cases: Equals(Guid.Empty) is true for a stored empty Guid, and ToString of a
        ' Nullable with no value returns an empty string, so a null id also matches. Because Or is
        ' used, both sides are always evaluated.
        If (Not _categoryid.Equals(System.Guid.Empty) AndAlso Not _typeid.Equals(System.Guid.Empty) AndAlso Not _seritemid.Equals(System.Guid.Empty) AndAlso (_SI_ID.Equals(Guid.Empty) Or _SI_ID.ToString.Equals(String.Empty))) Then
            Dim fields As New List(Of String)()
            fields.Add("Signature")
            results.AddResult(New WICValidationResult(fields, "9001", Me, "Signature", Nothing, Nothing))
        End If

        ' Each required-field check in this block reports code 9001, the same code the checks
        ' above use, and they differ only in the field names they list.
        If Not _categoryid.Equals(System.Guid.Empty) Then
            If (Not _serhistoryDueDt.HasValue) Then
                Dim fields As New List(Of String)()
                fields.Add("Contact/Return Date")
                results.AddResult(New WICValidationResult(fields, "9001", Me, "Contact/Return Date", Nothing, Nothing))
            End If

            If String.IsNullOrEmpty(_IssueReasonCd) Then
                Dim fields As New List(Of String)()
                fields.Add("Reason")
                results.AddResult(New WICValidationResult(fields, "9001", Me, "Reason", Nothing, Nothing))
            End If

            If String.IsNullOrEmpty(_ProofofIdentityCd) Then
                Dim fields As New List(Of String)()
                fields.Add("Proof of Identity")
                results.AddResult(New WICValidationResult(fields, "9001", Me, "Proof of Identity", Nothing, Nothing))
            End If

            If String.IsNullOrEmpty(_Contact1) Then
                Dim fields As New List(Of String)()
                fields.Add("Contact 1")
                results.AddResult(New WICValidationResult(fields, "9001", Me, "Contact1", Nothing, Nothing))
            End If

            ' Only calendar days are compared, and equal days also fail. With a record on day 5, a
            ' due date on day 5 gives 9021 with both fields listed, while a due date on day 6
            ' passes.
            If (_serhistoryDueDt.HasValue) Then
                If (RecordedDt.Date >= _serhistoryDueDt.Value.Date) Then
                    Dim fields As New List(Of String)()
                    fields.Add("Contact/Return Date")
                    fields.Add("Record Date")
                    results.AddResult(New WICValidationResult(fields, "9021", Me, "Contact/Return Date", Nothing, Nothing))
                End If
            End If
        End If
        ' The record date is cut to its calendar day before the compare, so
        ' only the day counts. A disposition on the same day as the record passes; one a day
        ' earlier fails with 9097.
        If (Not _dispositiontranstypecd Is Nothing AndAlso _serhistoryRecordedDt.HasValue()) Then
            If (_serhistoryRecordedDt.Value.Date < Me._RecordedDt.Date) Then
                Dim fields As New List(Of String)()
                fields.Add("Disposition Date")
                fields.Add("Record Date")
                results.AddResult(New WICValidationResult(fields, "9097", Me, "Waiting List", Nothing, Nothing))
            End If
        End If
        ' The disposition date may not be later than today's local date. A disposition dated
        ' tomorrow reports 9059 even when it is well after the record date.
        If (Not _dispositiontranstypecd Is Nothing AndAlso _serhistoryRecordedDt.HasValue()) Then
            If (_serhistoryRecordedDt.Value.Date > Date.Now.Date) Then
                Dim fields As New List(Of String)()
                fields.Add("Disposition Date")
                fields.Add("Today's Date")
                results.AddResult(New WICValidationResult(fields, "9059", Me, "Disposition", Nothing, Nothing))
            End If
        End If
        ' Unlike the two checks above, which run for any non-null code, this block treats an empty
        ' string the same as Nothing. A non-empty disposition code demands a disposition date, and
        ' a stored DateTime.MinValue counts as no date.
        If Not _dispositiontranstypecd Is Nothing AndAlso Not _dispositiontranstypecd.Equals(String.Empty) Then
            If (Not _serhistoryRecordedDt.HasValue OrElse _serhistoryRecordedDt.Equals(DateTime.MinValue)) Then
                Dim fields As New List(Of String)()
                fields.Add("Disposition Date")
                results.AddResult(New WICValidationResult(fields, "9001", Me, "Disposition", Nothing, Nothing))
                Return
            End If
        Else
            ' This is the reverse rule: a disposition date entered without any disposition code
            ' reports the missing reason instead, so the date and the code must be supplied
            ' together.
            If (_serhistoryRecordedDt.HasValue) Then
                If (_dispositiontranstypecd Is Nothing OrElse _dispositiontranstypecd.Equals(String.Empty)) Then
                    Dim fields As New List(Of String)()
                    fields.Add("Disposition Reason")
                    results.AddResult(New WICValidationResult(fields, "9001", Me, "Disposition Reason", Nothing, Nothing))
                End If
            End If
        End If
    End Sub

    Public Property FilteredHistoryList() As ClientList(Of cSerializedInventoryItemHistory)
        Get
            Return _cfilteredHistoryList
        End Get
        Set(ByVal value As ClientList(Of cSerializedInventoryItemHistory))
            _cfilteredHistoryList = value
        End Set
    End Property

    ''' <summary>
    ''' Creates an object with every Guid empty and every timestamp at its default; CloneMe starts
    ''' from this and then copies fields in.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Overridable Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As System.Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property Preg_ID() As System.Guid
        Get
            Return _Preg_ID
        End Get
        Set(ByVal value As System.Guid)
            _Preg_ID = value
        End Set
    End Property

    Public Overridable Property RecordedDt() As System.DateTimeOffset
        Get
            Return _RecordedDt
        End Get
        Set(ByVal value As System.DateTimeOffset)
            _RecordedDt = value
        End Set
    End Property

    Public Overridable Property RecordedDtAsSaved() As System.DateTimeOffset
        Get
            Return _RecordedDtAsSaved
        End Get
        Set(ByVal value As System.DateTimeOffset)
            _RecordedDtAsSaved = value
        End Set
    End Property

    Public Overridable Property RecordedDtDate() As System.DateTime
        Get
            Return _RecordedDtDate
        End Get
        Set(ByVal value As System.DateTime)
            _RecordedDtDate = value
        End Set
    End Property

    Public Overridable Property SIIHIssued_ID() As System.Nullable(Of System.Guid)
        Get
            Return _SIIHIssued_ID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
            _SIIHIssued_ID = value
        End Set
    End Property

    Public Overridable Property IssueReasonCd() As String
        Get
            Return _IssueReasonCd
        End Get
        Set(ByVal value As String)
            _IssueReasonCd = value
        End Set
    End Property

    Public Overridable Property SI_ID() As System.Nullable(Of System.Guid)
        Get
            Return _SI_ID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
            _SI_ID = value
        End Set
    End Property

    Public Overridable Property SIIHDisposition_ID() As System.Nullable(Of System.Guid)
        Get
            Return _SIIHDisposition_ID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
            _SIIHDisposition_ID = value
        End Set
    End Property

    Public Overridable Property ProofofIdentityCd() As String
        Get
            Return _ProofofIdentityCd
        End Get
        Set(ByVal value As String)
            _ProofofIdentityCd = value
        End Set
    End Property

    Public Overridable Property Contact1() As String
        Get
            Return _Contact1
        End Get
        Set(ByVal value As String)
            _Contact1 = value
        End Set
    End Property

    Public Overridable Property Contact2() As String
        Get
            Return _Contact2
        End Get
        Set(ByVal value As String)
            _Contact2 = value
        End Set
    End Property

    Public Overridable Property Contact3() As String
        Get
            Return _Contact3
        End Get
        Set(ByVal value As String)
            _Contact3 = value
        End Set
    End Property

    Public Overridable Property InsertStfpID() As System.Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As System.Guid)
            _InsertStfpID = value
        End Set
    End Property

    Public Overridable Property InsertDt() As System.DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As System.DateTime)
            _InsertDt = value
        End Set
    End Property

    Public Overridable Property ModifyStfpID() As System.Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal value As System.Guid)
            _ModifyStfpID = value
        End Set
    End Property

    Public Overridable Property ModifyDt() As System.DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As System.DateTime)
            _ModifyDt = value
        End Set
    End Property

    Public Overridable Property cBFSupplyList() As ClientList(Of cBFSupply)
        Get
            Return _cBFSupplyList
        End Get
        Set(ByVal value As ClientList(Of cBFSupply))
            _cBFSupplyList = value
        End Set
    End Property

    Public Overridable Property cBFSupplyDeletedList() As ClientList(Of cBFSupply)
        Get
            Return _cBFSupplyDeletedList
        End Get
        Set(ByVal value As ClientList(Of cBFSupply))
            _cBFSupplyDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when this record is new or changed, when any supply reports that a save is
    ''' needed, or when any supply is queued for deletion. The supply loop stops at the first True
    ''' answer and is skipped when this record already needs saving, while the deleted-list test
    ''' runs in every case. For example, an unchanged record with two unchanged supplies and one
    ''' deleted entry returns True.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Dim saveNeeded As Boolean = Me.isNew OrElse Me.isChanged
        If Not saveNeeded Then
            For Each supply As cBFSupply In _cBFSupplyList
                saveNeeded = supply.CheckIfSaveNeeded()
                If saveNeeded Then
                    Exit For
                End If
            Next
        End If
        saveNeeded = saveNeeded OrElse _cBFSupplyDeletedList.Count > 0
        Return saveNeeded
    End Function

    ''' <summary>
    ''' Prunes the lists in place and reports whether nothing remains to save. A supply whose own
    ''' RemoveUnchanged returns True is removed and disposed. Any supply that stays, or any deleted
    ''' entry that is not new, makes the result False. So an unchanged record returns True only when
    ''' every supply was pruned and the deleted list ends up empty.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Dim unchanged As Boolean = Not (Me.isNew OrElse Me.isChanged)
        Dim index As Integer = 0
        ' The index advances only when an entry is kept, because RemoveAt shifts later entries
        ' down one place. With three supplies where the first is removed, the next pass reads the
        ' former second entry at index 0.
        While index <= _cBFSupplyList.Count - 1
            If _cBFSupplyList(index).RemoveUnchanged() Then
                Dim supply As cBFSupply = _cBFSupplyList(index)
                _cBFSupplyList.RemoveAt(index)
                supply.Dispose()
            Else
                index += 1
                unchanged = False
            End If
        End While
        index = 0
        While index <= _cBFSupplyDeletedList.Count - 1
            ' Deleted entries whose isNew flag is set are dropped and disposed rather than kept
            ' for deletion, so they no longer count toward CheckIfSaveNeeded.
            If _cBFSupplyDeletedList(index).isNew Then
                Dim deletedSupply As cBFSupply = _cBFSupplyDeletedList(index)
                _cBFSupplyDeletedList.RemoveAt(index)
                deletedSupply.Dispose()
            Else
                index += 1
                unchanged = False
            End If
        End While
        Return unchanged
    End Function

    ''' <summary>
    ''' Copies the persisted columns through the property setters and adds a CloneMe of each supply,
    ''' so the clone's supply list holds separate objects. The participant, the category, type and
    ''' item ids, the serialized history fields, the disposition codes, the rental company, the
    ''' history table, the filtered history list and the deleted list are not copied. These keep the
    ''' defaults from the parameterless constructor.
    ''' </summary>
    Public Overridable Function CloneMe() As cBreastPump
        Dim clone As New cBreastPump()
        clone.ID = Me._ID
        clone.Preg_ID = Me._Preg_ID
        clone.RecordedDt = Me._RecordedDt
        clone.RecordedDtAsSaved = Me._RecordedDtAsSaved
        clone.RecordedDtDate = Me._RecordedDtDate
        clone.SIIHIssued_ID = Me._SIIHIssued_ID
        clone.IssueReasonCd = Me._IssueReasonCd
        clone.SI_ID = Me._SI_ID
        clone.SIIHDisposition_ID = Me._SIIHDisposition_ID
        clone.ProofofIdentityCd = Me._ProofofIdentityCd
        clone.Contact1 = Me._Contact1
        clone.Contact2 = Me._Contact2
        clone.Contact3 = Me._Contact3
        clone.InsertStfpID = Me._InsertStfpID
        clone.InsertDt = Me._InsertDt
        clone.ModifyStfpID = Me._ModifyStfpID
        clone.ModifyDt = Me._ModifyDt
        For Each supply As cBFSupply In _cBFSupplyList
            clone.cBFSupplyList.Add(supply.CloneMe())
        Next
        Return clone
    End Function
End Class
