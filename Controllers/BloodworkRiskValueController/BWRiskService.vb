Imports System.Globalization
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.BloodworkRiskValueController.Interface.BusinessEntities

Namespace BloodworkRiskValueController.Services

    ''' <summary>
    ''' Lowest normal hemoglobin and hematocrit values, from Data\BloodRiskValues.txt (lines
    ''' "BloodCd TAB AltitudeCd TAB SmokingCd TAB FirstTrimester TAB SecondTrimester TAB
    ''' ThirdTrimester TAB PPUnder15 TAB PPUnder18 TAB PPOver18 TAB InfantUnder1Year TAB
    ''' InfantUnder2Year TAB InfantUnder5Year"; an empty SmokingCd is a non-smoker, "0" under half a pack a day; lines starting
    ''' with # are comments).
    ''' </summary>
    Public Class BWRiskService

        Private Shared _rows As List(Of String())

        ''' <summary>
        ''' The rows of that blood test (HGB or HCT, compared without surrounding spaces and
        ''' regardless of case), for every altitude and smoking code; empty when there is none.
        ''' </summary>
        Public Function GetBWRiskValues(ByVal bloodCode As String) As ClientList(Of cBloodRiskValue)
            Dim values As New ClientList(Of cBloodRiskValue)
            If bloodCode Is Nothing Then Return values
            For Each fields() As String In Rows
                If Not String.Equals(fields(0), bloodCode.Trim, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim value As New cBloodRiskValue
                value.BloodCd = fields(0)
                value.AltitudeCd = fields(1)
                value.SmokingCd = fields(2)
                value.FirstTrimesterLevelNr = Number(fields(3))
                value.SecondTrimesterLevelNr = Number(fields(4))
                value.ThirdTrimesterLevelNr = Number(fields(5))
                value.PPUnder15LevelNr = Number(fields(6))
                value.PPUnder18LevelNr = Number(fields(7))
                value.PPOver18LevelNr = Number(fields(8))
                value.InfantUnder1YearNr = Number(fields(9))
                value.InfantUnder2YearNr = Number(fields(10))
                value.InfantUnder5YearNr = Number(fields(11))
                values.Add(value)
            Next
            Return values
        End Function

        Private Shared Function Number(ByVal field As String) As Decimal
            Return Decimal.Parse(field, CultureInfo.InvariantCulture)
        End Function

        Private Shared ReadOnly Property Rows() As List(Of String())
            Get
                If _rows Is Nothing Then _rows = ReadRows(DataFilePath("BloodRiskValues.txt"))
                Return _rows
            End Get
        End Property

    End Class

End Namespace
