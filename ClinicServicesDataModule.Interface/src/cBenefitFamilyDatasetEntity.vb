Option Explicit On
Option Strict On
Imports System 
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
''' <summary>
''' Holds one live list and one deleted list per entity type, plus service messages. Each setter
''' replaces the whole list. A list set to Nothing makes CheckIfSaveNeeded and RemoveUnchanged
''' throw.
''' </summary>
Public Class cBenefitFamilyDatasetEntity

#Region "Client Collections for Validation Messages"

    ''' <summary>
    ''' Starts as an empty list and is never read by CheckIfSaveNeeded or RemoveUnchanged, so
    ''' service messages never force a save and are never pruned.
    ''' </summary>
    Private _cServiceMessages As New ClientList(Of String)
    ''' <summary>
    ''' The setter stores whatever list it is given. Assigning Nothing here leaves the two methods
    ''' below unaffected, because neither touches this field.
    ''' </summary>
    Public Overridable Property cServiceMessages() As ClientList(Of String)
        Get
            Return _cServiceMessages
        End Get
        Set(ByVal Value As ClientList(Of String))
            _cServiceMessages = Value
        End Set
    End Property

#End Region

#Region "Client Collections for Datasource"

    ''' <summary>
    ''' Live benefit families. Each item decides for itself whether it needs saving or can be
    ''' dropped; this class only calls its CheckIfSaveNeeded and RemoveUnchanged methods.
    ''' </summary>
    Private _cBenefitFamilyList As ClientList(Of cBenefitFamily) = New ClientList(Of cBenefitFamily)()
    Public Overridable Property cBenefitFamilyList() As ClientList(Of cBenefitFamily)
        Get
            Return _cBenefitFamilyList
        End Get
        Set(ByVal Value As ClientList(Of cBenefitFamily))
            _cBenefitFamilyList = Value
        End Set
    End Property

#End Region

#Region "Client Collections for Delete Processing"

    ''' <summary>
    ''' Benefit families waiting to be deleted. Any entry makes CheckIfSaveNeeded return True.
    ''' RemoveUnchanged drops only the entries flagged isNew and keeps the rest.
    ''' </summary>
    Private _cBenefitFamilyDeletedList As ClientList(Of cBenefitFamily) = New ClientList(Of cBenefitFamily)()
    Public Overridable Property cBenefitFamilyDeletedList() As ClientList(Of cBenefitFamily)
        Get
            Return _cBenefitFamilyDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cBenefitFamily))
            _cBenefitFamilyDeletedList = Value
        End Set
    End Property

#End Region

#Region "Client Collections for Datasource"

    ''' <summary>
    ''' Live cStateRx items. They are checked second in both methods, after the benefit family
    ''' lists.
    ''' </summary>
    Private _cStateRxList As ClientList(Of cStateRx) = New ClientList(Of cStateRx)()
    Public Overridable Property cStateRxList() As ClientList(Of cStateRx)
        Get
            Return _cStateRxList
        End Get
        Set(ByVal Value As ClientList(Of cStateRx))
            _cStateRxList = Value
        End Set
    End Property

#End Region

#Region "Client Collections for Delete Processing"

    ''' <summary>
    ''' Pending cStateRx deletes. A non-empty list forces a save unless an earlier list has already
    ''' made the result True.
    ''' </summary>
    Private _cStateRxDeletedList As ClientList(Of cStateRx) = New ClientList(Of cStateRx)()
    Public Overridable Property cStateRxDeletedList() As ClientList(Of cStateRx)
        Get
            Return _cStateRxDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cStateRx))
            _cStateRxDeletedList = Value
        End Set
    End Property

#End Region

#Region "Client Collections for Datasource"

    ''' <summary>
    ''' Live cStateFI items. They are pruned by asking each item's RemoveUnchanged, just like the
    ''' other live lists.
    ''' </summary>
    Private _cStateFIList As ClientList(Of cStateFI) = New ClientList(Of cStateFI)()
    Public Overridable Property cStateFIList() As ClientList(Of cStateFI)
        Get
            Return _cStateFIList
        End Get
        Set(ByVal Value As ClientList(Of cStateFI))
            _cStateFIList = Value
        End Set
    End Property

#End Region

#Region "Client Collections for Delete Processing"

    ''' <summary>
    ''' Pending cStateFI deletes. Entries not flagged isNew survive RemoveUnchanged and keep its
    ''' result False.
    ''' </summary>
    Private _cStateFIDeletedList As ClientList(Of cStateFI) = New ClientList(Of cStateFI)()
    Public Overridable Property cStateFIDeletedList() As ClientList(Of cStateFI)
        Get
            Return _cStateFIDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cStateFI))
            _cStateFIDeletedList = Value
        End Set
    End Property

#End Region


#Region "Client Collections for Datasource"

    ''' <summary>
    ''' Live certification snapshots. They are fourth in the fixed order both methods follow.
    ''' </summary>
    Private _cCertificationSnapshotList As ClientList(Of cCertificationSnapshot) = New ClientList(Of cCertificationSnapshot)()
    Public Overridable Property cCertificationSnapshotList() As ClientList(Of cCertificationSnapshot)
        Get
            Return _cCertificationSnapshotList
        End Get
        Set(ByVal Value As ClientList(Of cCertificationSnapshot))
            _cCertificationSnapshotList = Value
        End Set
    End Property

#End Region

#Region "Client Collections for Delete Processing"

    ''' <summary>
    ''' Pending certification snapshot deletes. Any entry counts toward a save whatever its own
    ''' state.
    ''' </summary>
    Private _cCertificationSnapshotDeletedList As ClientList(Of cCertificationSnapshot) = New ClientList(Of cCertificationSnapshot)()
    Public Overridable Property cCertificationSnapshotDeletedList() As ClientList(Of cCertificationSnapshot)
        Get
            Return _cCertificationSnapshotDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cCertificationSnapshot))
            _cCertificationSnapshotDeletedList = Value
        End Set
    End Property

#End Region


#Region "Client Collections for Datasource"

    ''' <summary>
    ''' Live cFIFoodItem entries. They are visited in list order, and the first one that reports a
    ''' needed save ends the check.
    ''' </summary>
    Private _cFIFoodItemList As ClientList(Of cFIFoodItem) = New ClientList(Of cFIFoodItem)()
    Public Overridable Property cFIFoodItemList() As ClientList(Of cFIFoodItem)
        Get
            Return _cFIFoodItemList
        End Get
        Set(ByVal Value As ClientList(Of cFIFoodItem))
            _cFIFoodItemList = Value
        End Set
    End Property

#End Region

#Region "Client Collections for Delete Processing"

    ''' <summary>
    ''' Pending cFIFoodItem deletes. They are pruned by the isNew flag only, never by their own
    ''' RemoveUnchanged.
    ''' </summary>
    Private _cFIFoodItemDeletedList As ClientList(Of cFIFoodItem) = New ClientList(Of cFIFoodItem)()
    Public Overridable Property cFIFoodItemDeletedList() As ClientList(Of cFIFoodItem)
        Get
            Return _cFIFoodItemDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cFIFoodItem))
            _cFIFoodItemDeletedList = Value
        End Set
    End Property

#End Region

#Region "Client Collections for Datasource"

    ''' <summary>
    ''' Live appointments. They are sixth in the order, so they are only iterated when nothing
    ''' earlier needed a save.
    ''' </summary>
    Private _cAppointmentList As ClientList(Of cAppointment) = New ClientList(Of cAppointment)()
    Public Overridable Property cAppointmentList() As ClientList(Of cAppointment)
        Get
            Return _cAppointmentList
        End Get
        Set(ByVal Value As ClientList(Of cAppointment))
            _cAppointmentList = Value
        End Set
    End Property

#End Region

#Region "Client Collections for Delete Processing"

    ''' <summary>
    ''' Pending appointment deletes. Removed entries are disposed by RemoveUnchanged.
    ''' </summary>
    Private _cAppointmentDeletedList As ClientList(Of cAppointment) = New ClientList(Of cAppointment)()
    Public Overridable Property cAppointmentDeletedList() As ClientList(Of cAppointment)
        Get
            Return _cAppointmentDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cAppointment))
            _cAppointmentDeletedList = Value
        End Set
    End Property

#End Region


#Region "Client Collections for Datasource"

    ''' <summary>
    ''' Live cSFIFoodItem entries. This is the last live list checked and pruned.
    ''' </summary>
    Private _cSFIFoodItemList As ClientList(Of cSFIFoodItem) = New ClientList(Of cSFIFoodItem)()
    Public Overridable Property cSFIFoodItemList() As ClientList(Of cSFIFoodItem)
        Get
            Return _cSFIFoodItemList
        End Get
        Set(ByVal Value As ClientList(Of cSFIFoodItem))
            _cSFIFoodItemList = Value
        End Set
    End Property

#End Region

#Region "Client Collections for Delete Processing"

    ''' <summary>
    ''' Pending cSFIFoodItem deletes. This is the last list both methods look at.
    ''' </summary>
    Private _cSFIFoodItemDeletedList As ClientList(Of cSFIFoodItem) = New ClientList(Of cSFIFoodItem)()
    Public Overridable Property cSFIFoodItemDeletedList() As ClientList(Of cSFIFoodItem)
        Get
            Return _cSFIFoodItemDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cSFIFoodItem))
            _cSFIFoodItemDeletedList = Value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Returns True if any item in a live list reports it needs saving, or if any deleted list
    ''' is not empty. It stops at the first hit, so later items are not asked. The order of the
    ''' types does not change the result.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        'If any entity in the dataset has changed then return true to save dataset
        Dim doSave As Boolean = False

        ' doSave is still False here, so this first check always passes. It keeps the same
        ' shape as the blocks that follow.
        If Not doSave Then
            ' An empty list skips the loop and leaves doSave False. The item's own
            ' CheckIfSaveNeeded is the only test applied to live entries.
            For Each benefitFamily As cBenefitFamily In _cBenefitFamilyList
                ' Overwriting doSave is harmless here: it only reaches True once, and the loop
                ' exits immediately when it does.
                doSave = benefitFamily.CheckIfSaveNeeded()
                ' Exiting early means later items in this list are never asked, so any side effect
                ' of their CheckIfSaveNeeded does not happen on this call.
                If doSave Then Exit For
            Next
        End If

        ' Any pending delete forces a save, whatever state the deleted item is in.
        doSave = doSave OrElse _cBenefitFamilyDeletedList.Count > 0

        ' Once doSave is True, each remaining live-list loop is skipped. For example, if the first
        ' cStateRx item returns True, the cStateFI through cSFIFoodItem loops never run and the
        ' method returns True.
        If Not doSave Then
            ' A For Each over a list set to Nothing throws only when this block is actually
            ' reached. If an earlier list already forced a save, a Nothing list here goes
            ' unnoticed.
            For Each stateRx As cStateRx In _cStateRxList
                doSave = stateRx.CheckIfSaveNeeded()
                If doSave Then Exit For
            Next
        End If

        ' OrElse short-circuits, so Count is not read once doSave is True. A Nothing deleted list
        ' therefore throws only when every list before it reported no save.
        doSave = doSave OrElse _cStateRxDeletedList.Count > 0

        ' The same guard repeats for each remaining type. Only the first True matters, which is
        ' why the order of types changes the work done but not the answer.
        If Not doSave Then
            For Each stateFI As cStateFI In _cStateFIList
                doSave = stateFI.CheckIfSaveNeeded()
                If doSave Then Exit For
            Next
        End If

        ' The deleted count is evaluated after the live loop, so a pending delete still forces
        ' True when every live item is unchanged.
        doSave = doSave OrElse _cStateFIDeletedList.Count > 0

        If Not doSave Then
            For Each certificationSnapshot As cCertificationSnapshot In _cCertificationSnapshotList
                doSave = certificationSnapshot.CheckIfSaveNeeded()
                If doSave Then Exit For
            Next
        End If

        ' Example: all live lists report False and the certification snapshot deleted list holds 1
        ' item. doSave becomes True here and the three later types are skipped.
        doSave = doSave OrElse _cCertificationSnapshotDeletedList.Count > 0

        If Not doSave Then
            For Each fiFoodItem As cFIFoodItem In _cFIFoodItemList
                doSave = fiFoodItem.CheckIfSaveNeeded()
                If doSave Then Exit For
            Next
        End If

        ' Count > 0 ignores what the deleted items contain, including entries flagged isNew that
        ' RemoveUnchanged would discard.
        doSave = doSave OrElse _cFIFoodItemDeletedList.Count > 0

        If Not doSave Then
            For Each appointment As cAppointment In _cAppointmentList
                doSave = appointment.CheckIfSaveNeeded()
                If doSave Then Exit For
            Next
        End If

        ' As with every deleted-list test, this line only reaches the list when doSave is still
        ' False.
        doSave = doSave OrElse _cAppointmentDeletedList.Count > 0

        If Not doSave Then
            For Each sfiFoodItem As cSFIFoodItem In _cSFIFoodItemList
                doSave = sfiFoodItem.CheckIfSaveNeeded()
                If doSave Then Exit For
            Next
        End If

        ' This is the last chance for the result to become True. If all seven live lists and all
        ' seven deleted lists are empty, the method returns False.
        doSave = doSave OrElse _cSFIFoodItemDeletedList.Count > 0

        ' Assigning to the function name sets the return value. Nothing in this method changes any
        ' list.
        CheckIfSaveNeeded = doSave


    End Function


    ''' <summary>
    ''' Drops unchanged items from the live lists and items flagged isNew from the deleted
    ''' lists. Returns True only when every list ends up empty. A single kept item in any list
    ''' makes the result False.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        'Remove from the dataset all entities that is not changed
        '         returns true if all entities in dataset are removed


        RemoveUnchanged = True
        ' Unlike CheckIfSaveNeeded, every list is processed here whatever the result so far. A
        ' kept item clears the result but does not stop the pruning.
        Dim ind As Integer = 0

        ' Count is read again on every pass, so the bound shrinks as items are removed. An
        ' empty list skips the loop.
        Do While ind <= _cBenefitFamilyList.Count - 1
            ' The index advances only when an item is kept. RemoveAt shifts the next item down
            ' into the current slot, so advancing after a removal would skip it.
            If _cBenefitFamilyList(ind).RemoveUnchanged() Then
                ' The item is held in a local before RemoveAt so it can still be disposed after
                ' the list no longer refers to it.
                Dim cBenefitFamily As cBenefitFamily = _cBenefitFamilyList(ind)
                ' If an item's RemoveUnchanged or Dispose throws, the lists handled before it are
                ' already pruned, and the removal is not undone.
                _cBenefitFamilyList.RemoveAt(ind)
                ' Disposed only after it has been taken out of the list. Callers must not keep
                ' references to removed items.
                cBenefitFamily.Dispose()
            Else
                ' Worked example: list [A unchanged, B changed, C unchanged]. At index 0, A is
                ' removed and B shifts to 0. B is kept and the index moves to 1. C is removed. The
                ' loop ends with [B] and the result is False.
                ind += 1
                ' Setting False here is final for this call. No later step sets the result back to
                ' True.
                RemoveUnchanged = False
            End If
        Loop

        ' The index is reset because the deleted list is walked from its own start.
        ind = 0

        ' Deleted items flagged isNew are dropped and disposed. Any other deleted item stays,
        ' which keeps the result False.
        Do While ind <= _cBenefitFamilyDeletedList.Count - 1
            ' Only isNew is tested on deleted entries; their RemoveUnchanged is never called. A
            ' deleted item that is not isNew always stays, even if it is otherwise unchanged.
            If _cBenefitFamilyDeletedList(ind).isNew Then
                Dim cBenefitFamily As cBenefitFamily = _cBenefitFamilyDeletedList(ind)
                ' Removal and the index rule follow the live-list loop: the index only moves past
                ' entries that are kept.
                _cBenefitFamilyDeletedList.RemoveAt(ind)
                cBenefitFamily.Dispose()
            Else
                ind += 1
                RemoveUnchanged = False
            End If
        Loop


        ' Each type repeats the same pattern: prune the live list, then the deleted list, with
        ' a fresh index starting at 0.
        Dim idx As Integer = 0

        ' A separate index variable is used per type, but it works the same way, starting at 0 and
        ' advancing only on keep.
        Do While idx <= _cStateRxList.Count - 1
            ' A True from the item means it may be dropped. The container does not look at the
            ' item's fields itself.
            If _cStateRxList(idx).RemoveUnchanged() Then
                Dim cStateRx As cStateRx = _cStateRxList(idx)
                _cStateRxList.RemoveAt(idx)
                cStateRx.Dispose()
            Else
                idx += 1
                RemoveUnchanged = False
            End If
        Loop

        ' The index is reset before walking the deleted cStateRx list.
        idx = 0

        Do While idx <= _cStateRxDeletedList.Count - 1
            ' Example: deleted list [X isNew, Y not isNew]. X is removed and disposed, then Y is
            ' kept and the result becomes False.
            If _cStateRxDeletedList(idx).isNew Then
                Dim cStateRx As cStateRx = _cStateRxDeletedList(idx)
                _cStateRxDeletedList.RemoveAt(idx)
                cStateRx.Dispose()
            Else
                idx += 1
                RemoveUnchanged = False
            End If
        Loop
        ' The cStateFI lists are pruned next. By this point, earlier lists have already been
        ' changed even if a later step throws.
        Dim idk As Integer = 0

        Do While idk <= _cStateFIList.Count - 1
            If _cStateFIList(idk).RemoveUnchanged() Then
                Dim cStateFI As cStateFI = _cStateFIList(idk)
                _cStateFIList.RemoveAt(idk)
                cStateFI.Dispose()
            Else
                idk += 1
                RemoveUnchanged = False
            End If
        Loop

        ' The same reset and isNew rule apply to the cStateFI deletes.
        idk = 0

        Do While idk <= _cStateFIDeletedList.Count - 1
            If _cStateFIDeletedList(idk).isNew Then
                Dim cStateFI As cStateFI = _cStateFIDeletedList(idk)
                _cStateFIDeletedList.RemoveAt(idk)
                cStateFI.Dispose()
            Else
                idk += 1
                RemoveUnchanged = False
            End If
        Loop
        ' Certification snapshots follow the same two-pass pattern as every other type.
        Dim idm As Integer = 0

        Do While idm <= _cCertificationSnapshotList.Count - 1
            If _cCertificationSnapshotList(idm).RemoveUnchanged() Then
                Dim cCertificationSnapshot As cCertificationSnapshot = _cCertificationSnapshotList(idm)
                _cCertificationSnapshotList.RemoveAt(idm)
                cCertificationSnapshot.Dispose()
            Else
                idm += 1
                RemoveUnchanged = False
            End If
        Loop

        ' The index is reset before walking the snapshot deletes.
        idm = 0

        Do While idm <= _cCertificationSnapshotDeletedList.Count - 1
            If _cCertificationSnapshotDeletedList(idm).isNew Then
                Dim cCertificationSnapshot As cCertificationSnapshot = _cCertificationSnapshotDeletedList(idm)
                _cCertificationSnapshotDeletedList.RemoveAt(idm)
                cCertificationSnapshot.Dispose()
            Else
                idm += 1
                RemoveUnchanged = False
            End If
        Loop
        ' cFIFoodItem live entries are pruned by each item's own RemoveUnchanged.
        Dim idn As Integer = 0

        Do While idn <= _cFIFoodItemList.Count - 1
            If _cFIFoodItemList(idn).RemoveUnchanged() Then
                Dim cFIFoodItem As cFIFoodItem = _cFIFoodItemList(idn)
                _cFIFoodItemList.RemoveAt(idn)
                cFIFoodItem.Dispose()
            Else
                idn += 1
                RemoveUnchanged = False
            End If
        Loop

        ' The index is reset before walking the cFIFoodItem deletes.
        idn = 0

        Do While idn <= _cFIFoodItemDeletedList.Count - 1
            If _cFIFoodItemDeletedList(idn).isNew Then
                Dim cFIFoodItem As cFIFoodItem = _cFIFoodItemDeletedList(idn)
                _cFIFoodItemDeletedList.RemoveAt(idn)
                cFIFoodItem.Dispose()
            Else
                idn += 1
                RemoveUnchanged = False
            End If
        Loop
        ' Appointments are pruned next. A list set to Nothing throws on its first Count read here.
        Dim ido As Integer = 0

        Do While ido <= _cAppointmentList.Count - 1
            If _cAppointmentList(ido).RemoveUnchanged() Then
                Dim cAppointment As cAppointment = _cAppointmentList(ido)
                _cAppointmentList.RemoveAt(ido)
                cAppointment.Dispose()
            Else
                ido += 1
                RemoveUnchanged = False
            End If
        Loop

        ' The index is reset before walking the appointment deletes.
        ido = 0

        Do While ido <= _cAppointmentDeletedList.Count - 1
            If _cAppointmentDeletedList(ido).isNew Then
                Dim cAppointment As cAppointment = _cAppointmentDeletedList(ido)
                _cAppointmentDeletedList.RemoveAt(ido)
                cAppointment.Dispose()
            Else
                ido += 1
                RemoveUnchanged = False
            End If
        Loop

        ' The cSFIFoodItem lists are the last type pruned.
        Dim ids As Integer = 0

        Do While ids <= _cSFIFoodItemList.Count - 1
            If _cSFIFoodItemList(ids).RemoveUnchanged() Then
                Dim cSFIFoodItem As cSFIFoodItem = _cSFIFoodItemList(ids)
                _cSFIFoodItemList.RemoveAt(ids)
                cSFIFoodItem.Dispose()
            Else
                ids += 1
                RemoveUnchanged = False
            End If
        Loop

        ' After this loop, the result stays True only if all fourteen lists ended empty.
        ids = 0

        ' The result is carried out by the function name. It is still True only when no list
        ' anywhere kept an entry.
        Do While ids <= _cSFIFoodItemDeletedList.Count - 1
            If _cSFIFoodItemDeletedList(ids).isNew Then
                Dim cSFIFoodItem As cSFIFoodItem = _cSFIFoodItemDeletedList(ids)
                _cSFIFoodItemDeletedList.RemoveAt(ids)
                cSFIFoodItem.Dispose()
            Else
                ids += 1
                RemoveUnchanged = False
            End If
        Loop



    End Function
End Class
