' Builds one weight-for-age chart point from an anthropometric record, birth date, sex and weeks
' of gestation. A constructor, or the GetChartData overload that takes a service and a record,
' first stores the record. It then calls GetAge, which computes the age and sets the infant and
' child chart flags, and finally filters the growth reference rows to the matching chart type and
' sex. GetAge has to run before the filter and before Axis is read, because both depend on those
' flags. The point reports weight in kilograms on Y and age on X, and formats weight, height and
' the weight change since the previous record as text.
Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.GrowthDataController.Interface.BusinessEntities
Imports TALMEBEX.GrowthDataController.Interface.Services
Namespace Custom
    <Serializable()> _
    Public Class WeightAge
        Inherits ChartType
        ''' <summary>
        ''' Set by the service constructor or through GrowthDataService. The parameterless
        ''' GetChartData reads it, so it must be set before that call.
        ''' </summary>
        Private _growthdataservice As IGrowthDataService
        Private _weightChange As String = String.Empty
        Private _percentileChange As String
        Private _collecteddt As String
        Private _growthdata As ClientList(Of cGrowthData)
        ''' <summary>
        ''' Neighbouring points are linked only through the PrevWeightAge and Nextweightage setters;
        ''' nothing in this class fills them.
        ''' </summary>
        Private _prevweightage As WeightAge
        Private _nextweightage As WeightAge
        ''' <summary>
        ''' Copy of the infant chart flag taken after GetAge, and handed to every
        ''' ConvertDecimaltoFraction call.
        ''' </summary>
        Private IsInfant As Boolean
        ''' <summary>
        ''' The ServiceDependency attribute lets the CompositeUI builder inject the service when the
        ''' object is created through it.
        ''' </summary>
        <ServiceDependency()>
        Public Property GrowthDataService() As IGrowthDataService
            Get
                Return _growthdataservice
            End Get
            Set(ByVal value As IGrowthDataService)
                _growthdataservice = value
            End Set
        End Property
        ''' <summary>
        ''' An empty point, used to call Prepare on a list of points.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Filters the supplied reference list and makes no service call, so it works without
        ''' GrowthDataService. It is the only constructor that keeps the list in _growthdata.
        ''' </summary>
        Sub New(ByVal growthData As ClientList(Of cGrowthData), ByVal anthropometric As cAnthro, ByVal birthDate As Date,
                ByVal sexCode As String, ByVal weeksGestation As Decimal)
            _anthropometric = anthropometric
            _collecteddt = CollectedDt
            _birthDate = birthDate
            _weeksGestation = weeksGestation
            _sex = sexCode
            ' GetAge sets _infantChart and _childChart as a side effect, and both the IsInfant
            ' branch and GetChartData below depend on them.
            _age = GetAge()
            If _infantChart Then
                IsInfant = True
            Else
                IsInfant = False

            End If

            'next and prev instance
            _prevAnthro = anthropometric.PrevAnthro
            ' Only the references are copied. If the record's links are reassigned later, this
            ' point keeps the old ones.
            _nextAnthro = anthropometric.NextAnthro
            _growthdata = growthData
            ' Fills only the infant or the child list for this age and sex. For ages above 60.5,
            ' neither list is filled.
            GetChartData(growthData)
        End Sub

        ''' <summary>
        ''' This constructor sets IsInfant and _prevAnthro like the list-based one. Growth data is
        ''' fetched from the service.
        ''' </summary>
        Sub New(ByVal growthdataservice As IGrowthDataService, ByVal anthropometric As cAnthro, ByVal birthDate As Date,
                ByVal sexCode As String, ByVal weeksGestation As Decimal)

            _growthdataservice = growthdataservice
            _anthropometric = anthropometric
            _birthDate = birthDate
            _weeksGestation = weeksGestation
            _sex = sexCode
            _age = GetAge()
            ' _nextAnthro is not set here; it stays Nothing unless NextAnthro is assigned.
            IsInfant = _infantChart
            _prevAnthro = anthropometric.PrevAnthro
            ' Calls GetGrowthData on the passed service, so the service argument must not be
            ' Nothing.
            GetChartData()
        End Sub
        Public Property NextAnthro() As cAnthro
            Get
                Return _nextAnthro
            End Get
            Set(ByVal value As cAnthro)
                _nextAnthro = value
            End Set
        End Property

        Public Property PrevAnthro() As cAnthro
            Get
                Return _prevAnthro
            End Get
            Set(ByVal value As cAnthro)
                _prevAnthro = value
            End Set
        End Property

        Public Property Nextweightage() As WeightAge
            Get
                Return _nextweightage
            End Get
            Set(ByVal value As WeightAge)
                _nextweightage = value
            End Set
        End Property

        Public Property PrevWeightAge() As WeightAge
            Get
                Return _prevweightage
            End Get
            Set(ByVal value As WeightAge)
                _prevweightage = value
            End Set
        End Property
        ''' <summary>
        ''' Returns "NA" when either weight is missing. Otherwise the signed pound difference from
        ''' CalculateWeightChange is parsed back to Decimal and formatted. Example: 20.5 now and 18
        ''' before gives "2.5", which is passed on as 2.5.
        ''' </summary>
        Public ReadOnly Property Datachange As String
            Get
                Dim wtchnge = String.Empty
                Dim result As String = "NA"
                wtchnge = CalculateWeightChange(_growthdata)
                If wtchnge <> "NA" And wtchnge <> String.Empty Then
                    result = _anthropometric.ConvertDecimaltoFraction(True, (Convert.ToDecimal(wtchnge)), IsInfant)
                End If

                Return result
            End Get
        End Property
        Public ReadOnly Property CentileChange As String
            Get
                Return CalcPercentileChange()
            End Get
        End Property

        ''' <summary>
        ''' YValue is in kilograms, while YFactor returns the pounds-per-kilogram ratio. A missing
        ''' weight yields 0 here through WeightPounds.
        ''' </summary>
        Protected Overloads Overrides ReadOnly Property YValue() As Decimal
            Get
                Return WeightKgs
            End Get
        End Property

        Protected Overloads Overrides ReadOnly Property XValue() As Decimal
            Get
                Return _age
            End Get
        End Property

        Protected Overloads Overrides ReadOnly Property AdjustedXValue() As Decimal
            Get
                Return _adjustedAge
            End Get
        End Property

        Protected Overloads Overrides ReadOnly Property UnadjustedXValue() As Decimal
            Get
                Return _unadjustedAge
            End Get
        End Property

        Protected Overloads Overrides ReadOnly Property XFactor() As Decimal
            Get
                Return 1
            End Get
        End Property

        Protected Overloads Overrides ReadOnly Property YFactor() As Decimal
            Get
                Return 2.20462262D
            End Get
        End Property

        Public ReadOnly Property Height() As Decimal
            Get
                Dim value As Decimal = 0.0
                If CType(_anthropometric.HeightInches, Decimal?) IsNot Nothing Then
                    value = CType(_anthropometric.HeightInches, Decimal)
                End If
                Return value
            End Get
        End Property
        ''' <summary>
        ''' Uses the same null check as Height, but returns "NA" instead of 0. It passes False as
        ''' the first argument, where the weight properties pass True.
        ''' </summary>
        Public ReadOnly Property HeightInFraction() As String
            Get
                Dim result As String = "NA"
                If CType(_anthropometric.HeightInches, Decimal?) IsNot Nothing Then
                    result = _anthropometric.ConvertDecimaltoFraction(False, _anthropometric.HeightInches.Value, IsInfant)
                End If
                Return result
            End Get
        End Property
        ''' <summary>
        ''' Picks axis code "A" for the infant chart and "F" for every other age, including ages
        ''' where neither chart flag is set.
        ''' </summary>
        Protected Overloads Overrides ReadOnly Property Axis() As Tuple(Of Decimal, Decimal, Decimal, Decimal)
            Get
                Dim chartAxis As Tuple(Of Decimal, Decimal, Decimal, Decimal)
                If _infantChart Then
                    chartAxis = GetXandYAxis("A")
                Else
                    chartAxis = GetXandYAxis("F")
                End If
                Return chartAxis
            End Get
        End Property


        ''' <summary>
        ''' True only when a reason code exists and its text is not empty. A Nothing code leaves the
        ''' default False.
        ''' </summary>
        Public Overloads Overrides ReadOnly Property InaccurateMeasurement() As Boolean
            Get
                Dim result As Boolean
                If _anthropometric.InaccurateWeightRsnCd IsNot Nothing Then
                    result = _anthropometric.InaccurateWeightRsnCd.ToString() <> String.Empty
                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' A missing weight reads as 0, and that 0 flows on into WeightKgs and YValue.
        ''' </summary>
        Public ReadOnly Property WeightPounds() As Decimal
            Get
                Dim value As Decimal = 0.0
                If CType(_anthropometric.WeightLBS, Decimal?) IsNot Nothing Then
                    value = CType(_anthropometric.WeightLBS, Decimal)
                End If
                Return value
            End Get
        End Property

        Public ReadOnly Property WeightFraction() As String
            Get
                Dim result As String = "NA"
                If CType(_anthropometric.WeightLBS, Decimal?) IsNot Nothing Then
                    result = _anthropometric.ConvertDecimaltoFraction(True, _anthropometric.WeightLBS.Value, IsInfant)
                End If
                Return result
            End Get
        End Property

        Public ReadOnly Property WeightKgs() As Decimal
            Get
                Return MetricConvertor.ToKGs(WeightPounds)
            End Get
        End Property

        ''' <summary>
        ''' Select Case True takes the first case that matches. An age of 23.9 gives the infant
        ''' chart, 24 and 60.5 give the child chart, and 61 sets neither flag, so GetChartData then
        ''' fills no list.
        ''' </summary>
        Protected Overrides Function GetAge() As Decimal
            Dim age = CalculateAge()

            Select Case True
                Case age < 24
                    _infantChart = True
                    _childChart = False
                Case age >= 24 And age <= 60.5
                    _infantChart = False
                    _childChart = True
                Case Else
                    _infantChart = False
                    _childChart = False
            End Select

            Return age
        End Function
        ''' <summary>
        ''' Each call builds a fresh list through LINQ over the given rows. The list for the other
        ''' chart keeps whatever an earlier call left in it.
        ''' </summary>
        Private Overloads Sub GetChartData(ByVal growthData As ClientList(Of cGrowthData))

            If _infantChart Then
                _infantGrowthData = New ClientList(Of cGrowthData)(From gData In growthData Where gData.ChartTypeCd.IsEqual("A") And gData.SexCd.IsEqual(_sex) Select gData)
            End If

            If _childChart Then

                _childGrowthData = New ClientList(Of cGrowthData)(From gData In growthData Where gData.ChartTypeCd.IsEqual("F") And gData.SexCd.IsEqual(_sex) Select gData)
            End If
        End Sub

        ''' <summary>
        ''' Zero counts as missing for both weights: no previous record, a previous weight of 0 or a
        ''' current weight of 0 each give "NA". Example: 22.25 now after 20 gives "2.25". The result
        ''' is also kept in _weightChange.
        ''' </summary>
        Private Function CalculateWeightChange(ByVal growthData As ClientList(Of cGrowthData)) As String

            Dim wt As Decimal
            If CType(_anthropometric.WeightLBS, Decimal?) IsNot Nothing Then
                wt = _anthropometric.WeightLBS
            Else
                wt = 0
            End If
            Dim prevwt As Decimal
            Dim wtchange As Decimal
            prevwt = 0
            If _prevAnthro IsNot Nothing Then
                If CType(_prevAnthro.WeightLBS, Decimal?) IsNot Nothing Then
                    prevwt = _prevAnthro.WeightLBS
                Else
                    prevwt = 0
                End If
            End If

            If prevwt = 0 Then
                _weightChange = "NA"
            Else
                If wt <> 0 Then
                    wtchange = wt - prevwt
                    _weightChange = wtchange.ToString()
                Else
                    _weightChange = "NA"
                End If
            End If
            Return _weightChange
        End Function

        ''' <summary>
        ''' Loads every reference row from the stored service and then filters them, so
        ''' GrowthDataService must already be set.
        ''' </summary>
        Protected Overrides Sub GetChartData()
            Dim cdo As ClientList(Of cGrowthData) = _growthdataservice.GetGrowthData()
            GetChartData(cdo)
        End Sub
        ''' <summary>
        ''' Points an existing instance at another record. It follows the same steps and order as
        ''' the constructors, but reads rows from the given service instead of the field, and it
        ''' also refreshes _nextAnthro.
        ''' </summary>
        Protected Overrides Sub GetChartData(ByVal GrowthDataSer As IGrowthDataService, ByVal anthropometrics As cAnthro)
            Dim cdo As New ClientList(Of cGrowthData)
            cdo = GrowthDataSer.GetGrowthData()
            _anthropometric = anthropometrics
            _age = GetAge()
            IsInfant = _infantChart
            _prevAnthro = anthropometrics.PrevAnthro
            _nextAnthro = anthropometrics.NextAnthro
            GetChartData(cdo)

        End Sub
    End Class
End Namespace
