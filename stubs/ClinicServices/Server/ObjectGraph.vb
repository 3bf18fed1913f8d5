' Stand-in for the clinic web service: how the in-process server walks, copies and merges the records it keeps.
Imports System.Reflection
Imports Newtonsoft.Json
Imports TALMEBEX.Services.Base.BusinessObjects

Namespace TALMEBEX.ClinicProxyService

    ''' <summary>
    ''' Record trees of the data contract: every record derives from WICBusinessObject and holds its
    ''' children in array pairs named XList and XDeletedList.
    ''' </summary>
    Friend Module ObjectGraph

        ''' <summary>
        ''' A copy sharing nothing with the original, as a wire would deliver it.
        ''' </summary>
        Public Function Copy(Of T)(ByVal value As T) As T
            Return DirectCast(JsonConvert.DeserializeObject(JsonConvert.SerializeObject(value), value.GetType()), T)
        End Function

        ''' <summary>
        ''' Array properties holding child records: the live lists, or the XDeletedList ones.
        ''' </summary>
        Public Function ChildLists(ByVal type As Type, ByVal deleted As Boolean) As IEnumerable(Of PropertyInfo)
            Return type.GetProperties().Where(Function(p) IsChildList(p) AndAlso p.Name.EndsWith("DeletedList") = deleted)
        End Function

        Private Function IsChildList(ByVal p As PropertyInfo) As Boolean
            Return p.PropertyType.IsArray AndAlso GetType(WICBusinessObject).IsAssignableFrom(p.PropertyType.GetElementType())
        End Function

        Private Function Items(ByVal list As Object) As IEnumerable(Of Object)
            If list Is Nothing Then Return Enumerable.Empty(Of Object)()
            Return DirectCast(list, Array).Cast(Of Object)()
        End Function

        ''' <summary>
        ''' The root and every record below it, through the live lists, that is a T.
        ''' </summary>
        Public Iterator Function Rows(Of T As Class)(ByVal root As Object) As IEnumerable(Of T)
            If TypeOf root Is T Then Yield DirectCast(root, T)
            For Each p In ChildLists(root.GetType(), False)
                For Each child In Items(p.GetValue(root)).ToList()
                    For Each row In Rows(Of T)(child)
                        Yield row
                    Next
                Next
            Next
        End Function

        ''' <summary>
        ''' Identity of a record: its ID, or, for records without one, all its Guid keys.
        ''' </summary>
        Private Function KeyOf(ByVal row As Object) As String
            Dim idProperty = row.GetType().GetProperty("ID")
            If idProperty IsNot Nothing Then Return idProperty.GetValue(row).ToString()
            Return String.Join("|", row.GetType().GetProperties().
                               Where(Function(p) p.PropertyType Is GetType(Guid) OrElse p.PropertyType Is GetType(Guid?)).
                               Select(Function(p) p.Name & "=" & Convert.ToString(p.GetValue(row))))
        End Function

        ''' <summary>
        ''' Marks a record tree as stored: change flags cleared and deleted lists emptied.
        ''' </summary>
        Public Function Accept(Of T)(ByVal root As T) As T
            Dim flags = TryCast(root, WICBusinessObject)
            If flags IsNot Nothing Then
                flags.isNew = False
                flags.isChanged = False
            End If
            For Each p In ChildLists(root.GetType(), True)
                p.SetValue(root, Array.CreateInstance(p.PropertyType.GetElementType(), 0))
            Next
            For Each p In ChildLists(root.GetType(), False)
                For Each child In Items(p.GetValue(root))
                    Accept(child)
                Next
            Next
            Return root
        End Function

        ''' <summary>
        ''' Applies what a client sent to the stored tree: the fields of new or changed records are
        ''' taken, records not stored yet are added, records in the deleted lists are removed, at
        ''' every level. Records sent unchanged only carry their changed children.
        ''' </summary>
        Public Sub Merge(ByVal stored As Object, ByVal sent As Object)
            Dim flags = TryCast(sent, WICBusinessObject)
            If flags IsNot Nothing AndAlso (flags.isNew OrElse flags.isChanged) Then
                For Each p In stored.GetType().GetProperties().Where(Function(x) x.CanWrite AndAlso Not IsChildList(x))
                    p.SetValue(stored, p.GetValue(sent))
                Next
            End If

            For Each p In ChildLists(stored.GetType(), False)
                Dim kept As List(Of Object) = Items(p.GetValue(stored)).ToList()
                For Each row In Items(p.GetValue(sent))
                    Dim key = KeyOf(row)
                    Dim match = kept.FirstOrDefault(Function(k) KeyOf(k) = key)
                    If match Is Nothing Then
                        kept.Add(Accept(Copy(row)))
                    Else
                        Merge(match, row)
                    End If
                Next
                Dim deletedList = stored.GetType().GetProperty(p.Name.Substring(0, p.Name.Length - 4) & "DeletedList")
                If deletedList IsNot Nothing Then
                    For Each row In Items(deletedList.GetValue(sent))
                        Dim key = KeyOf(row)
                        kept.RemoveAll(Function(k) KeyOf(k) = key)
                    Next
                End If
                Dim values = Array.CreateInstance(p.PropertyType.GetElementType(), kept.Count)
                For i = 0 To kept.Count - 1
                    values.SetValue(kept(i), i)
                Next
                p.SetValue(stored, values)
            Next

            Dim storedFlags = TryCast(stored, WICBusinessObject)
            If storedFlags IsNot Nothing Then
                storedFlags.isNew = False
                storedFlags.isChanged = False
            End If
        End Sub

        ''' <summary>
        ''' Moves every date of a record tree by a number of days; unset (minimum) dates stay unset.
        ''' Business dates (DateTimeOffset) are read as local clock times and stay so.
        ''' </summary>
        Public Sub ShiftDates(ByVal root As Object, ByVal days As Integer)
            For Each p In root.GetType().GetProperties().Where(Function(x) x.CanWrite AndAlso x.GetIndexParameters().Length = 0)
                Dim value = p.GetValue(root)
                If TypeOf value Is Date AndAlso CDate(value) <> Date.MinValue Then
                    p.SetValue(root, CDate(value).AddDays(days))
                ElseIf TypeOf value Is DateTimeOffset AndAlso CType(value, DateTimeOffset) <> DateTimeOffset.MinValue Then
                    ' The clock time stays, with the local offset of the new day.
                    Dim moved = CType(value, DateTimeOffset).DateTime.AddDays(days)
                    p.SetValue(root, New DateTimeOffset(moved, TimeZoneInfo.Local.GetUtcOffset(moved)))
                ElseIf IsChildList(p) Then
                    For Each child In Items(value)
                        ShiftDates(child, days)
                    Next
                End If
            Next
        End Sub

    End Module

End Namespace
