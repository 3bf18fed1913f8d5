Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.GrowthDataController.Interface.BusinessEntities
Imports TALMEBEX.GrowthDataController.Interface.Services

''' <summary>
''' The growth chart points of a loaded family's participants, their percentiles checked against
''' the LMS reference rows of the growth data service, adjusted percentiles and the change between visits.
''' </summary>
Public Class GrowthChartTests

    ''' <summary>
    ''' Anthro records hold pounds and inches, and the reference rows are compared in kilograms and
    ''' centimetres, so every expected percentile converts with these two exact factors first.
    ''' </summary>
    Private Const PoundsToKg As Double = 0.45359237
    Private Const InchesToCm As Double = 2.54

    ''' <summary>
    ''' The percentile of y at x from the reference rows of one chart: L, M and S interpolated between
    ''' the rows around x, z = ((y/M)^L - 1)/(L*S), or ln(y/M)/S for L = 0 (beyond 3 SD extended by the 2-to-3 SD distance),
    ''' then the normal distribution.
    ''' </summary>
    Private Shared Function LmsPercentile(ByVal rows As IEnumerable(Of cGrowthData), ByVal chart As String, ByVal sex As String, ByVal x As Double, ByVal y As Double) As Double
        ' Rows are filtered to one chart and sex and sorted by ChartVariableQt, so FindLastIndex
        ' gives the row at or just below x. The caller must pass an x from the first row's value
        ' up to below the last row's value; otherwise i or i + 1 falls outside the list.
        Dim chartRows = rows.Where(Function(r) r.ChartTypeCd = chart AndAlso r.SexCd = sex).OrderBy(Function(r) r.ChartVariableQt).ToList()
        Dim i As Integer = chartRows.FindLastIndex(Function(r) CDbl(r.ChartVariableQt) <= x)
        Dim low As cGrowthData = chartRows(i), high As cGrowthData = chartRows(i + 1)
        ' t is x's fraction of the way from low to high. For example, rows at 3.5 and 4.5 with x =
        ' 4.0 give t = 0.5, so L, M and S each lie halfway. At x exactly on a row, t = 0 and that
        ' row's values are used.
        Dim t As Double = (x - low.ChartVariableQt) / (high.ChartVariableQt - low.ChartVariableQt)
        Dim l As Double = low.LQt + (high.LQt - low.LQt) * t
        Dim m As Double = low.MQt + (high.MQt - low.MQt) * t
        Dim s As Double = low.SQt + (high.SQt - low.SQt) * t
        ' For y = M both forms give z = 0, which maps to the 50th percentile. The L = 0 branch
        ' avoids dividing by zero in the power form.
        Dim z As Double = If(l = 0, Math.Log(y / m) / s, ((y / m) ^ l - 1) / (l * s))
        ' Only z above +3 is extended; z below -3 is left as computed. sd3 and sd2 are the
        ' measurements at z = 3 and z = 2, from inverting y = M(1 + LSz)^(1/L). For example, sd2 =
        ' 10, sd3 = 12 and y = 13 give z = 3 + 1/2 = 3.5.
        If z > 3 Then
            Dim sd3 As Double = If(l = 0, m * Math.Exp(3 * s), m * (1 + l * s * 3) ^ (1 / l))
            Dim sd2 As Double = If(l = 0, m * Math.Exp(2 * s), m * (1 + l * s * 2) ^ (1 / l))
            z = 3 + (y - sd3) / (sd3 - sd2)
        End If
        ' At z = 3 this is about 99.865, which is why the extension tests require an expected
        ' value above 99.87.
        Return 100 * NormalDistribution(z)
    End Function

    ''' <summary>The standard normal distribution function (Abramowitz and Stegun 7.1.26, error below 1.5E-7).</summary>
    Private Shared Function NormalDistribution(ByVal z As Double) As Double
        ' The polynomial approximates erf only for non-negative arguments, so |z| is used and the
        ' sign is restored on return by symmetry. At z = 0, t = 1 and the five coefficients sum to
        ' about 1, so erf ≈ 0 and the result is 0.5.
        Dim x As Double = Math.Abs(z) / Math.Sqrt(2)
        Dim t As Double = 1 / (1 + 0.3275911 * x)
        Dim erf As Double = 1 - ((((1.061405429 * t - 1.453152027) * t + 1.421413741) * t - 0.284496736) * t + 0.254829592) * t * Math.Exp(-x * x)
        Return If(z >= 0, (1 + erf) / 2, (1 - erf) / 2)
    End Function

    '''<summary>The percentile shown (one decimal) against the one computed from the reference rows.</summary>
    Private Shared Sub AssertPercentile(ByVal expected As Double, ByVal actual As Single?)
        ' The tolerance of 0.06 covers rounding to one decimal (up to 0.05) plus the slack of
        ' Single precision and the erf approximation.
        Assert.True(actual.HasValue)
        Assert.InRange(actual.Value, expected - 0.06, expected + 0.06)
    End Sub

    ''' <summary>
    ''' rootWorkItem is read right after Load, so Load must fill it. The rows are fetched from the
    ''' same service instance that computed the points, so expected and actual values come from
    ''' identical references.
    ''' </summary>
    Private Shared Function ChartedParticipant(ByVal family As Integer, ByVal ffMemberId As Integer, ByRef rows As cGrowthDataReadOnlyList) As cParticipant
        Dim rootWorkItem As WorkItem = Nothing
        Dim participant As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(family, rootWorkItem), ffMemberId)
        Dim growthData As IGrowthDataService = rootWorkItem.Services.Get(Of IGrowthDataService)(True)
        participant.UpdateGrowthChartObjects(growthData)
        rows = growthData.GetGrowthData()
        Return participant
    End Function

    <Fact>
    Public Sub AnInfantsPointsFollowTheInfantReferences()
        Dim rows As cGrowthDataReadOnlyList = Nothing
        Dim sofia As cParticipant = ChartedParticipant(1001, 100102, rows)

        ' The birth measurement gives no weight-for-age point, so all three points come from later
        ' visits.
        Assert.Equal(3, sofia.WeightAges.Count)
        Assert.DoesNotContain(sofia.WeightAges, Function(p) p.Anthro.BirthMeasureIn)
        For Each point As WeightAge In sofia.WeightAges
            Assert.True(point.InfantChart)
            Dim days As Integer = (point.Anthro.CollectedDt.Value.Date - sofia.BirthDtDate.Value).Days
            ' Age is in months of 365/12 days. One day of slack allows either day count. For
            ' example, 61 days allows 60/30.42 ≈ 1.973 up to 61/30.42 ≈ 2.005.
            Assert.InRange(point.Age, (days - 1) / (365 / 12) - 0.0001, days / (365 / 12) + 0.0001)
            AssertPercentile(LmsPercentile(rows, "A", "F", point.Age, point.Anthro.WeightLBS.Value * PoundsToKg), point.Percentile)
        Next
        For Each point As HeightAge In sofia.HeightAges
            AssertPercentile(LmsPercentile(rows, "B", "F", point.Age, point.Anthro.HeightInches.Value * InchesToCm), point.Percentile)
        Next
        For Each point As WeightHeight In sofia.WeightHeights
            AssertPercentile(LmsPercentile(rows, "C", "F", point.Anthro.HeightInches.Value * InchesToCm, point.Anthro.WeightLBS.Value * PoundsToKg), point.Percentile)
        Next
        ' Head circumference points exist for this infant; the child test expects none.
        Assert.Equal(3, sofia.Head2PiRAges.Count)
        For Each point As Head2PiRAge In sofia.Head2PiRAges
            AssertPercentile(LmsPercentile(rows, "D", "F", point.Age, point.Anthro.CircumferenceInches.Value * InchesToCm), point.Percentile)
        Next
    End Sub

    <Fact>
    Public Sub AnInfantsBMIPointsHaveNoPercentile()
        Dim rows As cGrowthDataReadOnlyList = Nothing
        Dim minh As cParticipant = ChartedParticipant(1002, 100202, rows)

        ' An infant still gets BMI points, but they carry no percentile and display "NA".
        Assert.Equal(3, minh.BMIAges.Count)
        Assert.All(minh.BMIAges, Sub(p)
                                     Assert.Null(p.Percentile)
                                     Assert.Equal("NA", p.PercentileValue)
                                 End Sub)
    End Sub

    <Theory>
    <InlineData(1001, 100103, "M")>
    <InlineData(1002, 100203, "F")>
    Public Sub AChildsPointsFollowTheChildReferences(family As Integer, ffMemberId As Integer, sex As String)
        Dim rows As cGrowthDataReadOnlyList = Nothing
        Dim child As cParticipant = ChartedParticipant(family, ffMemberId, rows)

        ' A child's points are checked against a separate set of chart codes, with the sex taken
        ' from the test data.
        Assert.Equal(2, child.WeightAges.Count)
        Assert.Empty(child.Head2PiRAges)
        For Each point As WeightAge In child.WeightAges
            Assert.True(point.ChildChart)
            AssertPercentile(LmsPercentile(rows, "F", sex, point.Age, point.Anthro.WeightLBS.Value * PoundsToKg), point.Percentile)
        Next
        For Each point As HeightAge In child.HeightAges
            AssertPercentile(LmsPercentile(rows, "G", sex, point.Age, point.Anthro.HeightInches.Value * InchesToCm), point.Percentile)
        Next
        For Each point As WeightHeight In child.WeightHeights
            AssertPercentile(LmsPercentile(rows, "E", sex, point.Anthro.HeightInches.Value * InchesToCm, point.Anthro.WeightLBS.Value * PoundsToKg), point.Percentile)
        Next
        Assert.Equal(2, child.BMIAges.Count)
        For Each point As BMIAge In child.BMIAges
            ' The factor 703 turns lb/in² into kg/m². For example, 40 lb at 40 in gives 40 * 703 /
            ' 1600 = 17.575.
            Dim bmi As Double = point.Anthro.WeightLBS.Value * 703 / (point.Anthro.HeightInches.Value ^ 2)
            AssertPercentile(LmsPercentile(rows, "H", sex, point.Age, bmi), point.Percentile)
        Next
    End Sub

    <Fact>
    Public Sub TheChangeIsThePercentileLessThePreviousVisits()
        Dim rows As cGrowthDataReadOnlyList = Nothing
        Dim sofia As cParticipant = ChartedParticipant(1001, 100102, rows)
        ' The points are sorted by date because each change is taken against the preceding visit.
        ' The earliest point has none, hence "NA" and a null change.
        Dim points As List(Of WeightAge) = sofia.WeightAges.OrderBy(Function(p) p.Anthro.CollectedDt).ToList()

        Assert.Equal("NA", points(0).CentileChange)
        Assert.Equal("NA", points(0).AdjustedCentileChange)
        Assert.Null(points(0).PercentileChange)
        For i As Integer = 1 To 2
            ' Decimal.Round with no mode rounds halves to even, so a difference of 12.5 shows as
            ' "12" and 13.5 as "14". For this participant, the adjusted change text is expected to
            ' equal the unadjusted one.
            Dim change As String = Decimal.Round(CDec(points(i).UnadjustedPercentile.Value - points(i - 1).UnadjustedPercentile.Value), 0).ToString()
            Assert.Equal(change, points(i).CentileChange)
            Assert.Equal(change, points(i).AdjustedCentileChange)
            ' The numeric change is compared to three decimal places, unrounded, against the same
            ' difference.
            Assert.Equal(CDbl(points(i).UnadjustedPercentile.Value - points(i - 1).UnadjustedPercentile.Value), CDbl(points(i).PercentileChange.Value), 3)
        Next
    End Sub

    <Fact>
    Public Sub APrematureInfantsAdjustedPercentileUsesTheAgeLessTheWeeksBornEarly()
        Dim rootWorkItem As WorkItem = Nothing
        Dim minh As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1002, rootWorkItem), 100202)
        Dim growthData As IGrowthDataService = rootWorkItem.Services.Get(Of IGrowthDataService)(True)
        ' Gestation is set on the birth measurement before charting, so every point gets an
        ' adjusted age. The digit after the point counts days, as "15 5/7" shows below.
        minh.cAnthroList.First(Function(a) a.BirthMeasureIn).WeeksGestationNr = 33.4D

        minh.UpdateGrowthChartObjects(growthData)

        Dim point As WeightAge = minh.WeightAges.OrderBy(Function(p) p.Anthro.CollectedDt).Last()
        Dim weight As Double = point.Anthro.WeightLBS.Value * PoundsToKg
        ' The expected shift is 45 days. 45 / (365/12) ≈ 1.479 months, checked to within 0.001.
        Assert.InRange(point.AdjustedAge, point.UnadjustedAge - 45 / (365 / 12) - 0.001, point.UnadjustedAge - 45 / (365 / 12) + 0.001)
        AssertPercentile(LmsPercentile(growthData.GetGrowthData(), "A", "M", point.AdjustedAge, weight), point.AdjustedPercentile)
        AssertPercentile(LmsPercentile(growthData.GetGrowthData(), "A", "M", point.UnadjustedAge, weight), point.UnadjustedPercentile)
        ' The same weight at a younger adjusted age ranks higher, here by more than 5 points.
        Assert.True(point.AdjustedPercentile.Value > point.UnadjustedPercentile.Value + 5)
        ' AgeAdjusted is a string, so the test compares against the text "True".
        Assert.Equal("True", minh.AgeAdjusted)
    End Sub

    <Fact>
    Public Sub UpdatingOneMeasurementRefreshesOrRemovesItsPoints()
        Dim rootWorkItem As WorkItem = Nothing
        Dim diego As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1001, rootWorkItem), 100103)
        Dim growthData As IGrowthDataService = rootWorkItem.Services.Get(Of IGrowthDataService)(True)
        diego.UpdateGrowthChartObjects(growthData)
        Dim latest As cAnthro = diego.CurrentAnthro
        ' The point object is kept and rechecked after the update, so the single-measurement
        ' update must refresh existing points in place rather than replace them.
        Dim point As WeightAge = diego.WeightAges.First(Function(p) p.AnthroID = latest.ID)
        Dim before As Single = point.Percentile.Value

        latest.WeightLBS = 35D
        diego.UpdateGrowthChartObjects(latest, growthData)

        AssertPercentile(LmsPercentile(growthData.GetGrowthData(), "F", "M", point.Age, 35 * PoundsToKg), point.Percentile)
        ' A raised weight of 35 lb must give a higher percentile than before.
        Assert.True(point.Percentile.Value > before)

        ' Clearing the weight removes every weight-based point (weight-for-age, weight-for-height
        ' and BMI), but the height-for-age point stays.
        latest.WeightLBS = Nothing
        diego.UpdateGrowthChartObjects(latest, growthData)

        Assert.DoesNotContain(diego.WeightAges, Function(p) p.AnthroID = latest.ID)
        Assert.DoesNotContain(diego.WeightHeights, Function(p) p.AnthroID = latest.ID)
        Assert.DoesNotContain(diego.BMIAges, Function(p) p.AnthroID = latest.ID)
        Assert.Contains(diego.HeightAges, Function(p) p.AnthroID = latest.ID)
    End Sub

    ''' <summary>
    ''' A child's measurement re-dated to before the second birthday moves to the infant chart when
    ''' updated, and its weight is then shown in pounds and ounces as on the infant chart.
    ''' </summary>
    <Fact>
    Public Sub AMeasurementRedatedBeforeTheSecondBirthdayShowsItsWeightInOunces()
        Dim rootWorkItem As WorkItem = Nothing
        Dim mai As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1002, rootWorkItem), 100203)
        Dim growthData As IGrowthDataService = rootWorkItem.Services.Get(Of IGrowthDataService)(True)
        mai.UpdateGrowthChartObjects(growthData)
        ' Mai's earliest measurement starts on the child chart, with its weight shown as "24 -
        ' 1/2".
        Dim first As cAnthro = mai.cAnthroList.OrderBy(Function(a) a.CollectedDt).First()
        Dim point As WeightAge = mai.WeightAges.First(Function(p) p.AnthroID = first.ID)
        Assert.True(point.ChildChart)
        Assert.Equal("24 - 1/2", point.WeightFraction)

        ' Moving the date back one month puts the measurement before the second birthday. The same
        ' point object switches to the infant chart, and half a pound is then shown as 8 ounces.
        first.CollectedDt = first.CollectedDt.Value.AddMonths(-1)
        mai.UpdateGrowthChartObjects(first, growthData)

        Assert.True(point.InfantChart)
        Assert.Equal("24 - 8", point.WeightFraction)
    End Sub

    <Fact>
    Public Sub DeletingOneMeasurementRemovesOnlyItsPoints()
        Dim rows As cGrowthDataReadOnlyList = Nothing
        Dim diego As cParticipant = ChartedParticipant(1001, 100103, rows)
        Dim latest As cAnthro = diego.CurrentAnthro
        ' Points of other measurements are counted before the deletion, so the test can show that
        ' only the deleted measurement's points go.
        Dim others As Integer = diego.WeightAges.Where(Function(p) p.AnthroID <> latest.ID).Count()
        Assert.True(others > 0)

        diego.DeleteGrowthChartObjects(latest)

        Assert.DoesNotContain(diego.WeightAges, Function(p) p.AnthroID = latest.ID)
        Assert.DoesNotContain(diego.HeightAges, Function(p) p.AnthroID = latest.ID)
        Assert.DoesNotContain(diego.WeightHeights, Function(p) p.AnthroID = latest.ID)
        Assert.DoesNotContain(diego.BMIAges, Function(p) p.AnthroID = latest.ID)
        Assert.Equal(others, diego.WeightAges.Count)
    End Sub

    <Fact>
    Public Sub AChangedGestationGivesHeightForAgeTheNewAdjustedAge()
        Dim rootWorkItem As WorkItem = Nothing
        Dim minh As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1002, rootWorkItem), 100202)
        Dim growthData As IGrowthDataService = rootWorkItem.Services.Get(Of IGrowthDataService)(True)
        minh.UpdateGrowthChartObjects(growthData)
        Dim latest As cAnthro = minh.CurrentAnthro
        ' The gestation changes after the first charting. Updating only the latest measurement
        ' must give its height point the same new adjusted age as its weight point.
        minh.cAnthroList.First(Function(a) a.BirthMeasureIn).WeeksGestationNr = 35.2D

        minh.UpdateGrowthChartObjects(latest, growthData)

        Dim height As HeightAge = minh.HeightAges.First(Function(p) p.AnthroID = latest.ID)
        Dim weight As WeightAge = minh.WeightAges.First(Function(p) p.AnthroID = latest.ID)
        Assert.Equal(weight.AdjustedAge, height.AdjustedAge)
        Assert.True(height.AdjustedAge < height.UnadjustedAge)
        AssertPercentile(LmsPercentile(growthData.GetGrowthData(), "B", "M", height.AdjustedAge, height.Anthro.HeightInches.Value * InchesToCm), height.AdjustedPercentile)
    End Sub

    <Theory>
    <InlineData(60.0)>
    <InlineData(20.0)>
    Public Sub AWeightOffTheChartHasNoPercentile(pounds As Decimal)
        Dim rootWorkItem As WorkItem = Nothing
        Dim diego As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1001, rootWorkItem), 100103)
        diego.CurrentAnthro.WeightLBS = pounds

        diego.UpdateGrowthChartObjects(rootWorkItem.Services.Get(Of IGrowthDataService)(True))

        Dim point As WeightAge = diego.WeightAges.First(Function(p) p.AnthroID = diego.CurrentAnthro.ID)
        ' An off-chart weight keeps its point but has a null percentile that displays "NA".
        Assert.Null(point.Percentile)
        Assert.Equal("NA", point.PercentileValue)
    End Sub

    <Fact>
    Public Sub AWeightBeyondThreeDeviationsIsExtendedPastThem()
        Dim rows As cGrowthDataReadOnlyList = Nothing
        Dim rootWorkItem As WorkItem = Nothing
        Dim sofia As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1001, rootWorkItem), 100102)
        ' 24 lb on the infant weight chart lies beyond +3 SD, so both the expected value and the
        ' shown value go through the extension.
        sofia.CurrentAnthro.WeightLBS = 24D

        sofia.UpdateGrowthChartObjects(rootWorkItem.Services.Get(Of IGrowthDataService)(True))

        Dim point As WeightAge = sofia.WeightAges.First(Function(p) p.AnthroID = sofia.CurrentAnthro.ID)
        Dim expected As Double = LmsPercentile(rootWorkItem.Services.Get(Of IGrowthDataService)(True).GetGrowthData(), "A", "F", point.Age, 24 * PoundsToKg)
        Assert.True(expected > 99.87)
        AssertPercentile(expected, point.Percentile)
    End Sub

    ''' <summary>
    ''' Where the reference rows have L = 0, a weight beyond three deviations is extended past them from
    ''' M * e^(S*z), the limit of the power form.
    ''' </summary>
    <Fact>
    Public Sub AWeightBeyondThreeDeviationsOnRowsWithLZeroIsExtendedPastThem()
        Dim rootWorkItem As WorkItem = Nothing
        Dim sofia As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1001, rootWorkItem), 100102)
        Dim growthData As IGrowthDataService = rootWorkItem.Services.Get(Of IGrowthDataService)(True)
        ' Every returned row gets L = 0 before charting. The test relies on later calls to
        ' GetGrowthData returning these same row objects, so the points and the expected value
        ' both use the logarithmic branch.
        For Each row As cGrowthData In growthData.GetGrowthData()
            row.LQt = 0
        Next
        sofia.CurrentAnthro.WeightLBS = 24D

        sofia.UpdateGrowthChartObjects(growthData)

        Dim point As WeightAge = sofia.WeightAges.First(Function(p) p.AnthroID = sofia.CurrentAnthro.ID)
        Dim expected As Double = LmsPercentile(growthData.GetGrowthData(), "A", "F", point.Age, 24 * PoundsToKg)
        Assert.True(expected > 99.87)
        AssertPercentile(expected, point.Percentile)
    End Sub

    <Fact>
    Public Sub APregnantParticipantsWeightGainIsChartedByWeekOfGestation()
        ' Load is called without a work item, since weight-gain weeks need no growth data service.
        Dim linh As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1002), 100201)

        Dim weeks As List(Of WeightGainWeek) = linh.GetWeightGainedWeeks().OrderBy(Function(w) w.WeeksGestation).ToList()

        ' Gestation 15.5 shows as "15 5/7": the digit after the point counts days out of seven.
        Assert.Equal({15.5D, 19.5D}, weeks.Select(Function(w) w.WeeksGestation))
        Assert.Equal({"15 5/7", "19 5/7"}, weeks.Select(Function(w) w.WeeksGestationStr))
        Assert.Equal({5D, 9D}, weeks.Select(Function(w) w.WeightGained))
        ' Each week's measurement links to the preceding one through PrevAnthro, so the second
        ' week's anthro must point at the first week's same object.
        Assert.Same(weeks(0).Anthro, weeks(1).Anthro.PrevAnthro)
    End Sub

End Class
