Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

''' <summary>
''' Scanned document tied to a family through BFam_ID, holding the image bytes and their file
''' extension.
''' </summary>
<Serializable(), Global.Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
Public Class cScannedDocument
    Inherits cWICBusinessObject
#Region " Properties Data"
    Private _scannedDtString As String
    Private _scannedtime As String
    ''' <summary>
    ''' Fields are filled only when isNew is True. ScannedDtTm takes local time with its offset,
    ''' while the insert and modify stamps take UTC.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal bfam_id As Guid)
        MyBase.New()
        If isNew Then
            Me._ID = System.Guid.NewGuid()  ' Need to do this here since identity specification in HBMX file for Guid is to be assigned not generated
            Me._BFam_ID = bfam_id
            _ScannedDtTm = DateTime.Now()
            _InsertDt = DateTime.UtcNow
            _InsertStfpID = System.Guid.NewGuid()
            _ModifyDt = DateTime.UtcNow
            _ModifyStfpID = System.Guid.NewGuid()
        End If
    End Sub
    ''' <summary>
    ''' This provides a clean way to return the property data as a string and handle any null data
    ''' </summary>
    ''' <value></value>
    ''' <returns>A 10 position string in the format MM/DD/YYYY</returns>
    ''' <remarks>This will be read only for use in screens and reports</remarks>
    Public Property ScannedDtString() As String
        Get
            ' DateTimeOffset.ToString() never returns an empty string, so this getter always
            ' reformats from ScannedDtTm. Any value given to the setter is replaced on the next
            ' read.
            If Not _ScannedDtTm.ToString() = String.Empty Then
                ' A document that was never given a scan time shows 01/01/0001. The "/" follows
                ' the current culture's date separator.
                _scannedDtString = _ScannedDtTm.ToString("MM/dd/yyyy")
            End If
            Return _scannedDtString
        End Get
        Set(ByVal value As String)
            _scannedDtString = value
        End Set
    End Property

    Public Property ScannedTime() As String
        Get
            If Not _ScannedDtTm.ToString() = String.Empty Then

                ' DateTime drops the offset and keeps the recorded clock time. ToShortTimeString
                ' then applies the current culture's short time pattern.
                _scannedtime = _ScannedDtTm.DateTime.ToShortTimeString()
            End If
            Return _scannedtime
        End Get
        Set(ByVal value As String)
            _scannedtime = value
        End Set
    End Property
#End Region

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
    Private _BFam_ID As Guid?

    'Not Primary Key 
    Private _Description As String

    'Not Primary Key 
    Private _ScannedDtTm As DateTimeOffset

    'Not Primary Key 
    Private _ScannedDtTmAsSaved As DateTimeOffset

    'Not Primary Key 
    Private _ScannedDtTmDate As Date

    'Not Primary Key 
    Private _DocumentImage As Byte()

    'Not Primary Key 
    Private _InsertStfpID As Guid

    'Not Primary Key 
    Private _InsertDt As Date

    Private _ModifyStfpID As Guid
    Private _ModifyDt As Date

    'Not Primary Key 
    Private _Vend_ID As Guid?

    'Not Primary Key 
    Private _Part_Id As Guid?

    'Not Primary Key 
    Private _FileExtension As String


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
    Public Overridable Property BFam_ID() As Guid?
        Get
            Return _BFam_ID
        End Get
        Set(ByVal Value As Guid?)
            _BFam_ID = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property ScannedDtTm() As DateTimeOffset
        Get
            Return _ScannedDtTm
        End Get
        Set(ByVal Value As DateTimeOffset)
            _ScannedDtTm = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property ScannedDtTmAsSaved() As DateTimeOffset
        Get
            Return _ScannedDtTmAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset)
            _ScannedDtTmAsSaved = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property ScannedDtTmDate() As Date
        Get
            Return _ScannedDtTmDate
        End Get
        Set(ByVal Value As Date)
            _ScannedDtTmDate = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property DocumentImage() As Byte()
        Get
            Return _DocumentImage
        End Get
        Set(ByVal Value As Byte())
            _DocumentImage = Value
        End Set
    End Property

    'Not Primary Key 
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
    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal Value As Guid)
            _ModifyStfpID = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property ModifyDt() As Date
        Get
            Return _ModifyDt
        End Get
        Set(ByVal Value As Date)
            _ModifyDt = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property Vend_ID() As Guid?
        Get
            Return _Vend_ID
        End Get
        Set(ByVal Value As Guid?)
            _Vend_ID = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property Part_Id() As Guid?
        Get
            Return _Part_Id
        End Get
        Set(ByVal Value As Guid?)
            _Part_Id = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property FileExtension() As String
        Get
            Return _FileExtension
        End Get
        Set(ByVal Value As String)
            _FileExtension = Value
        End Set
    End Property


#End Region

#Region " Related Properties"

#End Region

#Region " Related Property Accessors"

#End Region
#Region "Custom Methods"
    ''' <summary>
    ''' No dependents, so only the document's own new or changed state counts.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        'beginning with self

        Dim isSaveNeeded As Boolean = Me.isNew OrElse Me.isChanged
        Return isSaveNeeded
    End Function

    ''' <summary>
    ''' True only when the document is neither new nor changed.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        'beginning with self
        Dim isRemoveUnchanged As Boolean = Not (Me.isNew OrElse Me.isChanged)
        Return isRemoveUnchanged
    End Function

    ''' <summary>
    ''' The copy keeps the same ID. The display strings are not copied but are rebuilt from
    ''' ScannedDtTm when read.
    ''' </summary>
    Public Overridable Function CloneMe() As cScannedDocument

        'create a new object
        Dim cloned As New cScannedDocument

        'first clone the base data
        '   NOTE: Since the base data we are calling is within the business layer it can access the base class fields directly
        cloned.ID = Me._ID
        cloned.BFam_ID = Me._BFam_ID
        cloned.Description = Me._Description
        cloned.ScannedDtTm = Me._ScannedDtTm
        cloned.ScannedDtTmAsSaved = Me._ScannedDtTmAsSaved
        cloned.ScannedDtTmDate = Me._ScannedDtTmDate
        ' Assigning an array copies only the reference, so the copy and the original share one set
        ' of image bytes. Changing a byte in one shows in the other.
        cloned.DocumentImage = Me._DocumentImage
        cloned.InsertStfpID = Me._InsertStfpID
        cloned.InsertDt = Me._InsertDt
        cloned.ModifyStfpID = Me._ModifyStfpID
        cloned.ModifyDt = Me._ModifyDt
        cloned.Vend_ID = Me._Vend_ID
        cloned.Part_Id = Me._Part_Id
        cloned.FileExtension = Me._FileExtension


        Return cloned
    End Function
#End Region
End Class
