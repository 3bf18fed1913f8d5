' Turns one anthropometric record into a growth-chart percentile, and serves as the shared base
' for chart points. Each instance holds the record, birth date, sex and gestation value, and
' compares the record's measurement with the infant or child reference table that a subclass
' loads. Subclasses supply the X and Y values, axis limits, age rule and data loading. The base
' turns those into LMS z-scores, a normal-probability percentile and display strings. Setting
' WeekGestation or calling UpdateGrowthData recomputes age before reloading chart data. Prepare
' links points in date order so the change columns can compare each point with the one before it.
Imports TALMEBEX.GrowthDataController.Interface.BusinessEntities
Imports TALMEBEX.GrowthDataController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services

Namespace Custom

  <Serializable()>
  Public MustInherit Class ChartType

#Region "Declarations"
    'this class will store charting data for all three types of charts, so the properties important to more than one of these chart types will be defined here
    '  and the properties and functions defined separately for each of the specific child classes that inherit from this one
    '  the specific child class(es) will deal with the individual specifics of this chart
    Protected _anthropometric As cAnthro
    ''' <summary>
    ''' Read by CalculateAge, which counts a 29 February birth date from 28 February.
    ''' </summary>
    Protected _birthDate As Date
    ''' <summary>
    ''' Read by CalculateAge: the whole part counts as weeks of 7 days and the fractional part times
    ''' 10 as extra days, subtracted only while the age is 24 months or less.
    ''' </summary>
    Protected _weeksGestation As Decimal
    Protected _sex As String
    ''' <summary>
    ''' _infantChart and _childChart choose the growth list CalculatePercentile searches; infant
    ''' wins if both are set, and with neither set every percentile is Nothing.
    ''' </summary>
    Protected _infantChart As Boolean
    Protected _childChart As Boolean
    Protected _age As Decimal
    ''' <summary>
    ''' CalculateAge writes both; they are equal above 24 months and differ by the gestation offset
    ''' at or below it.
    ''' </summary>
    Protected _adjustedAge As Decimal
    Protected _unadjustedAge As Decimal
    Protected _infantGrowthData As ClientList(Of cGrowthData)
    Protected _childGrowthData As ClientList(Of cGrowthData)
    ''' <summary>
    ''' Reset by every CalculatePercentile call, then one is set when the first two lookup rows
    ''' share the same ChartVariableQt and xVal lies above or below that value.
    ''' </summary>
    Protected _isLow As Boolean
    Protected _isHigh As Boolean
    ''' <summary>
    ''' Neighbour percentiles filled by Prepare; the base class reads only the Prev values, in the
    ''' change columns.
    ''' </summary>
    Protected _nextpercentile As Single?
    Protected _prevpercentile As Single?
    Protected _nextAdjustedPercentile As Single?
    Protected _prevAdjustedPercentile As Single?
    Protected _nextAnthro As cAnthro
    ''' <summary>
    ''' _prevAnthro must be non-Nothing for either change column to produce a number; Prepare does
    ''' not set it.
    ''' </summary>
    Protected _prevAnthro As cAnthro
    ''' <summary>
    ''' True for the earliest point after Prepare; such a point always shows NA for changes.
    ''' </summary>
    Protected _firstWithinList As Boolean = False


#End Region

#Region "Declarations MustOverride"

    'each of these functions will contain chart specific logic
    ' readonly
    Protected MustOverride ReadOnly Property YValue As Decimal
    Protected MustOverride ReadOnly Property XValue As Decimal
    Protected MustOverride ReadOnly Property AdjustedXValue As Decimal
    Protected MustOverride ReadOnly Property UnadjustedXValue As Decimal
    Protected MustOverride ReadOnly Property XFactor As Decimal
    Protected MustOverride ReadOnly Property YFactor As Decimal
    Protected MustOverride ReadOnly Property Axis As Tuple(Of Decimal, Decimal, Decimal, Decimal)
    Public MustOverride ReadOnly Property InaccurateMeasurement As Boolean
    Protected MustOverride Function GetAge() As Decimal
    Protected MustOverride Sub GetChartData()
    Protected MustOverride Sub GetChartData(ByVal growthser As IGrowthDataService, anthroRecord As cAnthro)

#End Region

#Region "Declarations Properties"

    Public Property FirstWithinList As Boolean
      Get
        Return _firstWithinList
      End Get
      Set(ByVal value As Boolean)
        _firstWithinList = value
      End Set
    End Property

    Public ReadOnly Property IsLow As Boolean
      Get
        Return Me._isLow
      End Get
    End Property

    Public ReadOnly Property IsHigh As Boolean
      Get
        Return Me._isHigh
      End Get
    End Property

    Public ReadOnly Property InfantChart As Boolean
      Get
        Return Me._infantChart
      End Get
    End Property

    Public ReadOnly Property ChildChart As Boolean
      Get
        Return Me._childChart
      End Get
    End Property

    Public ReadOnly Property AnthroID As Guid
      Get
        Return Me._anthropometric.ID
      End Get
    End Property

    Public ReadOnly Property Anthro As cAnthro
      Get
        Return _anthropometric
      End Get
    End Property

    Public ReadOnly Property Age As Single
      Get
        Return _age
      End Get
    End Property

    Public ReadOnly Property AdjustedAge As Single
      Get
        Return _adjustedAge
      End Get
    End Property

    Public ReadOnly Property UnadjustedAge As Single
      Get
        Return _unadjustedAge
      End Get
    End Property

    Public ReadOnly Property DisplayAtAge As String
      Get
        Return _anthropometric.DisplayAtAge
      End Get
    End Property

    Public ReadOnly Property AtAge As String
      Get
        Return _anthropometric.AtAge
      End Get
    End Property

    Public ReadOnly Property AtAAge As String
      Get
        Return _anthropometric.AtAAge
      End Get
    End Property

    Public WriteOnly Property WeekGestation As Decimal
      Set(ByVal value As Decimal)
        ' Stored before GetAge runs so any age computed from _weeksGestation, as CalculateAge
        ' does, sees the new value.
        Me._weeksGestation = value
        Me._age = GetAge()
        GetChartData()
      End Set
    End Property

    Public ReadOnly Property CollectedDt As String
      Get
        Dim collectedDate As String = String.Empty
        ' Empty string when there is no collected date; the "/" in the format is replaced by the
        ' current culture's date separator.
        If _anthropometric.CollectedDt.HasValue Then collectedDate = _anthropometric.CollectedDt.Value.ToString("MM/dd/yyyy")
        Return collectedDate
      End Get
    End Property

    Public Property NextPercentile As Single?
      Get
        Return _nextpercentile
      End Get
      Set(ByVal value As Single?)
        _nextpercentile = value
      End Set
    End Property

    Public Property PrevPercentile As Single?
      Get
        Return _prevpercentile
      End Get
      Set(ByVal value As Single?)
        _prevpercentile = value
      End Set
    End Property

    Public Property PrevAdjustedPercentile As Single?
      Get
        Return _prevAdjustedPercentile
      End Get
      Set(ByVal value As Single?)
        _prevAdjustedPercentile = value
      End Set
    End Property


    Public Property NextAdjustedPercentile As Single?
      Get
        Return _nextAdjustedPercentile
      End Get
      Set(ByVal value As Single?)
        _nextAdjustedPercentile = value
      End Set
    End Property


    ''' <summary>
    ''' Rounds to one decimal with Decimal.Round, e.g. 47.68 becomes 47.7, and is Nothing when no
    ''' percentile can be computed; assigning to the property name sets the getter's return value.
    ''' </summary>
    Public ReadOnly Property Percentile As Single?
      Get
        Dim p As Decimal? = Nothing
        Dim prct As Single? = CalculatePercentile(XValue)
        If prct.HasValue Then
          p = prct
          p = Decimal.Round(p.Value, 1)
        End If
        If Not p.HasValue Then Return Nothing
        Percentile = Convert.ToSingle(p.GetValueOrDefault())
      End Get
    End Property

    Public ReadOnly Property AdjustedPercentile As Single?
      Get
        Return CalculatePercentile(AdjustedXValue)
      End Get
    End Property

    Public ReadOnly Property UnadjustedPercentile As Single?
      Get
        Return CalculatePercentile(UnadjustedXValue)
      End Get
    End Property

    ''' <summary>
    ''' Truncates rather than rounds and returns a Decimal?, so 47.68 becomes 47.6.
    ''' </summary>
    Public ReadOnly Property UnadjustedPercentileString As Decimal?
      Get
        Dim un As Decimal? = Nothing
        Dim pct As Single? = CalculatePercentile(UnadjustedXValue)
        If pct.HasValue Then un = Math.Truncate(CDec(pct.Value) * 10) / 10
        Return un
      End Get
    End Property

    Public ReadOnly Property PercentileChange As Single?
      Get
        Return CalculatePercentileChange(XValue)
      End Get
    End Property

#End Region

#Region "Functions"

    ''' <summary>
    ''' Each read of UnadjustedPercentile reruns CalculatePercentile and resets IsHigh/IsLow; the
    ''' result is NA when there is no value or it is negative, else rounded to one decimal without a
    ''' fixed format, so 50 shows as "50".
    ''' </summary>
    Public ReadOnly Property PercentileValue() As String
      Get
        Dim val As String = "NA"
        If UnadjustedPercentile.HasValue Then
          If UnadjustedPercentile.Value >= 0 Then val = Decimal.Round(CDec(UnadjustedPercentile.Value), 1).ToString
        End If
        Return val
      End Get
    End Property

    Public ReadOnly Property AdjustedPercentileValue() As String
      Get
        Dim val As String = "NA"
        If AdjustedPercentile.HasValue Then
          ' The "##0.0" format always shows one decimal, so 50 shows as "50.0".
          If AdjustedPercentile.Value >= 0 Then val = Decimal.Round(CDec(AdjustedPercentile.Value), 1).ToString("##0.0")
        End If
        Return val
      End Get
    End Property

    Public ReadOnly Property AdjustedCentileChange As String
      Get
        Return CalculateAdjustedPercentileChange()
      End Get
    End Property

    ''' <summary>
    ''' Approximates the standard normal cumulative probability of |Zscore| as 1 minus the normal
    ''' density times a three-term polynomial in 1/(1 + 0.33267·|z|); z = 0 gives about 0.5.
    ''' </summary>
    Protected Function CalculateProbability(ByVal Zscore As Single) As Single
      Dim cpd As Double = 1 - (1 / Math.Sqrt(2 * 3.14159265)) * Math.Exp(-Math.Pow(Math.Abs(Zscore), 2) / 2) * (0.4361836 * (1 / (1 + 0.33267 * Math.Abs(Zscore))) - 0.1201676 * (1 / (1 + 0.33267 * Math.Abs(Zscore))) ^ 2 + 0.937298 * (1 / (1 + 0.33267 * Math.Abs(Zscore))) ^ 3)
      Dim cpresult As Single = Convert.ToSingle(cpd)
      Return cpresult
    End Function

    ''' <summary>
    ''' Parameters and result are Object, so the operands are converted at run time and X ^ N is
    ''' evaluated late-bound.
    ''' </summary>
    Public Function POWER(ByVal X, ByVal N)
      Return X ^ N
    End Function

    ''' <summary>
    ''' LMS z-score of the measurement weight against median M, coefficient of variation S and power
    ''' L; e.g. L=1, S=0.1, M=10, weight=11 gives (1.1 − 1)/(1·0.1) = 1.0.
    ''' </summary>
    Protected Function CalculateZScore(ByVal lQuantity As Decimal, ByVal sQuantity As Decimal, _
                                       ByVal mQuantity As Decimal, ByVal weight As Decimal) As Single
      Dim z1 As Single
      'test if Lq is zero
      If Convert.ToDouble(lQuantity) <> 0 Then
        z1 = Convert.ToSingle(((weight / mQuantity) ^ lQuantity) - 1) / (lQuantity * sQuantity)
      Else
        ' L = 0 uses the logarithm form, since dividing by L·S would fail.
        z1 = Math.Log(weight / mQuantity) / sQuantity
      End If
      'adjust if out of range
      If z1 < -3 Then
        Dim z2 As Single = mQuantity * Convert.ToSingle(If(lQuantity <> 0, (1 + lQuantity * sQuantity * (-3)) ^ (1 / lQuantity), Math.Exp(sQuantity * (-3))))
        Dim z3 As Single = mQuantity * Convert.ToSingle(If(lQuantity <> 0, (1 + lQuantity * sQuantity * (-2)) ^ (1 / lQuantity), Math.Exp(sQuantity * (-2))))
        z1 = -3 + (weight - z2) / (z3 - z2)
      End If
      ' Above +3 the same linear extension uses the gap between the +3 and +2 SD measurements.
      If z1 > 3 Then
        Dim z2 As Single = mQuantity * Convert.ToSingle(If(lQuantity <> 0, (1 + lQuantity * sQuantity * 3) ^ (1 / lQuantity), Math.Exp(sQuantity * 3)))
        Dim z3 As Single = mQuantity * Convert.ToSingle(If(lQuantity <> 0, (1 + lQuantity * sQuantity * 2) ^ (1 / lQuantity), Math.Exp(sQuantity * 2)))
        z1 = 3 + (weight - z2) / (z2 - z3)
      End If
      Return z1
    End Function

    ''' <summary>
    ''' Scores YValue, not the row's own ChartVariableQt, against the row's LMS values; the result
    ''' is never Nothing.
    ''' </summary>
    Protected Function CalculatePercentile(gdata As cGrowthData) As Single?
      'this function will do the percentile calculation given an LQt, SQt, and MQt
      Dim zresult As Single
      zresult = CalculateZScore(gdata.LQt, gdata.SQt, gdata.MQt, YValue)

      Dim cpresult As Single
      cpresult = CalculateProbability(zresult)

      Dim zpresult As Single
      ' CalculateProbability works on |z|, so a negative z takes the complement; z = −1 gives
      ' about 100 − 84.1 = 15.9.
      If zresult > 0 Then
        zpresult = 100 * cpresult
      Else
        zpresult = 100 - 100 * cpresult
      End If
      Return zpresult
    End Function

    ''' <summary>
    ''' Nothing when no chart flag is set, when xVal or YValue lies outside Axis (Item1–Item2 for X,
    ''' Item3–Item4 for Y), when the lookup returns no rows, or when the first two rows share the
    ''' same ChartVariableQt.
    ''' </summary>
    Protected Function CalculatePercentile(ByVal xVal As Decimal) As Single?
      Dim pct As Single? = Nothing
      Dim list As ClientList(Of cGrowthData) = Nothing
      If _infantChart Then
        list = _infantGrowthData
      ElseIf _childChart Then
        list = _childGrowthData
      End If
      Dim fPercentile As Decimal? = Nothing
      _isHigh = False
      _isLow = False

      If _infantChart Or _childChart Then
        Dim chartAxis As Tuple(Of Decimal, Decimal, Decimal, Decimal) = Axis
        If xVal >= chartAxis.Item1 AndAlso xVal <= chartAxis.Item2 AndAlso YValue >= chartAxis.Item3 AndAlso YValue <= chartAxis.Item4 Then
          ' Only the first two rows of the lookup result are used, and row 0 is the base of the
          ' interpolation.
          Dim filteredList As ClientList(Of cGrowthData) = list.FindClosestInTheList("ChartVariableQt", xVal)

          'if there are no results, we cannot calculate a percentile
          If filteredList.Count > 0 Then
            If filteredList.Count > 1 Then
              'when the list starts with the exact value, we compare it with the next result to see if it is an infilling of a jump in exact values or not
              If filteredList(1).ChartVariableQt = filteredList(0).ChartVariableQt Then
                If filteredList(0).ChartVariableQt < xVal Then
                  _isHigh = True
                End If
                If filteredList(0).ChartVariableQt > xVal Then
                  _isLow = True
                End If
              Else
                'interpolation code
                Dim templ As Decimal = filteredList(0).LQt
                Dim tempm As Decimal = filteredList(0).MQt
                Dim temps As Decimal = filteredList(0).SQt
                Dim templHigh As Decimal = filteredList(1).LQt
                Dim tempmHigh As Decimal = filteredList(1).MQt
                Dim tempsHigh As Decimal = filteredList(1).SQt
                ' Linear interpolation of L, M and S by distance from row 0: rows at 10 and 11
                ' with xVal 10.25 give r1 = 1 and r2 = 0.25, so M = M0 + 0.25·(M1 − M0).
                Dim r1 As Decimal = Math.Abs(filteredList(1).ChartVariableQt - filteredList(0).ChartVariableQt)
                Dim r2 As Decimal = Math.Abs(filteredList(0).ChartVariableQt - xVal)
                templ = templ + (templHigh - templ) * (r2 / r1)
                tempm = tempm + (tempmHigh - tempm) * (r2 / r1)
                temps = temps + (tempsHigh - temps) * (r2 / r1)
                ' A temporary row carries the interpolated values into the row-based overload.
                Dim gdata As New cGrowthData
                gdata.LQt = templ
                gdata.MQt = tempm
                gdata.SQt = temps
                gdata.ChartVariableQt = xVal
                Dim pctValue As Single? = CalculatePercentile(gdata)
                fPercentile = If(pctValue.HasValue, New Decimal(pctValue.GetValueOrDefault()), CType(Nothing, Decimal?))
              End If
            Else
              ' A single row is scored as it is, without interpolation.
              Dim pctValue As Single? = CalculatePercentile(filteredList(0))
              fPercentile = If(pctValue.HasValue, New Decimal(pctValue.GetValueOrDefault()), CType(Nothing, Decimal?))
            End If
          End If
        End If
        If fPercentile.HasValue Then
          pct = Convert.ToSingle(fPercentile)
        End If
      End If
      Return pct
    End Function

    Protected Function CalculatePercentileChange(ByVal xVal As Single) As Single?
      ' Nothing when either the current percentile or _prevpercentile is Nothing, because
      ' arithmetic on nullable values carries Nothing through.
      Return CalculatePercentile(xVal) - _prevpercentile
    End Function


    ''' <summary>
    ''' Whole-number difference between this point's unadjusted percentile and PrevPercentile. It is
    ''' NA without a previous record, on the first point, or when either value is missing or
    ''' negative. Decimal.Round rounds midpoints to even, so 2.5 shows as 2.
    ''' </summary>
    Protected Overridable Function CalcPercentileChange() As String
      Dim val As String = "NA"
      Dim pr As Decimal
      Dim currentPercentile As Single? = UnadjustedPercentile
      If Not Me._anthropometric Is Nothing Then
        If _prevpercentile.HasValue Then
          If _prevpercentile.Value >= 0 Then
            PrevPercentile = _prevpercentile
          End If
        End If
      End If
      If Not _prevAnthro Is Nothing Then
        If Not _firstWithinList Then
          If UnadjustedPercentile.HasValue Then
            If UnadjustedPercentile.Value >= 0 Then
              If PrevPercentile.HasValue Then
                If PrevPercentile.Value >= 0 Then
                  pr = Convert.ToDecimal(UnadjustedPercentile.Value - PrevPercentile.Value)
                  pr = Decimal.Round(pr, 0)
                  val = pr.ToString
                End If
              End If
            End If
          End If
        End If
      End If
      Return val
    End Function

    ''' <summary>
    ''' Same rule as CalcPercentileChange, applied to the adjusted percentiles; e.g. 52.6 against
    ''' 48.9 gives 3.7, which shows as 4.
    ''' </summary>
    Protected Overridable Function CalculateAdjustedPercentileChange() As String
      Dim val As String = "NA"
      Dim pr As Decimal
      Dim apercentile As Single? = AdjustedPercentile
      If Not _prevAnthro Is Nothing Then
        If Not _firstWithinList Then
          If AdjustedPercentile.HasValue Then
            If AdjustedPercentile.Value >= 0 Then
              If PrevAdjustedPercentile.HasValue Then
                If PrevAdjustedPercentile.Value >= 0 Then
                  pr = Convert.ToDecimal(AdjustedPercentile.Value - PrevAdjustedPercentile.Value)
                  pr = Decimal.Round(pr, 0)
                  val = pr.ToString
                End If
              End If
            End If
          End If
        End If
      End If
      Return val
    End Function

    ''' <summary>
    ''' Age in months from birth to the collected date, else the recorded date, with time of day
    ''' ignored.
    ''' </summary>
    Protected Function CalculateAge() As Decimal
      Dim ladate As Date
      If Not Me._anthropometric.CollectedDt Is Nothing Then
        ladate = Me._anthropometric.CollectedDt.Value.Date
      Else
        ladate = Me._anthropometric.RecordedDt.Date
      End If

      Dim retval As Decimal
      'get the birthday and subtract one day for leap year
      Dim bdate As Date = Me._birthDate.Date
      If Me._birthDate.Month = 2 Then
        If Me._birthDate.Day = 29 Then
          bdate = Me._birthDate.AddDays(-1)
        End If
      End If

      ' Whole days, less one for each leap year whose 29 February falls in the span. The birth
      ' year counts only for a birth before 1 March, and the measurement year only for a date
      ' after 28 February.
      Dim days As Long = DateDiff(DateInterval.Day, bdate, ladate)
      Dim startYear As Integer
      If Me._birthDate.Date < New Date(Me._birthDate.Year, 3, 1) Then
        startYear = Me._birthDate.Year
      Else
        startYear = Me._birthDate.Year + 1
      End If
      Dim endYear As Integer
      If ladate.Date > New Date(ladate.Year, 2, 28) Then
        endYear = ladate.Year
      Else
        endYear = ladate.Year - 1
      End If
      'check between years for leap years
      Dim cnt As Integer = 0
      For year As Integer = startYear To endYear
        If Date.IsLeapYear(year) Then
          cnt = cnt + 1
        End If
      Next
      days = days - cnt
      ' Divides by 365/12 ≈ 30.42 days per month, so 365 counted days give exactly 12 months.
      retval = Convert.ToDecimal(days / (365 / 12))
      'set unadjusted age
      Me._adjustedAge = retval
      Me._unadjustedAge = retval
      ' At 24 months or less the gestation offset is subtracted: 8.3 gives 8·7 + 3 = 59 days, so
      ' 365 days become 306 / 30.42 ≈ 10.06 months. That adjusted value is stored and returned;
      ' above 24 months the unadjusted value is returned.
      If retval <= 24 Then
        Dim additional As Integer = Convert.ToInt32(((Math.Truncate(Me._weeksGestation) * 7) + ((Me._weeksGestation Mod 1) * 10)))
        retval = days - additional
        retval = retval / (365 / 12)
        Me._adjustedAge = retval
      End If
      Return retval
    End Function

    ''' <summary>
    ''' Returns limits as (X minimum, X maximum, Y minimum, Y maximum), the order
    ''' CalculatePercentile checks; any code not listed returns Nothing.
    ''' </summary>
    Protected Function GetXandYAxis(ByVal chartCode As String) As Tuple(Of Decimal, Decimal, Decimal, Decimal)
      'this method will load the x and Y axis levels that cannot be exceeded
      Dim val As Tuple(Of Decimal, Decimal, Decimal, Decimal) = Nothing
      Select Case chartCode
        Case "A" 'infant weight c/w age
          '0-24 months, 4-40 lbs, 1.8 to 18.1 kgs
          val = New Tuple(Of Decimal, Decimal, Decimal, Decimal)(0D, 24D, MetricConvertor.ToKGs(4D), MetricConvertor.ToKGs(40D))
        Case "B" 'infant length c/w age
          ' 0-24 months, 15 - 39 inches, 38 - 100 cms
          val = New Tuple(Of Decimal, Decimal, Decimal, Decimal)(0D, 24D, MetricConvertor.ToCMs(15D), MetricConvertor.ToCMs(39D))
        Case "C" 'infant w/l
          '18 - 43 inches 46 - 109 cms; 2 - 52 lbs; .9 - 23.5 kgs
          val = New Tuple(Of Decimal, Decimal, Decimal, Decimal)(MetricConvertor.ToCMs(18D), MetricConvertor.ToCMs(43), MetricConvertor.ToKGs(2D), MetricConvertor.ToKGs(52D))
        Case "D" 'infant head circ c/w age
          '0-24 months, 12-21 inches, 30 - 53 cms
          val = New Tuple(Of Decimal, Decimal, Decimal, Decimal)(0D, 24D, MetricConvertor.ToCMs(12D), MetricConvertor.ToCMs(21))
        Case "F" ' child 24 - 60 months, 22 - 56 pounds
          val = New Tuple(Of Decimal, Decimal, Decimal, Decimal)(24, 60, MetricConvertor.ToKGs(22D), MetricConvertor.ToKGs(56D))
        Case "G" ' child 24 - 60 months; height 29 to 49 inches: 73.7 to 124.5
          val = New Tuple(Of Decimal, Decimal, Decimal, Decimal)(24, 60, MetricConvertor.ToCMs(29D), MetricConvertor.ToCMs(49D))
        Case "H" ' child w/l 24 - 60 age
          'vertical axis has no measurement system
          val = New Tuple(Of Decimal, Decimal, Decimal, Decimal)(24, 60, 13, 21)
        Case "I"
          'vertical axis has no measurement system
          val = New Tuple(Of Decimal, Decimal, Decimal, Decimal)(0D, 42D, -16D, 48D)
      End Select
      Return val
    End Function

#End Region

#Region "Methods"
    Public Sub UpdateGrowthData(ByVal growthser As IGrowthDataService, ByVal anhtro As cAnthro, ByVal weeksgest As Decimal)
      Me._weeksGestation = weeksgest
      ' Age is recomputed from the new gestation value before the chart data is reloaded for the
      ' record held in Me.Anthro.
      Me._age = GetAge()  'calculate the new age
      GetChartData(growthser, Me.Anthro)
    End Sub

    ''' <summary>
    ''' Sets the list context the change columns read, taking the points in measurement order
    ''' (collected date, else recorded date): the first is marked FirstWithinList, and each point
    ''' gets the percentiles of the point before it, which in turn gets this point's as its next.
    ''' </summary>
    Public Sub Prepare(ByVal list As IEnumerable(Of ChartType))
      Dim previous As ChartType = Nothing
      ' The collected date is used when present, else the recorded date, the same choice
      ' CalculateAge makes.
      For Each point As ChartType In list.OrderBy(Function(p) If(p._anthropometric.CollectedDt, p._anthropometric.RecordedDt)).ToList()
        point.FirstWithinList = previous Is Nothing
        If previous IsNot Nothing Then
          ' Percentiles are computed once here, so a later WeekGestation or UpdateGrowthData call
          ' does not refresh the stored neighbour values.
          point.PrevPercentile = previous.UnadjustedPercentile
          point.PrevAdjustedPercentile = previous.AdjustedPercentile
          previous.NextPercentile = point.UnadjustedPercentile
          previous.NextAdjustedPercentile = point.AdjustedPercentile
        End If
        previous = point
      Next
    End Sub

#End Region

  End Class
End Namespace
