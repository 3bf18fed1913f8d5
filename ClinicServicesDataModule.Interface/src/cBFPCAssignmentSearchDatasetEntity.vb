' Holds one BFPC assignment search result: the rows, rows marked deleted, a total count and
' service messages. It decides whether any row still needs saving, and it prunes rows that need no
' save, disposing each row it removes.
Imports System
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

''' <summary>Created for BFPC Assignment Search Screen</summary>
Public Class cBFPCAssignmentSearchDatasetEntity

#Region "Private variables"
    Private _totalCount As Int32
    ''' <summary>
    ''' All three lists start empty rather than Nothing, so the methods below can loop over them
    ''' unless a setter assigns Nothing.
    ''' </summary>
    Private _cServiceMessages As New ClientList(Of String)
    Private _cBFPCAssigmentSearchList As New ClientList(Of cBFPCAssigmentSearch)
    Private _cBFPCAssigmentSearchDeletedList As New ClientList(Of cBFPCAssigmentSearch)
#End Region

#Region "Properties"

    Public Property TotalCount() As Int32
        Get
            Return _totalCount
        End Get
        Set(ByVal Value As Int32)
            _totalCount = Value
        End Set
    End Property

    Public Overridable Property cServiceMessages() As ClientList(Of String)
        Get
            Return _cServiceMessages
        End Get
        Set(ByVal Value As ClientList(Of String))
            _cServiceMessages = Value
        End Set
    End Property

    Public Overridable Property cBFPCAssigmentSearchList() As ClientList(Of cBFPCAssigmentSearch)
        Get
            Return _cBFPCAssigmentSearchList
        End Get
        Set(ByVal Value As ClientList(Of cBFPCAssigmentSearch))
            _cBFPCAssigmentSearchList = Value
        End Set
    End Property

    Public Overridable Property cBFPCAssigmentSearchDeletedList() As ClientList(Of cBFPCAssigmentSearch)
        Get
            Return _cBFPCAssigmentSearchDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cBFPCAssigmentSearch))
            _cBFPCAssigmentSearchDeletedList = Value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' True as soon as one row reports new or changed, stopping at the first such row, or when any
    ''' row waits in the deleted list.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        Dim _saveNeeded As Boolean = False
        If _saveNeeded = False Then
            For Each asmnt As cBFPCAssigmentSearch In Me._cBFPCAssigmentSearchList
                _saveNeeded = asmnt.CheckIfSaveNeeded
                If _saveNeeded = True Then Exit For
            Next
        End If
        _saveNeeded = _saveNeeded OrElse (Me._cBFPCAssigmentSearchDeletedList.Count > 0)

        Return _saveNeeded

    End Function

    ''' <summary>
    ''' Prunes both lists in place. Returns True only when neither list keeps a row. For example,
    ''' rows [unchanged, changed] with deleted [new] leave [changed] and an empty deleted list, and
    ''' return False.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        Dim _allNew As Boolean = True
        Dim idx As Int32 = 0
        ' The index advances only when a row is kept, because RemoveAt shifts the next row into
        ' the current position.
        Do While idx <= Me._cBFPCAssigmentSearchList.Count - 1

            If Me._cBFPCAssigmentSearchList(idx).RemoveUnchanged() Then
                Dim entities As cBFPCAssigmentSearch = Me._cBFPCAssigmentSearchList(idx)
                Me._cBFPCAssigmentSearchList.RemoveAt(idx)
                entities.Dispose()
            Else
                idx += 1
                _allNew = False
            End If

        Loop

        idx = 0
        Do While idx <= Me._cBFPCAssigmentSearchDeletedList.Count - 1

            ' A deleted row that was never saved is dropped and disposed; a deleted saved row
            ' stays so that its deletion can still be saved.
            If Me._cBFPCAssigmentSearchDeletedList(idx).isNew Then
                Dim baselist As cBFPCAssigmentSearch = Me._cBFPCAssigmentSearchDeletedList(idx)
                Me._cBFPCAssigmentSearchDeletedList.RemoveAt(idx)
                baselist.Dispose()
            Else
                idx += 1
                _allNew = False
            End If

        Loop

        Return _allNew

    End Function

#End Region

End Class
