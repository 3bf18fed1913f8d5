' Tracks a set of EBT cards being edited, plus the cards removed from that set, so a caller can
' ask whether anything must be saved and then prune entries that need no save. CheckIfSaveNeeded
' only reads state. RemoveUnchanged changes both lists and disposes each card it drops.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Public Class cEBTCardDataSetEntity

    Public Overridable Property cServiceMessages As New ClientList(Of String)

    Public Overridable Property cEBTCardList As New ClientList(Of cEBTCard)

    Public Overridable Property cEBTCardDeletedList As New ClientList(Of cEBTCard)

    ''' <summary>
    ''' Returns True as soon as any card reports that it needs a save, or when the deleted list
    ''' holds any card at all. The loop stops at the first card that needs a save.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        Dim result As Boolean = False

        If result = False Then
            For Each cEBTCardItem As cEBTCard In Me._cEBTCardList
                result = cEBTCardItem.CheckIfSaveNeeded()
                If result = True Then
                    Exit For
                End If
            Next
        End If

        If result = False Then
            result = (Me._cEBTCardDeletedList.Count > 0)
        End If

        Return result

    End Function

    ''' <summary>
    ''' Returns True only if both lists end up empty. After a removal the index stays put, because
    ''' RemoveAt shifts the next card into slot i. For example, with [unchanged, changed] it removes
    ''' the first card, finds the changed card at index 0 and keeps it, and ends with one card and
    ''' False.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        Dim result As Boolean = True

        Dim i As Integer
        i = 0
        Do While (i <= Me._cEBTCardList.Count - 1)
            If Me._cEBTCardList(i).RemoveUnchanged() Then
                Dim item As cEBTCard = Me._cEBTCardList(i)
                Me._cEBTCardList.RemoveAt(i)
                item.Dispose()
            Else
                i = i + 1
                result = False
            End If
        Loop

        i = 0
        Do While (i <= Me._cEBTCardDeletedList.Count - 1)
            ' Deleted cards still flagged isNew are dropped here. Any other deleted card stays and
            ' forces the result to False.
            If Me._cEBTCardDeletedList(i).isNew = True Then
                Dim item As cEBTCard = Me._cEBTCardDeletedList(i)
                Me._cEBTCardDeletedList.RemoveAt(i)
                item.Dispose()
            Else
                i = i + 1
                result = False
            End If
        Loop

        Return result

    End Function

End Class
