' Holds one participant violation record with its date, type code, details and audit stamps. The
' ParticipantID constructor seeds a new record. Validate reports a missing date or type and a date
' in the future, and ViolationShortDate reads and writes the date as month-first text.
' CheckIfSaveNeeded and RemoveUnchanged read the inherited isNew and isChanged flags, and CloneMe
' copies each field onto an empty instance.
Imports System
Imports System.Collections.Generic
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
<HasSelfValidation(), Serializable()> _
Public Class cParticipantViolation
    Inherits cWICBusinessObject
    ''' <summary>
    ''' There is no isNew argument; the test reads the inherited flag. The ID, participant link and
    ''' local-time violation date are therefore set only if the base type reports the object as new.
    ''' The insert and modify stamps are left at their defaults here.
    ''' </summary>
    Public Sub New(ParticipantID As Guid)
        If isNew Then
            _ID = System.Guid.NewGuid()
            _Part_ID = ParticipantID
            _ViolationDt = DateTime.Now
        End If
    End Sub
    ''' <summary>
    ''' A date whose calendar part is MinValue, as left by the empty constructor, gives 9001, and a
    ''' missing type also gives 9001. A date after today gives 9024 with an empty fourth argument.
    ''' The first and last rules cannot both fire, so at most two results come back.
    ''' </summary>
    <SelfValidation()>
    Public Sub Validate(results As ValidationResults)
        If _ViolationDt.Date = DateTime.MinValue Then
            Dim fields As New List(Of [String])()
            fields.Add("Violation Date")
            results.AddResult(New WICValidationResult(fields, "9001", Me, "Violation Start Date", Nothing, Nothing))
        End If
        If String.IsNullOrEmpty(_ViolationTypeCd) Then
            Dim fields As New List(Of [String])()
            fields.Add("Violation Type")
            results.AddResult(New WICValidationResult(fields, "9001", Me, "Violation Type", Nothing, Nothing))
        End If
        If _ViolationDt.Date > DateTime.Today Then
            Dim fields As New List(Of [String])()
            fields.Add("Violation Date")
            results.AddResult(New WICValidationResult(fields, "9024", Me, "", Nothing, Nothing))
        End If
    End Sub
    ''' <summary>
    ''' Unlike ShortDate in cParticipantHearing, text that fails the exact MM/dd/yyyy parse goes to
    ''' DateTime.Parse. Unreadable text therefore raises that method's exception and leaves
    ''' ViolationDt unchanged, instead of storing MinValue. A value accepted by the second parse
    ''' keeps any time of day it carries.
    ''' </summary>
    Public Property ViolationShortDate() As String
        Get
            Return Me.ViolationDt.ToString("MM/dd/yyyy")
        End Get
        Set(value As String)
            Dim parsed As Date
            Me.ViolationDt = If(Date.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, parsed), parsed, DateTime.Parse(value))
        End Set
    End Property
    ''' <summary>
    ''' Leaves ViolationDt at its default, which Validate reports as a missing date; CloneMe starts
    ''' from here.
    ''' </summary>
    Public Sub New()
    End Sub
    Private _ID As Guid

    Private _Part_ID As Guid

    Private _ViolationTypeCd As String

    Private _Details As String

    Private _InsertStfpID As Guid

    Private _InsertDt As DateTime

    Private _ModifyStfpID As Guid

    Private _ModifyDt As DateTime

    Private _SI_ID As Nullable(Of Guid)

    ''' <summary>
    ''' Main violation date, read by Validate and ViolationShortDate. The AsSaved and Date
    ''' companions below are only stored, exposed and copied by CloneMe.
    ''' </summary>
    Private _ViolationDt As DateTimeOffset

    Private _ViolationDtAsSaved As DateTimeOffset

    Private _ViolationDtDate As DateTime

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

    Public Overridable Property ViolationTypeCd() As String
        Get
            Return _ViolationTypeCd
        End Get
        Set(ByVal value As String)
            _ViolationTypeCd = value
        End Set
    End Property

    Public Overridable Property Details() As String
        Get
            Return _Details
        End Get
        Set(ByVal value As String)
            _Details = value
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

    Public Overridable Property SI_ID() As Nullable(Of Guid)
        Get
            Return _SI_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _SI_ID = value
        End Set
    End Property

    Public Overridable Property ViolationDt() As DateTimeOffset
        Get
            Return _ViolationDt
        End Get
        Set(ByVal value As DateTimeOffset)
            _ViolationDt = value
        End Set
    End Property

    Public Overridable Property ViolationDtAsSaved() As DateTimeOffset
        Get
            Return _ViolationDtAsSaved
        End Get
        Set(ByVal value As DateTimeOffset)
            _ViolationDtAsSaved = value
        End Set
    End Property

    Public Overridable Property ViolationDtDate() As DateTime
        Get
            Return _ViolationDtDate
        End Get
        Set(ByVal value As DateTime)
            _ViolationDtDate = value
        End Set
    End Property

    ''' <summary>
    ''' True for a record the inherited flags mark as new or changed; RemoveUnchanged returns the
    ''' opposite.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As [Boolean]
        Return isNew OrElse isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As [Boolean]
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Copies all twelve fields; the inherited isNew and isChanged flags are not set by this
    ''' method.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantViolation
        Dim newObj As New cParticipantViolation()
        newObj.ID = _ID
        newObj.Part_ID = _Part_ID
        newObj.ViolationTypeCd = _ViolationTypeCd
        newObj.Details = _Details
        newObj.InsertStfpID = _InsertStfpID
        newObj.InsertDt = _InsertDt
        newObj.ModifyStfpID = _ModifyStfpID
        newObj.ModifyDt = _ModifyDt
        newObj.SI_ID = _SI_ID
        newObj.ViolationDt = _ViolationDt
        newObj.ViolationDtAsSaved = _ViolationDtAsSaved
        newObj.ViolationDtDate = _ViolationDtDate

        Return newObj
    End Function

End Class
