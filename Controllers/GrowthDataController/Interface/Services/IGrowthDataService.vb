Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.GrowthDataController.Interface.BusinessEntities

Namespace GrowthDataController.Interface.Services

    ''' <summary>
    ''' Growth reference data (LMS values) for the growth charts.
    ''' </summary>
    Public Interface IGrowthDataService
        ''' <summary>
        ''' Every growth reference row of every chart type and sex; callers filter by ChartTypeCd and SexCd.
        ''' </summary>
        Function GetGrowthData() As cGrowthDataReadOnlyList
    End Interface

    ''' <summary>
    ''' The growth reference rows as GetGrowthData gives them.
    ''' </summary>
    <Serializable()>
    Public Class cGrowthDataReadOnlyList
        Inherits ClientList(Of cGrowthData)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal collection As IEnumerable(Of cGrowthData))
            MyBase.New(collection)
        End Sub
    End Class

End Namespace
