' Groups a food package's ID and name with the cFI items that belong to it. The item list starts
' empty with each instance, but unlike the read-only lists in the issuance classes, PackageFIs has
' a setter. A caller can therefore replace the list or set it to Nothing.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace Custom
Public Class FIFoodPkg

#Region "Constructors and Properties"
    Private _packageID As Guid
    Private _packageName As String
    Private _packageFIs As New ClientList(Of cFI)

    Public Sub New()
    End Sub

    Public Sub New(ByVal packageID As Guid, ByVal packageName As String)
        _packageID = packageID
        _packageName = packageName
    End Sub

    Public Property PackageID() As Guid
        Get
            Return _packageID
        End Get
        Set(ByVal Value As Guid)
            _packageID = Value
        End Set
    End Property
    Public Property PackageName() As String
        Get
            Return _packageName
        End Get
        Set(ByVal Value As String)
            _packageName = Value
        End Set
    End Property
    Public Property PackageFIs() As ClientList(Of cFI)
        Get
            Return _packageFIs
        End Get
        Set(ByVal Value As ClientList(Of cFI))
            _packageFIs = Value
        End Set
    End Property
#End Region

End Class
End Namespace
