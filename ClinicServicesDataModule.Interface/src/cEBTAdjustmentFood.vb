' Holds one adjustment-food record: a nullable decimal quantity, nullable EBTA_ID and PCon_ID
' references, first- and last-use dates each kept as offset, as-saved and date-only values, and
' insert audit fields. Category, SubCategory, Ctg_ID and Prod_ID sit under the calculated region
' but are plain stored values that CloneMe does not copy. FormattedQuantity is the text view of
' Quantity. CheckIfSaveNeeded, RemoveUnchanged and CloneMe follow the same pattern as the other
' business objects here, depending only on this object's own flags.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable(), HasSelfValidation()> _
Public Class cEBTAdjustmentFood
    Inherits cWICBusinessObject

#Region "Properties"
#Region "Calculated Properties"
    ''' <summary>
    ''' Nothing in this class computes this value, and a clone leaves it at 0; the same holds for
    ''' SubCategory, with Ctg_ID and Prod_ID left at Guid.Empty.
    ''' </summary>
    Private _category As Integer
    Public Property Category() As Integer
        Get
            Return _category
        End Get
        Set(ByVal value As Integer)
            _category = value
        End Set
    End Property

    Private _subCategory As Integer
    Public Property SubCategory() As Integer
        Get
            Return _subCategory
        End Get
        Set(ByVal value As Integer)
            _subCategory = value
        End Set
    End Property

    Private _ctg_ID As Guid
    Public Property Ctg_ID() As Guid
        Get
            Return _ctg_ID
        End Get
        Set(ByVal value As Guid)
            _ctg_ID = value
        End Set
    End Property

    Private _prod_ID As Guid
    Public Property Prod_ID() As Guid
        Get
            Return _prod_ID
        End Get
        Set(ByVal value As Guid)
            _prod_ID = value
        End Set
    End Property

    Public Property FormattedQuantity() As String
        Get
            ' A Quantity of Nothing yields an empty string rather than a formatted zero.
            Dim quantityString As String = String.Empty
            If Quantity.HasValue Then
                ' The rightmost zero placeholder fixes two decimals, and at least one integer
                ' digit always shows. For example, 5 gives '5.00', 12.3 gives '12.30', and 1234.5
                ' gives '1234.50' with no group separator. Extra decimal places are rounded away.
                quantityString = Quantity.Value.ToString("##0.#0")
            End If
            Return quantityString
        End Get
        Set(ByVal value As String)
            ' Text that IsNumeric rejects, including an empty string, clears Quantity to Nothing
            ' instead of throwing. Accepted text keeps its full precision, which only the getter
            ' rounds.
            If IsNumeric(value) Then
                Quantity = CDec(value)
            Else
                Quantity = Nothing
            End If
        End Set
    End Property
#End Region

    Private _ID As Guid
    Private _EBTA_ID As Nullable(Of Guid)
    Private _PCon_ID As Nullable(Of Guid)
    Private _InsertStfpID As Guid
    Private _FirstUseDt As Nullable(Of DateTimeOffset)
    Private _FirstUseDtAsSaved As Nullable(Of DateTimeOffset)
    Private _FirstUseDtDate As Nullable(Of DateTime)
    Private _LastUseDt As Nullable(Of DateTimeOffset)
    Private _LastUseDtAsSaved As Nullable(Of DateTimeOffset)
    Private _LastUseDtDate As Nullable(Of DateTime)
    ''' <summary>
    ''' Nullable so an unset quantity stays distinct from zero.
    ''' </summary>
    Private _Quantity As Nullable(Of Decimal)
    Private _InsertDt As DateTime

    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property EBTA_ID() As Nullable(Of Guid)
        Get
            Return _EBTA_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _EBTA_ID = value
        End Set
    End Property

    Public Overridable Property PCon_ID() As Nullable(Of Guid)
        Get
            Return _PCon_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _PCon_ID = value
        End Set
    End Property

    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As Guid)
            _InsertStfpID = value
        End Set
    End Property

    Public Overridable Property FirstUseDt() As Nullable(Of DateTimeOffset)
        Get
            Return _FirstUseDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _FirstUseDt = value
        End Set
    End Property

    Public Overridable Property FirstUseDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _FirstUseDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _FirstUseDtAsSaved = value
        End Set
    End Property

    Public Overridable Property FirstUseDtDate() As Nullable(Of DateTime)
        Get
            Return _FirstUseDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _FirstUseDtDate = value
        End Set
    End Property

    Public Overridable Property LastUseDt() As Nullable(Of DateTimeOffset)
        Get
            Return _LastUseDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _LastUseDt = value
        End Set
    End Property

    Public Overridable Property LastUseDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _LastUseDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _LastUseDtAsSaved = value
        End Set
    End Property

    Public Overridable Property LastUseDtDate() As Nullable(Of DateTime)
        Get
            Return _LastUseDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _LastUseDtDate = value
        End Set
    End Property

    Public Overridable Property Quantity() As Nullable(Of Decimal)
        Get
            Return _Quantity
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _Quantity = value
        End Set
    End Property

    Public Overridable Property InsertDt() As DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As DateTime)
            _InsertDt = value
        End Set
    End Property

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Leaves every field at its default, with EBTA_ID, PCon_ID and all dates Nothing; CloneMe
    ''' builds its copy through it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Custome Client Save Functions"
    ''' <summary>
    ''' With no child collections, this and RemoveUnchanged depend only on isNew and isChanged and
    ''' always return opposite answers.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return (isNew OrElse isChanged)
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return (Not (isNew OrElse isChanged))
    End Function

    ''' <summary>
    ''' Copies the twelve fields declared after the calculated region, keeping the same ID.
    ''' Category, SubCategory, Ctg_ID and Prod_ID stay at their defaults in the copy.
    ''' </summary>
    Public Overridable Function CloneMe() As cEBTAdjustmentFood
        Dim newEBTAdjFoodObj As New cEBTAdjustmentFood
        newEBTAdjFoodObj.ID = _ID
        newEBTAdjFoodObj.EBTA_ID = _EBTA_ID
        newEBTAdjFoodObj.PCon_ID = _PCon_ID
        newEBTAdjFoodObj.InsertStfpID = _InsertStfpID
        newEBTAdjFoodObj.FirstUseDt = _FirstUseDt
        newEBTAdjFoodObj.FirstUseDtAsSaved = _FirstUseDtAsSaved
        newEBTAdjFoodObj.FirstUseDtDate = _FirstUseDtDate
        newEBTAdjFoodObj.LastUseDt = _LastUseDt
        newEBTAdjFoodObj.LastUseDtAsSaved = _LastUseDtAsSaved
        newEBTAdjFoodObj.LastUseDtDate = _LastUseDtDate
        newEBTAdjFoodObj.Quantity = _Quantity
        newEBTAdjFoodObj.InsertDt = _InsertDt
        Return newEBTAdjFoodObj
    End Function
#End Region

End Class
