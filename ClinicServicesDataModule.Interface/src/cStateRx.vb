' Serializable business object holding a list of cSRxContents items and a list of items pending
' deletion. Its save check, pruning and cloning each combine its own data with the matching call
' on each content item.
Imports TALMEBEX
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation

<Serializable()>
<Validators.HasSelfValidation()>
Public Class cStateRx
    Inherits TALMEBEX.Infrastructure.[Interface].BusinessEntities.cWICBusinessObject

    Public Overridable Property ID As Guid
    Public Overridable Property InsertStfpID As Guid
    Public Overridable Property InsertDt As DateTime
    Public Overridable Property cSRxContentsList As New ClientList(Of cSRxContents)
    Public Overridable Property cSRxContentsDeletedList As New ClientList(Of cSRxContents)


    ''' <summary>
    ''' True if this object is new or changed, if any content item needs saving, or if the deleted
    ''' list is not empty.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Dim _CheckIfSaveNeeded As Boolean = Me.isNew OrElse Me.isChanged

        If Not _CheckIfSaveNeeded Then
            For Each item As cSRxContents In cSRxContentsList
                _CheckIfSaveNeeded = item.CheckIfSaveNeeded
                If _CheckIfSaveNeeded Then Exit For
            Next
        End If

        _CheckIfSaveNeeded = _CheckIfSaveNeeded OrElse ((Me.cSRxContentsDeletedList.Count > 0))
        Return _CheckIfSaveNeeded
    End Function

    ''' <summary>
    ''' Drops and disposes content items that report themselves removable, and deleted-list items
    ''' flagged isNew; returns True only when this object is neither new nor changed and both lists
    ''' end up empty.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Dim _removeObject As Boolean = Not (isNew OrElse isChanged)
        Dim idx As Integer = 0
        ' The index advances only when an item is kept, because RemoveAt shifts the next item into
        ' the current slot.
        While idx <= cSRxContentsList.Count - 1
            If cSRxContentsList(idx).RemoveUnchanged Then
                Dim aSRC As cSRxContents = cSRxContentsList(idx)
                cSRxContentsList.RemoveAt(idx)
                aSRC.Dispose()
            Else
                idx += 1
                _removeObject = False
            End If
        End While

        idx = 0
        While idx <= cSRxContentsDeletedList.Count - 1
            If cSRxContentsDeletedList(idx).isNew Then
                Dim aSRC As cSRxContents = cSRxContentsDeletedList(idx)
                cSRxContentsDeletedList.RemoveAt(idx)
                aSRC.Dispose()
            Else
                idx += 1
                _removeObject = False
            End If
        End While

        Return _removeObject
    End Function

    ''' <summary>
    ''' Copies the three scalar properties and clones each content item; the deleted list is not
    ''' copied.
    ''' </summary>
    Public Overridable Function CloneMe() As cStateRx
        Dim CloneObject As New cStateRx

        CloneObject.ID = ID
        CloneObject.InsertStfpID = InsertStfpID
        CloneObject.InsertDt = InsertDt

        For Each aSRC As cSRxContents In Me.cSRxContentsList
            CloneObject.cSRxContentsList.Add(aSRC.CloneMe)
        Next
        Return CloneObject
    End Function

End Class
