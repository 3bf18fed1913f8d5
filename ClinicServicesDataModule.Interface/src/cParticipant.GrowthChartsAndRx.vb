' Extends the participant with growth-chart building and with handling of its Rx entries and
' benefit issuance. Growth data moves in two steps: CreateGrowthChartObjects appends one chart
' entry per available measurement to the WeightAges, HeightAges, WeightHeights, Head2PiRAges and
' BMIAges collections, using a gestation value derived from the first birth measurement in
' cAnthroList; PrepareChartData then prepares those five collections in parallel. Deriving that
' gestation value also sets the participant's AgeAdjusted flags. The Rx methods walk
' cParticipantRXList to build or parse food package datasets, pick an Rx by effective begin date,
' and record which original Rx IDs changed after parsing.
Imports System.ComponentModel
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports System.Linq
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.ClinicServicesDataModule.Interface.CustomExceptionTypes
Imports TALMEBEX.ClinicServicesDataModule.Interface.CustomExceptionTypes.Process
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.GrowthDataController.Interface.BusinessEntities
Imports System.Threading.Tasks


Partial Public Class cParticipant
    Inherits cWICBusinessObject

#Region "Declarations"
#End Region

#Region "Methods"
#Region " Growth Chart Data Generation "
    ''' <summary>
    ''' Returns the WeightHeights entries in ascending CollectedDt order using an insertion sort.
    ''' lastJ remembers where the previously placed item went, which narrows each search. For dates
    ''' 5, 3, 7, 4: 5 gives [5] with lastJ=0. 3 is earlier, so it goes in at 0, giving [3,5]. 7 is
    ''' later than 3 and not before 5, so it is appended, giving [3,5,7] with lastJ=2. 4 is earlier
    ''' than 7; the scan finds 5 at index 1, giving [3,4,5,7].
    ''' </summary>
    Private Function GetSortedcharthtwt() As ClientList(Of WeightHeight)
        Dim sortedWeightHeightslist As New ClientList(Of WeightHeight)
        Dim unsortedWeightHeights As New ClientList(Of WeightHeight)
        Dim lastweightheight As WeightHeight = Nothing
        Dim lastJ As Integer = -1
        For Each weightheight In WeightHeights
            ' The first item is always added without any date check. After that, an item is placed
            ' only when both its own date and the last placed item's date render as non-empty
            ' text. Otherwise it is left out of the result.
            If lastweightheight IsNot Nothing Then
                If weightheight.CollectedDt.ToString <> String.Empty And lastweightheight.CollectedDt.ToString <> String.Empty Then
                    ' CDate parses the stored value, so text that does not convert to a date
                    ' throws here.
                    Dim result As Integer = CDate(weightheight.CollectedDt).CompareTo(CDate(lastweightheight.CollectedDt))
                    If result > 0 Then
                        Dim isadded As Boolean = False
                        ' Items before lastJ are no later than the last placed item, which is
                        ' earlier than this one, so the search can start right after lastJ.
                        For j As Integer = lastJ + 1 To sortedWeightHeightslist.Count - 1
                            Dim result2 As Integer = CDate(weightheight.CollectedDt).CompareTo(CDate(sortedWeightHeightslist(j).CollectedDt))
                            If result2 < 0 Then
                                lastweightheight = weightheight
                                lastJ = j
                                sortedWeightHeightslist.Insert(j, weightheight)
                                isadded = True
                                Exit For
                            End If
                        Next
                        If isadded = False Then
                            lastweightheight = weightheight
                            ' Count is read before Add, so lastJ ends up as the index of the
                            ' appended item.
                            lastJ = sortedWeightHeightslist.Count
                            sortedWeightHeightslist.Add(weightheight)
                        End If
                    Else
                        ' Runs for an earlier or equal date. Only positions before the last placed
                        ' item can hold a strictly later date.
                        Dim isadded As Boolean = False
                        For j As Integer = 0 To lastJ - 1
                            Dim result2 As Integer = CDate(weightheight.CollectedDt).CompareTo(CDate(sortedWeightHeightslist(j).CollectedDt))
                            If result2 < 0 Then
                                lastweightheight = weightheight
                                lastJ = j
                                sortedWeightHeightslist.Insert(j, weightheight)
                                isadded = True
                                Exit For
                            End If
                        Next
                        If isadded = False Then
                            lastweightheight = weightheight
                            ' No earlier slot holds a later date, so the item goes in just before
                            ' the last placed item. Its new index is the current lastJ, so lastJ
                            ' needs no change. An item dated the same as the last placed one lands
                            ' in front of it.
                            sortedWeightHeightslist.Insert(lastJ, weightheight)
                        End If
                    End If
                End If
            Else
                lastweightheight = weightheight
                lastJ = 0
                sortedWeightHeightslist.Add(weightheight)
            End If
        Next
        Return sortedWeightHeightslist
    End Function
    ''' <summary>
    ''' Orders BMIAges by CollectedDt with the same hinted insertion sort used for WeightHeights,
    ''' including dropping items whose dates render as empty text.
    ''' </summary>
    Private Function GetSortedchartBMI() As ClientList(Of BMIAge)
        Dim sortedWeightHeightslist As New ClientList(Of BMIAge)
        Dim unsortedWeightHeights As New ClientList(Of BMIAge)
        Dim lastweightheight As BMIAge = Nothing
        Dim lastJ As Integer = -1
        For Each weightheight In BMIAges
            If lastweightheight IsNot Nothing Then
                If weightheight.CollectedDt.ToString <> String.Empty And lastweightheight.CollectedDt.ToString <> String.Empty Then
                    Dim result As Integer = CDate(weightheight.CollectedDt).CompareTo(CDate(lastweightheight.CollectedDt))
                    If result > 0 Then
                        Dim isadded As Boolean = False
                        For j As Integer = lastJ + 1 To sortedWeightHeightslist.Count - 1
                            Dim result2 As Integer = CDate(weightheight.CollectedDt).CompareTo(CDate(sortedWeightHeightslist(j).CollectedDt))
                            If result2 < 0 Then
                                lastweightheight = weightheight
                                lastJ = j
                                sortedWeightHeightslist.Insert(j, weightheight)
                                isadded = True
                                Exit For
                            End If
                        Next
                        If isadded = False Then
                            lastweightheight = weightheight
                            lastJ = sortedWeightHeightslist.Count
                            sortedWeightHeightslist.Add(weightheight)
                        End If
                    Else
                        Dim isadded As Boolean = False
                        For j As Integer = 0 To lastJ - 1
                            Dim result2 As Integer = CDate(weightheight.CollectedDt).CompareTo(CDate(sortedWeightHeightslist(j).CollectedDt))
                            If result2 < 0 Then
                                lastweightheight = weightheight
                                lastJ = j
                                sortedWeightHeightslist.Insert(j, weightheight)
                                isadded = True
                                Exit For
                            End If
                        Next
                        If isadded = False Then
                            lastweightheight = weightheight
                            sortedWeightHeightslist.Insert(lastJ, weightheight)
                        End If
                    End If
                End If
            Else
                lastweightheight = weightheight
                lastJ = 0
                sortedWeightHeightslist.Add(weightheight)
            End If
        Next
        Return sortedWeightHeightslist
    End Function
    ''' <summary>
    ''' Orders Head2PiRAges by CollectedDt with the same hinted insertion sort and the same rules
    ''' for items whose dates render as empty text.
    ''' </summary>
    Private Function GetSortedchartheadcirc() As ClientList(Of Head2PiRAge)
        Dim sortedWeightHeightslist As New ClientList(Of Head2PiRAge)
        Dim unsortedWeightHeights As New ClientList(Of Head2PiRAge)
        Dim lastweightheight As Head2PiRAge = Nothing
        Dim lastJ As Integer = -1
        For Each weightheight In Head2PiRAges
            If lastweightheight IsNot Nothing Then
                If weightheight.CollectedDt.ToString <> String.Empty And lastweightheight.CollectedDt.ToString <> String.Empty Then
                    Dim result As Integer = CDate(weightheight.CollectedDt).CompareTo(CDate(lastweightheight.CollectedDt))
                    If result > 0 Then
                        Dim isadded As Boolean = False
                        For j As Integer = lastJ + 1 To sortedWeightHeightslist.Count - 1
                            Dim result2 As Integer = CDate(weightheight.CollectedDt).CompareTo(CDate(sortedWeightHeightslist(j).CollectedDt))
                            If result2 < 0 Then
                                lastweightheight = weightheight
                                lastJ = j
                                sortedWeightHeightslist.Insert(j, weightheight)
                                isadded = True
                                Exit For
                            End If
                        Next
                        If isadded = False Then
                            lastweightheight = weightheight
                            lastJ = sortedWeightHeightslist.Count
                            sortedWeightHeightslist.Add(weightheight)
                        End If
                    Else
                        Dim isadded As Boolean = False
                        For j As Integer = 0 To lastJ - 1
                            Dim result2 As Integer = CDate(weightheight.CollectedDt).CompareTo(CDate(sortedWeightHeightslist(j).CollectedDt))
                            If result2 < 0 Then
                                lastweightheight = weightheight
                                lastJ = j
                                sortedWeightHeightslist.Insert(j, weightheight)
                                isadded = True
                                Exit For
                            End If
                        Next
                        If isadded = False Then
                            lastweightheight = weightheight
                            sortedWeightHeightslist.Insert(lastJ, weightheight)
                        End If
                    End If
                End If
            Else
                lastweightheight = weightheight
                lastJ = 0
                sortedWeightHeightslist.Add(weightheight)
            End If
        Next
        Return sortedWeightHeightslist
    End Function

    ''' <summary>
    ''' Adds nothing unless a birth date and a non-blank sex code exist. Every entry built from this
    ''' anthro receives the same gestation value. The kinds of entry depend on which measurements
    ''' are present: weight gives weight-for-age, height gives height-for-age, and circumference
    ''' gives a Head2PiRAge entry. Weight and height together also give weight-for-height and BMI
    ''' entries.
    ''' </summary>
    Public Sub CreateGrowthChartObjects(ByVal growthData As ClientList(Of cGrowthData), ByVal anthro As cAnthro, ByVal birthAnthro As cAnthro)
        If Me.BirthDtDate.HasValue And Not String.IsNullOrWhiteSpace(_SexCd) Then
            ' Computing this value also sets AgeAdjusted and _AdjustedAgeval when the birth
            ' measurement shows an early birth.
            Dim WtGestWks As Decimal = GetWeeksGestationForInfantAndChild()
            If anthro.WeightLBS.HasValue Then
                Dim WeightAge As New WeightAge(growthData, anthro, Me.BirthDtDate.Value, _SexCd, WtGestWks)
                Me.WeightAges.Add(WeightAge)
            End If
            If anthro.HeightInches.HasValue Then
                Dim HeightAge As New HeightAge(growthData, anthro, Me.BirthDtDate.Value, _SexCd, WtGestWks)
                Me.HeightAges.Add(HeightAge)
            End If
            If anthro.WeightLBS.HasValue Then
                If anthro.HeightInches.HasValue Then
                    Dim WeightHeight As New WeightHeight(growthData, anthro, Me.BirthDtDate.Value, _SexCd, WtGestWks)
                    Me.WeightHeights.Add(WeightHeight)
                End If
            End If
            If anthro.CircumferenceInches.HasValue Then
                Dim Head2PiRAge As New Head2PiRAge(growthData, anthro, Me.BirthDtDate.Value, _SexCd, WtGestWks)
                Me.Head2PiRAges.Add(Head2PiRAge)
            End If
            If anthro.WeightLBS.HasValue Then
                If anthro.HeightInches.HasValue Then
                    Dim BMIAge As New BMIAge(growthData, anthro, Me.BirthDtDate.Value, _SexCd, WtGestWks)
                    Me.BMIAges.Add(BMIAge)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each task creates a fresh instance of its chart type and prepares one of this participant's
    ''' five collections. It works on the entries CreateGrowthChartObjects has added so far. WaitAll
    ''' blocks until all five tasks finish.
    ''' </summary>
    Public Sub PrepareChartData()
        Dim lstTasks As New List(Of Task)
        Try
            Dim WeightAgeTask As Task = Task.Factory.StartNew(Sub()
                                                                  Dim WeightAge As New WeightAge()
                                                                  WeightAge.Prepare(Me.WeightAges)
                                                              End Sub)
            lstTasks.Add(WeightAgeTask)
            Dim HeightAgeTask As Task = Task.Factory.StartNew(Sub()
                                                                  Dim HeightAge As New HeightAge()
                                                                  HeightAge.Prepare(Me.HeightAges)
                                                              End Sub)
            lstTasks.Add(HeightAgeTask)
            Dim Head2PiRAgeTask As Task = Task.Factory.StartNew(Sub()
                                                                    Dim Head2PiRAge As New Head2PiRAge()
                                                                    Head2PiRAge.Prepare(Me.Head2PiRAges)
                                                                End Sub)
            lstTasks.Add(Head2PiRAgeTask)
            Dim BMIAgeTask As Task = Task.Factory.StartNew(Sub()
                                                               Dim BMIAge As New BMIAge()
                                                               BMIAge.Prepare(Me.BMIAges)
                                                           End Sub)
            lstTasks.Add(BMIAgeTask)
            Dim WeightHeightTask As Task = Task.Factory.StartNew(Sub()
                                                                     Dim WeightHeight As New WeightHeight()
                                                                     WeightHeight.Prepare(Me.WeightHeights)
                                                                 End Sub)
            lstTasks.Add(WeightHeightTask)
            Task.WaitAll(lstTasks.ToArray())
        Catch ae As AggregateException
            Dim aet As AggregateException = ae
            Throw aet.Flatten()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first anthro flagged BirthMeasureIn, which may be Nothing, and passes it to the
    ''' three-argument overload. That overload then checks the same birth date and sex precondition
    ''' again.
    ''' </summary>
    Public Sub CreateGrowthChartObjects(ByVal growthData As ClientList(Of cGrowthData), ByVal anthro As cAnthro)
        If Me.BirthDtDate.HasValue And Not String.IsNullOrWhiteSpace(_SexCd) Then
            Dim birthAnthro As cAnthro = Me.cAnthroList.FirstOrDefault(Function(thisAnthro) thisAnthro.BirthMeasureIn)
            CreateGrowthChartObjects(growthData, anthro, birthAnthro)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Processes each Rx in list order. An Rx keeps any FoodRuleService it already has; only a
    ''' missing one falls back to the participant's service. After the datasets are built, the Rx's
    ''' DataSetChanged value is stored in OriginalValues under "DataSetChanged".
    ''' </summary>
    Public Sub CreateRxFoodPackage(ByRef FIFoodItemList As ClientList(Of cFIFoodItem), ByVal categories As ClientList(Of FoodRuleController.Interface.BusinessEntities.cFoodCategoryReadOnly))
        For Each rx As cParticipantRX In cParticipantRXList
            If rx.FoodRuleService Is Nothing Then
                rx.FoodRuleService = _foodRuleService
            End If
            rx.Categories = categories
            rx.CreateRXFoodPackageDataSets(FIFoodItemList)
            rx.OriginalValues.Add("DataSetChanged", rx.DataSetChanged)
        Next
    End Sub

    ''' <summary>
    ''' Picks the Rx with the latest effective begin date that falls on or before asOfDate,
    ''' comparing dates only. When two share that date, the later InsertDt wins. For example, if Rx
    ''' entries begin on days 1, 10 and 20 of a month and asOfDate is day 15, the day-10 entry is
    ''' returned. The result is Nothing when every Rx begins after asOfDate.
    ''' </summary>
    Public Function GetLatestParticipantRx(ByVal asOfDate As Date) As cParticipantRX
        Dim latestRx As cParticipantRX = Nothing
        For Each rx In cParticipantRXList
            If rx.EffectiveBegDt.Date <= asOfDate.Date Then
                If latestRx Is Nothing Then
                    latestRx = rx
                ElseIf rx.EffectiveBegDt.Date > latestRx.EffectiveBegDt.Date Then
                    latestRx = rx
                ElseIf rx.EffectiveBegDt.Date = latestRx.EffectiveBegDt.Date AndAlso rx.InsertDt > latestRx.InsertDt Then
                    latestRx = rx
                End If
            End If
        Next

        Return latestRx
    End Function
    ''' <summary>
    ''' This method gets the first RX occurance which matches the startDate date parameter.
    ''' </summary>
    Public Function GetParticipantRx(ByVal startDate As Date) As cParticipantRX
        ' Compares date parts only and skips entries flagged DuplicateIn. The result is Nothing
        ' when nothing matches.
        For Each RXList In cParticipantRXList
            If RXList.EffectiveBegDt.Date = startDate.Date AndAlso Not RXList.DuplicateIn Then
                Return RXList
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Sorts a copy so that cParticipantRXList keeps its own order. Among Rx entries that begin
    ''' before startDate, returns one with the latest effective begin date. Because of the
    ''' descending sort, the first qualifying entry is kept, and on equal dates the one the sort
    ''' places first wins.
    ''' </summary>
    Public Function GetPreviousRxMarkedNoUpdate(ByVal startDate As Date) As cParticipantRX
        Dim previousRX As cParticipantRX = Nothing
        Dim sortedRxList As New ClientList(Of cParticipantRX)
        sortedRxList.AddRange(cParticipantRXList)
        sortedRxList.SortList("EffectiveBegDt", ListSortDirection.Descending)
        For Each thisRx As cParticipantRX In sortedRxList
            ' Compares full date and time values against startDate, unlike the date-only
            ' comparisons elsewhere. An Rx beginning earlier on the same day as startDate still
            ' counts as previous.
            If thisRx.EffectiveBegDt.DateTime < startDate Then
                If previousRX Is Nothing Then
                    previousRX = thisRx
                Else
                    If thisRx.EffectiveBegDt.Date > previousRX.EffectiveBegDt.Date Then
                        previousRX = thisRx
                    End If
                End If
            End If
        Next
        Return previousRX
    End Function

    ''' <summary>
    ''' Answers whether an FI (when isFI is true) or an EBT issuance (otherwise) was first used in
    ''' the same calendar month and year as startDate. It returns False when the current FI, or the
    ''' first EBT issuance, was created today. It also returns False when no such record exists.
    ''' </summary>
    Public Function HasReceivedBenefits(ByVal startDate As Date, ByVal endDate As Date, ByVal isFI As Boolean, ByVal includeVoid As Boolean) As Boolean
        Dim wasIssued As Boolean = False
        If isFI Then
            If CurrentFI IsNot Nothing Then
                'is new FI the same as the FI from the condtion try to verify changes to current fi
                If CurrentFI.CreateDt.Value.Date <> DateTime.Now.Date Then
                    For Each fi In cFIList
                        ' Only the month and year of first use are compared, so any day within
                        ' startDate's month counts.
                        If fi.FirstUseDtDate.Value.Month = startDate.Month Then
                            If fi.FirstUseDtDate.Value.Year = startDate.Year Then
                                wasIssued = True
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        Else
            ' Only the first issuance in the list decides whether the search runs at all. The
            ' search itself then scans every issuance.
            Dim EBT As cParticipantEBTIssuance = cParticipantEBTIssuanceList.FirstOrDefault
            If EBT IsNot Nothing Then
                'is new ebt the same as the ebt from the condtion try to verify changes to current ebt
                If EBT.CreateDt.Value.Date <> DateTime.Now.Date Then
                    For Each piebt In cParticipantEBTIssuanceList
                        If piebt.FirstUseDtDate.Value.Month = startDate.Month Then
                            If piebt.FirstUseDtDate.Value.Year = startDate.Year Then
                                wasIssued = True
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        End If

        Return wasIssued
    End Function

    ''' <summary>
    ''' Parsing runs before the comparisons, so each ID is checked against its state after parsing.
    ''' When an original value stored in OriginalValues differs from the current ID, it is copied
    ''' into the matching Original property.
    ''' </summary>
    Public Sub ParseRxFoodPackage(ByVal entity As cBenefitFamilyDatasetEntity)
        For Each rx As cParticipantRX In cParticipantRXList
            rx.ParseRXFoodPackageDataset(entity)
            ' Unlike SRx1 and SRX2, a missing SRx_ID entry is not skipped. It is read as a default
            ' Guid and still compared with the current ID.
            Dim originalSRx_IDValue As Guid = CType(If(rx.OriginalValues.Item("SRx_ID") Is Nothing, CType(Nothing, Guid), CType(rx.OriginalValues.Item("SRx_ID"), Guid)), Guid)
            If Not originalSRx_IDValue.Equals(rx.SRx_ID) Then
                rx.OriginalSRx_ID = originalSRx_IDValue
            End If
            ' For SRx1 and SRX2, an original value is recorded only when it is present, non-empty
            ' and different from the current ID.
            Dim originalSRx1_IDValue As Guid? = CType(rx.OriginalValues.Item("SRx1_ID"), Guid?)
            If originalSRx1_IDValue.HasValue Then
                If Not originalSRx1_IDValue.Value.Equals(Guid.Empty) Then
                    If Not originalSRx1_IDValue.Value.Equals(rx.SRx1_ID) Then
                        rx.OriginalSRx1_ID = originalSRx1_IDValue.Value
                    End If
                End If
            End If
            Dim originalSRX2_IDValue As Guid? = CType(rx.OriginalValues.Item("SRX2_ID"), Guid?)
            If originalSRX2_IDValue.HasValue Then
                If Not originalSRX2_IDValue.Value.Equals(Guid.Empty) Then
                    If Not originalSRX2_IDValue.Value.Equals(rx.SRX2_ID) Then
                        rx.OriginalSRX2_ID = originalSRX2_IDValue.Value
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each Rx in turn, default product containers are deleted before duplication container
    ''' numbers are assigned.
    ''' </summary>
    Public Sub AssignDuplicationContainerNr()
        For Each rx As cParticipantRX In cParticipantRXList
            rx.DeleteDefaultParticipantRxProdContainers()
            rx.AssignDuplicationContainerNr()
        Next
    End Sub

    ''' <summary>
    ''' Sets FIIssuanceCd to "N" as soon as any Rx has NoFoodBenefits. If none does, FIIssuanceCd is
    ''' left as it was rather than reset.
    ''' </summary>
    Public Sub CheckAndUpdateNoFoodBenefits()
        Dim noFoodBenefit As Boolean = False
        For Each rx As cParticipantRX In Me.cParticipantRXList
            If rx.NoFoodBenefits Then
                noFoodBenefit = True
                Exit For
            End If
        Next
        If noFoodBenefit Then
            Me.FIIssuanceCd = "N"
        End If
    End Sub

    ''' <summary>
    ''' Gestation values are in weeks.days form, where the digit after the point counts days. A
    ''' birth measurement under 37 weeks is turned into how far short of 280 days the birth fell.
    ''' The return value is 0 when there is no birth measurement or no positive gestation value, and
    ''' the age flags are then left untouched.
    ''' </summary>
    Public Function GetWeeksGestationForInfantAndChild() As Decimal
        Dim weeksGestNr As Decimal = Nothing
        Dim newBirthAnthro As cAnthro = Me.cAnthroList.FirstOrDefault(Function(thisAnthro) thisAnthro.BirthMeasureIn)
        If newBirthAnthro IsNot Nothing Then
            weeksGestNr = Nothing
            ' A diagnosed gestation value takes precedence over the recorded one.
            If newBirthAnthro.DiagnosedWeeksGestationNr IsNot Nothing Then
                weeksGestNr = newBirthAnthro.DiagnosedWeeksGestationNr
            Else
                If newBirthAnthro.WeeksGestationNr IsNot Nothing Then
                    weeksGestNr = newBirthAnthro.WeeksGestationNr
                End If
            End If
            If weeksGestNr > 0 Then
                If weeksGestNr < 37 Then
                    Dim daysgest As Integer = Me.ConvertWeeksGestToDays(weeksGestNr)
                    ' For example, 34.2 becomes 34*7+2 = 240 days. 280-240 = 40 days, which is
                    ' returned as 5.5, meaning 5 weeks and 5 days.
                    weeksGestNr = Me.ConvertDaysGestToWeeks(280 - daysgest)
                    ' The age is flagged as adjusted only for participants younger than 24 months.
                    If (Me.AgeInMonths < 24) Then
                        Me.AgeAdjusted = "True"
                        Me._AdjustedAgeval = True
                    Else
                        Me.AgeAdjusted = "False"
                        Me._AdjustedAgeval = False
                    End If
                Else
                    ' At 37 weeks or more, no adjustment applies, so 0 is returned and the flags
                    ' are cleared.
                    weeksGestNr = Nothing
                    Me.AgeAdjusted = "False"
                    Me._AdjustedAgeval = False
                End If
            End If
        End If
        Return weeksGestNr
    End Function

    ''' <summary>
    ''' Reads weeks.days notation: whole weeks times seven, plus the first decimal digit as days.
    ''' For example, 36.4 gives 252+4 = 256.
    ''' </summary>
    Public Function ConvertWeeksGestToDays(ByVal weeksGest As Decimal) As Integer
        Dim daysGest As Integer
        daysGest = Math.Truncate(weeksGest) * 7 + ((weeksGest Mod 1) * 10)
        Return daysGest
    End Function

    ''' <summary>
    ''' Reverses ConvertWeeksGestToDays: whole weeks come from integer division, and the leftover
    ''' days go after the decimal point. For example, 256 days gives 36 with 4 left over, which is
    ''' 36.4.
    ''' </summary>
    Public Function ConvertDaysGestToWeeks(ByVal daysGest As Integer) As Decimal
        Dim weeksGest As Decimal = CDec(daysGest \ 7)
        Dim remainingdays As Decimal = ((daysGest Mod 7) * 0.1D)
        Dim decDaysGest As Decimal = weeksGest + remainingdays
        Return decDaysGest
    End Function


#End Region
End Class
