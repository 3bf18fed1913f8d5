' Holds the waiting-list rows for a screen: a filtered list, service message texts, the working
' list and a list of rows marked for deletion. CheckIfSaveNeeded and RemoveUnchanged look only at
' the working and deleted lists. They delegate to each row's methods of the same names and to its
' isNew flag.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace Custom

Public Class cWaitingListSearchDatasetEntity

#Region "Constructors and Properties"
    Private _filteredList As New ClientList(Of cWaitingListSearch)
    Public Overridable Property FilteredList() As ClientList(Of cWaitingListSearch)
        Get
            Return Me._filteredList
        End Get
        Set(ByVal Value As ClientList(Of cWaitingListSearch))
            Me._filteredList = Value
        End Set
    End Property

    Private _cServiceMessages As New ClientList(Of String)
    Public Overridable Property cServiceMessages() As ClientList(Of String)
        Get
            Return Me._cServiceMessages
        End Get
        Set(ByVal Value As ClientList(Of String))
            Me._cServiceMessages = Value
        End Set
    End Property

    Private _cWaitingListSearchList As New ClientList(Of cWaitingListSearch)
    Public Overridable Property cWaitingListSearchList() As ClientList(Of cWaitingListSearch)
        Get
            Return Me._cWaitingListSearchList
        End Get
        Set(ByVal Value As ClientList(Of cWaitingListSearch))
            Me._cWaitingListSearchList = Value
        End Set
    End Property

    Private _cWaitingListSearchDeletedList As New ClientList(Of cWaitingListSearch)
    Public Overridable Property cWaitingListSearchDeletedList() As ClientList(Of cWaitingListSearch)
        Get
            Return Me._cWaitingListSearchDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cWaitingListSearch))
            Me._cWaitingListSearchDeletedList = Value
        End Set
    End Property

    ''' <summary>
    ''' Stops at the first working row that needs a save. Any row in the deleted list also counts,
    ''' whatever its state. An empty working list with an empty deleted list gives False.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Dim retval As Boolean = False

        'Only check waitlist and deleted list
        If retval = False Then
            For Each cwaitlist As cWaitingListSearch In _cWaitingListSearchList
                retval = cwaitlist.CheckIfSaveNeeded
                If retval Then Exit For
            Next
        End If
        Return retval OrElse _cWaitingListSearchDeletedList.Count > 0
    End Function

    ''' <summary>
    ''' Removes and disposes working rows that are neither new nor changed, and deleted-list rows
    ''' that are new. The index advances only when a row is kept, because RemoveAt shifts the next
    ''' row into the same slot. Returns True only if both lists end up empty. Example: working
    ''' [unchanged, changed] and deleted [new] leave working [changed], an empty deleted list, and
    ''' False. FilteredList is not touched, so it can still hold a row disposed here.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        Dim retval As Boolean = True

        Dim i As Integer = 0
        While i <= _cWaitingListSearchList.Count - 1
            If (_cWaitingListSearchList(i).RemoveUnchanged) Then
                Dim itemToRemove As cWaitingListSearch = _cWaitingListSearchList(i)
                _cWaitingListSearchList.RemoveAt(i)
                itemToRemove.Dispose()
            Else
                i += 1
                retval = False
            End If
        End While

        i = 0
        While i <= _cWaitingListSearchDeletedList.Count - 1
            If (_cWaitingListSearchDeletedList(i).isNew) Then
                Dim itemToRemove As cWaitingListSearch = _cWaitingListSearchDeletedList(i)
                _cWaitingListSearchDeletedList.RemoveAt(i)
                itemToRemove.Dispose()
            Else
                i += 1
                retval = False
            End If
        End While

        Return retval
    End Function

#End Region

End Class

End Namespace
