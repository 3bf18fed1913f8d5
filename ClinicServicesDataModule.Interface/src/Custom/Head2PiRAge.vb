' Wraps one head-circumference measurement as a chart point. The constructors copy the
' measurement, birth date, sex and gestation into base-class fields. GetAge then computes the age
' and sets the chart flags, and GetChartData keeps only the reference rows for this chart type and
' sex. Reference rows come either from a list handed in or from IGrowthDataService, and only the
' list-based constructor keeps them in _growthdata. Display properties read inch values from
' _anthropometric and format them through its fraction converter, while the change against
' _prevAnthro is recomputed on every read of Datachange.
Imports TALMEBEX.GrowthDataController.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.GrowthDataController.Interface.Services

Namespace Custom
<Serializable()> _
Public Class Head2PiRAge
    Inherits ChartType

#Region "Private Members"
    Dim _growthdataservice As IGrowthDataService
    ''' <summary>
    ''' Holds the last result of CalculateCircChange, which is either "NA" or the numeric change
    ''' written as text.
    ''' </summary>
    Private _CircChange As String = String.Empty

    Dim _percentileChange As String
    ''' <summary>
    ''' True when the computed age is below 24; it is passed to ConvertDecimaltoFraction for every
    ''' formatted value in this class.
    ''' </summary>
    Private IsInfant As Boolean
    ''' <summary>
    ''' Set only by the list-based constructor; the service-based paths leave it Nothing, and
    ''' Datachange passes it on without it being read.
    ''' </summary>
    Private _growthdata As ClientList(Of cGrowthData)

#End Region

#Region "Constructors"
    ''' <summary>
    ''' An empty point, used to call Prepare on a list of points.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Order matters: _birthDate, _weeksGestation and _sex must be set before GetAge, which sets
    ''' _infantChart, and GetAge must run before GetChartData because the row filter checks that
    ''' flag.
    ''' </summary>
    Public Sub New(ByVal growthData As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData), ByVal anthropometric As cAnthro, ByVal birthDate As Date, ByVal sexCode As String, ByVal weeksGestation As Decimal)
        _anthropometric = anthropometric
        _birthDate = birthDate
        _weeksGestation = weeksGestation
        _sex = sexCode
        _age = GetAge()
        ' Uses the same cut-off of 24 that GetAge applies to _infantChart, so IsInfant and the
        ' flag agree after construction.
        If (_age < 24) Then
            IsInfant = True
        Else
            IsInfant = False
        End If

        ' If the measurement has no earlier one, _prevAnthro is Nothing and CalculateCircChange
        ' reports "NA".
        _prevAnthro = anthropometric.PrevAnthro
        _nextAnthro = anthropometric.NextAnthro
        _growthdata = growthData
        GetChartData(growthData)
    End Sub
    ''' <summary>
    ''' Loads rows from the service and sets IsInfant and _prevAnthro like the list-based
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal growthdataservice As IGrowthDataService, ByVal anthropometric As cAnthro, ByVal birthDate As Date, ByVal sexCode As String, ByVal weeksGestation As Decimal)
        _growthdataservice = growthdataservice
        _anthropometric = anthropometric
        _birthDate = birthDate
        _weeksGestation = weeksGestation
        _sex = sexCode
        _age = GetAge()
        IsInfant = (_age < 24)
        _prevAnthro = anthropometric.PrevAnthro
        ' The parameterless GetChartData fetches rows through _growthdataservice, so the service
        ' must already be stored, as it is at the start of this constructor.
        GetChartData()
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Settable so a caller can attach or replace the earlier measurement after construction; the
    ''' next Datachange read compares against it.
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
            ' Computed by the base class on every read; nothing is cached in this class.
            Return CalcPercentileChange()
        End Get
    End Property
#End Region

#Region "Protected Overridden Members"

    Protected Overrides ReadOnly Property YValue As Decimal 'Circumference in cms
        Get
            Return Head2PiRCms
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
    Protected Overrides ReadOnly Property XFactor As Decimal 'Converts X-axis value
        Get
            Return 1
        End Get
    End Property
    ''' <summary>
    ''' Equals 1/2.54 to ten places; for example, a YValue of 43.18 cm times this factor gives 17.0
    ''' inches.
    ''' </summary>
    Protected Overrides ReadOnly Property YFactor As Decimal 'Converts Y-axis value
        Get
            Return 0.3937007874D
        End Get
    End Property
    ''' <summary>
    ''' Always asks the base for the "D" axes, whatever the age, because the getter does not check
    ''' _infantChart.
    ''' </summary>
    Protected Overrides ReadOnly Property Axis As Tuple(Of Decimal, Decimal, Decimal, Decimal)
        Get
            Return (GetXandYAxis("D"))
        End Get
    End Property
    ''' <summary>
    ''' Returns False unconditionally, so this chart never flags a point as inaccurate.
    ''' </summary>
    Public Overrides ReadOnly Property InaccurateMeasurement As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

#Region "Public Properties"
    Public ReadOnly Property WeightPounds As Single
        Get
            ' Assigning to the property name sets the getter's result, which stays 0 when no
            ' weight was recorded. Decimal.Round uses banker's rounding, so 12.25 lb gives 12.2.
            WeightPounds = 0
            If (_anthropometric.WeightLBS.HasValue) Then
                WeightPounds = Convert.ToSingle(Decimal.Round(_anthropometric.WeightLBS.Value, 1))
            End If
            Return WeightPounds
        End Get
    End Property
    Public ReadOnly Property Head2PiR As Decimal
        Get
            ' New Decimal() is 0, so a missing circumference reads as 0 here and converts to 0 cm
            ' in Head2PiRCms.
            Head2PiR = New Decimal()
            If (_anthropometric.CircumferenceInches.HasValue) Then
                Head2PiR = _anthropometric.CircumferenceInches.Value
            End If
            Return Head2PiR
        End Get
    End Property
    Public ReadOnly Property Head2PiRString As String
        Get
            Dim value As String = "NA"
            If (_anthropometric.CircumferenceInches.HasValue) Then
                ' False is passed for lengths and True for weights throughout this file, and
                ' IsInfant goes to the converter as well.
                value = _anthropometric.ConvertDecimaltoFraction(False, _anthropometric.CircumferenceInches.Value, IsInfant)
            End If
            Return value
        End Get
    End Property

    Public ReadOnly Property Height As Single
        Get
            Height = 0
            ' Returns the circumference, not a height, rounded to one place with banker's
            ' rounding: 16.75 gives 16.8 and 16.65 gives 16.6.
            If (_anthropometric.CircumferenceInches.HasValue) Then
                Height = Convert.ToSingle(Decimal.Round(_anthropometric.CircumferenceInches.Value, 1))
            End If
            Return Height
        End Get
    End Property
    Public ReadOnly Property Head2PiRCms As Decimal
        Get
            ' This value feeds YValue, and ToCMs receives 0 when no circumference was recorded.
            Return MetricConvertor.ToCMs(Head2PiR)
        End Get
    End Property
    Public ReadOnly Property Datachange As String
        Get
            Dim data As String = String.Empty
            Dim str As String = "NA"
            ' CalculateCircChange runs twice per read, here and again for the conversion, and both
            ' calls return the same text. A change of 0.75 comes back as "0.75" and is parsed back
            ' to 0.75 before formatting.
            data = CalculateCircChange(_growthdata)
            ' The String.Empty test matches the field's initial value, but CalculateCircChange
            ' itself returns either "NA" or a number.
            If Not (data = "NA" Or data = String.Empty) Then
                str = _anthropometric.ConvertDecimaltoFraction(False, CType(CalculateCircChange(_growthdata), Decimal), IsInfant)
            End If
            Return str
        End Get
    End Property

    Public ReadOnly Property HeightInFraction As String
        Get
            Dim value As String = "NA"
            If (_anthropometric.CircumferenceInches.HasValue) Then
                value = _anthropometric.ConvertDecimaltoFraction(False, _anthropometric.CircumferenceInches.Value, IsInfant)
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

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' The result is untyped but always a String. The growthData argument is not read; only the
    ''' current and previous circumferences count. Previous 16.25 and current 17.0 give 0.75, and
    ''' previous 17.0 with current 16.5 gives -0.5. A previous value that is missing or 0, or a
    ''' current value of 0, gives "NA".
    ''' </summary>
    Private Function CalculateCircChange(ByVal growthData As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData))

        Dim current As Decimal
        If (_anthropometric.CircumferenceInches.HasValue) Then
            current = _anthropometric.CircumferenceInches.Value
        Else
            current = 0
        End If

        Dim previous As Decimal = 0

        Dim change As Decimal
        If _prevAnthro IsNot Nothing Then
            If _prevAnthro.CircumferenceInches.HasValue Then
                previous = _prevAnthro.CircumferenceInches.Value
            Else
                previous = 0
            End If
        End If

        ' Zero stands for "no value" on both sides, so a reading of exactly 0 is treated the same
        ' as a missing one.
        If Convert.ToDouble(previous) = 0 Then
            _CircChange = "NA"
        ElseIf Convert.ToDouble(current) <> 0 Then
            change = current - previous
            ' The Decimal is converted to its string form when it is stored in the String field.
            _CircChange = change
        Else
            _CircChange = "NA"
        End If

        Return _CircChange

    End Function

    ''' <summary>
    ''' Both branches clear _childChart, so this chart only loads infant rows. At 24 or above
    ''' neither flag is set, and GetChartData loads nothing.
    ''' </summary>
    Protected Overrides Function GetAge() As Decimal
        Dim age As Decimal = CalculateAge()
        If (age < 24) Then
            _infantChart = True
            _childChart = False
            Return age
        Else
            _infantChart = False
            _childChart = False
            Return age
        End If

    End Function
    ''' <summary>
    ''' Filters the rows to chart type "D" and the client's sex into _infantGrowthData; when
    ''' _infantChart is False the field keeps whatever it held before.
    ''' </summary>
    Private Overloads Sub GetChartData(ByVal growthData As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData))
        'For Head to Pir chart , chartTypeCd = "D" & For Length chart , chartTypeCd = "B"


        If _infantChart Then
            'we need only those rows matching the Head2PiR type and the client's sex from GrowthData for herdata.
            Dim result = From gData In growthData _
                            Where gData.ChartTypeCd.IsEqual("D") And _
                            gData.SexCd.IsEqual(_sex) _
                            Select gData
            _infantGrowthData = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData)(result)
        End If

    End Sub

    Protected Overrides Sub GetChartData()
        ' Requires _growthdataservice, which the parameterless and list-based constructors leave
        ' as Nothing.
        Dim growthData = _growthdataservice.GetGrowthData()
        GetChartData(growthData)
    End Sub

    ''' <summary>
    ''' Swaps in new measurements, their infant flag and previous measurement; the age comes
    ''' from the caller.
    ''' </summary>
    Protected Overrides Sub GetChartData(ByVal GrowthDataSer As TALMEBEX.GrowthDataController.Interface.Services.IGrowthDataService, ByVal anthropometrics As cAnthro)
        ' The empty list created here is replaced at once by the rows the service returns.
        Dim growthData As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.GrowthDataController.Interface.BusinessEntities.cGrowthData)()
        growthData = GrowthDataSer.GetGrowthData()
        _anthropometric = anthropometrics
        ' _age is not recomputed, so IsInfant keeps the cut-off of the stored age even for a newer
        ' measurement.
        IsInfant = (_age < 24)
        _prevAnthro = anthropometrics.PrevAnthro
        GetChartData(growthData)
    End Sub
#End Region
End Class
End Namespace
