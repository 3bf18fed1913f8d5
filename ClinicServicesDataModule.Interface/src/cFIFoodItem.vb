' Holds one food item line as a serializable business object: category and subcategory numbers and
' names, container and unit codes, a sequence number and a decimal quantity, plus several
' standalone flags and codes. Values come in through the property setters or through one of two
' copying paths. The copy constructor takes an existing item and gives it a new sequence number
' and quantity. CloneMe copies the fifteen Properties-region values into a fresh instance. The two
' paths copy different sets of fields, so anyone adding a field must decide for each path whether
' it carries over.
Imports System
Imports System.ComponentModel
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable()>
<HasSelfValidation()>
Public Class cFIFoodItem
    Inherits TALMEBEX.Infrastructure.[Interface].BusinessEntities.cWICBusinessObject

    Private _fiSequence As Boolean = False
    Private _oddEvenCd As String
    Private _directShipIn As Nullable(Of Boolean)
    ''' <summary>
    ''' Stores a plain Byte even though its property is Nullable(Of Byte), so the DocumentationIDNr
    ''' getter never returns Nothing.
    ''' </summary>
    Private _documentationIDNr As Byte
    ''' <summary>
    ''' Assigning Nothing to a Guid structure gives its default value, so MedDocID starts at
    ''' Guid.Empty.
    ''' </summary>
    Private _medDocID As Guid = Nothing

    Public Property FISequence() As System.Boolean
        Get
            Return _fiSequence
        End Get
        Set(ByVal value As System.Boolean)
            _fiSequence = value
        End Set
    End Property


    Public Property OddEvenCd() As System.String
        Get
            Return _oddEvenCd
        End Get
        Set(ByVal value As System.String)
            _oddEvenCd = value
        End Set
    End Property

    Public Property DirectShipIn() As System.Nullable(Of Boolean)
        Get
            Return _directShipIn
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            _directShipIn = value
        End Set
    End Property

    Public Property DocumentationIDNr() As System.Nullable(Of Byte)
        Get
            Return _documentationIDNr
        End Get
        Set(ByVal value As System.Nullable(Of Byte))
            'this has to be handled diferently because System.Nullable'1 is a structure, and structures can't be null
            If value Is Nothing Then
                ' Mapping Nothing to 0 before reading .Value avoids the InvalidOperationException
                ' that .Value throws on an empty Nullable. A caller that sets Nothing and then
                ' reads the property back gets 0.
                value = 0
            End If
            _documentationIDNr = value.Value
        End Set
    End Property

    Public Property MedDocID() As System.Guid
        Get
            Return _medDocID
        End Get
        Set(ByVal value As System.Guid)
            _medDocID = value
        End Set
    End Property

    Public Overridable ReadOnly Property CatSubCategoryDisplayName As String
        Get
            ' Yields String.Empty when _FIDc is null or empty. _SubcategoryNr is an Int16, so it
            ' is converted to its digit string before the emptiness test.
            If (String.IsNullOrEmpty(_FIDc) Or String.IsNullOrEmpty(_SubcategoryNr) Or String.IsNullOrEmpty(_SubcategoryNr)) Then
                Return String.Empty
            Else
                ' Pads CategoryNr to two digits and SubcategoryNr to three, then joins them with
                ' the trimmed FIDc. For example, CategoryNr 5, SubcategoryNr 12 and FIDc "Milk "
                ' give "05 012 Milk".
                Return _CategoryNr.ToString("00") + " " + _SubcategoryNr.ToString("000") + " " + _FIDc.Trim()
            End If
        End Get
    End Property
    Private _ContainerDuplicationNr As System.Nullable(Of System.Int64)
    Public Property ContainerDuplicationNr() As System.Nullable(Of System.Int64)
        Get
            Return _ContainerDuplicationNr
        End Get
        Set(ByVal Value As System.Nullable(Of System.Int64))
            _ContainerDuplicationNr = Value
        End Set
    End Property

    Private _partOfCombination As Boolean = False
    Public Property PartOfCombination() As Boolean
        Get
            Return _partOfCombination
        End Get
        Set(ByVal Value As Boolean)
            _partOfCombination = Value
        End Set
    End Property

    'copy constructor
    Public Sub New(origFIFoodItem As cFIFoodItem, newFISeqNr As Byte,
                   newItemQt As Int16)
        ' Copies the identity, category, container and status fields from the source item.
        ' FISequence, DirectShipIn, DocumentationIDNr, MedDocID and PartOfCombination are not
        ' copied and keep their field defaults: False, Nothing, 0, Guid.Empty and False.
        _SRX_ID = origFIFoodItem.SRX_ID
        _FoodCategoryID = origFIFoodItem.FoodCategoryID
        _CategoryNr = origFIFoodItem.CategoryNr
        _CategoryName = origFIFoodItem.CategoryName
        _SubcategoryNr = origFIFoodItem.SubcategoryNr
        _SubCategoryName = origFIFoodItem.SubCategoryName
        _UOMCd = origFIFoodItem.UOMCd
        _ContainerID = origFIFoodItem.ContainerID
        _FIDc = origFIFoodItem.FIDc
        _DirectShipCandidateIn = origFIFoodItem.DirectShipCandidateIn
        _ContainerSizeCd = origFIFoodItem.ContainerSizeCd
        _Status = origFIFoodItem.Status
        _SFI_ID = origFIFoodItem.SFI_ID
        ' The sequence number and quantity come from the arguments rather than the source;
        ' newItemQt widens from Int16 to the Decimal field.
        _FISeqNr = newFISeqNr
        _ItemQt = newItemQt
        ' ContainerDuplicationNr is reset to 0 instead of copied from the source.
        _ContainerDuplicationNr = 0
        ' OddEvenCd is carried over here, unlike in CloneMe.
        _oddEvenCd = origFIFoodItem.OddEvenCd
    End Sub

    ''' <summary>
    ''' This is Food Item Constructor
    ''' </summary>
    Public Sub New()

    End Sub

#Region " Relationships "
#Region " C_1_1 Relationships "
#End Region

#End Region

#Region " Properties "
    ''' <summary>
    ''' SRX_ID is the only Nullable Guid in this class, so it alone can be Nothing; the other Guid
    ''' fields hold their default until set.
    ''' </summary>
    Private _SRX_ID As Nullable(Of Global.System.Guid)
    Public Overridable Property SRX_ID() As Nullable(Of Global.System.Guid)
        Get
            Return _SRX_ID
        End Get
        Set(ByVal Value As Nullable(Of Global.System.Guid))
            _SRX_ID = Value
        End Set
    End Property
    Private _FoodCategoryID As Global.System.Guid
    Public Overridable Property FoodCategoryID() As Global.System.Guid
        Get
            Return _FoodCategoryID
        End Get
        Set(ByVal Value As Global.System.Guid)
            _FoodCategoryID = Value
        End Set
    End Property
    Private _CategoryNr As Byte
    Public Overridable Property CategoryNr() As Byte
        Get
            Return _CategoryNr
        End Get
        Set(ByVal Value As Byte)
            _CategoryNr = Value
        End Set
    End Property
    Private _CategoryName As String
    Public Overridable Property CategoryName() As String
        Get
            Return _CategoryName
        End Get
        Set(ByVal Value As String)
            _CategoryName = Value
        End Set
    End Property
    Private _SubcategoryNr As Int16
    Public Overridable Property SubcategoryNr() As Int16
        Get
            Return _SubcategoryNr
        End Get
        Set(ByVal Value As Int16)
            _SubcategoryNr = Value
        End Set
    End Property
    Private _SubCategoryName As String
    Public Overridable Property SubCategoryName() As String
        Get
            Return _SubCategoryName
        End Get
        Set(ByVal Value As String)
            _SubCategoryName = Value
        End Set
    End Property
    Private _UOMCd As String
    Public Overridable Property UOMCd() As String
        Get
            Return _UOMCd
        End Get
        Set(ByVal Value As String)
            _UOMCd = Value
        End Set
    End Property
    Private _ContainerID As Global.System.Guid
    Public Overridable Property ContainerID() As Global.System.Guid
        Get
            Return _ContainerID
        End Get
        Set(ByVal Value As Global.System.Guid)
            _ContainerID = Value
        End Set
    End Property
    Private _FIDc As String
    Public Overridable Property FIDc() As String
        Get
            Return _FIDc
        End Get
        Set(ByVal Value As String)
            _FIDc = Value
        End Set
    End Property
    Private _DirectShipCandidateIn As Boolean
    Public Overridable Property DirectShipCandidateIn() As Boolean
        Get
            Return _DirectShipCandidateIn
        End Get
        Set(ByVal Value As Boolean)
            _DirectShipCandidateIn = Value
        End Set
    End Property
    Private _ContainerSizeCd As String
    Public Overridable Property ContainerSizeCd() As String
        Get
            Return _ContainerSizeCd
        End Get
        Set(ByVal Value As String)
            _ContainerSizeCd = Value
        End Set
    End Property
    Private _Status As String
    Public Overridable Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal Value As String)
            _Status = Value
        End Set
    End Property
    Private _SFI_ID As Global.System.Guid
    Public Overridable Property SFI_ID() As Global.System.Guid
        Get
            Return _SFI_ID
        End Get
        Set(ByVal Value As Global.System.Guid)
            _SFI_ID = Value
        End Set
    End Property
    Private _FISeqNr As Byte
    Public Overridable Property FISeqNr() As Byte
        Get
            Return _FISeqNr
        End Get
        Set(ByVal Value As Byte)
            _FISeqNr = Value
        End Set
    End Property
    ''' <summary>
    ''' Decimal allows fractional quantities, though the copy constructor only supplies whole Int16
    ''' values.
    ''' </summary>
    Private _ItemQt As Decimal
    Public Overridable Property ItemQt() As Decimal
        Get
            Return _ItemQt
        End Get
        Set(ByVal Value As Decimal)
            _ItemQt = Value
        End Set
    End Property
#End Region

#Region " Functions "

#Region " Override Methods "


#End Region

    ''' <summary>
    ''' True when the inherited isNew or isChanged flag is set; OrElse skips isChanged once isNew is
    ''' True.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Exact negation of CheckIfSaveNeeded, so it is True only when the item is neither new nor
    ''' changed.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Builds a plain cFIFoodItem, even when called on a subclass instance, and copies the fifteen
    ''' Properties-region values through their setters. OddEvenCd, ContainerDuplicationNr and the
    ''' other standalone fields keep their defaults. Base-class state comes from the new instance's
    ''' constructor.
    ''' </summary>
    Public Overridable Function CloneMe() As cFIFoodItem
        Dim obj As cFIFoodItem = New cFIFoodItem()


        With obj
            .SRX_ID = _SRX_ID
            .FoodCategoryID = _FoodCategoryID
            .CategoryNr = _CategoryNr
            .CategoryName = _CategoryName
            .SubcategoryNr = _SubcategoryNr
            .SubCategoryName = _SubCategoryName
            .UOMCd = _UOMCd
            .ContainerID = _ContainerID
            .FIDc = _FIDc
            .DirectShipCandidateIn = _DirectShipCandidateIn
            .ContainerSizeCd = _ContainerSizeCd
            .Status = _Status
            .SFI_ID = _SFI_ID
            .FISeqNr = _FISeqNr
            .ItemQt = _ItemQt

        End With
        Return obj
    End Function

#End Region

#Region " Validation Methods "


#End Region

End Class
