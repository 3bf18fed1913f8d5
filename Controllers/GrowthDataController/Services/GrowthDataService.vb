Imports System.Globalization
Imports TALMEBEX.GrowthDataController.Interface.BusinessEntities
Imports TALMEBEX.GrowthDataController.Interface.Services

Namespace GrowthDataController.Services

    ''' <summary>
    ''' Serves the growth reference rows of Data\GrowthData.txt (tab-separated: chart type, sex, chart variable,
    ''' L, M, S; lines starting with # are comments). The file is read once.
    ''' </summary>
    Public Class GrowthDataService
        Implements IGrowthDataService

        Private _rows As List(Of cGrowthData)

        ''' <summary>
        ''' Every row, in a new list each call so a caller may filter or clear it; the rows themselves are shared.
        ''' </summary>
        Public Function GetGrowthData() As cGrowthDataReadOnlyList Implements IGrowthDataService.GetGrowthData
            If _rows Is Nothing Then
                _rows = ReadRows()
            End If
            Return New cGrowthDataReadOnlyList(_rows)
        End Function

        Private Shared Function ReadRows() As List(Of cGrowthData)
            Dim rows As New List(Of cGrowthData)
            For Each f() As String In ControllerData.ReadRows(DataFilePath("GrowthData.txt"))
                Dim row As New cGrowthData
                row.ChartTypeCd = f(0)
                row.SexCd = f(1)
                row.ChartVariableQt = Decimal.Parse(f(2), CultureInfo.InvariantCulture)
                row.LQt = Decimal.Parse(f(3), CultureInfo.InvariantCulture)
                row.MQt = Decimal.Parse(f(4), CultureInfo.InvariantCulture)
                row.SQt = Decimal.Parse(f(5), CultureInfo.InvariantCulture)
                rows.Add(row)
            Next
            Return rows
        End Function

    End Class

End Namespace
