Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

''' <summary>
''' Links SRx_ID to SFI_ID with a sequence number. It has no dependents of its own.
''' </summary>
<Serializable(), Global.Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
Public Class cSRxContents
    Inherits cWICBusinessObject

#Region " Name/Value Property Data"

    ' Name/Value Property Data
    Public Sub New()
        MyBase.New()
    End Sub
#End Region
#Region " Primative Properties"

    'Primary Key 
    Private _ID As Guid

    'Not Primary Key 
    Private _SRx_ID As Guid

    'Primary Key 
    Private _SFI_ID As Guid

    'Primary Key 
    Private _FISeqNr As Byte

    'Primary Key 
    Private _InsertStfpID As Guid

    'Not Primary Key 
    Private _InsertDt As Date


#End Region
#Region " Primative Property Accessors"

    'Primary Key 
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property SRx_ID() As Guid
        Get
            Return _SRx_ID
        End Get
        Set(ByVal Value As Guid)
            _SRx_ID = Value
        End Set
    End Property

    'Primary Key 
    Public Overridable Property SFI_ID() As Guid
        Get
            Return _SFI_ID
        End Get
        Set(ByVal Value As Guid)
            _SFI_ID = Value
        End Set
    End Property

    'Primary Key 
    Public Overridable Property FISeqNr() As Byte
        Get
            Return _FISeqNr
        End Get
        Set(ByVal Value As Byte)
            ' Byte holds 0 to 255. With Visual Basic's default overflow checking, converting a
            ' larger Integer to Byte throws OverflowException.
            _FISeqNr = Value
        End Set
    End Property

    'Primary Key 
    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As Guid)
            _InsertStfpID = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property InsertDt() As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As Date)
            _InsertDt = Value
        End Set
    End Property


#End Region
#Region " Related Properties"

#End Region
#Region " Related Property Accessors"

#End Region
#Region "Custom Methods"
    ''' <summary>
    ''' Only the record's own new or changed state counts.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        'beginning with self

        Dim isSaveNeeded As Boolean = Me.isNew OrElse Me.isChanged
        Return isSaveNeeded
    End Function

    ''' <summary>
    ''' True only when the record is neither new nor changed.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        'beginning with self
        Dim isRemoveUnchanged As Boolean = Not (Me.isNew OrElse Me.isChanged)
        Return isRemoveUnchanged
    End Function

    ''' <summary>
    ''' All fields are copied, including ID and FISeqNr, so the copy has the same key.
    ''' </summary>
    Public Overridable Function CloneMe() As cSRxContents

        'create a new object
        Dim cloned As New cSRxContents

        'first clone the base data
        '   NOTE: Since the base data we are calling is within the business layer it can access the base class fields directly
        cloned.ID = Me._ID
        cloned.SRx_ID = Me._SRx_ID
        cloned.SFI_ID = Me._SFI_ID
        cloned.FISeqNr = Me._FISeqNr
        cloned.InsertStfpID = Me._InsertStfpID
        cloned.InsertDt = Me._InsertDt

        Return cloned
    End Function
#End Region
End Class
