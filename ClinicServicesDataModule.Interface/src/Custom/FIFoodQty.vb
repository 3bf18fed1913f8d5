' Describes one food item quantity in a package: category and container keys, a whole and a
' decimal quantity, display codes, and an optional substitute item with its equivalency factor.
' Description builds its text from the whole quantity and the substitute. EBTDescription builds
' its text from the decimal quantity, formatted by DisplayItemQuantityDecimal. The copy
' constructor clones most settings from another instance.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace Custom
Public Class FIFoodQty

#Region "Constructors and Properties"
    Private _foodInstrumentsID As Guid
    Private _itemQuantity As Short
    'Quantity Converted to Decimal for AHU
    Private _itemQuantityDecimal As Decimal
    Private _fiDescription As String
    Private _categoryNr As Byte
    Private _foodCategoryID As Guid
    Private _subCategoryNr As Short
    Private _containerID As Guid
    ''' <summary>
    ''' Another FIFoodQty offered as an alternative; Description scales ItemQuantity by
    ''' OptFoodEquivalency to show the substitute's amount.
    ''' </summary>
    Private _optionalFood As FIFoodQty
    Private _optFoodEquivalency As Nullable(Of Decimal)
    Private _oddEvenCode As String
    Private _uomCd As String
    Private _directShipInd As Boolean
    ''' <summary>
    ''' Starts False, and the copy constructor does not carry it over from the source.
    ''' </summary>
    Private _foodRuleAmtExceeded As Boolean = False
    Private _containerSizeDescription As String
    Private _decimalIssuanceCd As String
    Private _cashValueVoucherInd As Boolean
    Private _newItemQuantity As Decimal

    Public Property FoodInstrumentsID() As Guid
        Get
            Return _foodInstrumentsID
        End Get
        Set(ByVal Value As Guid)
            _foodInstrumentsID = Value
        End Set
    End Property
    Public Property ItemQuantity() As Short
        Get
            Return _itemQuantity
        End Get
        Set(ByVal Value As Short)
            _itemQuantity = Value
        End Set
    End Property
    Public Property ItemQuantityDecimal() As Decimal
        Get
            Return _itemQuantityDecimal
        End Get
        Set(ByVal Value As Decimal)
            _itemQuantityDecimal = Value
        End Set
    End Property
    ''' <summary>
    ''' Chooses decimal places from DecimalIssuanceCd: HUND or QRTR give two, and TENS or HALF give
    ''' one. Any other code, including an empty or unknown one, gives a whole number. The pattern
    ''' always prints at least one integer digit, so zero shows as 0. Example: 1.25 shows as 1.25
    ''' under QRTR and as 1 with no code.
    ''' </summary>
    Public ReadOnly Property DisplayItemQuantityDecimal() As String
        Get
            Dim retVal As String = _itemQuantityDecimal.ToString("##0")
            If Not String.IsNullOrEmpty(DecimalIssuanceCd) Then
                Select Case DecimalIssuanceCd
                    Case "HUND", "QRTR"
                        retVal = _itemQuantityDecimal.ToString("##0.00")
                    Case "TENS", "HALF"
                        retVal = _itemQuantityDecimal.ToString("##0.0")
                End Select
            End If
            Return retVal
        End Get
    End Property
    Public Property FIDescription() As String
        Get
            Return _fiDescription
        End Get
        Set(ByVal Value As String)
            _fiDescription = Value
        End Set
    End Property
    Public Property CategoryNr() As Byte
        Get
            Return _categoryNr
        End Get
        Set(ByVal Value As Byte)
            _categoryNr = Value
        End Set
    End Property
    Public Overridable Property FoodCategoryID() As Guid
        Get
            Return _foodCategoryID
        End Get
        Set(ByVal Value As Guid)
            _foodCategoryID = Value
        End Set
    End Property
    Public Property SubCategoryNr() As Short
        Get
            Return _subCategoryNr
        End Get
        Set(ByVal Value As Short)
            _subCategoryNr = Value
        End Set
    End Property
    Public Property ContainerID() As Guid
        Get
            Return _containerID
        End Get
        Set(ByVal Value As Guid)
            _containerID = Value
        End Set
    End Property
    Public Property OptionalFood() As FIFoodQty
        Get
            Return _optionalFood
        End Get
        Set(ByVal Value As FIFoodQty)
            _optionalFood = Value
        End Set
    End Property
    Public Property OddEvenCode() As String
        Get
            Return _oddEvenCode
        End Get
        Set(ByVal Value As String)
            _oddEvenCode = Value
        End Set
    End Property
    Public Property OptFoodEquivalency() As Nullable(Of Decimal)
        Get
            Return _optFoodEquivalency
        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            _optFoodEquivalency = Value
        End Set
    End Property
    Public Property UOMCd() As String
        Get
            Return _uomCd
        End Get
        Set(ByVal Value As String)
            _uomCd = Value
        End Set
    End Property
    Public Property DirectShipInd() As Boolean
        Get
            Return _directShipInd
        End Get
        Set(ByVal Value As Boolean)
            _directShipInd = Value
        End Set
    End Property
    Public Property FoodRuleAmtExceeded() As Boolean
        Get
            Return _foodRuleAmtExceeded
        End Get
        Set(ByVal Value As Boolean)
            _foodRuleAmtExceeded = Value
        End Set
    End Property
    Public Property ContainerSizeDescription() As String
        Get
            Return _containerSizeDescription
        End Get
        Set(ByVal Value As String)
            _containerSizeDescription = Value
        End Set
    End Property
    Public Property DecimalIssuanceCd() As String
        Get
            Return _decimalIssuanceCd
        End Get
        Set(ByVal Value As String)
            _decimalIssuanceCd = Value
        End Set
    End Property
    ''' <summary>
    ''' Requires FIDescription to be set, since it is trimmed. Gives quantity - description. When
    ''' both a substitute and an equivalency are present, it appends or, the scaled quantity and the
    ''' substitute's trimmed description. Example: quantity 4 and equivalency 1.5 give 4 - desc or
    ''' 6 - alt. The product goes through CShort, which rounds halves to even, so 5 times 0.5 shows
    ''' as 2.
    ''' </summary>
    Public ReadOnly Property Description As String
        Get
            Dim retVal As String = _itemQuantity.ToString + " - " + _fiDescription.Trim
            If _optionalFood IsNot Nothing Then
                If _optFoodEquivalency.HasValue Then
                    Dim myNumber As Short = CShort(_itemQuantity * _optFoodEquivalency.Value)
                    retVal += " or  " + myNumber.ToString + " - " + _optionalFood.FIDescription.Trim
                End If
            End If
            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Uses the decimal quantity, not ItemQuantity, in its code-driven format, followed by the
    ''' container size; DirectShipInd appends (Direct). FIDescription must be set, since it is
    ''' trimmed.
    ''' </summary>
    Public ReadOnly Property EBTDescription() As String
        Get
            Dim retVal As String = _fiDescription.Trim + " - " + DisplayItemQuantityDecimal + " " + _containerSizeDescription
            If Me.DirectShipInd Then
                retVal += " (Direct)"
            End If
            Return retVal
        End Get
    End Property
    Public Property CashValueVoucherInd() As Boolean
        Get
            Return _cashValueVoucherInd
        End Get
        Set(ByVal Value As Boolean)
            _cashValueVoucherInd = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' When isNew is False nothing is copied and the object stays blank. When it is True,
    ''' FoodInstrumentsID, ItemQuantityDecimal and FoodRuleAmtExceeded keep their defaults.
    ''' OptionalFood then refers to the same object as the source's, not a copy.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByRef origFoodQty As FIFoodQty)
        If isNew Then
            _categoryNr = origFoodQty._categoryNr
            _containerID = origFoodQty._containerID
            _fiDescription = origFoodQty._fiDescription
            _foodCategoryID = origFoodQty._foodCategoryID
            _itemQuantity = origFoodQty._itemQuantity
            _oddEvenCode = origFoodQty._oddEvenCode
            _optionalFood = origFoodQty._optionalFood
            _optFoodEquivalency = origFoodQty._optFoodEquivalency
            _subCategoryNr = origFoodQty._subCategoryNr
            _uomCd = origFoodQty._uomCd
            _containerSizeDescription = origFoodQty._containerSizeDescription
            _directShipInd = origFoodQty._directShipInd
            _cashValueVoucherInd = origFoodQty._cashValueVoucherInd
            _decimalIssuanceCd = origFoodQty._decimalIssuanceCd
        End If

    End Sub

#End Region

End Class
End Namespace
