Namespace BloodworkRiskValueController.Interface.BusinessEntities

    ''' <summary>
    ''' The lowest normal value of one blood test (BloodCd HGB, hemoglobin in g/dL, or HCT, hematocrit in %) at one
    ''' clinic altitude and smoking code, by pregnancy trimester, by age of a woman not pregnant, and by age of an
    ''' infant or child (under 1 year applies from 6 months).
    ''' </summary>
    Public Class cBloodRiskValue

        ''' <summary>
        ''' The blood test code exactly as read from the first field of the data file.
        ''' GetBWRiskValues compares that field case-insensitively against a trimmed query, but
        ''' stores the field unchanged, so callers should not assume BloodCd is upper case.
        ''' </summary>
        Private _bloodCd As String
        ''' <summary>
        ''' GetBWRiskValues returns one entry for each altitude and smoking combination in the file.
        ''' To get a single set of thresholds, a caller must also filter on this code and SmokingCd.
        ''' </summary>
        Private _altitudeCd As String
        ''' <summary>
        ''' Kept as text so that the empty non-smoker code stays distinct from "0". Converting it to
        ''' a number would merge the two.
        ''' </summary>
        Private _smokingCd As String
        ''' <summary>
        ''' The trimester and age-band thresholds are plain Decimals. An instance built other than
        ''' through GetBWRiskValues reports 0 for any of them that was never set.
        ''' </summary>
        Private _firstTrimesterLevelNr As Decimal
        Private _secondTrimesterLevelNr As Decimal
        Private _thirdTrimesterLevelNr As Decimal
        Private _ppUnder15LevelNr As Decimal
        Private _ppUnder18LevelNr As Decimal
        Private _ppOver18LevelNr As Decimal
        ''' <summary>
        ''' Unlike the other thresholds, the infant thresholds are nullable, so Nothing can mark a
        ''' missing value. GetBWRiskValues assigns each of them through Decimal.Parse, so rows it
        ''' loads always carry a value, and a field that does not parse throws instead of leaving
        ''' Nothing.
        ''' </summary>
        Private _infantUnder1YearNr As Decimal?
        Private _infantUnder2YearNr As Decimal?
        Private _infantUnder5YearNr As Decimal?

        Public Property BloodCd() As String
            Get
                Return _bloodCd
            End Get
            Set(ByVal value As String)
                _bloodCd = value
            End Set
        End Property

        Public Property AltitudeCd() As String
            Get
                Return _altitudeCd
            End Get
            Set(ByVal value As String)
                _altitudeCd = value
            End Set
        End Property

        Public Property SmokingCd() As String
            Get
                Return _smokingCd
            End Get
            Set(ByVal value As String)
                _smokingCd = value
            End Set
        End Property

        Public Property FirstTrimesterLevelNr() As Decimal
            Get
                Return _firstTrimesterLevelNr
            End Get
            Set(ByVal value As Decimal)
                _firstTrimesterLevelNr = value
            End Set
        End Property

        Public Property SecondTrimesterLevelNr() As Decimal
            Get
                Return _secondTrimesterLevelNr
            End Get
            Set(ByVal value As Decimal)
                _secondTrimesterLevelNr = value
            End Set
        End Property

        Public Property ThirdTrimesterLevelNr() As Decimal
            Get
                Return _thirdTrimesterLevelNr
            End Get
            Set(ByVal value As Decimal)
                _thirdTrimesterLevelNr = value
            End Set
        End Property

        Public Property PPUnder15LevelNr() As Decimal
            Get
                Return _ppUnder15LevelNr
            End Get
            Set(ByVal value As Decimal)
                _ppUnder15LevelNr = value
            End Set
        End Property

        Public Property PPUnder18LevelNr() As Decimal
            Get
                Return _ppUnder18LevelNr
            End Get
            Set(ByVal value As Decimal)
                _ppUnder18LevelNr = value
            End Set
        End Property

        Public Property PPOver18LevelNr() As Decimal
            Get
                Return _ppOver18LevelNr
            End Get
            Set(ByVal value As Decimal)
                _ppOver18LevelNr = value
            End Set
        End Property

        ''' <summary>
        ''' Test HasValue before reading Value, because reading Value on Nothing throws
        ''' InvalidOperationException.
        ''' </summary>
        Public Property InfantUnder1YearNr() As Decimal?
            Get
                Return _infantUnder1YearNr
            End Get
            Set(ByVal value As Decimal?)
                _infantUnder1YearNr = value
            End Set
        End Property

        Public Property InfantUnder2YearNr() As Decimal?
            Get
                Return _infantUnder2YearNr
            End Get
            Set(ByVal value As Decimal?)
                _infantUnder2YearNr = value
            End Set
        End Property

        Public Property InfantUnder5YearNr() As Decimal?
            Get
                Return _infantUnder5YearNr
            End Get
            Set(ByVal value As Decimal?)
                _infantUnder5YearNr = value
            End Set
        End Property

    End Class

End Namespace
