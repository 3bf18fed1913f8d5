' Holds one food item's proration state and computes its prorated output quantity. The item
' records its container, total quantity in and out, direct-ship and cash-value-voucher flags, and
' the mixed and split markers plus first FI index that FoodBenefitsProration sets while prorating.
' FisForItem keeps one FIForItem entry per FI, and PopulateProrationFoodItemFI places each entry
' by its sequence number. ProratedQty scales a quantity by the container's percentage for package
' amount 1 or 2. It then rounds to the product's issuance unit.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Namespace Custom
Public Class FoodBenefitsProrationItem

#Region "Member Variables"

    Private _containerID As Guid
    Private _totalQtyIn As Decimal
    Private _totalQtyOut As Decimal
    Private _directShip As Boolean
    Private _cashValueVoucher As Boolean
    Private _mixedFood As Boolean = False
    Private _splitFIs As Boolean = False
    ''' <summary>
    ''' -1 means no FI with a positive quantity in has been seen yet; FoodBenefitsProration sets it
    ''' only while it is still negative, so it ends up at the first such FI's zero-based position.
    ''' </summary>
    Private _firstFIIdx As Integer = -1
    Private _fisForItem As New ClientList(Of FIForItem)
    ''' <summary>
    ''' Copied from the container by FoodBenefitsProration; with no container it uses False, 0.667
    ''' and 0.333.
    ''' </summary>
    Private _ProrateToZeroIn As Boolean
    Private _Prorate2Pct As Decimal
    Private _Prorate1Pct As Decimal
    Private _DecimalIssuanceCode As String

#End Region

#Region "Public Structures"

    ''' <summary>
    ''' Being a structure, any element read from FisForItem is a copy, so changing _qtyOut takes a
    ''' read, an update and a write back of the element, as the proration loops do.
    ''' </summary>
    Public Structure FIForItem
        ''' <summary>
        ''' One-based; the entry is meant to sit at position _fiSeqNumber - 1 in FisForItem.
        ''' </summary>
        Dim _fiSeqNumber As Byte
        Dim _qtyIn As Decimal
        Dim _qtyOut As Decimal
    End Structure

#End Region

#Region "Public Properties"

    Public Property ContainerID() As Guid
        Get
            Return _containerID
        End Get
        Set(ByVal value As Guid)
            _containerID = value
        End Set
    End Property

    Public Property TotalQtyIn() As Decimal
        Get
            Return _totalQtyIn
        End Get
        Set(ByVal value As Decimal)
            _totalQtyIn = value
        End Set
    End Property

    Public Property TotalQtyOut() As Decimal
        Get
            Return _totalQtyOut
        End Get
        Set(ByVal value As Decimal)
            _totalQtyOut = value
        End Set
    End Property

    Public Property DirectShip() As Boolean
        Get
            Return _directShip
        End Get
        Set(ByVal value As Boolean)
            _directShip = value
        End Set
    End Property

    Public Property CashValueVoucher() As Boolean
        Get
            Return _cashValueVoucher
        End Get
        Set(ByVal value As Boolean)
            _cashValueVoucher = value
        End Set
    End Property

    Public Property MixedFood() As Boolean
        Get
            Return _mixedFood
        End Get
        Set(ByVal value As Boolean)
            _mixedFood = value
        End Set
    End Property

    Public Property SplitFIs() As Boolean
        Get
            Return _splitFIs
        End Get
        Set(ByVal value As Boolean)
            _splitFIs = value
        End Set
    End Property

    Public Property FirstFIIndex() As Integer
        Get
            Return _firstFIIdx
        End Get
        Set(ByVal value As Integer)
            _firstFIIdx = value
        End Set
    End Property

    Public Property FisForItem() As ClientList(Of FIForItem)
        Get
            Return _fisForItem
        End Get
        Set(ByVal value As ClientList(Of FIForItem))
            _fisForItem = value
        End Set
    End Property

    Public Property ProrateToZeroIn() As Boolean
        Get
            Return _ProrateToZeroIn
        End Get
        Set(ByVal value As Boolean)
            _ProrateToZeroIn = value
        End Set
    End Property

    Public Property Prorate2Pct() As Decimal
        Get
            Return _Prorate2Pct
        End Get
        Set(ByVal value As Decimal)
            _Prorate2Pct = value
        End Set
    End Property

    Public Property Prorate1Pct() As Decimal
        Get
            Return _Prorate1Pct
        End Get
        Set(ByVal value As Decimal)
            _Prorate1Pct = value
        End Set
    End Property

    Public Property DecimalIssuanceCode() As String
        Get
            Return _DecimalIssuanceCode
        End Get
        Set(ByVal value As String)
            _DecimalIssuanceCode = value
        End Set
    End Property

#End Region

#Region "Public methods"

    Public Function PopulateProrationFoodItemFI(ByVal seq As Byte, ByVal qty As Decimal) As Boolean
        Dim success As Boolean = True
        Dim insertIndex As Integer
        Dim fiQty As FIForItem

        ' Clamping keeps Insert in range when sequence numbers arrive with gaps or out of order,
        ' e.g. seq 3 into an empty list goes to index 0.
        insertIndex = seq - 1
        If insertIndex > Me.FisForItem.Count Then
            insertIndex = Me.FisForItem.Count
        End If
        fiQty = Nothing
        fiQty._fiSeqNumber = seq
        fiQty._qtyIn = qty
        ' Assigning Nothing to a Decimal sets it to 0, so output starts at zero and the mixed-food
        ' loop can add to it.
        fiQty._qtyOut = Nothing
        Me.FisForItem.Insert(insertIndex, fiQty)

        Return success
    End Function

    ''' <summary>
    ''' A cash value voucher keeps its quantity unchanged; otherwise Prorate1Pct applies when pkgAmt
    ''' is 1 and Prorate2Pct for any other value. Example: totQty 3 with Prorate2Pct 0.667 gives
    ''' 2.001, which WHOL rounds to 2.
    ''' </summary>
    Public Function ProratedQty(ByVal totQty As Decimal, ByVal pkgAmt As Short) As Decimal
        Dim tmpDec As Decimal
        Dim tmpDec2 As Decimal
        Dim result As New Decimal

        'see note 8. Prepare Food Benefits Balance->>>steps 4a. Qty Out
        If CashValueVoucher Then
            result = totQty
        Else
            If pkgAmt = 1 Then
                tmpDec2 = totQty * _Prorate1Pct
            Else
                tmpDec2 = totQty * _Prorate2Pct
            End If

            Select Case _DecimalIssuanceCode
                Case "WHOL"   'Prorated Whole Number
                    ' AwayFromZero rounds 2.5 to 3 instead of the default banker's 2.
                    result = Math.Round(tmpDec2, 0, MidpointRounding.AwayFromZero)
                    ' When rounding reaches zero the item still gets one unit unless it may
                    ' prorate to zero. Example: 1 × 0.333 rounds to 0 and becomes 1.
                    If result <= 0 And Not _ProrateToZeroIn Then result = 1   'see note 8. Prepare Food Benefits Balance->>>steps 4b.  use this
                Case "HALF"   'Product is halves and not prorated to zero.   
                    ' Doubling, rounding, then halving snaps to the nearest half, e.g. 1.3 becomes
                    ' 2.6, then 3, then 1.5.
                    tmpDec = Math.Round(tmpDec2 * 2L, 0, MidpointRounding.AwayFromZero)
                    result = tmpDec / 2L
                    If result <= 0 And Not _ProrateToZeroIn Then result = 0.5   'see note 8. Prepare Food Benefits Balance->>>steps 4b->
                    'added a includes ->or  prorate to zero indicator* = N
                Case "QRTR"   'Product is quarters and not prorated to zero.   
                    ' Same method in quarters, e.g. 0.1 becomes 0.4, then 0, then 0, and the next
                    ' line raises that to 0.25.
                    tmpDec = Math.Round(tmpDec2 * 4L, 0, MidpointRounding.AwayFromZero)
                    result = tmpDec / 4L
                    If result <= 0 And Not _ProrateToZeroIn Then result = 0.25
                Case "TENS"   'Product is to be issued in tenths and not prorated to zero.   
                    result = Math.Round(tmpDec2, 1, MidpointRounding.AwayFromZero)
                    If result <= 0 And Not _ProrateToZeroIn Then result = 0.1
                Case "HUND"   'Product is to be issued in hundredths and not prorated to zero.   
                    result = Math.Round(tmpDec2, 2, MidpointRounding.AwayFromZero)
                    If result <= 0 And Not _ProrateToZeroIn Then result = 0.01
                ' Any other code, including an unset one, which compares equal to an empty string
                ' here, is treated as whole numbers.
                Case Else
                    result = Math.Round(tmpDec2, 0, MidpointRounding.AwayFromZero)
                    If result <= 0 And Not _ProrateToZeroIn Then result = 1
            End Select
        End If

        Return result
    End Function

#End Region

End Class
End Namespace
