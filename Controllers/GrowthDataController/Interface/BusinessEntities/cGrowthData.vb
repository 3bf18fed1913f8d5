Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace GrowthDataController.Interface.BusinessEntities

    ''' <summary>
    ''' One growth reference row: the L, M and S values of a chart type and sex at one value of the chart variable
    ''' (age, length or height).
    ''' </summary>
    <Serializable()>
    Public Class cGrowthData
        Inherits cWICBusinessObject
        Public Property ChartTypeCd As String
        Public Property SexCd As String
        Public Property ChartVariableQt As Decimal
        Public Property LQt As Decimal
        Public Property MQt As Decimal
        Public Property SQt As Decimal
    End Class

End Namespace
