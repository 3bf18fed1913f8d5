' Sorts a participant's BMI age entries by their anthropometric collection date, then links each
' entry to its neighbours' unadjusted and adjusted percentiles. The link to the previous
' measurement is kept only where the earlier entry uses a child chart.
#Region " Imports "

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.GrowthDataController.Interface.BusinessEntities

#End Region

Partial Public Class cParticipant
    Inherits cWICBusinessObject

#Region " cParticipant region "

#Region " BMIAges "

    Private Sub LoadBMIList()
        ' Later steps pair entries by position, so this date order decides which entries count as
        ' previous and next.
        BMIAges.ReplaceRange((From thisBAge In BMIAges _
                                Order By thisBAge.Anthro.CollectedDt))

        Dim currAge As BMIAge = Nothing
        For Each nextAge In BMIAges
            If Not currAge Is Nothing Then
                currAge.NextPercentile = nextAge.UnadjustedPercentile
                currAge.NextAdjustedPercentile = nextAge.AdjustedPercentile
                ' The first entry never gets Prev values and the last never gets Next values.
                ' PrevAnthro is cleared, not left stale, when the earlier entry is not on a child
                ' chart.
                If currAge.ChildChart Then
                    nextAge.PrevAnthro = currAge.Anthro
                Else
                    nextAge.PrevAnthro = Nothing
                End If
                nextAge.PrevPercentile = currAge.UnadjustedPercentile
                nextAge.PrevAdjustedPercentile = currAge.AdjustedPercentile
            End If
            currAge = nextAge
        Next

    End Sub

#End Region

#End Region

End Class
