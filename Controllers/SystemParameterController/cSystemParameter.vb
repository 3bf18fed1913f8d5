Namespace SystemParameterController.Interface.BusinessEntities

    ''' <summary>
    ''' One state setting. Depending on the setting, its value is text, a decimal, an integer or a
    ''' min/max pair; the other values are Nothing.
    ''' </summary>
    Public Class cSystemParameter

        Private _name As String
        Private _characterValue As String
        ''' <summary>
        ''' Nullable so an empty or absent field stays Nothing instead of 0; GetSystemParameter
        ''' parses the third field with the invariant culture, so "1.5" gives 1.5 on any machine.
        ''' </summary>
        Private _decimalValue As Decimal?
        Private _integerValue As Integer?
        Private _pairMin As Decimal?
        Private _pairMax As Decimal?

        ''' <summary>
        ''' The name trimmed as in the file; lookups ignore case, so a request in other casing gets
        ''' the file's spelling back.
        ''' </summary>
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        ''' <summary>
        ''' The second field unparsed, or Nothing when it is empty or missing.
        ''' </summary>
        Public Property CharacterValue() As String
            Get
                Return _characterValue
            End Get
            Set(ByVal value As String)
                _characterValue = value
            End Set
        End Property

        Public Property DecimalValue() As Decimal?
            Get
                Return _decimalValue
            End Get
            Set(ByVal value As Decimal?)
                _decimalValue = value
            End Set
        End Property

        Public Property IntegerValue() As Integer?
            Get
                Return _integerValue
            End Get
            Set(ByVal value As Integer?)
                _integerValue = value
            End Set
        End Property

        ''' <summary>
        ''' PairMin and PairMax come from the fifth and sixth fields separately, so either may hold
        ''' a value while the other stays Nothing.
        ''' </summary>
        Public Property PairMin() As Decimal?
            Get
                Return _pairMin
            End Get
            Set(ByVal value As Decimal?)
                _pairMin = value
            End Set
        End Property

        Public Property PairMax() As Decimal?
            Get
                Return _pairMax
            End Get
            Set(ByVal value As Decimal?)
                _pairMax = value
            End Set
        End Property

    End Class

End Namespace
