' Builds one pregnancy weight-gain chart point, plotting a caller-supplied weight gained against
' weeks of gestation on the "I" axis. The constructor computes nothing: the weeks, gain,
' inaccuracy flag and pre-pregnancy weight are all passed in, and the previous and next records
' are copied from the given anthropometric record. Reference rows are loaded only when the
' parameterless GetChartData is called, which needs GrowthDataService. Weight change is measured
' against the pre-pregnancy weight, not against the previous record.
Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.GrowthDataController.Interface.BusinessEntities
Imports TALMEBEX.GrowthDataController.Interface.Services
Namespace Custom
    <Serializable()> _
    Public Class WeightGainWeek
        Inherits ChartType
        Private _growthdataservice As IGrowthDataService
        Private _weeksGestations As Decimal
        Private _weeksGestationStr As String
        Private _weightGained As Single
        Private _inaccurateMeasurement As Boolean
        Private _growthdata As ClientList(Of cGrowthData)
        Private _PregGrowthData As ClientList(Of cGrowthData)
        Private _weightchange As String
        Private _dt As DateTime
        Private _prepreg As Decimal

        ''' <summary>
        ''' Filled by the CompositeUI builder or by plain assignment; no constructor takes the
        ''' service.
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

        Sub New(ByVal weeksGestation As Decimal, ByVal weightGained As Single, ByVal inaccurateMeasurement As Boolean,
                ByVal anthro As cAnthro, ByVal prepregwt As Decimal)
            _weeksGestations = weeksGestation
            _weightGained = weightGained
            _inaccurateMeasurement = inaccurateMeasurement
            _anthropometric = anthro
            _prevAnthro = anthro.PrevAnthro
            _nextAnthro = anthro.NextAnthro
            _prepreg = prepregwt
        End Sub

        ''' <summary>
        ''' Rounds to one decimal through a Single, then widens back to Decimal, so 150.26 becomes
        ''' 150.3. A missing weight reads as 0.
        ''' </summary>
        Public ReadOnly Property weightlbs() As Decimal
            Get
                Dim value As Single = 0.0
                If CType(_anthropometric.WeightLBS, Decimal?) IsNot Nothing Then
                    value = CType(Math.Round(_anthropometric.WeightLBS.Value, 1), Single)
                End If
                Return value
            End Get
        End Property
        ''' <summary>
        ''' Always passes False as the infant argument to ConvertDecimaltoFraction.
        ''' </summary>
        Public ReadOnly Property WeightFraction() As String
            Get
                Dim result As String = "NA"
                If CType(_anthropometric.WeightLBS, Decimal?) IsNot Nothing Then
                    result = _anthropometric.ConvertDecimaltoFraction(True, _anthropometric.WeightLBS.Value, False)
                End If
                Return result
            End Get
        End Property


        Public Property WeeksGestation() As Decimal
            Get
                Return _weeksGestations
            End Get
            Set(ByVal value As Decimal)
                _weeksGestations = value
            End Set
        End Property
        ''' <summary>
        ''' The digit after the point is read as days out of seven, so 32.3 gives "32 3/7".
        ''' Assigning to Integer rounds half to even, so 32.45 gives 4 days.
        ''' </summary>
        Public ReadOnly Property WeeksGestationStr() As String
            Get
                Dim weeks As Integer = Math.Truncate(_weeksGestations)
                Dim days As Integer = (_weeksGestations Mod 1) * 10

                Return weeks.ToString + " " + days.ToString + "/7"

            End Get
        End Property

        ''' <summary>
        ''' Stored as Single, so a Decimal assigned here is narrowed and can lose precision beyond
        ''' about seven significant digits.
        ''' </summary>
        Public Property WeightGained() As Decimal
            Get
                Return _weightGained
            End Get
            Set(ByVal value As Decimal)
                _weightGained = value
            End Set
        End Property

        ''' <summary>
        ''' Whenever CollectedDt has a value, the getter overwrites _dt with its date part. A value
        ''' set here is therefore seen only for records without a collection date.
        ''' </summary>
        Public Property Recorddt As Date
            Get
                If _anthropometric.CollectedDt.HasValue Then
                    _dt = _anthropometric.CollectedDt.Value.Date
                End If
                Return _dt
            End Get
            Set(ByVal value As Date)
                _dt = value
            End Set
        End Property
        ''' <summary>
        ''' Reports gain since pre-pregnancy: 150 now against 135 before pregnancy gives "15", which
        ''' is parsed back and formatted. CalculateWeightChange runs twice on each read.
        ''' </summary>
        Public ReadOnly Property datachange As String
            Get
                Dim wtchnge = String.Empty
                Dim result As String = "NA"
                wtchnge = CalculateWeightChange()
                If wtchnge <> "NA" And wtchnge <> String.Empty Then
                    result = _anthropometric.ConvertDecimaltoFraction(True, CDec(CalculateWeightChange()), False)
                End If

                Return result
            End Get
        End Property

        Protected Overrides ReadOnly Property Axis() As Tuple(Of Decimal, Decimal, Decimal, Decimal)
            Get
                Return GetXandYAxis("I")
            End Get
        End Property

        ''' <summary>
        ''' The gain passed to the constructor, not a value derived from the record's weight.
        ''' </summary>
        Protected Overrides ReadOnly Property YValue() As Decimal
            Get
                Return _weightGained
            End Get
        End Property


        Protected Overrides ReadOnly Property XValue() As Decimal
            Get
                Return Convert.ToDecimal(_weeksGestations)
            End Get
        End Property

        Protected Overrides ReadOnly Property AdjustedXValue() As Decimal
            Get
                Return _adjustedAge
            End Get
        End Property

        Protected Overrides ReadOnly Property UnadjustedXValue() As Decimal
            Get
                Return _unadjustedAge
            End Get
        End Property

        Protected Overrides ReadOnly Property XFactor() As Decimal
            Get
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' Pounds-per-kilogram ratio, with fewer digits than the one in WeightAge.
        ''' </summary>
        Protected Overrides ReadOnly Property YFactor() As Decimal
            Get
                Return 2.20462D
            End Get
        End Property

        Protected Overrides Function GetAge() As Decimal

        End Function

        ''' <summary>
        ''' Returns the flag given to the constructor instead of reading the record's reason code.
        ''' </summary>
        Public Overrides ReadOnly Property InaccurateMeasurement() As Boolean
            Get
                Return _inaccurateMeasurement
            End Get
        End Property
        Protected Overrides Sub GetChartData()
            Dim cdo As ClientList(Of cGrowthData) = _growthdataservice.GetGrowthData()
            GetChartData(cdo)
        End Sub

        ''' <summary>
        ''' The criteria map property names to required values, chart type "I" and sex "f";
        ''' FindIntheList does the matching.
        ''' </summary>
        Private Overloads Sub GetChartData(ByVal growthData As ClientList(Of cGrowthData))
            Dim criteria = New Hashtable()

            criteria.Add("ChartTypeCd", "I")
            criteria.Add("SexCd", "f")
            _PregGrowthData = growthData.FindIntheList(criteria)
        End Sub

        ''' <summary>
        ''' Zero counts as missing: a pre-pregnancy weight of 0, or a current weight of 0 or
        ''' Nothing, gives "NA". The result is also kept in _weightchange.
        ''' </summary>
        Private Function CalculateWeightChange() As String
            Dim wt As Decimal
            If CType(_anthropometric.WeightLBS, Decimal?) IsNot Nothing Then
                wt = _anthropometric.WeightLBS
            Else
                wt = 0
            End If
            Dim wtchange As Decimal
            If _prepreg = 0 Then
                _weightchange = "NA"
            Else
                If wt <> 0 Then
                    wtchange = wt - _prepreg
                    _weightchange = wtchange.ToString()
                Else
                    _weightchange = "NA"
                End If
            End If
            Return _weightchange
        End Function

        Protected Overrides Sub GetChartData(ByVal GrowthDataSer As IGrowthDataService, ByVal anthropometrics As cAnthro)

        End Sub
    End Class
End Namespace
