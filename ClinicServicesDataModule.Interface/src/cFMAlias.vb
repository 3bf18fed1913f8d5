' Holds one former name of a family member, keyed by its own ID and linked to the member by
' FMem_ID, with an effective date kept as a DateTimeOffset plus two companion date fields. The
' two-argument constructor seeds a new record with a fresh ID, status "A" and current timestamps.
' The parameterless constructor leaves every field at its default and is the one CloneMe uses.
' Validate is marked as a self-validation method, so Enterprise Library's validation runs it and
' collects one result per missing required value.
Option Strict On
Imports System
Imports System.ComponentModel
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

''' <Description>
''' The alias identifies all former names of a family member.
''' </Description>
<Serializable()>
<HasSelfValidation()>
Public Class cFMAlias
    Inherits TALMEBEX.Infrastructure.[Interface].BusinessEntities.cWICBusinessObject

#Region " Constructors "
    ''' <summary>
    ''' _RecordedDt is the effective date that Validate requires. _RecordedDtAsSaved and
    ''' _RecordedDtDate are only stored and cloned in this class.
    ''' </summary>
    Private _RecordedDt As Nullable(Of DateTimeOffset)
    Private _RecordedDtAsSaved As Nullable(Of DateTimeOffset)
    Private _RecordedDtDate As Nullable(Of DateTime)

    ''' <summary>
    ''' This is FM Alias constructor
    ''' </summary>
    Public Sub New(ByVal isnew As Boolean, ByVal fmem_id As Guid)
        ' When isnew is False nothing is set, not even FMem_ID, so the object matches one built
        ' with the parameterless constructor.
        If isnew Then
            _ID = Guid.NewGuid()
            _FMem_ID = fmem_id
            _Status = "A"
            ' DateTime.Now converts implicitly to a DateTimeOffset carrying the local offset, so
            ' the effective date keeps local time while the audit stamps below are UTC.
            _RecordedDt = DateTime.Now
            'InsertDt and ModifyDt must be in UTC
            _InsertDt = DateTime.UtcNow
            _ModifyDt = DateTime.UtcNow
        End If
    End Sub

    ''' <summary>
    ''' Enterprise Library calls this during validation because the class carries HasSelfValidation.
    ''' Each failed check adds its own result with code "9001" and the field label as its argument,
    ''' so one call can add up to three results.
    ''' </summary>
    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)
        If Not _RecordedDt.HasValue Then
            Dim args As List(Of String) = New List(Of String)
            args.Add("Effective Date")
            results.AddResult(New WICValidationResult(args, "9001", Me, "fmAlias", Nothing, Nothing))
        ElseIf _RecordedDt.Value.UtcDateTime.Date = DateTime.MinValue.Date Then
            Dim args As List(Of String) = New List(Of String)
            args.Add("Effective Date")
            results.AddResult(New WICValidationResult(args, "9001", Me, "fmAlias", Nothing, Nothing))
        End If
        ' OrElse stops before Trim when the name is null, so a null, empty or all-whitespace first
        ' name fails with the same result.
        If String.IsNullOrEmpty(_FirstName) OrElse String.IsNullOrEmpty(_FirstName.Trim()) Then
            Dim args As List(Of String) = New List(Of String)
            args.Add("First Name")
            results.AddResult(New WICValidationResult(args, "9001", Me, "fmAlias", Nothing, Nothing))
        End If
        ' The last name uses the same rule; MiddleName and LastNameSuffix are not checked.
        If String.IsNullOrEmpty(_LastName) OrElse String.IsNullOrEmpty(_LastName.Trim()) Then
            Dim args As List(Of String) = New List(Of String)
            args.Add("Last Name")
            results.AddResult(New WICValidationResult(args, "9001", Me, "fmAlias", Nothing, Nothing))
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Leaves ID, Status and all timestamps at their defaults; CloneMe relies on this and then
    ''' assigns every field itself.
    ''' </summary>
    Public Sub New()

    End Sub

#Region " Relationships "
#Region " C_1_1 Relationships "
#End Region

#End Region

#Region " Properties "
    Private _ID As Global.System.Guid
    Public Overridable Property ID() As Global.System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Global.System.Guid)
            _ID = Value
        End Set
    End Property
    Private _FMem_ID As Global.System.Guid
    Public Overridable Property FMem_ID() As Global.System.Guid
        Get
            Return _FMem_ID
        End Get
        Set(ByVal Value As Global.System.Guid)
            _FMem_ID = Value
        End Set
    End Property
    Private _FirstName As String
    Public Overridable Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal Value As String)
            _FirstName = Value
        End Set
    End Property
    Private _MiddleName As String
    Public Overridable Property MiddleName() As String
        Get
            Return _MiddleName
        End Get
        Set(ByVal Value As String)
            _MiddleName = Value
        End Set
    End Property
    Private _LastName As String
    Public Overridable Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal Value As String)
            _LastName = Value
        End Set
    End Property
    Private _LastNameSuffix As String
    Public Overridable Property LastNameSuffix() As String
        Get
            Return _LastNameSuffix
        End Get
        Set(ByVal Value As String)
            _LastNameSuffix = Value
        End Set
    End Property
    ''' <summary>
    ''' Set to "A" by the two-argument constructor for new records; otherwise it holds whatever is
    ''' assigned.
    ''' </summary>
    Private _Status As String
    Public Overridable Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal Value As String)
            _Status = Value
        End Set
    End Property
    Private _InsertStfpID As Global.System.Guid
    Public Overridable Property InsertStfpID() As Global.System.Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As Global.System.Guid)
            _InsertStfpID = Value
        End Set
    End Property
    Private _InsertDt As Global.System.DateTime
    Public Overridable Property InsertDt() As Global.System.DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As Global.System.DateTime)
            _InsertDt = Value
        End Set
    End Property
    Private _ModifyStfpID As Global.System.Guid
    Public Overridable Property ModifyStfpID() As Global.System.Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal Value As Global.System.Guid)
            _ModifyStfpID = Value
        End Set
    End Property
    Private _ModifyDt As Global.System.DateTime
    Public Overridable Property ModifyDt() As Global.System.DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal Value As Global.System.DateTime)
            _ModifyDt = Value
        End Set
    End Property
    Public Overridable Property RecordedDt() As Global.System.Nullable(Of Global.System.DateTimeOffset)
        Get
            Return _RecordedDt
        End Get
        Set(ByVal Value As Global.System.Nullable(Of Global.System.DateTimeOffset))
            _RecordedDt = Value
        End Set
    End Property
    Public Overridable Property RecordedDtAsSaved() As Global.System.Nullable(Of Global.System.DateTimeOffset)
        Get
            Return _RecordedDtAsSaved
        End Get
        Set(ByVal Value As Global.System.Nullable(Of Global.System.DateTimeOffset))
            _RecordedDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property RecordedDtDate() As Global.System.Nullable(Of Global.System.DateTime)
        Get
            Return _RecordedDtDate
        End Get
        Set(ByVal Value As Global.System.Nullable(Of Global.System.DateTime))
            _RecordedDtDate = Value
        End Set
    End Property
#End Region

#Region " Functions "

#Region " Override Methods "


#End Region

    ''' <summary>
    ''' True when the inherited isNew or isChanged flag is set; RemoveUnchanged returns the
    ''' opposite.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return (isNew OrElse isChanged)
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Copies all fourteen fields through the property setters, including ID, so the clone shares
    ''' the original's identity. Because the parameterless constructor is used, no new ID or
    ''' timestamps are generated.
    ''' </summary>
    Public Overridable Function CloneMe() As cFMAlias
        Dim obj As cFMAlias = New cFMAlias()


        With obj
            .ID = _ID
            .FMem_ID = _FMem_ID
            .FirstName = _FirstName
            .MiddleName = _MiddleName
            .LastName = _LastName
            .LastNameSuffix = _LastNameSuffix
            .Status = _Status
            .InsertStfpID = _InsertStfpID
            .InsertDt = _InsertDt
            .ModifyStfpID = _ModifyStfpID
            .ModifyDt = _ModifyDt
            .RecordedDt = _RecordedDt
            .RecordedDtAsSaved = _RecordedDtAsSaved
            .RecordedDtDate = _RecordedDtDate

        End With
        Return obj
    End Function

#End Region
End Class
