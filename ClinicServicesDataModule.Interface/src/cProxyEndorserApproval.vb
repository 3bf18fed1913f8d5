Imports TALMEBEX.Infrastructure.Interface
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.SystemParameterController.Services

''' <summary>
''' Approval for the family member in FMem_ID. MemberTypeCd drives the display label built from a
''' system parameter.
''' </summary>
<Serializable, HasSelfValidation()> _
Public Class cProxyEndorserApproval
    Inherits cWICBusinessObject


	Private _sysParamsService As SystemParameterService
	Private _ID As Guid
	Private _FMem_ID As Guid
	Private _InsertStfpID As Guid
	Private _InsertDt As DateTime
	Private _ModifyStfpID As Guid
	Private _ModifyDt As DateTime
	Private _MemberTypeCd As String
	Private _BeginDt As DateTimeOffset
	Private _BeginDtAsSaved As DateTimeOffset
	Private _BeginDtDate As Date
	''' <summary>
	''' Nullable, unlike BeginDt. The constructor never sets it, so a new approval starts with no
	''' end.
	''' </summary>
	Private _EndDt As Nullable(Of DateTimeOffset)
	Private _EndDtAsSaved As Nullable(Of DateTimeOffset)
	Private _EndDtDate As Nullable(Of Date)
    ''' <summary>
    ''' Maps five codes to labels. Any other code, including Nothing, gives an empty string rather
    ''' than an error.
    ''' </summary>
    Public ReadOnly Property MemberType() As String
        Get
            Dim returnvalue As String = String.Empty
            Select Case Me.MemberTypeCd
                ' The endorser wording is read from configuration, so these labels change with the
                ' parameter value and not with code.
                Case "ENDR"
                    returnvalue = EndorserLabel
                Case "ADEN"
                    returnvalue = "Additional " & EndorserLabel
                Case "INEN"
                    returnvalue = "Inactive " & EndorserLabel
                Case "PROX"
                    returnvalue = "Proxy"
                Case "INPX"
                    returnvalue = "Inactive Proxy"
            End Select
            Return returnvalue
        End Get
    End Property
    ''' <summary>
    ''' Cut to at most 25 characters. For example, a 17-character label becomes 28 characters in the
    ''' "Additional " form and is shortened to its first 25.
    ''' </summary>
    Public ReadOnly Property MemberTypeTruncated() As String
        Get
            Dim retVal As String = MemberType
            If retVal.Length > 25 Then
                retVal = retVal.Substring(0, 25)
            End If
            Return retVal
        End Get
    End Property
    ''' <summary>
    ''' Created on first use and reused for the life of this instance. A clone does not share it and
    ''' creates its own.
    ''' </summary>
    Private ReadOnly Property SystemParameterService() As SystemParameterService
        Get
            If _sysParamsService Is Nothing Then
                _sysParamsService = New SystemParameterService
            End If
            Return _sysParamsService
        End Get
    End Property
    ''' <summary>
    ''' Every read makes a new parameter lookup, so MemberType and MemberTypeCruncated each query
    ''' once per access.
    ''' </summary>
    Protected ReadOnly Property EndorserLabel() As String
        Get
            Return SystemParameterService.GetSystemParameter("ClinicServices.HeadofHouseholdLabelToUse").CharacterValue
        End Get
    End Property

    ''' <summary>
    ''' This new constructor is used to properly initialize the object.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal fmem_id As Guid, ByVal type As String)
        ' With isNew False nothing is set. InsertDt, ModifyDt and the staff ids are not set by
        ' either path.
        If isNew = True Then
            Me._ID = Guid.NewGuid
            ' DateTime.Now is local time, so the implicit conversion gives BeginDt the machine's
            ' current offset, not UTC.
            Me._BeginDt = DateTime.Now()
            Me._FMem_ID = fmem_id
            Me._MemberTypeCd = type
		End If
    End Sub

	''' <summary>
	''' This new constructor DOES NOT set any data on the object and is used to indicate the caller wants to rehydrate the object.
	''' </summary>
	Public Sub New()

    End Sub

	''' <summary>
	''' Access to the ID property.
	''' </summary>
    Public Overridable Property ID As Guid
        Get
            Return Me._ID
        End Get
        Set(value As Guid)
            Me._ID = value
        End Set
    End Property

	''' <summary>
	''' Access to the FMem_ID property.
	''' </summary>
    Public Overridable Property FMem_ID As Guid
        Get
            Return Me._FMem_ID
        End Get
        Set(value As Guid)
            Me._FMem_ID = value
        End Set
    End Property

	''' <summary>
	''' Access to the InsertStfpID property.
	''' </summary>
    Public Overridable Property InsertStfpID As Guid
        Get
            Return Me._InsertStfpID
        End Get
        Set(value As Guid)
            Me._InsertStfpID = value
        End Set
    End Property

	''' <summary>
	''' Access to the InsertDt property.
	''' </summary>
    Public Overridable Property InsertDt As DateTime
        Get
            Return Me._InsertDt
        End Get
        Set(value As DateTime)
            Me._InsertDt = value
        End Set
    End Property

	''' <summary>
	''' Access to the ModifyStfpID property.
	''' </summary>
    Public Overridable Property ModifyStfpID As Guid
        Get
            Return Me._ModifyStfpID
        End Get
        Set(value As Guid)
            Me._ModifyStfpID = value
        End Set
    End Property

	''' <summary>
	''' Access to the ModifyDt property.
	''' </summary>
    Public Overridable Property ModifyDt As DateTime
        Get
            Return Me._ModifyDt
        End Get
        Set(value As DateTime)
            Me._ModifyDt = value
        End Set
    End Property

	''' <summary>
	''' Access to the MemberTypeCd property.
	''' </summary>
    Public Overridable Property MemberTypeCd As String
        Get
            Return Me._MemberTypeCd
        End Get
        Set(value As String)
            Me._MemberTypeCd = value
        End Set
    End Property

	''' <summary>
	''' Access to the BeginDt property.
	''' </summary>
    Public Overridable Property BeginDt As DateTimeOffset
        Get
            Return Me._BeginDt
        End Get
        Set(value As DateTimeOffset)
            Me._BeginDt = value
        End Set
    End Property

	''' <summary>
	''' Access to the BeginDtAsSaved property.
	''' </summary>
    Public Overridable Property BeginDtAsSaved As DateTimeOffset
        Get
            Return Me._BeginDtAsSaved
        End Get
        Set(value As DateTimeOffset)
            Me._BeginDtAsSaved = value
        End Set
    End Property

	''' <summary>
	''' Access to the BeginDtDate property.
	''' </summary>
    Public Overridable Property BeginDtDate As Date
        Get
            Return Me._BeginDtDate
        End Get
        Set(value As Date)
            Me._BeginDtDate = value
        End Set
    End Property

	''' <summary>
	''' Access to the EndDt property.
	''' </summary>
    Public Overridable Property EndDt As Nullable(Of DateTimeOffset)
        Get
            Return Me._EndDt
        End Get
        Set(value As Nullable(Of DateTimeOffset))
            Me._EndDt = value
        End Set
    End Property

	''' <summary>
	''' Access to the EndDtAsSaved property.
	''' </summary>
    Public Overridable Property EndDtAsSaved As Nullable(Of DateTimeOffset)
        Get
            Return Me._EndDtAsSaved
        End Get
        Set(value As Nullable(Of DateTimeOffset))
            Me._EndDtAsSaved = value
        End Set
    End Property

	''' <summary>
	''' Access to the EndDtDate property.
	''' </summary>
    Public Overridable Property EndDtDate As Nullable(Of Date)
        Get
            Return Me._EndDtDate
        End Get
        Set(value As Nullable(Of Date))
            Me._EndDtDate = value
        End Set
    End Property

    Public Overridable Function CheckIfSaveNeeded() As Boolean

		Return Me.isNew Or Me.isChanged

    End Function

    Public Overridable Function RemoveUnchanged() As Boolean

		Return Not (Me.isNew Or Me.isChanged)

    End Function

    ''' <summary>
    ''' Creates an exact copy of this object.
    ''' </summary>
    ''' <remarks>The clone does not know that it is a clone; you must mark it as "new" to inform the system.
	''' </remarks>
    Public Overridable Function CloneMe() As cProxyEndorserApproval

		' All thirteen data fields are copied; the service field is not, so label lookups restart
		' on the clone.
		Dim retVal As cProxyEndorserApproval = New cProxyEndorserApproval
        retVal.ID = Me._ID
        retVal.FMem_ID = Me._FMem_ID
        retVal.InsertStfpID = Me._InsertStfpID
        retVal.InsertDt = Me._InsertDt
        retVal.ModifyStfpID = Me._ModifyStfpID
        retVal.ModifyDt = Me._ModifyDt
        retVal.MemberTypeCd = Me._MemberTypeCd
        retVal.BeginDt = Me._BeginDt
        retVal.BeginDtAsSaved = Me._BeginDtAsSaved
        retVal.BeginDtDate = Me._BeginDtDate
        retVal.EndDt = Me._EndDt
        retVal.EndDtAsSaved = Me._EndDtAsSaved
        retVal.EndDtDate = Me._EndDtDate
        Return retVal

    End Function

End Class
