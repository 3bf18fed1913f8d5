' Holds one family address record, mapped property by property to a database row, plus display
' helpers and a self-validation routine. The isNew constructor fills defaults for a fresh record,
' while the parameterless one leaves every field at its type default and is what CloneMe builds
' on. Validate reads the mapped fields and the inherited isNew and isChanged state, and adds a
' result for each rule that fails rather than stopping at the first. The caller must set
' EffectiveDateChanged before Validate runs, or an edited effective date on an existing record is
' not checked.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.String
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.[Interface]
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

<HasSelfValidation()> _
<Serializable()> _
Public Class cFamilyAddress
    Inherits cWICBusinessObject

#Region " Constructors / Destructor "

    ''' <summary>
    ''' Only a new record gets values: a fresh ID, the local current time as effective date, empty
    ''' strings for required text and Nothing for optional text. With isNew False every backing
    ''' field keeps its default, such as an empty Guid, so the caller must load the values.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal bfam_id As Guid, ByVal addressTypeCd As String)
        If isNew Then
            _ID = System.Guid.NewGuid
            ' DateTime.Now converts implicitly to a DateTimeOffset carrying the local offset,
            ' while the insert and modify stamps below are plain UTC DateTime values.
            _EffectiveDt = System.DateTime.Now
            _AttentionNm = Nothing
            _StreetAddrLine1 = String.Empty
            _StreetAddrLine2 = Nothing
            _Apartment = Nothing
            _POBox = Nothing
            _City = String.Empty
            _State = String.Empty
            _ZipCode = String.Empty
            _ZipPlus4 = Nothing
            _CountyNm = String.Empty
            _BFam_ID = bfam_id
            _AddressTypeCd = addressTypeCd
            _EndDt = Nothing
            _HomelessIn = False
            _MigrantIn = False
            _RefugeeIn = False
            _InsertDt = DateTime.UtcNow
            _ModifyDt = DateTime.UtcNow
        End If
    End Sub

#End Region
#Region " Properties and Methods Not Mapped to the Database "
    ''' <summary>
    ''' The "/" in the format is the current culture's date separator. The setter reads text in
    ''' that month-first form in that order; other text goes to DateTime.Parse, which reads by the
    ''' current culture and throws on Nothing or unreadable text.
    ''' </summary>
    Public Property DisplayEffectiveDt() As String
        Get
            Return EffectiveDt.ToString("MM/dd/yyyy")
        End Get
        Set(ByVal value As String)
            Dim parsed As Date
            ' The parsed Date has an unspecified kind, so its conversion to EffectiveDt takes the
            ' local offset. Setting this property does not raise EffectiveDateChanged; a caller
            ' editing the date here must set that flag itself.
            EffectiveDt = If(Date.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, parsed), parsed, DateTime.Parse(value))
        End Set
    End Property

    ''' <summary>
    ''' Gives an empty string rather than Nothing when there is no end date, so the value can be
    ''' bound straight to text.
    ''' </summary>
    Public ReadOnly Property DisplayEndDt() As String
        Get
            If EndDt.HasValue Then
                ' CType unwraps the nullable, and the date is formatted in the value's own offset,
                ' not converted to local time.
                Return (CType(EndDt, DateTimeOffset).ToString("MM/dd/yyyy"))
            Else
                Return ""
            End If
        End Get
    End Property

    Private _effectiveDateChanged As Boolean = False
    ''' <summary>
    ''' Read by Validate only for records that are not new; nothing in this class sets it to True.
    ''' </summary>
    Public Property EffectiveDateChanged() As Boolean
        Get
            Return _effectiveDateChanged
        End Get
        Set(ByVal value As Boolean)
            _effectiveDateChanged = value
        End Set
    End Property
    Private _voterRegistration As Boolean = False
    ''' <summary>
    ''' A flag carried on the object; this class never reads it, and CloneMe does not copy it.
    ''' </summary>
    Public Property VoterRegistrationAlert() As Boolean
        Get
            Return (_voterRegistration)
        End Get
        Set(ByVal value As Boolean)
            _voterRegistration = value
        End Set
    End Property
    ''' <summary>
    ''' The validation block calls this through HasSelfValidation. Every rule runs, so one call can
    ''' report several errors.
    ''' </summary>
    <SelfValidation()> _
    Public Sub Validate(ByVal results As ValidationResults)
        Dim addressLabel As String
        ' Strings.Trim turns Nothing into an empty string, so a missing code falls to the blank
        ' label instead of throwing; code " M" gives labels such as "Mailing ZIP Code".
        Select Case Strings.Trim(AddressTypeCd)
            Case "M"
                addressLabel = "Mailing "
            Case "P"
                addressLabel = "Physical "
            Case Else
                addressLabel = ""
        End Select

        ' Effective date must be on or after today when entered or changed
        If isNew And EffectiveDt < Today.Date Then
            ' EffectiveDt is compared as an instant against local midnight today, so any time
            ' today passes and yesterday fails. New records are always checked.
            Dim msgLbls As New List(Of String) From {addressLabel & "Effective Date"}
            results.AddResult(New WICValidationResult(msgLbls, "9025", Me, "Effective Date", Nothing, Nothing))
        ElseIf isChanged And EffectiveDateChanged And EffectiveDt < Today.Date Then
            ' An existing record is checked only when EffectiveDateChanged is set, so a past
            ' effective date loaded from storage and left alone does not fail.
            Dim msgLbls As New List(Of String) From {addressLabel & "Effective Date"}
            results.AddResult(New WICValidationResult(msgLbls, "9025", Me, "Effective Date", Nothing, Nothing))
        End If

        ' Each side is compared by its Date part in its own offset, so an end date on the
        ' effective day passes; effective day 5 with end day 4 fails and names both fields.
        If _EndDt.HasValue Then
            ' Effective Date must be less than or equal to End Date
            If _EffectiveDt.Date > _EndDt.Value.Date Then
                Dim msgLbls As New List(Of String) From {addressLabel & "End Date", addressLabel & "Effective Date"}
                results.AddResult(New WICValidationResult(msgLbls, "9021", Me, "End Date", Nothing, Nothing))
            End If
        End If
        If Strings.Trim(AddressTypeCd) = "M" Then
            If (IsNullOrEmpty(StreetAddrLine1) OrElse IsNullOrEmpty(StreetAddrLine1.Trim)) And _
                (IsNullOrEmpty(POBox) OrElse IsNullOrEmpty(POBox.Trim)) Then
                Dim msgLbls As New List(Of String) From {"Mailing Address line 1", "Mailing P.O. Box"}
                results.AddResult(New WICValidationResult(msgLbls, "9089", Me, "Address line 1", Nothing, Nothing))
            End If
        Else
            If IsNullOrEmpty(StreetAddrLine1) OrElse IsNullOrEmpty(StreetAddrLine1.Trim) Then
                Dim msgLbls As New List(Of String) From {"Physical Address Line 1"}
                results.AddResult(New WICValidationResult(msgLbls, "9001", Me, "Address Line 1", Nothing, Nothing))
            End If
        End If
        ' ZIP, City and State all treat a whitespace-only value as empty.
        If IsNullOrEmpty(ZipCode) OrElse IsNullOrEmpty(ZipCode.Trim) Then
            Dim msgLbls As New List(Of String) From {addressLabel & "ZIP Code"}
            results.AddResult(New WICValidationResult(msgLbls, "9001", Me, "ZIP Code", Nothing, Nothing))
        End If
        ' City is required
        If IsNullOrEmpty(City) OrElse IsNullOrEmpty(City.Trim) Then
            Dim msgLbls As New List(Of String) From {addressLabel & "City"}
            results.AddResult(New WICValidationResult(msgLbls, "9001", Me, "City", Nothing, Nothing))
        End If
        ' State is required
        If IsNullOrEmpty(State) OrElse State.Trim().Length = 0 Then
            Dim msgLbls As New List(Of String) From {addressLabel & "State"}
            results.AddResult(New WICValidationResult(msgLbls, "9001", Me, "State", Nothing, Nothing))
        End If
        ' ZipPlus4 if present must be 4 characters
        If Not IsNullOrEmpty(ZipPlus4) AndAlso ZipPlus4.Length <> 4 Then
            ' Only the length is checked, and only when a value is present; Nothing and an empty
            ' string both pass.
            Dim msgLbls As New List(Of String) From {addressLabel & "(+4)"}
            results.AddResult(New WICValidationResult(msgLbls, "9002", Me, "(+4)", Nothing, Nothing))
        End If

        ' County is required
        If IsNullOrEmpty(CountyNm) Then
            ' County is tested without trimming, so unlike the fields above a whitespace-only name
            ' passes.
            Dim msgLbls As New List(Of String) From {addressLabel & "County"}
            results.AddResult(New WICValidationResult(msgLbls, "9001", Me, "County", Nothing, Nothing))
        End If


    End Sub
#End Region
    ''' <summary>
    ''' Leaves all fields at their defaults; CloneMe relies on it before its initializer assigns
    ''' values.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Overridable Property ID As Guid  'Not Null, PRIMARY KEY (WIC_FAMILY_ADDRESS)
    Public Overridable Property AttentionNm As String  'Max Length = 50 
    Public Overridable Property StreetAddrLine1 As String  'Max Length = 60 
    Public Overridable Property StreetAddrLine2 As String  'Max Length = 60 
    Public Overridable Property Apartment As String  'Max Length = 10 
    Public Overridable Property POBox As String  'Max Length = 60 
    Public Overridable Property City As String  'Not Null, Max Length = 50, 
    Public Overridable Property State As String  'Not Null, Max Length = 2 
    Public Overridable Property ZipCode As String  'Not Null, Max Length = 5 
    Public Overridable Property ZipPlus4 As String  'Max Length = 4 
    Public Overridable Property CountyNm As String  'Not Null, Max Length = 30 
    Public Overridable Property BFam_ID As Guid  'Not Null, INDEX1, Foreign Key (BFam_ID, WIC_FAMILY)
    Public Overridable Property AddressTypeCd As String  'Not Null, Foreign Key (WIC_ADDRESS_TYPE), INDEX2
    Public Overridable Property HomelessIn As Boolean  'Not Null
    Public Overridable Property MigrantIn As Boolean  'Not Null
    Public Overridable Property InsertStfpID As Guid  'Not Null, Foreign Key (STFP_ID, WIC_STAFF)
    Public Overridable Property InsertDt As DateTime  'Not Null
    Public Overridable Property ModifyStfpID As Guid  'Foreign Key (STFP_ID, WIC_STAFF)
    Public Overridable Property ModifyDt As DateTime  'Not Null
    Public Overridable Property RefugeeIn As Boolean  'Not Null


    Public Overridable Property EffectiveDt As DateTimeOffset ' Utc  'Not Null, INDEX3
    ''' <summary>
    ''' The AsSaved and Date companions are not read in this class; CloneMe copies them along with
    ''' the main values.
    ''' </summary>
    Public Overridable Property EffectiveDtAsSaved As DateTimeOffset
    Public Overridable Property EffectiveDtDate As DateTime
    Public Overridable Property EndDt As DateTimeOffset? ' Utc  'INDEX4
    Public Overridable Property EndDtAsSaved As DateTimeOffset?
    Public Overridable Property EndDtDate As DateTime?
    ''' <summary>
    ''' Exact complement of RemoveUnchanged: a new or changed record gives True here and False
    ''' there, and one that is neither gives the reverse.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return isNew OrElse isChanged
    End Function
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not isNew AndAlso Not isChanged
    End Function
    ''' <summary>
    ''' Copies each mapped property's backing field into a new instance. EffectiveDateChanged and
    ''' VoterRegistrationAlert are not copied, so the clone starts with both False.
    ''' </summary>
    Public Overridable Function CloneMe() As TALMEBEX.ClinicServicesDataModule.[Interface].BusinessEntities.cFamilyAddress
        Return New TALMEBEX.ClinicServicesDataModule.[Interface].BusinessEntities.cFamilyAddress With _
            {.ID = _ID, .AttentionNm = _AttentionNm, .StreetAddrLine1 = _StreetAddrLine1, _
             .StreetAddrLine2 = _StreetAddrLine2, .Apartment = _Apartment, .POBox = _POBox, _
             .City = _City, .State = _State, .ZipCode = _ZipCode, _
             .ZipPlus4 = _ZipPlus4, .CountyNm = _CountyNm, .BFam_ID = _BFam_ID, _
             .AddressTypeCd = _AddressTypeCd, .HomelessIn = _HomelessIn, .MigrantIn = _MigrantIn, _
             .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt, .ModifyStfpID = _ModifyStfpID, _
             .ModifyDt = _ModifyDt, .RefugeeIn = _RefugeeIn, .EffectiveDt = _EffectiveDt, _
             .EffectiveDtAsSaved = _EffectiveDtAsSaved, .EffectiveDtDate = _EffectiveDtDate, .EndDt = _EndDt, _
             .EndDtAsSaved = _EndDtAsSaved, .EndDtDate = _EndDtDate}
    End Function
End Class
