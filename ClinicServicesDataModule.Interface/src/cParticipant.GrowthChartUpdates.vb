Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Partial Public Class cParticipant
    Inherits cWICBusinessObject

#Region "UPDATEABLE PROPERTIES"

#End Region
#Region "GROWTH ROUTINES - 1st Version - Here to get regenerated growth data when pre-existing participant data is loaded"
    ''' <summary>
    ''' Keeps each growth list in step with one added or changed measurement. It adds an entry when
    ''' a value first appears, refreshes it when the value changes, and removes it when the value is
    ''' cleared.
    ''' </summary>
    Public Sub UpdateGrowthChartObjects(ByVal anthro As cAnthro, growthser As GrowthDataController.Interface.Services.IGrowthDataService)
        ' used when an anthro record is modified OR added with participant already in the Cache or Database
        ' Use the Dictionary to hold references to both Anthro and GrowthData entities
        If BirthDtDate.HasValue And Not String.IsNullOrWhiteSpace(_SexCd) Then
            Dim weeksgest As Decimal = GetWeeksGestationForInfantAndChild() ' Call GetWeeksGestation, which uses Recorded DT and Expected Delivery DT
            ' The growth data is fetched once and shared by every entry built below.
            Dim currGrowthData = growthser.GetGrowthData() ' Retrieve all the growth data
            Dim keyvaluepair As New Hashtable
            ' The Hashtable holds the match criteria for FindFirstInTheList, so only the first
            ' entry carrying this anthro ID is affected.
            keyvaluepair.Add("AnthroID", anthro.ID) ' Much quicker and less coding than looking at each item
            ' Update the data in the WeightAges list
            Dim agedata As WeightAge = WeightAges.FindFirstInTheList(keyvaluepair)
            If agedata IsNot Nothing Then
                ' Has weight been deleted
                If anthro.WeightLBS IsNot Nothing Then
                    agedata.UpdateGrowthData(growthser, anthro, weeksgest)
                Else
                    WeightAges.Remove(agedata)
                End If
            Else
                If anthro.WeightLBS IsNot Nothing Then
                    ' It isn't in the WeightAges List - Check to see if the weight has been entered yet
                    agedata = New WeightAge(currGrowthData, anthro, BirthDtDate.Value, _SexCd, weeksgest) ' Create the parm for the Weight Chart data entry
                    WeightAges.Add(agedata) ' Add the Weight Age record to the list of Weight Ages
                End If
            End If
            ' Update the data in the HeightAges List
            Dim worky As HeightAge = HeightAges.FindFirstInTheList(keyvaluepair)
            If worky IsNot Nothing Then
                ' Has height been deleted
                If anthro.HeightInches IsNot Nothing Then
                    worky.UpdateGrowthData(growthser, anthro, weeksgest)
                Else
                    HeightAges.Remove(worky)
                End If
            Else
                If anthro.HeightInches IsNot Nothing Then
                    ' It isn't in the HeightAges List - Check to see if the height has been entered yet
                    worky = New HeightAge(currGrowthData, anthro, BirthDtDate.Value, _SexCd, weeksgest) ' Create the parm for the Height Chart data entry
                    HeightAges.Add(worky) ' Add the Height Age record to the list of Height Ages
                End If
            End If
            ' Update the data in the WeightHeights List
            Dim worky2 As WeightHeight = WeightHeights.FindFirstInTheList(keyvaluepair)
            ' Weight-for-height needs both values, so clearing either one removes the entry.
            If worky2 IsNot Nothing Then
                ' Has weight or Height been deleted - Have to have BOTH for plot
                If anthro.WeightLBS IsNot Nothing AndAlso anthro.HeightInches IsNot Nothing Then
                    worky2.UpdateGrowthData(growthser, anthro, weeksgest)
                Else
                    WeightHeights.Remove(worky2)
                End If
            Else
                ' A new weight-for-height entry is created only when both weight and height are
                ' present.
                If anthro.WeightLBS IsNot Nothing Then
                    ' It isn't in the WeightHeights List - Check to see if the weight and height have been entered yet
                    If anthro.HeightInches IsNot Nothing Then
                        worky2 = New WeightHeight(currGrowthData, anthro, BirthDtDate.Value, _SexCd, weeksgest) ' Create the parm for the Weight Height Chart data entry
                        WeightHeights.Add(worky2) ' Add the Weight Height record to the list of Weight Heights
                    End If
                End If
            End If
            ' Update data in the Head2PiRAges list
            Dim worky3 As Head2PiRAge = Head2PiRAges.FindFirstInTheList(keyvaluepair)
            If worky3 IsNot Nothing Then
                ' Has Circumference been deleted
                If anthro.CircumferenceInches IsNot Nothing Then
                    worky3.UpdateGrowthData(growthser, anthro, weeksgest)
                Else
                    Head2PiRAges.Remove(worky3)
                End If
            Else
                If anthro.CircumferenceInches IsNot Nothing Then
                    ' It isn't in the Head2PiRAges List - Check to see if the circumference has been entered yet
                    worky3 = New Head2PiRAge(currGrowthData, anthro, BirthDtDate.Value, _SexCd, weeksgest) ' Create the parm for the Head Circumference Chart data entry
                    Head2PiRAges.Add(worky3) ' Add the Head Circumference record to the list of Head2PiRAges
                End If
            End If
            ' Update data in the BMIAges list
            Dim worky4 As BMIAge = BMIAges.FindFirstInTheList(keyvaluepair)
            ' BMI likewise needs both weight and height. Clearing either one removes the entry.
            If worky4 IsNot Nothing Then
                ' Has weight or Height been deleted - Need BOTH for BMI
                If anthro.WeightLBS IsNot Nothing AndAlso anthro.HeightInches IsNot Nothing Then
                    worky4.UpdateGrowthData(growthser, anthro, weeksgest)
                Else
                    BMIAges.Remove(worky4)
                End If
            Else
                If anthro.WeightLBS IsNot Nothing Then
                    ' It isn't in the BMIAges List - Check to see if the weight and height have been entered yet
                    If anthro.HeightInches IsNot Nothing Then
                        worky4 = New BMIAge(currGrowthData, anthro, BirthDtDate.Value, _SexCd, weeksgest) ' Create the parm for the BMI Chart data entry
                        BMIAges.Add(worky4) ' Add the BMI Age record to the list of BMI Ages
                    End If
                End If
            End If
            ' Finally, update the Pct ASPs using the total of weeks of gestation within the object
            PrepareChartData()
        End If
    End Sub
    ''' <summary>
    ''' This overload only refreshes entries that already exist. It never adds or removes one, and
    ''' it does not check the birth date or sex code.
    ''' </summary>
    Public Sub UpdateGrowthChartObjects(ByVal anthro As ClientList(Of cAnthro), growthser As GrowthDataController.Interface.Services.IGrowthDataService)
        ' used when an anthro record is modified OR added with participant already in the Cache or Database
        ' Use the Dictionary to hold references to both Anthro and GrowthData entities
        Dim weeksgest As Decimal = GetWeeksGestationForInfantAndChild() ' Call GetWeeksGestation, which uses Recorded DT and Expected Delivery DT
        Dim currGrowthData = growthser.GetGrowthData() ' Retrieve all the growth data
        For Each thisanth In anthro
            Dim keyvaluepair As New Hashtable
            keyvaluepair.Add("AnthroID", thisanth.ID) ' Much quicker and less coding than looking at each item
            ' Update the data in the WeightAges list
            Dim agedata As WeightAge = WeightAges.FindFirstInTheList(keyvaluepair)
            If agedata IsNot Nothing Then
                agedata.UpdateGrowthData(growthser, thisanth, weeksgest)
            End If
            ' Update the data in the HeightAges List
            Dim worky As HeightAge = HeightAges.FindFirstInTheList(keyvaluepair)
            If worky IsNot Nothing Then
                worky.UpdateGrowthData(growthser, thisanth, weeksgest)
            End If
            ' Update the data in the WeightHeights List
            Dim worky2 As WeightHeight = WeightHeights.FindFirstInTheList(keyvaluepair)
            If worky2 IsNot Nothing Then
                worky2.UpdateGrowthData(growthser, thisanth, weeksgest)
            End If
            ' Update data in the Head2PiRAges list
            Dim worky3 As Head2PiRAge = Head2PiRAges.FindFirstInTheList(keyvaluepair)
            If worky3 IsNot Nothing Then
                worky3.UpdateGrowthData(growthser, thisanth, weeksgest)
            End If
            ' Update data in the BMIAges list
            Dim worky4 As BMIAge = BMIAges.FindFirstInTheList(keyvaluepair)
            If worky4 IsNot Nothing Then
                worky4.UpdateGrowthData(growthser, thisanth, weeksgest)
            End If
        Next
        ' Finally, update the Pct ASPs using the total of weeks of gestation within the object
        PrepareChartData()
    End Sub
    ''' <summary>
    ''' Rebuilds every growth list from the sorted anthro records.
    ''' </summary>
    Public Sub UpdateGrowthChartObjects(growthser As GrowthDataController.Interface.Services.IGrowthDataService)
        ' Clear Out the existing lists of Ages, Heights, Weights, BMI, and biological relationships
        WeightAges.Clear()
        HeightAges.Clear()
        WeightHeights.Clear()
        Head2PiRAges.Clear()
        BMIAges.Clear()
        ' Retrieve all the growth data
        Dim currGrowthData = growthser.GetGrowthData()

        If currGrowthData IsNot Nothing Then
            ' Recreate the Growth objects - Ages, Heights, Weights, BMI(not MomBMI).
            Dim sortedList = SortedAnthroList
            Dim birthANTHRO = sortedList.FirstOrDefault(Function(thisAnthro) thisAnthro.BirthMeasureIn = True)
            sortedList.ForEach(Sub(thisanth)
                                   ' Setting up this data isn't needed for Mom records
                                   If thisanth.ANTHRO_VISIT_TYPCd <> "PG" Then
                                       ' Birth measurements never enter the growth lists.
                                       If thisanth.BirthMeasureIn Then
                                           ' Birth measurements are not added to the growth lists
                                       Else
                                           ' Update the data in the growth lists
                                           CreateGrowthChartObjects(currGrowthData, thisanth, birthANTHRO)
                                       End If
                                   End If
                               End Sub)
            ' Finally, update the Pct ASPs using the total of weeks of gestation within the object
            PrepareChartData()
        End If
    End Sub
    ''' <summary>
    ''' Removes at most one matching entry from each growth list, then regenerates the chart data.
    ''' </summary>
    Public Sub DeleteGrowthChartObjects(ByVal anthro As cAnthro)
        ' used when an anthro record is deleted from Db as part of MODIFY
        ' Use the Dictionary object to locate the appropriate Weight, Height, BMI, BMIAge, Head2PiRAge, WeightHeight entries for the specified Anthro ID
        Dim keyvaluepair As New Hashtable
        keyvaluepair.Add("AnthroID", anthro.ID)   ' I changed ANTHRO "ID" to AnthroID to disassociate it from the main structure ID

        ' Delete the WeightAGes list entry field
        Dim worky As WeightAge = WeightAges.FindFirstInTheList(keyvaluepair)
        If worky IsNot Nothing Then
            WeightAges.Remove(worky)
        End If
        ' Delete the HeightAges
        Dim worky2 As HeightAge = HeightAges.FindFirstInTheList(keyvaluepair)
        If worky2 IsNot Nothing Then
            HeightAges.Remove(worky2)
        End If
        ' Delete the WeightHeights
        Dim worky3 As WeightHeight = WeightHeights.FindFirstInTheList(keyvaluepair)
        If worky3 IsNot Nothing Then
            WeightHeights.Remove(worky3)
        End If
        ' Delete the Head2PiRAges
        Dim worky4 As Head2PiRAge = Head2PiRAges.FindFirstInTheList(keyvaluepair)
        If worky4 IsNot Nothing Then
            Head2PiRAges.Remove(worky4)
        End If
        ' Delete the BMIAges
        Dim worky5 As BMIAge = BMIAges.FindFirstInTheList(keyvaluepair)
        If worky5 IsNot Nothing Then
            BMIAges.Remove(worky5)
        End If
        ' This runs even when nothing was removed.
        PrepareChartData()  ' Regenerate the WeightGainData and the ASPs for chart buildout
    End Sub
#End Region

    ' HH-52
    Public Function GetWeightGainedWeeks(ByVal pregnancy As cPregnancy, ByVal anthroList As ClientList(Of cAnthro)) As ClientList(Of WeightGainWeek)
        ' The result is never Nothing. It is empty when there is no pregnancy, no usable
        ' pre-pregnancy weight or no expected delivery date.
        Dim weightgainedWeeks = New ClientList(Of WeightGainWeek)

        If pregnancy IsNot Nothing Then
            Dim prepregnancyWtLB As Decimal = 0
            If pregnancy.PrepregnancyWtLB.HasValue Then
                prepregnancyWtLB = pregnancy.PrepregnancyWtLB.Value
            End If

            Dim expectedDeliveryDate As Date = Nothing
            If pregnancy.ExpectedDeliveryDt.HasValue Then
                expectedDeliveryDate = pregnancy.ExpectedDeliveryDt.Value.DateTime
            End If

            ' A missing or zero pre-pregnancy weight leaves the list empty, and this is also what
            ' makes PrepregnancyWtLB.Value below always have a value.
            If prepregnancyWtLB > 0 Then
                ' A Date set to Nothing holds Date.MinValue, so this test means "no expected
                ' delivery date was given"; without one nothing is added.
                If Not expectedDeliveryDate.Equals(Nothing) Then
                    Dim thisanthroList As New ClientList(Of cAnthro)
                    For Each thisanthro As cAnthro In anthroList
                        ' Only weighings with both a collected date and a weight are charted.
                        If thisanthro.CollectedDt IsNot Nothing AndAlso thisanthro.WeightLBS IsNot Nothing Then
                            thisanthroList.Add(thisanthro)
                        End If
                    Next

                    ' The ascending CollectedDt order is what makes PrevAnthro and NextAnthro
                    ' point to the chronologically adjacent weighings.
                    thisanthroList.SortList("CollectedDt", System.ComponentModel.ListSortDirection.Ascending) ' HH-112

                    Dim currentThisAnthroList As New ClientList(Of cAnthro)
                    Dim thisanthroIndexMax As Integer = thisanthroList.Count - 1
                    For Each thisanthro As cAnthro In thisanthroList
                        ' Links left from an earlier call are cleared first, so the first record
                        ' has no PrevAnthro and the last has no NextAnthro.
                        thisanthro.PrevAnthro = Nothing
                        thisanthro.NextAnthro = Nothing

                        ' IndexOf returns the first match, so the links assume each record appears
                        ' only once in the list.
                        Dim index As Integer = thisanthroList.IndexOf(thisanthro)
                        If (index > 0) Then thisanthro.PrevAnthro = thisanthroList(index - 1)
                        If (index < thisanthroIndexMax) Then thisanthro.NextAnthro = thisanthroList(index + 1)
                        If (index >= 0) Or (index < thisanthroIndexMax) Then currentThisAnthroList.Add(thisanthro)
                    Next

                    For Each thisanthro As cAnthro In currentThisAnthroList
                        If pregnancy.ActualDeliveryDt.HasValue Then
                            If thisanthro.CollectedDt IsNot Nothing Then
                                ' Weights collected after the actual delivery date are left out of
                                ' the gain chart.
                                If pregnancy.ActualDeliveryDt.Value < thisanthro.CollectedDt.Value Then Continue For
                                ' Gain is measured from the pre-pregnancy weight. For example, 162
                                ' lb collected against 150 lb pre-pregnancy gives 12, and a value
                                ' below that weight gives a negative gain.
                                Dim weight = thisanthro.WeightLBS.Value - prepregnancyWtLB
                                Dim weekGest As Decimal
                                weekGest = ComputeWeeksGestation(thisanthro.CollectedDt.Value.Date, expectedDeliveryDate)
                                ' In VB a Nothing reason code compares equal to String.Empty, so
                                ' the inaccurate flag is True only when a non-empty reason code is
                                ' present.
                                Dim temp As New WeightGainWeek(weekGest, weight, Not (thisanthro.InaccurateWeightRsnCd = String.Empty), thisanthro, pregnancy.PrepregnancyWtLB.Value)
                                weightgainedWeeks.Add(temp)
                            Else
                                If pregnancy.ActualDeliveryDt.Value > thisanthro.CollectedDt.Value Then Continue For
                                Dim weight = thisanthro.WeightLBS.Value - prepregnancyWtLB
                                Dim weekGest As Decimal
                                weekGest = ComputeWeeksGestation(thisanthro.CollectedDt.Value.Date, expectedDeliveryDate)
                                Dim temp As New WeightGainWeek(weekGest, weight, Not (thisanthro.InaccurateWeightRsnCd = String.Empty), thisanthro, pregnancy.PrepregnancyWtLB.Value)
                                weightgainedWeeks.Add(temp)
                            End If
                        Else
                            ' Weeks of gestation are counted from the last menstrual period
                            If Not pregnancy.LastMenstrualPeriod.HasValue Then Continue For

                            ' compute the weight gain from prepregnancy for each anthro
                            Dim weight = thisanthro.WeightLBS.Value - prepregnancyWtLB

                            Dim weekGest As Decimal
                            ' Records without a CollectedDt were filtered out above, so weekGest
                            ' is always set here.
                            If thisanthro.CollectedDt.HasValue Then
                                weekGest = WeeksGestationPregnancy(pregnancy.LastMenstrualPeriod.Value.Date, thisanthro.CollectedDt.Value.Date)
                            End If

                            If pregnancy IsNot Nothing Then
                                Dim temp As New WeightGainWeek(weekGest, weight, Not (thisanthro.InaccurateWeightRsnCd = String.Empty), thisanthro, pregnancy.PrepregnancyWtLB.Value)
                                weightgainedWeeks.Add(temp)
                            Else
                                Dim temp As New WeightGainWeek(weekGest, weight, Not (thisanthro.InaccurateWeightRsnCd = String.Empty), thisanthro, 0)
                                weightgainedWeeks.Add(temp)
                            End If
                        End If
                    Next

                End If
            End If
        End If

        Return weightgainedWeeks
    End Function

    ' HH-52 - Weight gained weeks will be computed in real time.
    Public Function GetWeightGainedWeeks() As ClientList(Of WeightGainWeek)

        ' The result is never Nothing. It is empty when there is no pregnancy, no usable
        ' pre-pregnancy weight or no expected delivery date.
        Dim weightgainedWeeks = New ClientList(Of WeightGainWeek)

        Dim latestPregnancy As cPregnancy = Nothing
        latestPregnancy = Me.LatestPregnancyRecord

        If latestPregnancy IsNot Nothing Then
            Dim prepregnancyWtLB As Decimal = 0
            If latestPregnancy.PrepregnancyWtLB.HasValue Then
                prepregnancyWtLB = latestPregnancy.PrepregnancyWtLB.Value
            End If
            Dim lastMenstrualPeriodDate As Date = Nothing
            If latestPregnancy.LastMenstrualPeriod.HasValue Then
                lastMenstrualPeriodDate = latestPregnancy.LastMenstrualPeriod.Value.DateTime
            End If

            Dim expectedDeliveryDate As Date = Nothing
            If latestPregnancy.ExpectedDeliveryDt.HasValue Then
                expectedDeliveryDate = latestPregnancy.ExpectedDeliveryDt.Value.DateTime
            End If

            ' A missing or zero pre-pregnancy weight leaves the list empty, and this guarantees
            ' PrepregnancyWtLB.Value below always has a value.
            If prepregnancyWtLB > 0 Then
                ' Date.MinValue here means no expected delivery date was recorded.
                If Not expectedDeliveryDate.Equals(Nothing) Then

                    Dim thisanthroList As New ClientList(Of cAnthro)

                    For Each thisanthro As cAnthro In SortedAnthroList
                        If thisanthro.CollectedDt IsNot Nothing Then
                            If thisanthro.WeightLBS IsNot Nothing Then
                                ' The comparison is strict, so a weighing on the LMP date itself
                                ' is excluded. With no LMP the date stays at Date.MinValue, so
                                ' every collected weight passes.
                                If thisanthro.CollectedDt.Value.CompareTo(lastMenstrualPeriodDate) > 0 Then ' HH-56

                                    Dim indexPos As Integer = 0
                                    Dim inserted As Boolean = False
                                    ' Records are placed at the front or the end here, but the
                                    ' sort below sets the final order by CollectedDt.
                                    For Each thisCaseAnthro As cAnthro In cAnthroList
                                        If thisCaseAnthro.CollectedDt.Value.CompareTo(thisanthro.CollectedDt.Value) >= 0 Then
                                            'Case Anthro CollectedDt greater than or equal to this (ADDED) Anthro CollectedDt

                                            'Insert this Anthro ADDED at the front of the list

                                            thisanthroList.Insert(0, thisanthro)
                                            inserted = True
                                            Exit For
                                        End If

                                        indexPos += 1
                                    Next

                                    If Not inserted Then
                                        'This anthro is NOT Inserted, so INSERT to this Anthro record at the END-OF-LIST

                                        thisanthroList.Add(thisanthro)
                                    End If
                                End If
                            End If
                        End If
                    Next

                    ' The ascending CollectedDt order makes the Prev/Next links chronological.
                    thisanthroList.SortList("CollectedDt", System.ComponentModel.ListSortDirection.Ascending) ' HH-112

                    Dim currentThisAnthroList As New ClientList(Of cAnthro)
                    Dim thisanthroIndexMax As Integer = thisanthroList.Count - 1
                    For Each thisanthro As cAnthro In thisanthroList
                        ' Stale links from an earlier call are cleared before the links are set
                        ' again.
                        thisanthro.PrevAnthro = Nothing
                        thisanthro.NextAnthro = Nothing

                        Dim index As Integer = thisanthroList.IndexOf(thisanthro)
                        If (index > 0) Then thisanthro.PrevAnthro = thisanthroList(index - 1)
                        If (index < thisanthroIndexMax) Then thisanthro.NextAnthro = thisanthroList(index + 1)
                        If (index >= 0) Or (index < thisanthroIndexMax) Then currentThisAnthroList.Add(thisanthro)
                    Next


                    For Each thisanthro As cAnthro In currentThisAnthroList
                        If latestPregnancy.ActualDeliveryDt.HasValue Then
                            If thisanthro.CollectedDt IsNot Nothing Then

                                ' Weights collected after the actual delivery date are not
                                ' charted.
                                If latestPregnancy.ActualDeliveryDt.Value < thisanthro.CollectedDt.Value Then Continue For
                                ' For example, 162 lb against a pre-pregnancy weight of 150 lb
                                ' gives a gain of 12.
                                Dim weight = thisanthro.WeightLBS.Value - prepregnancyWtLB
                                Dim weekGest As Decimal
                                weekGest = ComputeWeeksGestation(thisanthro.CollectedDt.Value.Date, expectedDeliveryDate)
                                Dim temp As New WeightGainWeek(weekGest, weight, Not (thisanthro.InaccurateWeightRsnCd = String.Empty), thisanthro, latestPregnancy.PrepregnancyWtLB.Value)
                                weightgainedWeeks.Add(temp)
                            Else
                                If latestPregnancy.ActualDeliveryDt.Value > thisanthro.CollectedDt.Value Then Continue For
                                Dim weight = thisanthro.WeightLBS.Value - prepregnancyWtLB
                                Dim weekGest As Decimal
                                ' This branch measures weeks from RecordedDt, not CollectedDt.
                                weekGest = ComputeWeeksGestation(thisanthro.RecordedDt.Date, expectedDeliveryDate)
                                Dim temp As New WeightGainWeek(weekGest, weight, Not (thisanthro.InaccurateWeightRsnCd = String.Empty), thisanthro, latestPregnancy.PrepregnancyWtLB.Value)
                                weightgainedWeeks.Add(temp)
                            End If
                        Else
                            Dim weight = thisanthro.WeightLBS.Value - prepregnancyWtLB

                            ' When there is no actual delivery date, weeks are counted back from
                            ' the expected delivery date here. The overload that takes a pregnancy
                            ' counts them from the last menstrual period instead.
                            Dim weekGest As Decimal
                            If thisanthro.CollectedDt.HasValue Then
                                ' must use the Collected Date for computations
                                weekGest = ComputeWeeksGestation(thisanthro.CollectedDt.Value.Date, expectedDeliveryDate)
                            End If

                            If latestPregnancy IsNot Nothing Then
                                Dim temp As New WeightGainWeek(weekGest, weight, Not (thisanthro.InaccurateWeightRsnCd = String.Empty), thisanthro, latestPregnancy.PrepregnancyWtLB.Value)
                                weightgainedWeeks.Add(temp)
                            Else
                                Dim temp As New WeightGainWeek(weekGest, weight, Not (thisanthro.InaccurateWeightRsnCd = String.Empty), thisanthro, 0)
                                weightgainedWeeks.Add(temp)
                            End If
                        End If
                    Next

                End If
            End If
        End If

        Return weightgainedWeeks
    End Function

End Class
