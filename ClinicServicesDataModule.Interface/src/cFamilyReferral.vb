' Holds one referral for a family: BFam_ID, an optional organization in Org_ID, a type code, an
' optional signature link in SI_ID and a RecordedDt timestamp, plus audit fields. The family
' constructor gives a new object its key, its family and the current local time. ShortDate lets a
' UI show or edit only the calendar part of RecordedDt. Validate runs through the Enterprise
' Library self-validation attributes and reports a missing type code and, through
' SignatureWarning, an organization with no signature. CloneMe copies every field, and
' CheckIfSaveNeeded and RemoveUnchanged read the base new and changed flags.
Imports System
Imports TALMEBEX.Infrastructure
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports Microsoft.Practices.EnterpriseLibrary.Validation

<HasSelfValidation(), Serializable()>
Public Class cFamilyReferral
    Inherits Infrastructure.[Interface].BusinessEntities.cWICBusinessObject

#Region " Class Members "
    Private _ID As Guid
    Private _BFam_ID As Guid
    Private _Org_ID As Nullable(Of Guid)
    Private _FollowupCd As String
    Private _TypeCd As String
    Private _SI_ID As Nullable(Of Guid)

    Private _InsertStfpID As Guid
    Private _InsertDt As Date
    Private _ModifyStfpID As Guid
    Private _ModifyDt As Date

    Private _RecordedDt As DateTimeOffset
    Private _RecordedDtAsSaved As DateTimeOffset
    Private _RecordedDtDate As Date
#End Region
    ''' <summary>
    ''' Adds up to two results, each naming a member and a code: "9001" when TypeCd is Nothing or
    ''' empty, and "10045" when SignatureWarning is True. A TypeCd of only spaces passes here, even
    ''' though HasOrganizationType would call it missing. Example: with TypeCd filled, Org_ID set to
    ''' a non-empty Guid and SI_ID Nothing, only the "10045" result is added.
    ''' </summary>
    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)

        If String.IsNullOrEmpty(_TypeCd) Then
            Dim members As New List(Of String)
            members.Add("Organization Type")
            results.AddResult(New WICValidationResult(members, "9001", Me, "Organization Type", Nothing, Nothing))
        End If

        If Me.SignatureWarning Then
            Dim members As New List(Of String)
            members.Add("Signature")
            results.AddResult(New WICValidationResult(members, "10045", Me, "Signature", Nothing, Nothing))
        End If
    End Sub

    ''' <summary>
    ''' Checks the base isNew flag, not a parameter, so on an object the base does not mark new the
    ''' ID, the family and RecordedDt stay at their defaults.
    ''' </summary>
    Public Sub New(ByVal FamilyID As Guid)

        MyBase.new()

        If MyBase.isNew Then
            _ID = Guid.NewGuid

            _BFam_ID = FamilyID

            ' Date.Now is local time, and the widening to DateTimeOffset takes the local offset,
            ' so RecordedDt carries the machine's zone.
            _RecordedDt = Date.Now
        End If

    End Sub

    Public Property ShortDate As String
        Get
            ' In a custom format the slash is the current culture's date separator, so the text
            ' does not use slashes in every culture.
            Return Me.RecordedDt.ToString("MM/dd/yyyy")
        End Get
        Set(ByVal Value As String)
            Dim parsed As Date
            ' Tries the exact MM/dd/yyyy pattern first and then falls back to a general parse. If
            ' both fail, the setter does nothing and RecordedDt is left as it was.
            If Date.TryParseExact(Value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, parsed) OrElse Date.TryParse(Value, parsed) Then
                ' Only the calendar day changes and the old time of day and offset are kept. For
                ' example, a value that parses to day D, with RecordedDt at 14:30 and offset
                ' -05:00, gives D at 14:30 -05:00.
                Me.RecordedDt = New DateTimeOffset(parsed.Date.Add(Me.RecordedDt.TimeOfDay), Me.RecordedDt.Offset)
            End If
        End Set
    End Property
    Public ReadOnly Property SignatureWarning As Boolean
        Get
            ' True only when there is an organization and no signature; with no organization there
            ' is never a warning.
            Return Me.HasOrganization AndAlso Not Me.HasSignature
        End Get

    End Property
    Public ReadOnly Property HasSignature As Boolean
        Get
            ' The null check runs first, so the comparison with Guid.Empty only sees a value; a
            ' stored Guid.Empty counts as no signature.
            Return Not CBool(Me._SI_ID Is Nothing) AndAlso Me._SI_ID <> Guid.Empty
        End Get
    End Property
    Public ReadOnly Property HasOrganization As Boolean
        Get

            Return Not (Me._Org_ID Is Nothing) AndAlso Me._Org_ID <> Guid.Empty

        End Get
    End Property
    Public ReadOnly Property HasOrganizationType As Boolean
        Get

            ' Trims before testing, so a code of only spaces counts as absent.
            Return Not (Me._TypeCd Is Nothing) AndAlso Not String.IsNullOrEmpty(Me._TypeCd.Trim)

        End Get
    End Property
    Public Property Organization_ID As Guid
        Get
            ' An unset Org_ID reads as Guid.Empty, so callers cannot tell an unset value from an
            ' empty one through this property.
            Dim orgID As Guid = Nothing
            If Not Me._Org_ID Is Nothing Then
                orgID = Me._Org_ID.Value
            End If

            Return orgID
        End Get
        Set(ByVal value As Guid)
            ' Always stores a value, so after assigning Guid.Empty, Org_ID is no longer Nothing
            ' but HasOrganization is still False.
            Me._Org_ID = value

        End Set
    End Property

#Region " Properties "

    Public Sub New()
        MyBase.new()
    End Sub


    Public Overridable Property ID As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property BFam_ID As Guid
        Get
            Return _BFam_ID
        End Get
        Set(ByVal value As Guid)
            _BFam_ID = value
        End Set
    End Property

    Public Overridable Property Org_ID As Nullable(Of Guid)
        Get
            Return _Org_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _Org_ID = value
        End Set
    End Property

    Public Overridable Property FollowupCd As String
        Get
            Return _FollowupCd
        End Get
        Set(ByVal value As String)
            _FollowupCd = value
        End Set
    End Property

    Public Overridable Property TypeCd As String
        Get
            Return _TypeCd
        End Get
        Set(ByVal value As String)
            _TypeCd = value
        End Set
    End Property

    Public Overridable Property SI_ID As Nullable(Of Guid)
        Get
            Return _SI_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _SI_ID = value
        End Set
    End Property

    Public Overridable Property InsertStfpID As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As Guid)
            _InsertStfpID = value
        End Set
    End Property

    Public Overridable Property InsertDt As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As Date)
            _InsertDt = value
        End Set
    End Property

    Public Overridable Property ModifyStfpID As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal value As Guid)
            _ModifyStfpID = value
        End Set
    End Property

    Public Overridable Property ModifyDt As Date
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As Date)
            _ModifyDt = value
        End Set
    End Property

    Public Overridable Property RecordedDt As DateTimeOffset
        Get
            Return _RecordedDt
        End Get
        Set(ByVal value As DateTimeOffset)
            _RecordedDt = value
        End Set
    End Property

    Public Overridable Property RecordedDtAsSaved As DateTimeOffset
        Get
            Return _RecordedDtAsSaved
        End Get
        Set(ByVal value As DateTimeOffset)
            _RecordedDtAsSaved = value
        End Set
    End Property

    Public Overridable Property RecordedDtDate As Date
        Get
            Return _RecordedDtDate
        End Get
        Set(ByVal value As Date)
            _RecordedDtDate = value
        End Set
    End Property

#End Region

    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return MyBase.isNew OrElse MyBase.isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (MyBase.isNew OrElse MyBase.isChanged)
    End Function

    ''' <summary>
    ''' Copies all thirteen fields, with nullable ones as they are, into an instance from the
    ''' parameterless constructor, so the copy keeps this ID and no new key is made.
    ''' </summary>
    Public Overridable Function CloneMe() As cFamilyReferral
        Dim ClonedBusinessObject As New cFamilyReferral()
        ClonedBusinessObject.ID = Me._ID
        ClonedBusinessObject.BFam_ID = Me._BFam_ID
        ClonedBusinessObject.Org_ID = Me._Org_ID
        ClonedBusinessObject.FollowupCd = Me._FollowupCd
        ClonedBusinessObject.TypeCd = Me._TypeCd
        ClonedBusinessObject.SI_ID = Me._SI_ID
        ClonedBusinessObject.InsertStfpID = Me._InsertStfpID
        ClonedBusinessObject.InsertDt = Me._InsertDt
        ClonedBusinessObject.ModifyStfpID = Me._ModifyStfpID
        ClonedBusinessObject.ModifyDt = Me._ModifyDt
        ClonedBusinessObject.RecordedDt = Me._RecordedDt
        ClonedBusinessObject.RecordedDtAsSaved = Me._RecordedDtAsSaved
        ClonedBusinessObject.RecordedDtDate = Me._RecordedDtDate

        Return ClonedBusinessObject
    End Function
End Class
