Imports System.Reflection

Namespace [Interface].BusinessEntities

    ''' <summary>
    ''' Base of every business entity. A record read from the service carries the values it was read with in
    ''' OriginalValues (keyed by property name); a record made on the client has none and counts as new.
    ''' </summary>
    <Serializable()>
    Public Class cWICBusinessObject
        Implements IDisposable

        Private _originalValues As New Hashtable
        Private ReadOnly _defaultValues As New Hashtable

        ''' <summary>
        ''' Names of properties left out of change tracking.
        ''' </summary>
        Protected _skippedProperties As List(Of String)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The values as read from the service, keyed by property name: the change-tracking baseline.
        ''' </summary>
        Public Property OriginalValues() As Hashtable
            Get
                Return _originalValues
            End Get
            Set(ByVal value As Hashtable)
                _originalValues = value
            End Set
        End Property

        ''' <summary>
        ''' Default values a screen records for a new record, keyed by property name.
        ''' </summary>
        Public ReadOnly Property DefaultValues() As Hashtable
            Get
                Return _defaultValues
            End Get
        End Property

        ''' <summary>
        ''' True for a record never read from the service: nothing was recorded as read.
        ''' </summary>
        Public ReadOnly Property isNew() As Boolean
            Get
                Return _originalValues Is Nothing OrElse _originalValues.Count = 0
            End Get
        End Property

        ''' <summary>
        ''' True when a tracked property of a record read from the service no longer holds the value it was read with.
        ''' </summary>
        Public ReadOnly Property isChanged() As Boolean
            Get
                If isNew Then Return False
                For Each entry As DictionaryEntry In _originalValues
                    Dim name As String = CStr(entry.Key)
                    If _skippedProperties IsNot Nothing AndAlso _skippedProperties.Contains(name) Then Continue For
                    Dim prop As PropertyInfo = FindProperty(Me.GetType(), name)
                    If prop Is Nothing Then Continue For
                    If Not ValuesEqual(prop.GetValue(Me, Nothing), entry.Value) Then Return True
                Next
                Return False
            End Get
        End Property

        Public Property LocalInsertDt() As DateTime
        Public Property LocalModifiedDt() As DateTime
        Public Property ModifiedDate() As String
        Public Property LocalModifiedDate() As String
        Public Property ModifiedUserName() As String

        ''' <summary>
        ''' Body-mass index from a height in inches and a weight in pounds (0 without a height).
        ''' </summary>
        Public Function CalculateBMI(ByVal heightInInches As Decimal, ByVal weightInPounds As Decimal) As Decimal
            If heightInInches <= 0D Then Return 0D
            Return weightInPounds * 703D / (heightInInches * heightInInches)
        End Function

        ''' <summary>
        ''' The last day of the month the date falls in.
        ''' </summary>
        Public Shared Function GetMonthLastDay(ByVal value As Date) As Date
            Return New Date(value.Year, value.Month, Date.DaysInMonth(value.Year, value.Month))
        End Function

        ''' <summary>
        ''' The readable, non-indexed public property of that name: the exact name first, else any case.
        ''' </summary>
        Friend Shared Function FindProperty(ByVal type As Type, ByVal name As String) As PropertyInfo
            Dim found As PropertyInfo = Nothing
            For Each p As PropertyInfo In type.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If p.CanRead AndAlso p.GetIndexParameters().Length = 0 AndAlso String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) Then
                    If p.Name = name Then Return p
                    If found Is Nothing Then found = p
                End If
            Next
            Return found
        End Function

        ''' <summary>
        ''' Equality of two boxed values; numbers of different types compare by value.
        ''' </summary>
        Friend Shared Function ValuesEqual(ByVal a As Object, ByVal b As Object) As Boolean
            If Object.Equals(a, b) Then Return True
            If a Is Nothing OrElse b Is Nothing Then Return False
            If IsNumeric(a) AndAlso IsNumeric(b) AndAlso Not TypeOf a Is String AndAlso Not TypeOf b Is String Then
                Return Convert.ToDecimal(a) = Convert.ToDecimal(b)
            End If
            Return False
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
