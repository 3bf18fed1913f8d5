' Adds the referral's validation rules, its participant constructor and flags derived from the
' nullable key fields. Validate adds code 9001 for a missing organization type. It adds code 10045
' whenever SignatureWarning is True, and HasOrganization and HasSignature decide that flag.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

<Serializable(), HasSelfValidation()> _
Partial Public Class cParticipantReferral
    Inherits cWICBusinessObject

    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)

        ' Uses IsNullOrEmpty, so a type made only of spaces passes here, although
        ' HasOrganizationType reports it as absent.
        If String.IsNullOrEmpty(Me._TypeCd) Then
            Dim fieldnames As New Generic.List(Of String)
            fieldnames.Add("Organization Type")
            results.AddResult(New WICValidationResult(fieldnames, "9001", Me, "Organization Type", Nothing, Nothing))
        End If
        If Me.SignatureWarning Then
            Dim fieldnames As New Generic.List(Of String)
            fieldnames.Add("Signature")
            results.AddResult(New WICValidationResult(fieldnames, "10045", Me, "Signature", Nothing, Nothing))
        End If

    End Sub


    Public Sub New(ByVal ParticipantID As Guid)
        MyBase.new()
        ' Seeds fields only when the base object reports isNew. Otherwise Part_ID stays Guid.Empty
        ' rather than taking the passed id.
        If Me.isNew Then
            Me._ID = Guid.NewGuid
            Me._Part_ID = ParticipantID
            Me._RecordedDt = DateTime.Now
        End If
    End Sub

#Region "Public variables"

    Public Property ShortDate() As String
        Get
            Return RecordedDt.ToString("MM/dd/yyyy")
        End Get
        Set(ByVal value As String)
            Dim parsed As Date
            ' Tries month-first text, then DateTime.Parse. Parse keeps any time part and throws on
            ' text it cannot read, so the setter raises an exception where the identity record's
            ' setter stores MinValue.
            RecordedDt = If(Date.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, parsed), parsed, DateTime.Parse(value))
        End Set
    End Property

    ''' <summary>
    ''' True only when an organization key is held without a signature key. No organization gives
    ''' False whatever the signature.
    ''' </summary>
    Public ReadOnly Property SignatureWarning As Boolean
        Get
            Dim warning As Boolean = False

            If HasOrganization AndAlso Not HasSignature Then
                warning = True
            End If

            Return warning
        End Get
    End Property

    Public ReadOnly Property HasSignature As Boolean
        Get
            Dim retValue As Boolean = False
            If _SI_ID.HasValue AndAlso (_SI_ID <> Guid.Empty) Then
                retValue = True
            End If
            Return retValue
        End Get

    End Property

    Public ReadOnly Property HasOrganization As Boolean
        Get
            Dim retValue As Boolean = False
            If _Org_ID.HasValue AndAlso (_Org_ID <> Guid.Empty) Then
                retValue = True
            End If
            Return retValue
        End Get
    End Property

    Public ReadOnly Property HasOrganizationType As Boolean
        Get
            Dim retValue As Boolean = False
            ' Whitespace-only text counts as no type.
            If Not _TypeCd Is Nothing AndAlso Not String.IsNullOrEmpty(_TypeCd.Trim) Then
                retValue = True
            End If
            Return retValue
        End Get
    End Property

    ''' <summary>
    ''' Reads Guid.Empty when no key is held. The setter always stores a value, so assigning
    ''' Guid.Empty makes HasValue True while HasOrganization stays False.
    ''' </summary>
    Public Property Organization_ID() As Guid
        Get
            Organization_ID = Guid.Empty
            If _Org_ID.HasValue Then Organization_ID = _Org_ID.Value
        End Get
        Set(ByVal value As Guid)
            _Org_ID = value
        End Set
    End Property
#End Region


End Class
