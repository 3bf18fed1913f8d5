' Holds one measurement record for a participant: height and head circumference in inches, weight
' in pounds, gestation weeks, birth-measure flags, audit stamps and recorded/collected dates. It
' derives display text and flags from those values. The constructor stamps a new record; the
' nullable measurements then feed the metric getters, the BMI calculation in the base class, and
' the fraction formatting used by the default indexer. The age flags only work after a birth date
' has been pushed in through the write-only BirthDate, and they compare it with CollectedDt or
' today. Records can be chained through PrevAnthro and NextAnthro, while CloneMe copies only the
' persisted backing fields.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.Services
#Region " cAnthro "
''' <summary>
''' Binary serialization of a Serializable object also follows the PrevAnthro and NextAnthro
''' references, so serializing one record carries the records linked to it.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cAnthro
    Inherits cWICBusinessObject

#Region " Additional Properties "
    ''' <summary>
    ''' Links to neighbouring measurement records, assigned from outside the class. They are not
    ''' copied by CloneMe, so a clone starts unlinked.
    ''' </summary>
    Private _prevAnthro As cAnthro
    Private _nextAnthro As cAnthro
    Private _IsClinicScalesCd As String
    Private _IsScaleCdWt As Boolean
    Private _isscalecdHt As Boolean
    Private _isScalecdHead As Boolean
    Private _isscalecdBirth As Boolean
    ''' <summary>
    ''' Cache behind RecordedDtString; the getter rebuilds it from _RecordedDt on each read.
    ''' </summary>
    Private _recordeddtstring As String
    ''' <summary>
    ''' Set only through the write-only BirthDate property. While it is Nothing,
    ''' MeasurementBefore24Months, InfantMeasurement and EnableRisk135 all return False.
    ''' </summary>
    Private _birthDt As Nullable(Of DateTime)
    ''' <summary>
    ''' The three display strings start as empty rather than Nothing, so callers can concatenate
    ''' them before anything is assigned.
    ''' </summary>
    Private _displayAtAge As String = String.Empty
    Private _AtAge As String = String.Empty
    Private _AtAAge As String = String.Empty
    ''' <summary>
    ''' Tri-state flags that stay Nothing until set. Like every field in this region, CloneMe does
    ''' not copy them.
    ''' </summary>
    Private _PrematureIn142a As Nullable(Of Boolean)
    Private _PrematureIn142b As Nullable(Of Boolean)
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="isNew"></param><param name="partID"></param><param name="staffpersonid"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal isNew As Boolean, ByVal partID As Guid, ByVal staffpersonid As Guid)
        ' A new record gets a fresh ID and current timestamps. Audit times are in UTC, while
        ' RecordedDt and CollectedDt take local Now with the local offset. The reason-code strings
        ' start empty rather than Nothing.
        If isNew Then
            Me._ID = Guid.NewGuid
            ' This placeholder is overwritten a few lines below by staffpersonid, so the insert
            ' stamp ends up as the caller's staff person. The modify stamp keeps its fresh random
            ' Guid.
            Me._InsertStfpID = Guid.NewGuid ' anonymous until we save
            Me._InsertDt = Date.UtcNow
            Me._ModifyStfpID = Guid.NewGuid ' anonymous until we save
            Me._ModifyDt = Date.UtcNow
            Me._RecordedDt = DateTime.Now
            Me._CollectedDt = DateTime.Now
            Me._Part_ID = partID
            Me._BirthMeasureIn = False
            Me._BirthMeasureUnknIn = False
            Me._InsertStfpID = staffpersonid
            Me._InaccurateWeightRsnCd = String.Empty
            Me._InaccurateHeightRsnCd = String.Empty
        End If
        ' Runs for new and existing records alike. When the base class reports a change, the
        ' modify stamp is replaced with a new Guid and the current UTC time.
        If Me.isChanged Then
            Me._ModifyStfpID = Guid.NewGuid
            Me._ModifyDt = Date.UtcNow
        End If
    End Sub
    ''' <summary>
    ''' The gestation value stores whole weeks in its integer part and extra days in its first
    ''' decimal digit. For example, 36.3 gives WeekGest 36 and (36.3 Mod 1) * 10 = 3, producing "36
    ''' 3/7". A value of Nothing, zero or a negative number gives "NA".
    ''' </summary>
    Public ReadOnly Property WeeksGestationString As String
        Get
            Dim sWeek As String = String.Empty
            If Me.WeeksGestationNr IsNot Nothing Then
                If (Me.WeeksGestationNr > 0) Then
                    Dim WeekGest As Integer = Convert.ToInt32(Math.Truncate(Me.WeeksGestationNr.Value))
                    ' Convert.ToInt32 on a Decimal rounds to the nearest integer, with halves
                    ' going to the even neighbour. A second decimal digit, as in 36.35, therefore
                    ' rounds the day count: 3.5 becomes 4.
                    Dim AddedWeeks As Integer = Convert.ToInt32((Me.WeeksGestationNr Mod 1) * 10)
                    sWeek = WeekGest.ToString() & " " & AddedWeeks.ToString() + "/7"
                Else
                    sWeek = "NA"
                End If
            Else
                sWeek = "NA"
            End If
            Return sWeek
        End Get
    End Property
    ''' <summary>
    ''' Same weeks-and-days formatting as WeeksGestationString, applied to the diagnosed gestation
    ''' value. For example, 38.1 gives "38 1/7", and Nothing or a value of zero or less gives "NA".
    ''' </summary>
    Public ReadOnly Property DiagnosedWeeksGestationString As String
        Get
            Dim sWeek As String = String.Empty
            If Me.DiagnosedWeeksGestationNr IsNot Nothing Then
                If (Me.DiagnosedWeeksGestationNr > 0) Then
                    Dim WeekGest As Integer = Convert.ToInt32(Math.Truncate(Me.DiagnosedWeeksGestationNr.Value))
                    Dim AddedWeeks As Integer = Convert.ToInt32((Me.DiagnosedWeeksGestationNr Mod 1) * 10)
                    sWeek = WeekGest.ToString() & " " & AddedWeeks.ToString() + "/7"
                Else
                    sWeek = "NA"
                End If
            Else
                sWeek = "NA"
            End If
            Return sWeek
        End Get
    End Property

    ''' <summary>
    ''' Write-only: the birth date is supplied by the caller before the age-based properties are
    ''' read and cannot be read back from this object.
    ''' </summary>
    Public WriteOnly Property BirthDate As Nullable(Of DateTime)
        Set(ByVal value As Nullable(Of DateTime))
            Me._birthDt = value
        End Set
    End Property

    Public Property RecordedDtString() As String
        Get
            If Me._RecordedDt.ToString() <> String.Empty Then
                ' A value whose offset-local hour is 0 is treated as date-only and formatted as
                ' stored. Converting it with ToLocalTime under a different offset could move it
                ' into the previous or next day. Any other value is shown in the machine's local
                ' time.
                If Me._RecordedDt.Hour = 0 Then
                    Me._recordeddtstring = Me._RecordedDt.ToString("MM/dd/yyyy")
                Else
                    Me._recordeddtstring = Me._RecordedDt.ToLocalTime().ToString("MM/dd/yyyy")
                End If
            End If
            Return Me._recordeddtstring
        End Get
        Set(ByVal value As String)
            Me._recordeddtstring = value

        End Set
    End Property
    Public Property IsScaleCdwt() As Boolean
        Get
            Return Me._IsScaleCdWt
        End Get
        Set(ByVal value As Boolean)
            Me._IsScaleCdWt = value
        End Set
    End Property
    Public Property IsScaleCdHt() As Boolean
        Get
            Return Me._isscalecdHt
        End Get
        Set(ByVal value As Boolean)
            Me._isscalecdHt = value
        End Set
    End Property
    
    Public Property IsScaleCdHead() As Boolean
        Get
            Return Me._isScalecdHead
        End Get
        Set(ByVal value As Boolean)
            Me._isScalecdHead = value
        End Set
    End Property
    Public Property IsScaleCdBt() As Boolean
        Get
            Return Me._isscalecdBirth
        End Get
        Set(ByVal value As Boolean)
            Me._isscalecdBirth = value
        End Set
    End Property
    Public Property ClinicScalescd() As String
        Get
            Return Me._IsClinicScalesCd
        End Get
        Set(ByVal value As String)
            Me._IsClinicScalesCd = value
        End Set
    End Property
    ''' <summary>
    ''' Plain reference to the record before this one. Nothing marks the start of a chain, and the
    ''' object does not keep PrevAnthro and NextAnthro consistent with each other.
    ''' </summary>
    Public Property PrevAnthro As cAnthro
        Get
            Return Me._prevAnthro

        End Get
        Set(ByVal value As cAnthro)
            Me._prevAnthro = value

        End Set
    End Property

    Public Property NextAnthro As cAnthro
        Get
            Return Me._nextAnthro

        End Get
        Set(ByVal value As cAnthro)
            Me._nextAnthro = value
        End Set
    End Property

    ''' <summary>
    ''' A BMI of exactly 0 means height or weight is missing and is shown as an empty string.
    ''' Otherwise the "#.0" pattern keeps one decimal and drops a leading zero: 22.46 becomes "22.5"
    ''' and 0.5 becomes ".5".
    ''' </summary>
    Public ReadOnly Property BMIInString() As String
        Get
            Dim retVal As String
            retVal = String.Empty
            Dim dBMI As Decimal = Me.BMI
            If dBMI = 0D Then
                retVal = String.Empty
            Else
                retVal = String.Format("{0:#.0}", dBMI)
            End If
            Return retVal
        End Get
    End Property
    Public ReadOnly Property BMI() As Decimal
        Get
             ' Recomputed on every read from the current height and weight; nothing is cached.
             Return CalculateBMI()
        End Get
    End Property
    Public Overridable Property PrematureIn142a() As Nullable(Of Boolean)
        Get
            Return _PrematureIn142a
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            _PrematureIn142a = Value
        End Set
    End Property
    Public Overridable Property PrematureIn142b() As Nullable(Of Boolean)
        Get
            Return _PrematureIn142b
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            _PrematureIn142b = Value
        End Set
    End Property
    ''' <summary>
    ''' Passes inches and pounds to the base-class overload only when both are present. If either is
    ''' Nothing, the function ends without a Return and yields the Decimal default of 0, which
    ''' BMIInString relies on.
    ''' </summary>
    Public Overloads Function CalculateBMI() As Decimal
        If Me.HeightInches IsNot Nothing Then
            If Me.WeightLBS IsNot Nothing Then
                Return MyBase.CalculateBMI(Me.HeightInches.Value, Me.WeightLBS.Value)
            End If
        End If
    End Function

    ''' <summary>
    ''' Metric weight is derived from the pounds field on each read and is Nothing when no weight is
    ''' recorded. The setter never changes _WeightLBS.
    ''' </summary>
    Public Property WeightKgs As Nullable(Of Decimal)
        Get
            Dim kgVal As Nullable(Of Decimal) = Nothing
            If Me._WeightLBS IsNot Nothing Then
                kgVal = MetricConvertor.ToKGs(Me._WeightLBS.Value)
            End If
            Return kgVal
        End Get

        Set(value As Nullable(Of Decimal))
            Dim ignore As Decimal = value.Value
        End Set
    End Property
    ''' <summary>
    ''' Centimetres are derived from the inches field via MetricConvertor.ToCMs and are Nothing
    ''' without a height. Assigning through the setter does not change _HeightInches.
    ''' </summary>
    Public Property HeightCms As Nullable(Of Decimal)
        Get
            Dim cmVal As Nullable(Of Decimal) = Nothing
            If Me._HeightInches IsNot Nothing Then
                cmVal = MetricConvertor.ToCMs(Me._HeightInches.Value)
            End If
            Return cmVal
        End Get
        Set(value As Nullable(Of Decimal))
            Dim intvalue As Single = Convert.ToSingle(value.Value)
        End Set

    End Property
    ''' <summary>
    ''' Same derivation as HeightCms, applied to the circumference field. The setter leaves
    ''' _CircumferenceInches unchanged.
    ''' </summary>
    Public Property CircumferenceCms As Nullable(Of Decimal)
        Get
            Dim cmVal As Nullable(Of Decimal) = Nothing
            If Me._CircumferenceInches IsNot Nothing Then
                cmVal = MetricConvertor.ToCMs(Me._CircumferenceInches.Value)
            End If
            Return cmVal
        End Get
        Set(value As Nullable(Of Decimal))
            Dim intvalue As Single = Convert.ToSingle(value.Value)
        End Set
    End Property
    ''' <summary>
    ''' Needs both CollectedDt and the birth date; otherwise the result is False. The collection
    ''' date is cut to its calendar date in its own offset and must fall strictly before the birth
    ''' date plus 24 months. A collection one day before that date gives True; on the date itself it
    ''' gives False.
    ''' </summary>
    Public ReadOnly Property MeasurementBefore24Months As Boolean
        Get
            Dim m24 As Boolean = False
            ' if entered before anthro of 24 months old?
            If Me._CollectedDt IsNot Nothing AndAlso Me._birthDt IsNot Nothing Then
                Dim m24Date As DateTime = DateAdd(DateInterval.Month, 24, Me._birthDt.Value)
                Dim anthroDate As DateTime = _CollectedDt.Value.Date
                If anthroDate < m24Date Then
                    m24 = True
                End If
            End If
            Return m24
        End Get
    End Property
    Public ReadOnly Property InfantMeasurement As Boolean
        Get
            Dim infantMeasure As Boolean = False
            ' if entered with anthro 1 year or less
            If Me._CollectedDt IsNot Nothing AndAlso Me._birthDt IsNot Nothing Then
                ' Despite the variable name, the cutoff here is birth date plus one year. The
                ' strict less-than makes a measurement collected on the first birthday count as
                ' not infant.
                Dim m24Date As DateTime = DateAdd(DateInterval.Year, 1, Me._birthDt.Value)
                Dim anthroDate As DateTime = _CollectedDt.Value.Date
                If anthroDate < m24Date Then
                    infantMeasure = True
                End If
            End If
            Return infantMeasure
        End Get
    End Property
    ''' <summary>
    ''' routine - calculate integer age in months
    ''' </summary>
    ''' <param name="theDate">Nullable(Of DateTime)</param>
    ''' <param name="asOf">DateTime</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalculateAgeInMonths(ByVal theDate As Nullable(Of DateTime), asOf As DateTime) As Integer
        Dim inMax As Integer = 0
        If theDate IsNot Nothing Then
            Dim difference As Long = DateDiff(DateInterval.Month, theDate.Value, asOf, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            ' Only large positive differences are capped at Int32.MaxValue; negative differences
            ' are passed to Convert.ToInt32 unchanged.
            If difference < Int32.MaxValue Then
                inMax = Convert.ToInt32(difference)
            Else
                inMax = Int32.MaxValue
            End If

            ' make sure based upon date comparison - if asOf >= theDate but less than theDate + difference
            ' then the actual difference in months is less by 1...

            If asOf.Date >= theDate.Value.Date Then
                ' ok, asof date is after or same as thedate
                If asOf.Date < theDate.Value.Date.AddMonths(inMax) Then
                    inMax = inMax - 1
                End If

            Else
                ' ok, asof date is before the date theDate is after, make sure age not 'raised' inadvertently
                If (theDate.Value.Date.AddMonths(inMax)) < asOf.Date Then
                    inMax = inMax + 1
                End If
            End If
        End If
        Return inMax
    End Function
    ''' <summary>
    ''' True only while the age in completed months, counted from the birth date to today's local
    ''' date, is between 1 and 60 inclusive. The flag uses the current date, not CollectedDt, so the
    ''' same record can change value from one day to the next.
    ''' </summary>
    Public ReadOnly Property EnableRisk135() As Boolean
        Get
            Dim onRisk135 As Boolean = False
            If _birthDt IsNot Nothing Then
                Dim age As Integer = CalculateAgeInMonths(_birthDt.Value.Date, Date.Today.Date)
                If age >= 1 AndAlso age <= 60 Then
                    onRisk135 = True
                End If
            End If
            Return onRisk135
        End Get
    End Property
    Public Property DisplayAtAge As String
        Set(ByVal value As String)
            _displayAtAge = value
        End Set
        Get
            Return _displayAtAge
        End Get
    End Property
    Public Property AtAge As String
        Set(ByVal value As String)
            _AtAge = value
        End Set
        Get
            Return _AtAge
        End Get
    End Property
    Public Property AtAAge As String
        Set(ByVal value As String)
            _AtAAge = value
        End Set
        Get
            Return _AtAAge
        End Get
    End Property
    ''' <summary>
    ''' True only when the record is flagged as a birth measurement and has no weight yet. Entering
    ''' a weight turns the flag off.
    ''' </summary>
    Public ReadOnly Property EnableUnknown() As Boolean
        Get
            Dim result As Boolean = False
            If _BirthMeasureIn Then
                result = True
            End If
            If result AndAlso _WeightLBS IsNot Nothing Then
                result = False
            End If
            Return result
        End Get

    End Property
    Public ReadOnly Property BMIVisible() As Boolean
        Get
            Return True

        End Get
    End Property
    ''' <summary>
    ''' Default indexer taking three arguments, so obj(isWeight, value, infant) works without naming
    ''' the property. A unit label is added only to weights and only when the formatted text is not
    ''' empty: " Lbs/Oz" for infant weights and " Lbs" otherwise. Heights and circumferences come
    ''' back without a label.
    ''' </summary>
    Default Public ReadOnly Property convertDecimaltoFractionWithLabel(ByVal Isweight As Boolean, ByVal weight As Decimal, ByVal inf As Boolean) As String
        Get
            Dim FracValue As String = String.Empty
            FracValue = Me.ConvertDecimaltoFraction(Isweight, weight, inf)
            If FracValue <> String.Empty Then
                If Isweight = True Then
                    If inf = True Then
                        FracValue = FracValue + " Lbs/Oz"
                    Else
                        FracValue = FracValue + " Lbs"
                    End If

                End If

            End If
            Return FracValue
        End Get
    End Property

    ''' <summary>
    ''' Splits a value into its whole part and a rounded fraction. The step depends on the flags:
    ''' infant weights round to sixteenths shown as an ounce count, other weights to quarters, and
    ''' everything else to eighths. The whole part and fraction are joined with " - ".
    ''' </summary>
    Public Function ConvertDecimaltoFraction(ByVal Isweight As Boolean, ByVal decimalValue As Decimal, ByVal inf As Boolean) As String
        Dim retVal As String = String.Empty
        Dim decPointValue As Decimal = 0.0
        Dim preDecPntValue As String = String.Empty
        ' The branch is chosen by whether the value's text contains a period. Decimals keep their
        ' scale, so 12.0 still takes this path, ends with an empty fraction, and returns "12".
        If decimalValue.ToString().IndexOf(".") >= 0 Then

            Dim PreDecPointPart As Integer = Convert.ToInt32(Math.Truncate(decimalValue))
            preDecPntValue = PreDecPointPart.ToString()
            If Isweight = True Then
                If inf = True Then
                    ' The fraction is taken from absolute values, so negative inputs get the same
                    ' fraction as positive ones. Example: 7.3 gives 0.3 * 16 = 4.8, which rounds
                    ' to 5, and 5/16 = 0.3125 falls under 0.375, giving "5" ounces and the final
                    ' text "7 - 5".
                    decPointValue = ((Math.Round(((Math.Abs(decimalValue) - Math.Abs(PreDecPointPart)) * 16), MidpointRounding.AwayFromZero)) / 16D)
                    Select Case decPointValue
                        Case Is < 0.0625

                            retVal = String.Empty
                        Case Is < 0.125

                            retVal = "1"
                        Case Is < 0.1875

                            retVal = "2"
                        Case Is < 0.25

                            retVal = "3"
                        Case Is < 0.3125

                            retVal = "4"
                        Case Is < 0.375

                            retVal = "5"
                        Case Is < 0.4375

                            retVal = "6"
                        Case Is < 0.5

                            retVal = "7"
                        Case Is < 0.5625

                            retVal = "8"
                        Case Is < 0.625

                            retVal = "9"
                        Case Is < 0.6875

                            retVal = "10"
                        Case Is < 0.75

                            retVal = "11"
                        Case Is < 0.8125

                            retVal = "12"
                        Case Is < 0.875

                            retVal = "13"
                        Case Is < 0.9375

                            retVal = "14"
                        Case Is < 1.0

                            retVal = "15"
                        ' Reached when the fraction rounds up to a whole 1.0. Example: 7.98 gives
                        ' 0.98 * 16 = 15.68, which rounds to 16, so the fraction is dropped and
                        ' the whole part becomes Convert.ToInt32(7.98) = 8.
                        Case Else
                            retVal = String.Empty
                            preDecPntValue = Convert.ToInt32(decimalValue)
                    End Select

                Else

                    ' Other weights round to quarter pounds. Example: 10.6 gives 0.6 * 4 = 2.4,
                    ' which rounds to 2, then 0.5, so the result is "10 - 1/2".
                    decPointValue = ((Math.Round(((Math.Abs(decimalValue) - Math.Abs(PreDecPointPart)) * 4), MidpointRounding.AwayFromZero)) / 4D)
                    Select Case decPointValue
                        Case Is < 0.25
                            retVal = String.Empty
                        Case Is < 0.5
                            retVal = "1/4"
                        Case Is < 0.75
                            retVal = "1/2"
                        Case Is < 1.0
                            retVal = "3/4"
                        Case Else
                            retVal = String.Empty
                            preDecPntValue = Convert.ToInt32(decimalValue)
                    End Select
                End If

            Else
                ' Non-weight measurements round to eighths. Example: 30.3 gives 0.3 * 8 = 2.4,
                ' which rounds to 2, then 0.25, so "1/4" is chosen and the result is "30 - 1/4".
                decPointValue = ((Math.Round(((Math.Abs(decimalValue) - Math.Abs(PreDecPointPart)) * 8), MidpointRounding.AwayFromZero)) / 8D)
                Select Case decPointValue
                    Case Is < 0.125
                        retVal = String.Empty
                    Case Is < 0.25
                        retVal = "1/8"
                    Case Is < 0.375
                        retVal = "1/4"
                    Case Is < 0.5
                        retVal = "3/8"
                    Case Is < 0.625
                        retVal = "1/2"
                    Case Is < 0.75
                        retVal = "5/8"
                    Case Is < 0.875
                        retVal = "3/4"
                    Case Is < 1.0
                        retVal = "7/8"
                    Case Else
                        retVal = String.Empty
                        preDecPntValue = Convert.ToInt32(decimalValue)
                End Select

            End If

        Else
            preDecPntValue = decimalValue.ToString()
        End If
        ' The fraction is joined only when both parts are present. An empty fraction leaves just
        ' the whole number, such as "8" or "12".
        Select Case True
                Case (Not String.IsNullOrWhiteSpace(retVal) AndAlso Not String.IsNullOrWhiteSpace(preDecPntValue))

                    If preDecPntValue.Equals("-") Then
                        preDecPntValue = preDecPntValue & " " & retVal
                    Else
                        ' Truncating a value between -1 and 0 gives a whole part of "0", which
                        ' would lose the sign. Example: -0.5 as a height becomes "-0 - 1/2".
                        ' Values like -2.5 already keep the sign in "-2", giving "-2 - 1/2".
                        If preDecPntValue.Equals("0") Then
                            If (decimalValue < 0) Then
                                preDecPntValue = "-" & preDecPntValue
                            End If
                            End If
                            preDecPntValue = preDecPntValue & " - " & retVal
                    End If
            Case (String.IsNullOrWhiteSpace(preDecPntValue))

                preDecPntValue = retVal
        End Select
        Return preDecPntValue
    End Function
    ''' <summary>
    ''' Leaves every field at its default, with no ID or timestamps generated. CloneMe relies on
    ''' this before copying values in.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region


#Region " Constructors "

    

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' The Overridable properties in this region are plain pass-throughs to the backing fields
    ''' under Private Components. The constructor and CloneMe use those fields directly, bypassing
    ''' any override.
    ''' </summary>
    Public Overridable Property ID As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property
    Public Overridable Property Part_ID As Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal Value As Guid)
            _Part_ID = Value
        End Set
    End Property
    Public Overridable Property HeightInches As Nullable(Of Decimal) 
        Get
            Return _HeightInches
        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            _HeightInches = Value
        End Set
    End Property
    Public Overridable Property WeightLBS As Nullable(Of Decimal) 
        Get
            Return _WeightLBS
        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            _WeightLBS = Value
        End Set
    End Property
    Public Overridable Property CircumferenceInches As Nullable(Of Decimal) 
        Get
            Return _CircumferenceInches
        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            _CircumferenceInches = Value
        End Set
    End Property
    Public Overridable Property BirthMeasureIn As Boolean
        Get
            Return _BirthMeasureIn
        End Get
        Set(ByVal Value As Boolean)
            _BirthMeasureIn = Value
        End Set
    End Property
    Public Overridable Property InaccurateHeightRsnCd As String
        Get
            Return _InaccurateHeightRsnCd
        End Get
        Set(ByVal Value As String)
            _InaccurateHeightRsnCd = Value
        End Set
    End Property
    Public Overridable Property InaccurateWeightRsnCd As String
        Get
            Return _InaccurateWeightRsnCd
        End Get
        Set(ByVal Value As String)
            _InaccurateWeightRsnCd = Value
        End Set
    End Property
    Public Overridable Property BirthMeasureUnknIn As Boolean
        Get
            Return _BirthMeasureUnknIn
        End Get
        Set(ByVal Value As Boolean)
            _BirthMeasureUnknIn = Value
        End Set
    End Property
    Public Overridable Property PrematureIn() As Nullable(Of Boolean)
        Get
            Return _PrematureIn
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            _PrematureIn = Value
        End Set
    End Property
    Public Overridable Property LGAIn() As Nullable(Of Boolean)
        Get
            Return _LGAIn
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            _LGAIn = Value
        End Set
    End Property
    Public Overridable Property InadequateWeightGainIn() As Nullable(Of Boolean)
        Get
            Return _InadequateWeightGainIn
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            _InadequateWeightGainIn = Value
        End Set
    End Property
    Public Overridable Property ExcessiveWeightGainIn() As Nullable(Of Boolean)
        Get
            Return _ExcessiveWeightGainIn
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            _ExcessiveWeightGainIn = Value
        End Set
    End Property
    Public Overridable Property InsertStfpID As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As Guid)
            _InsertStfpID = Value
        End Set
    End Property
    Public Overridable Property InsertDt As DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As DateTime)
            _InsertDt = Value
        End Set
    End Property
    Public Overridable Property ModifyStfpID As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal Value As Guid)
            _ModifyStfpID = Value
        End Set
    End Property
    Public Overridable Property ModifyDt As DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal Value As DateTime)
            _ModifyDt = Value
        End Set
    End Property
    ''' <summary>
    ''' RecordedDt is a non-nullable DateTimeOffset, while CollectedDt is nullable. Only CollectedDt
    ''' feeds the age-window flags, and only RecordedDt feeds RecordedDtString.
    ''' </summary>
    Public Overridable Property RecordedDt As DateTimeOffset
        Get
            Return _RecordedDt
        End Get
        Set(ByVal Value As DateTimeOffset)
            _RecordedDt = Value
        End Set
    End Property
    Public Overridable Property RecordedDtAsSaved As DateTimeOffset
        Get
            Return _RecordedDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset)
            _RecordedDtAsSaved = Value
        End Set
    End Property
    Public Overridable Property RecordedDtDate As DateTime
        Get
            Return _RecordedDtDate
        End Get
        Set(ByVal Value As DateTime)
            _RecordedDtDate = Value
        End Set
    End Property
    Public Overridable Property CollectedDt As Nullable(Of DateTimeOffset) 
        Get
            Return _CollectedDt
        End Get
        Set(ByVal Value As Nullable(Of DateTimeOffset))
            _CollectedDt = Value
        End Set
    End Property
    Public Overridable Property CollectedDtAsSaved As Nullable(Of DateTimeOffset) 
        Get
            Return _CollectedDtAsSaved
        End Get
        Set(ByVal Value As Nullable(Of DateTimeOffset))
            _CollectedDtAsSaved = Value
        End Set
    End Property
    Public Overridable Property CollectedDtDate As Nullable(Of DateTime) 
        Get
            Return _CollectedDtDate
        End Get
        Set(ByVal Value As Nullable(Of DateTime))
            _CollectedDtDate = Value
        End Set
    End Property
    ''' <summary>
    ''' The integer part holds weeks and the first decimal digit holds days, as read by
    ''' WeeksGestationString. For example, 36.3 is read as 36 weeks and 3 days.
    ''' </summary>
    Public Overridable Property WeeksGestationNr As Nullable(Of Decimal) 
        Get
            Return _WeeksGestationNr
        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            _WeeksGestationNr = Value
        End Set
    End Property
    Public Overridable Property DiagnosedWeeksGestationNr As Nullable(Of Decimal) 
        Get
            Return _DiagnosedWeeksGestationNr
        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            _DiagnosedWeeksGestationNr = Value
        End Set
    End Property
    ''' <summary>
    ''' The visit type the measurement was taken at; "PG" marks a pregnancy visit. It is not part
    ''' of the service record, so it stays Nothing until set.
    ''' </summary>
    Public Overridable Property ANTHRO_VISIT_TYPCd As String
    ''' <summary>
    ''' Descriptors of tracked properties, whose Name keys their OriginalValues entries.
    ''' </summary>
    Public Shared ReadOnly BirthMeasureInProperty As System.Reflection.PropertyInfo = GetType(cAnthro).GetProperty("BirthMeasureIn")
    ''' <summary>
    ''' The strings passed to GetProperty must match the property names exactly. After a rename,
    ''' GetProperty returns Nothing and these fields are Nothing.
    ''' </summary>
    Public Shared ReadOnly WeeksGestationNrProperty As System.Reflection.PropertyInfo = GetType(cAnthro).GetProperty("WeeksGestationNr")

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' True for records not yet stored or with changes flagged by the base class. RemoveUnchanged
    ''' below returns the exact opposite for the same object state.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return Me.isNew OrElse Me.isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (Me.isNew OrElse Me.isChanged)
    End Function

    ''' <summary>
    ''' Copies the persisted fields one by one into an object built with the parameterless
    ''' constructor, so the clone keeps the same ID and audit stamps. Nothing from Additional
    ''' Properties is carried over: links, scale flags, birth date, the 142a/142b flags, the display
    ''' strings and ANTHRO_VISIT_TYPCd keep their defaults in the clone.
    ''' </summary>
    Public Overridable Function CloneMe() As cAnthro
        Dim target As New cAnthro()
        
        target.ID = Me._ID
        target.Part_ID = Me._Part_ID
        target.HeightInches = Me._HeightInches
        target.WeightLBS = Me._WeightLBS
        target.CircumferenceInches = Me._CircumferenceInches
        target.BirthMeasureIn = Me._BirthMeasureIn
        target.InaccurateHeightRsnCd = Me._InaccurateHeightRsnCd
        target.InaccurateWeightRsnCd = Me._InaccurateWeightRsnCd
        target.BirthMeasureUnknIn = Me._BirthMeasureUnknIn
        target.PrematureIn = Me._PrematureIn
        target.LGAIn = Me._LGAIn
        target.InadequateWeightGainIn = Me._InadequateWeightGainIn
        target.ExcessiveWeightGainIn = Me._ExcessiveWeightGainIn
        target.InsertStfpID = Me._InsertStfpID
        target.InsertDt = Me._InsertDt
        target.ModifyStfpID = Me._ModifyStfpID
        target.ModifyDt = Me._ModifyDt
        target.RecordedDt = Me._RecordedDt
        target.RecordedDtAsSaved = Me._RecordedDtAsSaved
        target.RecordedDtDate = Me._RecordedDtDate
        target.CollectedDt = Me._CollectedDt
        target.CollectedDtAsSaved = Me._CollectedDtAsSaved
        target.CollectedDtDate = Me._CollectedDtDate
        target.WeeksGestationNr = Me._WeeksGestationNr
        target.DiagnosedWeeksGestationNr = Me._DiagnosedWeeksGestationNr
        Return target
    End Function

#End Region

#Region " Private Components "

    ''' <summary>
    ''' Backing fields for the Public Properties region. The constructor assigns them directly, and
    ''' CloneMe reads them directly.
    ''' </summary>
    Private _ID As Guid
    Private _Part_ID As Guid
    Private _HeightInches As Nullable(Of Decimal) 
    Private _WeightLBS As Nullable(Of Decimal) 
    Private _CircumferenceInches As Nullable(Of Decimal) 
    Private _BirthMeasureIn As Boolean
    Private _InaccurateHeightRsnCd As String
    Private _InaccurateWeightRsnCd As String
    Private _BirthMeasureUnknIn As Boolean
    Private _PrematureIn As Nullable(Of Boolean)
    Private _LGAIn As Nullable(Of Boolean)
    Private _InadequateWeightGainIn As Nullable(Of Boolean)
    Private _ExcessiveWeightGainIn As Nullable(Of Boolean)
    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    Private _ModifyStfpID As Guid
    Private _ModifyDt As DateTime
    Private _RecordedDt As DateTimeOffset
    Private _RecordedDtAsSaved As DateTimeOffset
    Private _RecordedDtDate As DateTime
    Private _CollectedDt As Nullable(Of DateTimeOffset) 
    Private _CollectedDtAsSaved As Nullable(Of DateTimeOffset) 
    Private _CollectedDtDate As Nullable(Of DateTime) 
    Private _WeeksGestationNr As Nullable(Of Decimal) 
    Private _DiagnosedWeeksGestationNr As Nullable(Of Decimal) 

#End Region


End Class

#End Region
