' Container for a list of cStatewideList rows, a list of rows pending deletion and a list of
' service message strings; its save check and pruning defer to each row's own methods.
Imports TALMEBEX
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Public Class cStatewideListDataSetEntity

    Public Overridable Property cServiceMessages As New ClientList(Of String)

    Public Overridable Property cStatewideListList As New ClientList(Of cStatewideList)
    Public Overridable Property cStatewideListDeletedList As New ClientList(Of cStatewideList)

    ''' <summary>
    ''' Has no flags of its own, so with an empty list and nothing deleted it returns False;
    ''' otherwise it returns True at the first row needing a save, or when any deletion is pending.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Dim _CheckIfSaveNeeded As Boolean = False

        If Not _CheckIfSaveNeeded Then
            For Each StatewideHealth As cStatewideList In cStatewideListList
                _CheckIfSaveNeeded = StatewideHealth.CheckIfSaveNeeded()
                If _CheckIfSaveNeeded Then Exit For
            Next
        End If

        _CheckIfSaveNeeded = _CheckIfSaveNeeded OrElse ((Me.cStatewideListDeletedList.Count > 0))
        Return _CheckIfSaveNeeded
    End Function
    ''' <summary>
    ''' Starts from True, so an entity with both lists empty, or emptied by pruning, reports itself
    ''' removable; any kept row or non-new deleted row makes it False.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Dim _removeObject As Boolean = True
        Dim idx As Integer = 0
        While idx <= cStatewideListList.Count - 1
            If _cStatewideListList(idx).RemoveUnchanged Then
                Dim aRedaStrNw As cStatewideList = _cStatewideListList(idx)
                _cStatewideListList.RemoveAt(idx)
                aRedaStrNw.Dispose()
            Else
                idx += 1
                _removeObject = False
            End If
        End While

        idx = 0
        While idx <= _cStatewideListDeletedList.Count - 1
            If _cStatewideListDeletedList(idx).isNew Then
                Dim aRedaStrNw As cStatewideList = _cStatewideListDeletedList(idx)
                _cStatewideListDeletedList.RemoveAt(idx)
                aRedaStrNw.Dispose()
            Else
                idx += 1
                _removeObject = False
            End If
        End While

        Return _removeObject
    End Function

End Class
