' Adds a constructor that seeds a new supply for a given BP_ID, a CategoryId property, and
' self-validation that requires both a category and an item.
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

<HasSelfValidation()> _
Partial Public Class cBFSupply
    Inherits cWICBusinessObject

#Region "Constructor"
    Public Sub New(ByVal isNew As Boolean, ByVal breastpumpid As Guid)
        MyBase.New()
        ' With isNew False the breastpumpid argument is not used and all fields keep their
        ' defaults.
        If isNew Then
            _ID = Guid.NewGuid()
            _NSIT_ID = Nothing
            _BP_ID = breastpumpid
            _InsertDt = DateTime.UtcNow()
            _InsertStfpID = Guid.NewGuid()
        End If
    End Sub

#End Region

#Region "Properties"

    Private _categoryid As Guid
    Public Property CategoryId() As Guid
        Get
            Return _categoryid
        End Get
        Set(value As Guid)
            _categoryid = value
        End Set
    End Property
#End Region
    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)
        ' _categoryid is a Guid, so this check comes down to Guid.Empty, its default; each failed
        ' check adds one WICValidationResult naming its field.
        If _categoryid.Equals(Guid.Empty) OrElse (String.IsNullOrEmpty(_categoryid.ToString())) Then
            Dim lstFields As New Generic.List(Of String)
            lstFields.Add("Category")
            results.AddResult(New WICValidationResult(lstFields, "9001", Me, "Category", Nothing, Nothing))
        End If
        ' Nullable Equals is False when no value is held, but ToString then returns an empty
        ' string, so both Nothing and Guid.Empty add the Item result.
        If _NSIT_ID.Equals(Guid.Empty) OrElse (String.IsNullOrEmpty(_NSIT_ID.ToString())) Then
            Dim lstFields As New Generic.List(Of String)
            lstFields.Add("Item")
            results.AddResult(New WICValidationResult(lstFields, "9001", Me, "Item", Nothing, Nothing))
        End If
    End Sub
End Class
