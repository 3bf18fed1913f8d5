' Groups a dual participant search result for the client into the active rows, the rows marked for
' deletion and the service messages, with each list created empty. CheckIfSaveNeeded and
' RemoveUnchanged walk these lists using the per-row methods of cDualParticipantSearch.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Public Class cDualParticipantSearchDatasetEntity

    Public Sub New()
    End Sub

    Private _cServiceMessages As New ClientList(Of String)
    Public Overridable Property cServiceMessages() As ClientList(Of String)
        Get
            Return _cServiceMessages
        End Get
        Set(ByVal value As ClientList(Of String))
            _cServiceMessages = value
        End Set
    End Property

    Private _cDualParticipantSearchList As New ClientList(Of cDualParticipantSearch)
    Public Overridable Property cDualParticipantSearchList() As ClientList(Of cDualParticipantSearch)
        Get
            Return _cDualParticipantSearchList
        End Get
        Set(ByVal value As ClientList(Of cDualParticipantSearch))
            _cDualParticipantSearchList = value
        End Set
    End Property

    Private _cDualParticipantSearchDeletedList As New ClientList(Of cDualParticipantSearch)
    Public Overridable Property cDualParticipantSearchDeletedList() As ClientList(Of cDualParticipantSearch)
        Get
            Return _cDualParticipantSearchDeletedList
        End Get
        Set(ByVal value As ClientList(Of cDualParticipantSearch))
            _cDualParticipantSearchDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Stops at the first row that needs a save, and a non-empty deleted list on its own also makes
    ''' the result True.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Dim bNeedsSave As Boolean = False

        If Not bNeedsSave Then
            For Each _cDualParticipantSearch As cDualParticipantSearch In _cDualParticipantSearchList
                bNeedsSave = _cDualParticipantSearch.CheckIfSaveNeeded()
                If bNeedsSave Then Exit For
            Next
        End If

        bNeedsSave = bNeedsSave OrElse _cDualParticipantSearchDeletedList.Count > 0

        Return bNeedsSave
    End Function

    ''' <summary>
    ''' Removes and disposes rows that need no save, and returns True only when both lists end up
    ''' empty. Example: active rows [unchanged, changed] and deleted rows [new] become [changed] and
    ''' [], so the result is False.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        Dim bAllNull As Boolean = True
        Dim intCounter As Integer

        intCounter = 0
        ' The index advances only when a row is kept, because RemoveAt shifts the next row into
        ' the same slot.
        Do While intCounter <= _cDualParticipantSearchList.Count - 1
            If _cDualParticipantSearchList(intCounter).RemoveUnchanged() Then
                Dim _cDualParticipantSearch As cDualParticipantSearch = _cDualParticipantSearchList(intCounter)
                _cDualParticipantSearchList.RemoveAt(intCounter)
                _cDualParticipantSearch.Dispose()
            Else
                intCounter = intCounter + 1
                bAllNull = False
            End If
        Loop

        intCounter = 0
        Do While intCounter <= _cDualParticipantSearchDeletedList.Count - 1
            ' A deleted row flagged isNew is dropped and disposed; other deleted rows stay and
            ' keep CheckIfSaveNeeded True.
            If _cDualParticipantSearchDeletedList(intCounter).isNew Then
                Dim _cDualParticipantSearch As cDualParticipantSearch = _cDualParticipantSearchDeletedList(intCounter)
                _cDualParticipantSearchDeletedList.RemoveAt(intCounter)
                _cDualParticipantSearch.Dispose()
            Else
                intCounter = intCounter + 1
                bAllNull = False
            End If
        Loop

        Return bAllNull
    End Function


End Class
