Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

''' <summary>
''' One content line of a state food instrument, linked through SFI_ID and PCon_ID, with a decimal
''' item quantity. It has no dependents of its own.
''' </summary>
<Serializable(), Global.Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
Public Class cSFIContents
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
    Private _PCon_ID As Guid

    'Primary Key 
    Private _SFI_ID As Guid

    'Primary Key 
    Private _InsertStfpID As Guid

    'Not Primary Key 
    Private _InsertDt As Date

    'Not Primary Key 
    Private _ItemQt As Decimal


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
    Public Overridable Property PCon_ID() As Guid
        Get
            Return _PCon_ID
        End Get
        Set(ByVal Value As Guid)
            _PCon_ID = Value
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

    'Not Primary Key 
    Public Overridable Property ItemQt() As Decimal
        Get
            Return _ItemQt
        End Get
        Set(ByVal Value As Decimal)
            _ItemQt = Value
        End Set
    End Property


#End Region
#Region " Related Properties"

#End Region
#Region " Related Property Accessors"

#End Region
#Region "Custom Methods"

    ''' <summary>
    ''' Only the line's own new or changed state counts.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        'beginning with self

        Dim isSaveNeeded As Boolean = Me.isNew OrElse Me.isChanged
        Return isSaveNeeded
    End Function

    ''' <summary>
    ''' cStateFI.RemoveUnchanged removes and disposes any line that returns True here.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        'beginning with self
        Dim isRemoveUnchanged As Boolean = Not (Me.isNew OrElse Me.isChanged)
        Return isRemoveUnchanged
    End Function

    ''' <summary>
    ''' All six fields are copied, including ID, so the copy has the same key as the source.
    ''' </summary>
    Public Overridable Function CloneMe() As cSFIContents

        'create a new object
        Dim cloned As New cSFIContents

        'first clone the base data
        '   NOTE: Since the base data we are calling is within the business layer it can access the base class fields directly
        cloned.ID = Me._ID
        cloned.PCon_ID = Me._PCon_ID
        cloned.SFI_ID = Me._SFI_ID
        cloned.InsertStfpID = Me._InsertStfpID
        cloned.InsertDt = Me._InsertDt
        cloned.ItemQt = Me._ItemQt


        Return cloned
    End Function
#End Region
End Class
