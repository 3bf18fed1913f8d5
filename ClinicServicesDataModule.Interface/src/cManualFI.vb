' Defines a manually entered FI record and a container entity that holds product containers and
' cFI items, each with a matching list of items queued for deletion. The container's
' CheckIfSaveNeeded asks each live child whether it needs saving and treats any pending deletion
' as a reason to save. Its RemoveUnchanged prunes live children that report nothing to save, drops
' deleted entries still flagged isNew, and disposes of everything it removes. The FI record itself
' answers both questions from the isNew and isChanged flags of cWICBusinessObject.
Option Infer Off

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports Microsoft.Practices.EnterpriseLibrary.Validation

<Serializable(), HasSelfValidation()> _
Public Class cManualFI
    Inherits cWICBusinessObject

    ''' <summary>
    ''' PartId, FirstDate and LastDate use fields separate from Part_ID, FirstUseDt and LastUseDt,
    ''' so setting one never changes the other.
    ''' </summary>
    Private _firstDate As DateTime
    Private _lastDate As DateTime
    Private _partid As Guid
    Public Property PartId() As Guid
        Get
            Return _partid
        End Get
        Set(ByVal value As Guid)
            _partid = value
        End Set
    End Property

    Public Property FirstDate() As DateTime
        Get
            Return _firstDate
        End Get
        Set(ByVal value As DateTime)
            _firstDate = value
        End Set
    End Property

    Public Property LastDate() As DateTime
        Get
            Return _lastDate
        End Get
        Set(ByVal value As DateTime)
            _lastDate = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Private _ID As Guid
    Private _FI_Nr As String

    Private _Part_ID As Nullable(Of Guid)
    Private _FirstUseDt? As DateTime

    Private _LastUseDt? As DateTime

    ''' <summary>
    ''' Not nullable, so an unassigned sequence number reads as 0.
    ''' </summary>
    Private _FISeqNr As Byte

    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property FI_Nr() As String
        Get
            Return _FI_Nr
        End Get
        Set(ByVal value As String)
            _FI_Nr = value
        End Set
    End Property

    Public Overridable Property Part_ID() As Nullable(Of Guid)
        Get
            Return _Part_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _Part_ID = value
        End Set
    End Property

    Public Overridable Property FirstUseDt As DateTime?
        Get
            Return _FirstUseDt
        End Get
        Set(ByVal value As DateTime?)
            _FirstUseDt = value
        End Set
    End Property

    Public Overridable Property LastUseDt As DateTime?
        Get
            Return _LastUseDt
        End Get
        Set(ByVal value As DateTime?)
            _LastUseDt = value
        End Set
    End Property

    Public Overridable Property FISeqNr As Byte
        Get
            Return _FISeqNr
        End Get
        Set(ByVal value As Byte)
            _FISeqNr = value
        End Set
    End Property

    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return isNew OrElse isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function


    ''' <summary>
    ''' Only the six Overridable data properties are copied; PartId, FirstDate and LastDate keep
    ''' their default values on the clone.
    ''' </summary>
    Public Overridable Function CloneMe() As cManualFI

        Return New cManualFI With {.ID = _ID, .FI_Nr = _FI_Nr, .Part_ID = _Part_ID, .FirstUseDt = _FirstUseDt, .LastUseDt = _LastUseDt, .FISeqNr = _FISeqNr}

    End Function


End Class
''' <summary>
''' Carries the working lists for one unit of work: live product containers and cFI items, items
''' queued for deletion, and message strings; every list starts empty rather than Nothing, so
''' callers can add to them at once.
''' </summary>
Public Class cManualFIDataSetEntity

Private _cServiceMessages As ClientList(Of String) = New ClientList(Of String)
Public Overridable Property cServiceMessages() As ClientList(Of String)
    Get
        Return _cServiceMessages
    End Get
    Set(ByVal value As ClientList(Of String))
        _cServiceMessages = value

    End Set
End Property

Private _cProductContainerList As ClientList(Of cProductContainer) = New ClientList(Of cProductContainer)
Public Overridable Property cProductContainerList() As ClientList(Of cProductContainer)
    Get
        Return _cProductContainerList
    End Get
    Set(ByVal value As ClientList(Of cProductContainer))
        _cProductContainerList = value

    End Set
End Property


Private _cProductContainerDeletedList As ClientList(Of cProductContainer) = New ClientList(Of cProductContainer)
Public Overridable Property cProductContainerDeletedList() As ClientList(Of cProductContainer)
    Get
        Return _cProductContainerDeletedList
    End Get
    Set(ByVal value As ClientList(Of cProductContainer))
        _cProductContainerDeletedList = value

    End Set
End Property

    Private _cFIList As ClientList(Of cFI) = New ClientList(Of cFI)
    Public Overridable Property cFIList() As ClientList(Of cFI)
        Get
            Return _cFIList
        End Get
        Set(ByVal value As ClientList(Of cFI))
            _cFIList = value
        End Set
    End Property

    Private _cFIDeletedList As ClientList(Of cFI) = New ClientList(Of cFI)
    Public Overridable Property cFIDeletedList() As ClientList(Of cFI)
        Get
            Return _cFIDeletedList
        End Get
        Set(ByVal value As ClientList(Of cFI))
            _cFIDeletedList = value
        End Set
    End Property


''' <summary>
''' Stops scanning at the first container or cFI that reports a save is needed, and a non-empty
''' deleted list forces True even when every live item is unchanged. For example, three unchanged
''' containers plus one deleted container return True without the cFI list being scanned.
''' </summary>
Public Overridable Function CheckIfSaveNeeded() As Boolean
    Dim fSavedNeeded As Boolean = False

    If Not fSavedNeeded Then
        For Each container As cProductContainer In _cProductContainerList
            fSavedNeeded = container.CheckIfSaveNeeded
            If fSavedNeeded Then Exit For
        Next
    End If

    fSavedNeeded = fSavedNeeded OrElse _cProductContainerDeletedList.Count > 0

    ' The cFI items are only scanned when nothing earlier already required a save.
    If Not fSavedNeeded Then
        For Each fi As cFI In _cFIList
            ' Check if any of the children needs to be saved
            fSavedNeeded = fi.CheckIfSaveNeeded
            If fSavedNeeded Then Exit For
        Next
    End If
    fSavedNeeded = fSavedNeeded OrElse _cFIDeletedList.Count > 0

    Return fSavedNeeded
End Function

''' <summary>
''' Returns True only when all four lists end up empty, because every item that is kept sets
''' methodSuccess to False.
''' </summary>
Public Overridable Function RemoveUnchanged() As Boolean

    Dim methodSuccess As Boolean = True

    Dim i As Integer = 0
    ' Walks by index and advances only when an item is kept, because RemoveAt shifts later items
    ' down. For [unchanged, changed, unchanged]: index 0 is removed and the changed item slides
    ' into slot 0, it is kept and the index moves to 1, then the last item is removed, leaving one
    ' item.
    While i <= _cProductContainerList.Count - 1
        If _cProductContainerList(i).RemoveUnchanged Then
            Dim obj As cProductContainer = _cProductContainerList(i)
            _cProductContainerList.RemoveAt(i)
            ' Removed items are disposed, so no caller may go on using a reference it still holds
            ' to them.
            obj.Dispose()
        Else
            i += 1
            methodSuccess = False
        End If
    End While

    i = 0
    While i <= _cProductContainerDeletedList.Count - 1
        ' A deleted entry is dropped only when it is flagged isNew; any other deleted entry stays
        ' queued and makes the result False.
        If _cProductContainerDeletedList(i).isNew Then
            Dim obj As cProductContainer = _cProductContainerDeletedList(i)
            _cProductContainerDeletedList.RemoveAt(i)
            obj.Dispose()
        Else
            i += 1
            methodSuccess = False
        End If
    End While


        Dim j As Integer = 0
        While j <= _cFIList.Count - 1
            If _cFIList(j).RemoveUnchanged Then
                Dim obj As cFI = _cFIList(j)
                _cFIList.RemoveAt(j)
                obj.Dispose()
            Else
                j += 1
                methodSuccess = False
            End If
        End While

        j = 0
        While j <= _cFIDeletedList.Count - 1
            ' Deleted cFI items follow the same rule: entries flagged isNew are removed and
            ' disposed, and the rest are kept.
            If _cFIDeletedList(j).isNew Then
                Dim obj As cFI = _cFIDeletedList(j)

                _cFIDeletedList.RemoveAt(j)
                obj.Dispose()
            Else
                j += 1
                methodSuccess = False
            End If
        End While

        Return methodSuccess

    End Function


End Class
