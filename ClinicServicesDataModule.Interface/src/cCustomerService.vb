' Holds one customer-service record tied to a benefit-family ID: type and referral codes,
' description, resolution, a civil-rights flag, audit stamps, and recorded and closed dates, each
' kept as offset, as-saved and date-only fields. New(True, id) chains to New(id) to set the
' family, then fills in a fresh ID, UTC stamps and the empty strings that Validate relies on.
' FormattedRecordDt is the text view of RecordedDt. CheckIfSaveNeeded and RemoveUnchanged decide
' from this object's own flags whether it is written or discarded before a save, and CloneMe makes
' a field-by-field copy.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable(), HasSelfValidation()> _
Public Class cCustomerService
    Inherits cWICBusinessObject

    Private _ID As Guid
    Private _BFam_ID As Guid
    Private _RecordedDt As DateTimeOffset
    Private _RecordedDtAsSaved As DateTimeOffset
    Private _RecordedDtDate As DateTime
    Private _ServiceTypeCd As String
    Private _Description As String
    Private _CivilRightsIn As Boolean
    Private _Resolution As String
    Private _ReferredToCd As String
    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    Private _ModifyStfpID As Guid
    Private _ModifyDt As DateTime
    ''' <summary>
    ''' Nullable, unlike the recorded date, so a record can carry no closed date; CloneMe copies all
    ''' three closed fields as they are.
    ''' </summary>
    Private _ClosedDt As Nullable(Of DateTimeOffset)
    Private _ClosedDtAsSaved As Nullable(Of DateTimeOffset)
    Private _ClosedDtDate As Nullable(Of DateTime)

    ''' <summary>
    ''' Leaves every field at its default, with the string fields Nothing; CloneMe builds its copy
    ''' through this constructor.
    ''' </summary>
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

    Public Overridable Property BFam_ID() As Guid
        Get
            Return _BFam_ID
        End Get
        Set(ByVal value As Guid)
            _BFam_ID = value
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

    Public Overridable Property ServiceTypeCd() As String
        Get
            Return _ServiceTypeCd
        End Get
        Set(ByVal value As String)
            _ServiceTypeCd = value
        End Set
    End Property

    Public Overridable Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Public Overridable Property CivilRightsIn() As Boolean
        Get
            Return _CivilRightsIn
        End Get
        Set(ByVal value As Boolean)
            _CivilRightsIn = value
        End Set
    End Property

    Public Overridable Property Resolution() As String
        Get
            Return _Resolution
        End Get
        Set(ByVal value As String)
            _Resolution = value
        End Set
    End Property

    Public Overridable Property ReferredToCd() As String
        Get
            Return _ReferredToCd
        End Get
        Set(ByVal value As String)
            _ReferredToCd = value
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

    Public Overridable Property ClosedDt() As Nullable(Of DateTimeOffset)
        Get
            Return _ClosedDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _ClosedDt = value
        End Set
    End Property

    Public Overridable Property ClosedDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _ClosedDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _ClosedDtAsSaved = value
        End Set
    End Property

    Public Overridable Property ClosedDtDate() As Nullable(Of DateTime)
        Get
            Return _ClosedDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _ClosedDtDate = value
        End Set
    End Property

    ''' <summary>
    ''' Always the exact complement of RemoveUnchanged: for any pair of flag values, one returns
    ''' True and the other False.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        '  every customer service is saved to the database because the entity
        '  includes both PU and DB properties and you need to store those
        '  values in DB when the customer service is resolved.
        Return (isNew OrElse isChanged)
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return (Not (isNew OrElse isChanged))
    End Function

    ''' <summary>
    ''' Copies every one of the seventeen backing fields. Strings are shared by reference, but being
    ''' immutable they cannot change under either copy. The copy is built with the parameterless
    ''' constructor, so it keeps this record's ID rather than getting a new one.
    ''' </summary>
    Public Overridable Function CloneMe() As cCustomerService
        Dim newcustomerServiceObj As New cCustomerService
        newcustomerServiceObj.ID = _ID
        newcustomerServiceObj.BFam_ID = _BFam_ID
        newcustomerServiceObj.RecordedDt = _RecordedDt
        newcustomerServiceObj.RecordedDtAsSaved = _RecordedDtAsSaved
        newcustomerServiceObj.RecordedDtDate = _RecordedDtDate
        newcustomerServiceObj.ServiceTypeCd = _ServiceTypeCd
        newcustomerServiceObj.Description = _Description
        newcustomerServiceObj.CivilRightsIn = _CivilRightsIn
        newcustomerServiceObj.Resolution = _Resolution
        newcustomerServiceObj.ReferredToCd = _ReferredToCd
        newcustomerServiceObj.InsertStfpID = _InsertStfpID
        newcustomerServiceObj.InsertDt = _InsertDt
        newcustomerServiceObj.ModifyStfpID = _ModifyStfpID
        newcustomerServiceObj.ModifyDt = _ModifyDt

        '   June 2016 - Adding to support Closed Case Status
        newcustomerServiceObj.ClosedDt = _ClosedDt
        newcustomerServiceObj.ClosedDtAsSaved = _ClosedDtAsSaved
        newcustomerServiceObj.ClosedDtDate = _ClosedDtDate

        Return newcustomerServiceObj
    End Function


    ''' <summary>
    ''' Sets only the family ID. The base class's parameterless constructor runs implicitly first,
    ''' and every other field stays at its default.
    ''' </summary>
    Public Sub New(ByVal benefitFamilyId As Guid)
        '  Ensures benefit family id is never null
        _BFam_ID = benefitFamilyId
    End Sub

    ''' <summary>
    ''' Chains to New(benefitFamilyId) before anything else, so the family ID is set whether isNew
    ''' is True or False.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal benefitFamilyId As Guid)
        Me.New(benefitFamilyId)

        If isNew Then
            _ID = Guid.NewGuid
            ' DateTime.Now is converted to a DateTimeOffset carrying the machine's local offset
            ' and keeps its time of day; the staff IDs are not set here and stay Guid.Empty.
            _RecordedDt = System.DateTime.Now
            ' Starting the strings as String.Empty rather than Nothing lets Validate call Trim on
            ' Description without a null reference.
            _ServiceTypeCd = String.Empty
            _Description = String.Empty
            _Resolution = String.Empty
            _ReferredToCd = String.Empty
            _InsertDt = Date.UtcNow
            _ModifyDt = Date.UtcNow

        End If
    End Sub

    Public Property FormattedRecordDt() As String
        Get
            ' Formats the offset's own clock value; in .NET custom formats the slashes are
            ' replaced by the current culture's date separator.
            Return RecordedDt.ToString("MM/dd/yyyy")
        End Get
        Set(ByVal value As String)
            Dim dateValue As DateTime
            ' Tries the exact month/day/year pattern first, then anything the current culture can
            ' parse, so text with a time part is still accepted. The midnight DateTime built next
            ' converts to a DateTimeOffset with the local offset.
            If DateTime.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, dateValue) OrElse DateTime.TryParse(value, dateValue) Then
                '   Setting the date time to ensure the time portion is reset to midnight.
                RecordedDt = New DateTime(dateValue.Year, dateValue.Month, dateValue.Day)
            Else
                ' Unparseable, empty or Nothing input does not throw; it stores
                ' DateTimeOffset.MinValue, which the getter then formats as the minimum date.
                RecordedDt = DateTimeOffset.MinValue
            End If

        End Set
    End Property


    ''' <summary>
    ''' Both checks can fire in one call, each with code 9001 and its own label. The type code only
    ''' has to be non-empty, while the description is trimmed first, so whitespace-only text also
    ''' fails. Description must not be Nothing here, since Trim is called before the emptiness test.
    ''' </summary>
    <SelfValidation()> _
    Public Sub Validate(ByVal results As ValidationResults)
        If String.IsNullOrEmpty(_ServiceTypeCd) Then
            Dim properties As New List(Of String)
            properties.Add("Customer Service Type")
            results.AddResult(New WICValidationResult(properties, "9001", Me, "Customer Service Type", Nothing, Nothing))
        End If

        If String.IsNullOrEmpty(_Description.Trim) Then
            Dim descriptionProperties As New List(Of String)
            descriptionProperties.Add("Description")
            results.AddResult(New WICValidationResult(descriptionProperties, "9001", Me, "Description", Nothing, Nothing))
        End If

    End Sub

End Class
