' Represents one family's assignment to a clinic, holding identifiers, effective and end dates,
' audit stamps and strings for binding labels. The constructors seed a new record with fresh
' identifiers and timestamps. Validate, which the Enterprise Library validation block calls
' through self-validation, reports a past effective date on new records and a missing local agency
' or clinic. The name properties look up the clinic, and through it the local agency, on every
' read. CheckIfSaveNeeded and RemoveUnchanged read the base class's new and changed flags, and
' CloneMe copies the stored columns into a fresh instance.
Imports System.Guid
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators


Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

''' <summary>
''' Binary serialization includes the compiler-generated backing fields of the auto-implemented
''' properties. HasSelfValidation makes the validation block run the method marked SelfValidation.
''' </summary>
<Serializable()>
<HasSelfValidation()>
Public Class cFamilyClinic
    Inherits cWICBusinessObject


#Region "Business Entity"

    Dim _description As String
    Dim _laid As Guid

    ''' <summary>
    ''' This is the string used to bind the label.
    ''' </summary>
    Dim _clinicIDLAIDClinicName As String

    ''' <summary>
    ''' This is the string used to bind the label.
    ''' </summary>
    Dim _laIDLocalAgencyName As String

    ''' <summary>
    ''' This is the string used to bind the label.
    ''' </summary>
    Dim _clinicIDClinicName As String

    Dim _newLocalAgency As String
    Dim _newClinicServices As String

    Dim _clnguid As Guid

    Dim _effectiveDateData As String

    ''' <summary>
    ''' The constructor only fills fields when isNew is true; otherwise every field keeps its type
    ''' default. Clinic and local agency start as Guid.Empty, so Validate flags both until they are
    ''' assigned.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal bfam_id As Guid)
        If isNew Then
            ' These underscore names are the backing fields of the auto-implemented properties
            ' declared further down. Assigning them directly skips any override of those
            ' Overridable properties.
            _ID = System.Guid.NewGuid
            _BFam_ID = bfam_id
            _Cln_ID = Guid.Empty
            ' The effective date uses local time, converted to a DateTimeOffset with the local
            ' offset. The insert and modify stamps below use UTC.
            _EffectiveDt = DateTime.Now
            _description = String.Empty
            _laid = Guid.Empty
            ' The staff identifiers are random new GUIDs rather than values passed in.
            _InsertStfpID = System.Guid.NewGuid
            _InsertDt = System.DateTime.UtcNow
            _ModifyStfpID = System.Guid.NewGuid
            _ModifyDt = System.DateTime.UtcNow

        End If
    End Sub

    ''' <summary>
    ''' _laid is not set here, so it stays Guid.Empty and Validate reports Local Agency until LAID
    ''' is assigned.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal bfam_id As Guid, ByVal cln_id As Guid)
        If isNew Then
            _ID = System.Guid.NewGuid
            _BFam_ID = bfam_id
            _Cln_ID = cln_id
            _EffectiveDt = DateTime.Now
            _InsertStfpID = System.Guid.NewGuid
            _InsertDt = System.DateTime.UtcNow
            _ModifyStfpID = System.Guid.NewGuid
            _ModifyDt = System.DateTime.UtcNow
        End If
    End Sub

    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)
        ' This uses And, not AndAlso, so EffectiveDt is read even when the record is not new.
        ' Because it compares against midnight today, an effective date earlier today still
        ' passes.
        If Me.isNew And Me.EffectiveDt < Today.Date Then
            'Effective date must not be in the past.
            Dim lstMissingFields As New List(Of String)
            lstMissingFields.Add("Effective Date")
            results.AddResult(New WICValidationResult(lstMissingFields, "9025", Me, "Effective Date", Nothing, Nothing))

        End If

        ' A missing local agency and a missing clinic both use code 9001 and differ only in the
        ' field name passed.
        If (Me._laid.Equals(Guid.Empty)) Then
            Dim lstMissingFields As New List(Of String)
            lstMissingFields.Add("Local Agency")
            results.AddResult(New WICValidationResult(lstMissingFields, "9001", Me, "Local Agency", Nothing, Nothing))
        End If


        If (Me.Cln_ID.Equals(Guid.Empty)) Then
            Dim lstMissingFields As New List(Of String)
            lstMissingFields.Add("Clinic")
            results.AddResult(New WICValidationResult(lstMissingFields, "9001", Me, "Clinic", Nothing, Nothing))
        End If

    End Sub

    ''' <summary>
    ''' Two service lookups run on every read: the clinic by Cln_ID, then the agency by that
    ''' clinic's LA_ID. The LAID field plays no part.
    ''' </summary>
    Public ReadOnly Property LocalAgencyName() As String
        Get
            Dim la_serv As New LAClinicCountiesController.Services.LocalAgencyService
            Dim cln As LAClinicCountiesController.Interface.BusinessEntities.cClinicList = la_serv.GetClinic(Cln_ID)

            Dim la As LAClinicCountiesController.Interface.BusinessEntities.cLocalAgencyList = la_serv.GetLocalAgency(cln.LA_ID)
            Return la.Name
        End Get
    End Property

    ''' <summary>
    ''' A new service is created and the clinic is fetched again on each read. ClinicFFID below
    ''' works the same way.
    ''' </summary>
    Public ReadOnly Property ClinicName() As String
        Get
            Dim la_serv As New LAClinicCountiesController.Services.LocalAgencyService
            Dim cln As LAClinicCountiesController.Interface.BusinessEntities.cClinicList = la_serv.GetClinic(Cln_ID)

            Return cln.Name
        End Get
    End Property

    Public ReadOnly Property ClinicFFID() As Integer
        Get
            Dim la_serv As New LAClinicCountiesController.Services.LocalAgencyService
            Dim cln As LAClinicCountiesController.Interface.BusinessEntities.cClinicList = la_serv.GetClinic(Cln_ID)

            Return cln.FFClinicID
        End Get
    End Property

    Public Property ClinicIDLAIDClinicName() As String
        Get
            Return _clinicIDLAIDClinicName
        End Get
        Set(ByVal value As String)
            _clinicIDLAIDClinicName = value
        End Set
    End Property

    Public Property LAIDLocalAgencyName() As String
        Get
            Return _laIDLocalAgencyName
        End Get
        Set(ByVal value As String)
            _laIDLocalAgencyName = value
        End Set
    End Property

    Public Property ClinicIDClinicName() As String
        Get
            Return _clinicIDClinicName
        End Get
        Set(ByVal value As String)
            _clinicIDClinicName = value
        End Set
    End Property

    Public Property NewLocalAgencies() As String
        Get
            Return _newLocalAgency
        End Get
        Set(ByVal value As String)
            _newLocalAgency = value
        End Set
    End Property

    Public Property NewClinicServices() As String
        Get
            Return _newClinicServices
        End Get
        Set(ByVal value As String)
            _newClinicServices = value
        End Set
    End Property

    ''' <summary>
    ''' When EndDt has no value this returns an empty string. The "/" in the format is replaced by
    ''' the current culture's date separator. For example, a date on the fifth of March gives 03/05
    ''' followed by the four-digit year.
    ''' </summary>
    Public ReadOnly Property EndDateString() As String
        Get
            Dim _edt As String = String.Empty

            If Me._EndDt.HasValue Then
                _edt = Me._EndDt.Value.ToString("MM/dd/yyyy")
            End If
            Return _edt
        End Get
    End Property


    Public Property LAID() As Guid
        Get
            Return _laid
        End Get
        Set(ByVal Value As Guid)
            _laid = Value
        End Set
    End Property
    ''' <remarks> Added to eliminate database change</remarks>
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    ''' <summary>
    ''' Each get overwrites the stored string from EffectiveDt, so a value passed to the setter is
    ''' never returned and does not change EffectiveDt.
    ''' </summary>
    Public Property EffectiveDateData() As String
        Get
            _effectiveDateData = Me._EffectiveDt.ToString("MM/dd/yyyy")
            Return _effectiveDateData
        End Get
        Set(ByVal Value As String)
            _effectiveDateData = Value
        End Set
    End Property


#End Region


    ''' <summary>
    ''' CloneMe uses this constructor, which leaves every field at its default.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Overridable Property ID As System.Guid

    Public Overridable Property Cln_ID As System.Guid

    Public Overridable Property BFam_ID As System.Guid

    Public Overridable Property InsertStfpID As System.Guid

    Public Overridable Property InsertDt As System.DateTime

    Public Overridable Property ModifyStfpID As System.Guid

    Public Overridable Property ModifyDt As System.DateTime

    Public Overridable Property EffectiveDt As System.DateTimeOffset

    Public Overridable Property EffectiveDtAsSaved As System.DateTimeOffset

    Public Overridable Property EffectiveDtDate As System.DateTime

    Public Overridable Property EndDt As System.Nullable(Of System.DateTimeOffset)

    Public Overridable Property EndDtAsSaved As System.Nullable(Of System.DateTimeOffset)

    Public Overridable Property EndDtDate As System.Nullable(Of System.DateTime)


    ''' <summary>
    ''' Returns true for new or changed records. It is always the opposite of RemoveUnchanged.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Dim save As Boolean = False

        If (Me.isNew OrElse Me.isChanged) Then
            save = True
        End If


        Return save
    End Function

    ''' <summary>
    ''' Returns true only when the record is neither new nor changed.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Dim rem_unch As Boolean = False

        If (Not (Me.isNew OrElse Me.isChanged)) Then
            rem_unch = True
        End If

        Return rem_unch
    End Function

    ''' <summary>
    ''' Only the persisted ID, date and audit fields are copied. LAID, Description and the label and
    ''' New* strings are left at their defaults in the copy.
    ''' </summary>
    Public Overridable Function CloneMe() As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFamilyClinic
        Dim context As New cFamilyClinic
        context.ID = Me._ID
        context.Cln_ID = Me._Cln_ID
        context.BFam_ID = Me._BFam_ID
        context.InsertStfpID = Me._InsertStfpID
        context.InsertDt = Me._InsertDt
        context.ModifyStfpID = Me._ModifyStfpID
        context.ModifyDt = Me._ModifyDt
        context.EffectiveDt = Me._EffectiveDt
        context.EffectiveDtAsSaved = Me._EffectiveDtAsSaved
        context.EffectiveDtDate = Me._EffectiveDtDate
        context.EndDt = Me._EndDt
        context.EndDtAsSaved = Me._EndDtAsSaved
        context.EndDtDate = Me._EndDtDate
        Return context
    End Function

End Class
