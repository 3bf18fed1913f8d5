Imports System.ComponentModel
Imports System.Reflection

Namespace [Interface].BusinessEntities

    ''' <summary>
    ''' The list every entity holds its children in: a List(Of T) that can also sort and search by property name.
    ''' </summary>
    <Serializable()>
    Public Class ClientList(Of T)
        Inherits List(Of T)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal collection As IEnumerable(Of T))
            MyBase.New(collection)
        End Sub

        ''' <summary>
        ''' Sorts the list in place by the named property; items whose value is Nothing come first when ascending.
        ''' Items with equal values keep their order.
        ''' </summary>
        Public Sub SortList(ByVal propertyName As String, ByVal direction As ListSortDirection)
            Dim keyed = Me.Select(Function(item) New With {.Item = item, .Key = GetValue(item, propertyName)}).ToList()
            Dim sorted = If(direction = ListSortDirection.Ascending,
                            keyed.OrderBy(Function(k) k.Key, New NothingFirstComparer()),
                            keyed.OrderByDescending(Function(k) k.Key, New NothingFirstComparer()))
            ReplaceRange(sorted.Select(Function(k) k.Item))
        End Sub

        ''' <summary>
        ''' The first item whose properties equal every criterion (key = property name in any case), or Nothing.
        ''' </summary>
        Public Function FindFirstInTheList(ByVal criteria As Hashtable) As T
            For Each item As T In Me
                If Matches(item, criteria) Then Return item
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' All items matching every criterion, in list order.
        ''' </summary>
        Public Function FindIntheList(ByVal criteria As Hashtable) As ClientList(Of T)
            Dim results As New ClientList(Of T)
            FindIntheList(criteria, results)
            Return results
        End Function

        ''' <summary>
        ''' Appends the items matching every criterion to results.
        ''' </summary>
        Public Sub FindIntheList(ByVal criteria As Hashtable, ByVal results As ClientList(Of T))
            For Each item As T In Me
                If Matches(item, criteria) Then results.Add(item)
            Next
        End Sub

        ''' <summary>
        ''' The rows around a value of the named numeric property, for interpolation: the row holding exactly that
        ''' value alone; else the nearest row and, second, the nearest row on the other side of the value. Past
        ''' either end of the list the last row is given twice. Empty when no row has a value.
        ''' </summary>
        Public Function FindClosestInTheList(ByVal propertyName As String, ByVal value As Decimal) As ClientList(Of T)
            Dim below As T = Nothing, above As T = Nothing
            Dim belowValue As Decimal? = Nothing, aboveValue As Decimal? = Nothing
            For Each item As T In Me
                Dim raw As Object = GetValue(item, propertyName)
                If raw Is Nothing Then Continue For
                Dim x As Decimal = Convert.ToDecimal(raw)
                If x = value Then Return New ClientList(Of T) From {item}
                If x < value AndAlso (Not belowValue.HasValue OrElse x > belowValue.Value) Then below = item : belowValue = x
                If x > value AndAlso (Not aboveValue.HasValue OrElse x < aboveValue.Value) Then above = item : aboveValue = x
            Next
            If belowValue.HasValue AndAlso aboveValue.HasValue Then
                If value - belowValue.Value <= aboveValue.Value - value Then Return New ClientList(Of T) From {below, above}
                Return New ClientList(Of T) From {above, below}
            End If
            If belowValue.HasValue Then Return New ClientList(Of T) From {below, below}
            If aboveValue.HasValue Then Return New ClientList(Of T) From {above, above}
            Return New ClientList(Of T)
        End Function

        ''' <summary>
        ''' Replaces the contents with the items given, which may be a query over this same list.
        ''' </summary>
        Public Sub ReplaceRange(ByVal items As IEnumerable(Of T))
            Dim buffered As List(Of T) = items.ToList()
            Clear()
            AddRange(buffered)
        End Sub

        Private Shared Function Matches(ByVal item As T, ByVal criteria As Hashtable) As Boolean
            For Each entry As DictionaryEntry In criteria
                If Not cWICBusinessObject.ValuesEqual(GetValue(item, CStr(entry.Key)), entry.Value) Then Return False
            Next
            Return True
        End Function

        Private Shared Function GetValue(ByVal item As T, ByVal propertyName As String) As Object
            If item Is Nothing Then Return Nothing
            Dim prop As PropertyInfo = cWICBusinessObject.FindProperty(item.GetType(), propertyName)
            If prop Is Nothing Then Throw New ArgumentException(String.Format("{0} has no property {1}.", item.GetType().Name, propertyName))
            Return prop.GetValue(item, Nothing)
        End Function

        Private Class NothingFirstComparer
            Implements IComparer(Of Object)

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer(Of Object).Compare
                If x Is Nothing Then Return If(y Is Nothing, 0, -1)
                If y Is Nothing Then Return 1
                Return Comparer.Default.Compare(x, y)
            End Function
        End Class

    End Class

End Namespace
