' Wraps one length or height measurement as a chart point, following the same construction path as
' the head-circumference point. Fields are copied, GetAge computes the age and sets the infant or
' child flag, and GetChartData keeps the reference rows for that chart type and sex. Unlike the
' head chart, ages from 24 through 60.5 load child rows of type "G" and use the "G" axes.
' Datachange reports the change in weight against _prevAnthro, not the change in height.
Imports TALMEBEX.GrowthDataController.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.GrowthDataController.Interface.Services

Namespace Custom
<Serializable()> _
Public Class HeightAge
    Inherits ChartType

#Region "Private Members"
    Dim _growthdataservice As IGrowthDataService
    ''' <summary>
    ''' Holds the last result of CalculateWeightChange, which is "NA" or a number written as text.
    ''' </summary>
    Private _weightChange As String = String.Empty
    Private _growthdata As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData)
    Dim _percentileChange As String
    ''' <summary>
    ''' Copies _infantChart as set by GetAge, so fraction formatting uses the same infant cut-off as
    ''' the row filter.
    ''' </summary>
    Private IsInfant As Boolean
#End Region

#Region "Constructors"
    ''' <summary>
    ''' An empty point, used to call Prepare on a list of points.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' GetAge needs _birthDate and _weeksGestation set first, and GetChartData needs the flags that
    ''' GetAge sets, so these steps can't be reordered.
    ''' </summary>
    Public Sub New(ByVal growthData As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData), ByVal anthropometric As cAnthro, ByVal birthDate As Date, ByVal sexCode As String, ByVal weeksGestation As Decimal)
        _anthropometric = anthropometric
        _birthDate = birthDate
        _weeksGestation = weeksGestation
        _sex = sexCode
        _age = GetAge()

        If (_infantChart) Then
            IsInfant = True
        Else
            IsInfant = False
        End If

        _prevAnthro = anthropometric.PrevAnthro
        _nextAnthro = anthropometric.NextAnthro
        _growthdata = growthData
        GetChartData(growthData)
    End Sub
    ''' <summary>
    ''' This path loads reference rows from the service. It does not keep them in _growthdata.
    ''' </summary>
    Public Sub New(ByVal growthdataservice As IGrowthDataService, ByVal anthropometric As cAnthro, ByVal birthDate As Date, ByVal sexCode As String, ByVal weeksGestation As Decimal)
        _growthdataservice = growthdataservice
        _anthropometric = anthropometric
        _birthDate = birthDate
        _weeksGestation = weeksGestation
        _sex = sexCode
        _age = GetAge()
        IsInfant = _infantChart
        _prevAnthro = anthropometric.PrevAnthro
        ' Fetches rows through _growthdataservice, which is stored at the start of this
        ' constructor.
        GetChartData()
    End Sub
    ''' <summary>
    ''' Replacing the previous measurement changes the weight difference that Datachange reports.
    ''' </summary>
    Public Property PrevAnthro As cAnthro
        Set(ByVal value As cAnthro)
            _prevAnthro = value
        End Set
        Get
            Return _prevAnthro
        End Get
    End Property
    Public ReadOnly Property CentileChange As String
        Get
            Return CalcPercentileChange()
        End Get
    End Property
#End Region

#Region "Protected overridden members"

    Protected Overrides ReadOnly Property YValue As Decimal 'Length in cms
        Get
            Return HeightCms
        End Get
    End Property
    Protected Overrides ReadOnly Property XValue As Decimal 'Client's Age
        Get
            Return _age
        End Get
    End Property
    Protected Overrides ReadOnly Property AdjustedXValue As Decimal 'Client's Adjusted Age
        Get
            Return _adjustedAge
        End Get
    End Property
    Protected Overrides ReadOnly Property UnadjustedXValue As Decimal 'Client's Unadjusted Age
        Get
            Return _unadjustedAge
        End Get
    End Property

    Protected Overrides ReadOnly Property XFactor As Decimal 'Converts X-Axis value
        Get
            Return 1
        End Get
    End Property
    Protected Overrides ReadOnly Property YFactor As Decimal 'Converts Y-axis value
        Get
            ' Equals 1/2.54 to ten places; a YValue of 76.2 cm times this factor gives 30.0
            ' inches.
            Return 0.3937007874D
        End Get
    End Property
    ''' <summary>
    ''' Infants get the "B" axes and every other age gets "G", including ages above 60.5, for which
    ''' GetChartData loads no rows.
    ''' </summary>
    Protected Overrides ReadOnly Property Axis As Tuple(Of Decimal, Decimal, Decimal, Decimal)
        Get
            If _infantChart Then
                Return GetXandYAxis("B")
            Else
                Return (GetXandYAxis("G"))
            End If
        End Get
    End Property
    ''' <summary>
    ''' When the reason code is Nothing, the If is skipped and the getter ends without a Return,
    ''' which yields False; an empty code also gives False.
    ''' </summary>
    Public Overrides ReadOnly Property InaccurateMeasurement As Boolean
        Get
            If _anthropometric.InaccurateHeightRsnCd IsNot Nothing Then
                Return _anthropometric.InaccurateHeightRsnCd <> String.Empty
            End If
        End Get
    End Property
#End Region

#Region "Public Properties"
    Public ReadOnly Property Height As Decimal
        Get
            ' Assigning to Height sets the getter's result, which stays 0 when no height was
            ' recorded and then gives 0 in HeightCms.
            Height = 0
            If _anthropometric.HeightInches.HasValue Then
                Height = _anthropometric.HeightInches.Value
            End If
        End Get
    End Property
    Public ReadOnly Property HeightCms As Decimal
        Get
            Return MetricConvertor.ToCMs(Height)
        End Get
    End Property
    Public ReadOnly Property Datachange As String
        Get
            Dim data As String = String.Empty
            Dim str As String = "NA"
            ' Reports the weight change and passes True to the converter, as the weight displays
            ' do. CalculateWeightChange runs again for the conversion and returns the same text.
            data = CalculateWeightChange(_growthdata)
            If Not (data = "NA" Or data = String.Empty) Then
                str = _anthropometric.ConvertDecimaltoFraction(True, CType(CalculateWeightChange(_growthdata), Decimal), IsInfant)

            End If
            Return str
        End Get
    End Property

    Public ReadOnly Property HeightInFraction As String
        Get
            Dim value As String = "NA"
            If (_anthropometric.HeightInches.HasValue) Then
                value = _anthropometric.ConvertDecimaltoFraction(False, _anthropometric.HeightInches.Value, IsInfant)
            End If

            Return value
        End Get
    End Property

    Public ReadOnly Property WeightFraction As String
        Get
            Dim value As String = "NA"
            If (_anthropometric.WeightLBS.HasValue) Then
                value = _anthropometric.ConvertDecimaltoFraction(True, _anthropometric.WeightLBS.Value, IsInfant)
            End If

            Return value
        End Get
    End Property

    Public ReadOnly Property WeightPounds As Single
        Get
            ' Banker's rounding to one place: 18.35 gives 18.4, and 18.45 also gives 18.4.
            WeightPounds = 0
            If (_anthropometric.WeightLBS.HasValue) Then
                WeightPounds = Convert.ToSingle(Decimal.Round(_anthropometric.WeightLBS.Value, 1))
            End If

            Return WeightPounds
        End Get
    End Property
#End Region

#Region "Protected Methods"
    ''' <summary>
    ''' Splits ages into three bands: below 24 is infant, 24 through 60.5 inclusive is child, and
    ''' above that neither flag is set. For example, 60.5 falls in the child band and 61 in neither.
    ''' </summary>
    Protected Overrides Function GetAge() As Decimal
        Dim age As Decimal = CalculateAge()
        If (age < 24) Then
            _infantChart = True
            _childChart = False
        ElseIf (age >= 24 And age <= 60.5) Then
            _infantChart = False
            _childChart = True
        Else
            _infantChart = False
            _childChart = False
        End If

        Return age
    End Function


    ''' <summary>
    ''' Infants keep type "B" rows in _infantGrowthData and children keep type "G" rows in
    ''' _childGrowthData. GetAge never sets both flags, so at most one list is loaded per call, and
    ''' the list for an inactive band is left untouched.
    ''' </summary>
    Private Overloads Sub GetChartData(ByVal growthData As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData))
        'For Head to Pir chart , chartTypeCd = "D" & For Length chart , chartTypeCd = "B"
        If _infantChart Then
            Dim result = From gData In growthData _
                            Where gData.ChartTypeCd.IsEqual("B") And _
                            gData.SexCd.IsEqual(_sex) _
                            Select gData
            _infantGrowthData = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData)(result)
        End If

        If _childChart Then
            'we need only those rows matching the Height type and the client's sex from GrowthData for herdata.
            Dim result = From gData In growthData _
                            Where gData.ChartTypeCd.IsEqual("G") And _
                            gData.SexCd.IsEqual(_sex) _
                            Select gData
            _childGrowthData = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData)(result)
        End If

    End Sub


    ''' <summary>
    ''' Requires _growthdataservice, which only the service-based constructor sets.
    ''' </summary>
    Protected Overrides Sub GetChartData()
        Dim growthData = _growthdataservice.GetGrowthData()
        GetChartData(growthData)
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' The growthData argument is not read; the result compares WeightLBS on this measurement and
    ''' the previous one. Previous 20.5 and current 22.0 give "1.5", while a missing or zero weight
    ''' on either side gives "NA".
    ''' </summary>
    Private Function CalculateWeightChange(ByVal growthData As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData))

        Dim current As Decimal
        If (_anthropometric.WeightLBS.HasValue) Then
            current = _anthropometric.WeightLBS.Value
        Else
            current = 0
        End If

        Dim previous As Decimal = 0

        Dim change As Decimal
        If _prevAnthro IsNot Nothing Then
            If _prevAnthro.WeightLBS.HasValue Then
                previous = _prevAnthro.WeightLBS.Value
            Else
                previous = 0
            End If
        End If

        If Convert.ToDouble(previous) = 0 Then
            _weightChange = "NA"
        ElseIf Convert.ToDouble(current) <> 0 Then
            change = current - previous
            _weightChange = change
        Else
            _weightChange = "NA"
        End If

        Return _weightChange

    End Function

    ''' <summary>
    ''' The measurement, its infant flag and previous measurement are replaced; the age and chart
    ''' flags come from the caller.
    ''' </summary>
    Protected Overrides Sub GetChartData(ByVal GrowthDataSer As TALMEBEX.GrowthDataController.Interface.Services.IGrowthDataService, ByVal anthropometrics As cAnthro)
        ' This new list is discarded when the service result is assigned just after it.
        Dim growthData As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData)()
        growthData = GrowthDataSer.GetGrowthData()
        _anthropometric = anthropometrics
        ' Takes the flag that GetAge set for the stored age, which is not recomputed for the new
        ' measurement.
        IsInfant = _infantChart
        _prevAnthro = anthropometrics.PrevAnthro
        GetChartData(growthData)
    End Sub

#End Region
End Class
End Namespace
