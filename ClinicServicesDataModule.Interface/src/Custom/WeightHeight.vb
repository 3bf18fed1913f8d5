' Builds one point of a weight-for-height growth chart from a single anthropometric measurement.
' Height, converted to centimetres, is the X value, and weight, converted to kilograms, is the Y
' value. Each constructor stores the measurement, birth date, sex and gestation, then calls
' GetAge, which puts the age in the infant or child band by setting flags. GetChartData uses those
' flags to keep only the reference rows with chart code "C" or "E" and the matching sex. Growth
' rows come either as a ready list or from an IGrowthDataService. Display properties format height
' and weight as fractions, and Datachange compares the current weight with the previous
' measurement's weight.
Imports TALMEBEX.CodeController.Services
Imports TALMEBEX.GrowthDataController.Interface
Imports TALMEBEX.GrowthDataController.Interface.BusinessEntities
Imports TALMEBEX.GrowthDataController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Namespace Custom
    <Serializable()> _
    Public Class WeightHeight
        Inherits TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom.ChartType

        ''' <summary>
        ''' Set only by the service constructor. The parameterless GetChartData overload reads it,
        ''' so that overload needs an instance built with a service.
        ''' </summary>
        Private _growthdataservice As IGrowthDataService
        ''' <summary>
        ''' Holds the last text produced by CalculateWeightChange: either a decimal pound difference
        ''' or "NA".
        ''' </summary>
        Private _weightChange As String = String.Empty
        ''' <summary>
        ''' Growth rows passed to the list constructor, which Datachange hands to
        ''' CalculateWeightChange; the service constructor leaves this Nothing.
        ''' </summary>
        Private _growthdata As ClientList(Of cGrowthData)
        Private _percentileChange As String
        ''' <summary>
        ''' Copy of _infantChart taken after GetAge has run; it is passed as the last argument to
        ''' every ConvertDecimaltoFraction call in this class.
        ''' </summary>
        Private IsInfant As Boolean

        ''' <summary>
        ''' An empty point, used to call Prepare on a list of points.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' GetAge must run before the infant check below because it is what sets _infantChart, and
        ''' the same flag picks which rows GetChartData keeps at the end.
        ''' </summary>
        Public Sub New(ByVal growthData As ClientList(Of cGrowthData), ByVal anthropometric As cAnthro, ByVal birthDate As Date,
                       ByVal sexCode As String, ByVal weeksGestation As Decimal)

            _anthropometric = anthropometric
            _birthDate = birthDate
            _weeksGestation = weeksGestation
            _sex = sexCode
            _age = GetAge()

            ' Only this constructor sets _nextAnthro; the service constructor sets IsInfant and
            ' _prevAnthro too.
            If _infantChart Then
                IsInfant = True
            Else
                IsInfant = False
            End If

            _growthdata = growthData
            _prevAnthro = anthropometric.PrevAnthro
            _nextAnthro = anthropometric.NextAnthro
            GetChartData(growthData)

        End Sub
        ''' <summary>
        ''' Same sequence as the list constructor, except that GetChartData() fetches the growth
        ''' rows through the service and _growthdata stays unset.
        ''' </summary>
        Public Sub New(ByVal growthdataservice As IGrowthDataService, ByVal anthropometric As cAnthro, ByVal birthDate As Date, ByVal sexCode As String,
                       ByVal weeksGestation As Decimal)
            _growthdataservice = growthdataservice
            _anthropometric = anthropometric
            _birthDate = birthDate
            _weeksGestation = weeksGestation
            _sex = sexCode
            _age = GetAge()
            IsInfant = _infantChart
            _prevAnthro = anthropometric.PrevAnthro
            GetChartData()

        End Sub


        ''' <summary>
        ''' True when either reason code is non-empty. A reason code that is Nothing counts as empty.
        ''' </summary>
        Public Overrides ReadOnly Property InaccurateMeasurement As Boolean
            Get
                Return (_anthropometric.InaccurateWeightRsnCd IsNot Nothing AndAlso _anthropometric.InaccurateWeightRsnCd.ToString <> String.Empty) OrElse _
                       (_anthropometric.InaccurateHeightRsnCd IsNot Nothing AndAlso _anthropometric.InaccurateHeightRsnCd.ToString <> String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Returns "NA" when there is no usable previous or current weight; otherwise it returns
        ''' the pound difference converted by ConvertDecimaltoFraction. Example: current 20.5 lbs
        ''' and previous 18.25 lbs give "2.25" before conversion, and a weight loss gives a negative
        ''' difference. CalculateWeightChange runs twice on each read, and each run rewrites
        ''' _weightChange.
        ''' </summary>
        Public ReadOnly Property Datachange As String
            Get
                Dim WeightChange As String = String.Empty
                Dim changeText As String = "NA"
                WeightChange = CalculateWeightChange(_growthdata)
                If Not ((WeightChange = "NA") Or (WeightChange = String.Empty)) Then
                    changeText = _anthropometric.ConvertDecimaltoFraction(True, CalculateWeightChange(_growthdata), IsInfant)
                End If

                Return changeText
            End Get
        End Property
        ''' <summary>
        ''' XValue, AdjustedXValue and UnadjustedXValue all return the same height in centimetres,
        ''' so adjusted and unadjusted X never differ on this chart.
        ''' </summary>
        Protected Overrides ReadOnly Property XValue As Decimal
            Get
                Return Me.HeightCms
            End Get
        End Property

        Protected Overrides ReadOnly Property AdjustedXValue As Decimal
            Get
                Return Me.HeightCms
            End Get
        End Property

        Protected Overrides ReadOnly Property UnadjustedXValue As Decimal
            Get
                Return Me.HeightCms
            End Get
        End Property

        Protected Overrides ReadOnly Property YValue As Decimal
            Get
                Return Me.WeightKgs
            End Get
        End Property

        ''' <summary>
        ''' 0.3937007874 is the number of inches in one centimetre and pairs with YFactor,
        ''' 2.20462262 pounds per kilogram, linking the metric X and Y values to inches and pounds.
        ''' </summary>
        Protected Overrides ReadOnly Property XFactor As Decimal
            Get
                Return 0.3937007874D
            End Get
        End Property

        Protected Overrides ReadOnly Property YFactor As Decimal
            Get
                Return 2.20462262D
            End Get
        End Property
#Region "NOTE :Get X and Y Axis values for plotting graphs"
        ''' <summary>
        ''' Passes "C" whatever the infant or child flag says, so the axis bounds come from the same
        ''' chart code in both bands.
        ''' </summary>
        Protected Overrides ReadOnly Property Axis As System.Tuple(Of Decimal, Decimal, Decimal, Decimal)
            Get
                Return GetXandYAxis("C")
            End Get
        End Property
        ''' <summary>
        ''' Replacing the previous measurement changes what the next Datachange read compares
        ''' against.
        ''' </summary>
        Public Property PrevAnthro() As cAnthro
            Get
                Return Me._prevAnthro
            End Get
            Set(ByVal value As cAnthro)
                Me._prevAnthro = value
            End Set
        End Property

        Public ReadOnly Property CentileChange As String
            Get
                Return CalcPercentileChange()
            End Get
        End Property

        ''' <summary>
        ''' A missing height reads as 0 inches instead of failing.
        ''' </summary>
        Public ReadOnly Property Height As Decimal
            Get
                Dim HeightInches As Decimal = 0
                If _anthropometric.HeightInches IsNot Nothing Then
                    HeightInches = _anthropometric.HeightInches
                End If
                Return HeightInches
            End Get
        End Property

        Public ReadOnly Property HeightCms As Decimal
            Get
                Return MetricConvertor.ToCMs(Me.Height)
            End Get
        End Property

        Public ReadOnly Property HeightInFraction As String
            Get
                Dim fractionHeight As String = "NA"
                If (_anthropometric.HeightInches IsNot Nothing) Then
                    fractionHeight = (_anthropometric.ConvertDecimaltoFraction(False, _anthropometric.HeightInches, IsInfant))
                End If
                Return fractionHeight
            End Get
        End Property

        ''' <summary>
        ''' A missing weight reads as 0, and the stored value passes through a Single on its way to
        ''' Decimal.
        ''' </summary>
        Public ReadOnly Property WeightPounds As Decimal
            Get
                Dim weight As Single = 0
                If _anthropometric.WeightLBS IsNot Nothing Then
                    weight = _anthropometric.WeightLBS
                End If
                Return New Decimal(weight)
            End Get
        End Property

        Public ReadOnly Property WeightFraction As String
            Get
                Dim fractionweight As String = "NA"
                If (_anthropometric.WeightLBS IsNot Nothing) Then
                    fractionweight = (_anthropometric.ConvertDecimaltoFraction(True, _anthropometric.WeightLBS, IsInfant))
                End If
                Return fractionweight
            End Get
        End Property

        ''' <summary>
        ''' Y axis weight converted from WeightPounds, so a missing weight reaches MetricConvertor
        ''' as 0.
        ''' </summary>
        Public ReadOnly Property WeightKgs As Decimal
            Get
                Return MetricConvertor.ToKGs(Me.WeightPounds)
            End Get
        End Property

        ''' <summary>
        ''' Puts the calculated age in a band: below 24 selects the infant chart, 24 through 60.5
        ''' inclusive selects the child chart, and anything higher selects neither. Example: 24 and
        ''' 30 set only _childChart, while 61 clears both flags. The age is returned so the
        ''' constructors can store it.
        ''' </summary>
        Protected Overrides Function GetAge() As Decimal
            Dim _age As Decimal = CalculateAge()

            Select Case True
                Case _age < 24
                    _infantChart = True
                    _childChart = False
                Case _age >= 24 And _age <= 60.5
                    _infantChart = False
                    _childChart = True
                Case Else
                    _infantChart = False
                    _childChart = False
            End Select

            Return _age

        End Function

        ''' <summary>
        ''' Keeps only reference rows for the current sex. With the infant flag set, rows with chart
        ''' code "C" go to _infantGrowthData; otherwise rows with "E" go to _childGrowthData, and
        ''' that else branch also covers ages above 60.5.
        ''' </summary>
        Private Overloads Sub GetChartData(ByVal growthData As ClientList(Of cGrowthData))

            If (_infantChart) Then
                _infantGrowthData = New ClientList(Of cGrowthData)(From gData In growthData
                                                                   Where gData.ChartTypeCd.IsEqual("C") And
                      gData.SexCd.IsEqual(_sex)
                                                                   Select gData)
            Else
                _childGrowthData = New ClientList(Of cGrowthData)(From gData In growthData
                                                                  Where gData.ChartTypeCd.IsEqual("E") And
                      gData.SexCd.IsEqual(_sex)
                                                                  Select gData)
            End If

        End Sub

        ''' <summary>
        ''' Returns current weight minus previous weight in pounds, as text, and also stores it in
        ''' _weightChange. Example: 20.5 and 18.25 give "2.25". The result is "NA" when there is no
        ''' previous measurement or when either weight is missing or zero, so a zero reading never
        ''' produces a difference.
        ''' </summary>
        Private Function CalculateWeightChange(ByVal growthData As ClientList(Of cGrowthData)) As Object
            Dim _weight As Decimal
            If _anthropometric.WeightLBS IsNot Nothing Then
                _weight = _anthropometric.WeightLBS
            Else
                _weight = 0
            End If


            Dim _prevweight As Decimal = 0
            If _prevAnthro IsNot Nothing Then
                If _prevAnthro.WeightLBS IsNot Nothing Then
                    _prevweight = _prevAnthro.WeightLBS
                Else
                    _prevweight = 0
                End If
            End If

            Dim _weightDiff As Decimal

            If _prevweight = 0 Then
                _weightChange = "NA"
            Else
                If _weight <> 0 Then
                    _weightDiff = Decimal.Subtract(_weight, _prevweight)
                    _weightChange = CStr(_weightDiff)
                Else
                    _weightChange = "NA"
                End If
            End If
            Return _weightChange
        End Function

        ''' <summary>
        ''' Requires _growthdataservice, which only the service constructor sets.
        ''' </summary>
        Protected Overrides Sub GetChartData()
            Dim _growthdata As ClientList(Of cGrowthData)
            _growthdata = _growthdataservice.GetGrowthData
            GetChartData(_growthdata)
        End Sub

        ''' <summary>
        ''' Replaces the stored measurement, its infant flag and previous measurement before
        ''' filtering, so later reads use anthropometrics.
        ''' </summary>
        Protected Overrides Sub GetChartData(ByVal GrowthDataSer As IGrowthDataService, ByVal anthropometrics As cAnthro)
            ' IsInfant is copied from _infantChart without calling GetAge again, so the age band
            ' chosen at construction still decides which rows are kept.
            Dim _growthdata As ClientList(Of cGrowthData) = New ClientList(Of cGrowthData)
            _growthdata = GrowthDataSer.GetGrowthData()
            _anthropometric = anthropometrics
            IsInfant = _infantChart
            _prevAnthro = anthropometrics.PrevAnthro
            GetChartData(_growthdata)
        End Sub


#End Region

    End Class

End Namespace
