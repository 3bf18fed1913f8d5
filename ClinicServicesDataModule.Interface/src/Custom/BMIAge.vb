' Builds one plotted point of a BMI-for-age chart from a single anthropometric reading: the
' reading's BMI is the Y value and the age returned by the inherited CalculateAge is the X value.
' Each constructor stores the reading, birth date, gestation weeks and sex, and then calls GetAge.
' GetAge sets the chart flags, and GetChartData then keeps the "H" growth rows for the client's
' sex only when the child-chart flag is on. Display properties turn the reading into rounded
' numbers, fraction text and "NA" placeholders. BMIChange compares the reading with the previous
' one held in _prevAnthro.
Imports Microsoft.VisualBasic
Imports TALMEBEX.GrowthDataController.Interface.BusinessEntities
Imports TALMEBEX.GrowthDataController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Namespace Custom
#Region " BMIAge "

    ''' <summary>
    ''' BMIAge
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
   Public Class BMIAge
        Inherits ChartType

#Region " Field Declarations "
        ''' <summary>
        ''' Source of growth rows for the parameterless GetChartData overload; only the service
        ''' constructor sets it.
        ''' </summary>
        Private _growthDataService As IGrowthDataService
        ''' <summary>
        ''' Last text written by CalculateBMIChange: either "NA" or the rounded BMI difference
        ''' converted to text.
        ''' </summary>
        Private _BMIChange As String = String.Empty
        Private _percentileChange As Nullable(Of Decimal)
        ''' <summary>
        ''' Growth rows given to the list constructor and passed by BMIChange to CalculateBMIChange;
        ''' the service constructor leaves it Nothing.
        ''' </summary>
        Private _growthData As ClientList(Of cGrowthData)
        ''' <summary>
        ''' WeightFraction passes this as the last argument of ConvertDecimaltoFraction; it holds
        ''' False unless assigned.
        ''' </summary>
        Private IsInfant As Boolean
#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Height
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Height As Decimal
            Get
                ' A missing height yields 0 rather than "NA". Otherwise the inches are rounded to
                ' one decimal with Decimal.Round's default to-even rounding, so 35.45 becomes 35.4
                ' and 35.46 becomes 35.5. The value then passes through Single before it is
                ' returned as Decimal.
                Dim height1 As Single = 0.0
                If _anthropometric.HeightInches.HasValue Then
                    height1 = CType(decimal.Round(_anthropometric.HeightInches.Value, 1), Single)
                End If
                Return CType(height1, Decimal)
            End Get
        End Property

        ''' <summary>
        ''' Weight Pounds
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property WeightPounds As Single
            Get
                ' A missing weight yields 0. Otherwise pounds are rounded to one decimal with the
                ' same to-even rule as Height, so 22.35 becomes 22.4.
                Dim weightLbs As Single = 0.0
                If _anthropometric.WeightLBS.HasValue Then
                    weightLbs = CSng(decimal.Round(_anthropometric.WeightLBS.Value, 1))
                End If
                Return weightLbs
            End Get
        End Property

        ''' <summary>
        ''' Weight Fraction
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property WeightFraction As String
            Get
                ' A missing weight gives "NA". Otherwise the unrounded pounds go to
                ' ConvertDecimaltoFraction with True as the first argument, where HeightInFraction
                ' passes False.
                Dim weight As String = "NA"
                If _anthropometric.WeightLBS.HasValue Then
                    weight = _anthropometric.ConvertDecimaltoFraction(True, _anthropometric.WeightLBS.Value, Me.IsInfant)
                End If
                Return weight
            End Get
        End Property

        ''' <summary>
        ''' BMI Change
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property BMIChange As String
            Get
                ' Combines two checks: CalculateBMIChange decides whether a numeric difference
                ' exists, and the current BMI alone decides between "NA" and a number.
                Dim bmiChangeText As String = "NA"
                Dim BMIChange1 As Decimal = 0.0
                ' CalculateBMIChange runs twice here, and each run rewrites _BMIChange; its text
                ' result is parsed back into a Decimal with the same culture that produced it.
                If CalculateBMIChange(_growthData) <> "NA" Then
                    BMIChange1 = CType(CalculateBMIChange(_growthData), Decimal)
                End If
                ' Worked example: a current BMI of 16.4 with a previous 15.9 returns "0.5". With
                ' no previous reading, CalculateBMIChange gives "NA", BMIChange1 stays 0 and this
                ' returns "0". A current BMI of 0 returns "NA".
                If _anthropometric.BMI <> 0.0 Then
                    bmiChangeText = CStr(BMIChange1)
                End If
                Return bmiChangeText
            End Get
        End Property

        ''' <summary>
        ''' BMIPercentileChange
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property BMIPercentileChange As String
            Get
                Return CalcPercentileChange()
            End Get
        End Property

#End Region

#Region " Overriden Properties "

        ''' <summary>
        ''' Get Y Value
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property YValue As Decimal
            Get
                ' The vertical value is the reading's raw BMI, read fresh on each access.
                Return Me.BMI
            End Get
        End Property

        ''' <summary>
        ''' XValue
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property XValue As Decimal
            Get
                ' _age is whatever GetAge returned during construction; the three-argument
                ' GetChartData does not recompute it.
                Return Me._age
            End Get
        End Property

        ''' <summary>
        ''' AdjustedXValue
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property AdjustedXValue As Decimal
            Get
                Return _adjustedAge
            End Get
        End Property

        ''' <summary>
        ''' UnadjustedXValue
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property UnadjustedXValue As Decimal
            Get
                Return _unadjustedAge
            End Get
        End Property

        ''' <summary>
        ''' XFactor
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property XFactor As Decimal
            Get
                Return 1.0
            End Get
        End Property

        ''' <summary>
        ''' YFactor
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property YFactor As Decimal
            Get
                Return 1.0
            End Get
        End Property

        ''' <summary>
        ''' Axis
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property Axis As Tuple(Of Decimal, Decimal, Decimal, Decimal)
            Get
                ' Axis limits come from the base GetXandYAxis with the same "H" chart code that
                ' GetChartData uses to filter growth rows.
                Return GetXandYAxis("H")
            End Get
        End Property

#End Region

#Region " Constructors "


        ''' <summary>
        ''' An empty point, used to call Prepare on a list of points.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Used when the caller already holds the growth rows. GetAge must run before GetChartData,
        ''' because GetAge sets _childChart and GetChartData filters only when that flag is True.
        ''' This is the only constructor that stores _nextAnthro and _growthData.
        ''' </summary>
        Public Sub New(ByVal growthData As ClientList(Of cGrowthData), ByVal anthropometric As cAnthro, ByVal birthDate As DateTime, ByVal sexCode As String, ByVal weeksGestation As Decimal)
            MyBase.New()
            Me._anthropometric = anthropometric
            Me._birthDate = birthDate
            Me._weeksGestation = weeksGestation
            Me._sex = sexCode
            Me._age = GetAge()
            Me._growthData = growthData
            Me._prevAnthro = anthropometric.PrevAnthro
            Me._nextAnthro = anthropometric.NextAnthro
            Me.GetChartData(growthData)
        End Sub

        ''' <summary>
        ''' Parameterized Constructor
        ''' </summary>
        ''' <param name="growthDataService"><see cref="IGrowthDataService">IGrowthDataService</see></param>
        ''' <param name="anthropometric"></param>
        ''' <param name="birthDate"></param>
        ''' <param name="sexCode"></param>
        ''' <param name="weeksGestation"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal growthDataService As IGrowthDataService, ByVal anthropometric As cAnthro, ByVal birthDate As DateTime, ByVal sexCode As String, ByVal weeksGestation As Decimal)
            ' Follows the same sequence as the list constructor, but GetChartData() fetches the
            ' growth rows from the service instead of taking them as an argument; _nextAnthro and
            ' _growthData stay unset.
            MyBase.New()
            Me._growthDataService = growthDataService
            Me._anthropometric = anthropometric
            Me._birthDate = birthDate
            Me._weeksGestation = weeksGestation
            Me._sex = sexCode
            Me._age = GetAge()

            ' This runs after GetAge for the same reason as in the other constructor. _prevAnthro
            ' is set as there, so CalculateBMIChange finds the previous reading.
            Me._prevAnthro = anthropometric.PrevAnthro
            Me.GetChartData()
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Lets a caller replace the previous reading after construction. CalculateBMIChange reads
        ''' it on every BMIChange access, so a new value changes the next result.
        ''' </summary>
        Public Property PrevAnthro() As cAnthro
            Get
                Return _prevAnthro
            End Get
            Set(ByVal value As cAnthro)
                _prevAnthro = value
            End Set
        End Property

        Public Overrides ReadOnly Property InaccurateMeasurement() As Boolean
            Get
                ' A reason code that is Nothing counts as empty.
                ' True when at least one of the two reason codes has non-empty text.
                Return (_anthropometric.InaccurateWeightRsnCd IsNot Nothing AndAlso _anthropometric.InaccurateWeightRsnCd.ToString <> String.Empty) OrElse _
                       (_anthropometric.InaccurateHeightRsnCd IsNot Nothing AndAlso _anthropometric.InaccurateHeightRsnCd.ToString <> String.Empty)
            End Get
        End Property

#End Region

#Region " Readonly Public Properties "
        ''' <summary>
        ''' BMI of Anthropometrics service
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property BMI As Decimal
            Get
                ' Reads through to the current reading, so it follows a reading swapped in by the
                ' three-argument GetChartData.
                Return _anthropometric.BMI
            End Get
        End Property

        Public ReadOnly Property HeightInFraction As String
            Get
                ' A missing height gives "NA". Otherwise the unrounded inches go to
                ' ConvertDecimaltoFraction with False for both flags.
                Dim height As String = "NA"
                If _anthropometric.HeightInches.HasValue Then
                    height = _anthropometric.ConvertDecimaltoFraction(False, _anthropometric.HeightInches.Value, False)
                End If
                Return height
            End Get
        End Property

        Public ReadOnly Property Datachange As String
            Get
                ' The local named BMI shadows the BMI property inside this getter, so Me.BMI is
                ' needed to reach the property. A BMI of exactly 0 counts as missing and gives
                ' "NA".
                Dim BMI As String = "NA"
                If _anthropometric.BMI <> 0.0 Then BMI = Me.BMI.ToString
                Return BMI
            End Get
        End Property

#End Region

#Region " Private Methods "

        Protected Overrides Function GetAge() As Decimal
            ' Every branch sets _infantChart to False, so only the child-chart flag can become
            ' True here. Ages of 24, 30 or 60.5 select the child chart, while 23.9 or 60.6 select
            ' neither. When neither is selected, GetChartData leaves _childGrowthData as it was.
            Dim age As Decimal = CalculateAge()
            Select Case True
                ' The two child cases together cover 24 through 60.5 inclusive with no gap; 36
                ' falls in the first case and 36.1 in the second.
                Case age >= 24 AndAlso age <= 36
                    _infantChart = False
                    _childChart = True
                Case age > 36 AndAlso (age <= 60 + 0.5)
                    _infantChart = False
                    _childChart = True
                Case Else
                    _infantChart = False
                    _childChart = False
            End Select
            Return age
        End Function

        ''' <summary>
        ''' BMI Change
        ''' </summary>
        ''' <param name="growthData"></param>
        ''' <returns>String</returns>
        ''' <remarks></remarks>
        Private Function CalculateBMIChange(ByVal growthData As ClientList(Of cGrowthData)) As String
            ' A zero current or previous BMI counts as missing, and a missing previous reading
            ' counts as 0. "NA" results unless both BMIs are non-zero. Otherwise the difference is
            ' rounded to one decimal with to-even rounding: 17.25 − 16.00 = 1.25 becomes 1.2.
            Dim BMICurrAnthro As Decimal
            If _anthropometric.BMI <> 0.0 Then
                BMICurrAnthro = _anthropometric.BMI
            Else
                BMICurrAnthro = 0.0
            End If

            Dim BMIChangeResult As Decimal
            Dim BMIPrevAnthro As Decimal = 0.0
            If _prevAnthro IsNot Nothing Then
                If _prevAnthro.BMI <> 0.0 Then
                    BMIPrevAnthro = _prevAnthro.BMI
                Else
                    BMIPrevAnthro = 0.0
                End If
            End If

            If BMIPrevAnthro = 0.0 Then
                _BMIChange = "NA"
            Else
                If BMICurrAnthro <> 0.0 Then
                    BMIChangeResult = BMICurrAnthro - BMIPrevAnthro
                    BMIChangeResult = Decimal.Round(BMIChangeResult, 1)
                    ' The Decimal is converted implicitly to text on assignment to the String
                    ' field, using the current culture's number format.
                    _BMIChange = BMIChangeResult
                Else
                    _BMIChange = "NA"
                End If
            End If
            Return _BMIChange
        End Function

        ''' <summary>
        ''' Get Data for Height Chart from DB Data collection
        ''' </summary>
        ''' <param name="growthData"></param>
        ''' <remarks></remarks>
        Private Overloads Sub GetChartData(ByVal growthData As ClientList(Of cGrowthData))
            'Referenced the code from Infants.vb and WeightLegerChartData 
            If _childChart = True Then

                ' Keeps rows whose ChartTypeCd matches "H" and whose SexCd matches the client's
                ' sex code, both compared through the IsEqual extension. Because the operator is
                ' And, both comparisons are evaluated for every row.
                Dim childGrowthDataFiltered = From gData As cGrowthData In growthData Where gData.ChartTypeCd.IsEqual("H") And gData.SexCd.IsEqual(_sex)
                                                  Select gData
                ' _childGrowthData is replaced only inside this branch; when the child chart is
                ' off, the list from any earlier call stays in place.
                _childGrowthData = New ClientList(Of cGrowthData)(childGrowthDataFiltered)
            End If
        End Sub

        ''' <summary>
        ''' Get Data for Height Chart from DB IGrowthDataService
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub GetChartData()
            ' Needs _growthDataService, which only the service constructor assigns; with the list
            ' constructor it is Nothing and this call fails.
            Dim listOfGrowthData As ClientList(Of cGrowthData) = _growthDataService.GetGrowthData
            Me.GetChartData(listOfGrowthData)
        End Sub

        ''' <summary>
        ''' This swaps in new measurements and their previous measurement; the age and chart flags
        ''' come from the caller.
        ''' </summary>
        Protected Overrides Sub GetChartData(ByVal GrowthDataSer As IGrowthDataService, ByVal anthropometrics As cAnthro)
            Dim datagrowth As New ClientList(Of cGrowthData)
            datagrowth = GrowthDataSer.GetGrowthData() ' gather all the data
            ' Swapping _prevAnthro together with the reading keeps BMIChange comparing the new
            ' reading with its own predecessor. The filter below still obeys the _childChart value
            ' set at construction.
            _anthropometric = anthropometrics
            _prevAnthro = anthropometrics.PrevAnthro
            Me.GetChartData(datagrowth)
        End Sub
#End Region

    End Class

#End Region

End Namespace
