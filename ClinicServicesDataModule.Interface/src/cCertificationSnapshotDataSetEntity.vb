' Tracks the certification snapshots of one data set for saving: a live list, a list of snapshots
' the user removed, and a list of service message strings. CheckIfSaveNeeded asks each live
' snapshot whether it has a save pending, and any entry in the deleted list also counts as pending
' work. RemoveUnchanged drops and disposes the entries that need no save, and it reports whether
' both lists ended up empty.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Public Class cCertificationSnapshotDataSetEntity

	#Region "Constructor"
	Public Sub New()

	End Sub
	#End Region

	#Region "Properties"
	''' <summary>
	''' Each list starts empty rather than Nothing, so the methods below can iterate the lists
	''' without a null check.
	''' </summary>
	Private _cServiceMessages As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of String)
	Public Overridable Property cServiceMessages() As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of String)
		Get
			Return _cServiceMessages
		End Get
		Set( ByVal value As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of String))
			_cServiceMessages = value
		End Set
	End Property

	' only one cCertificationSnapshot object to be loaded at a time
	Private _cCertificationSnapshotList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCertificationSnapshot)
	Public Overridable Property cCertificationSnapshotList() As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCertificationSnapshot)
		Get
			Return _cCertificationSnapshotList
		End Get
		Set( ByVal value As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCertificationSnapshot))
			_cCertificationSnapshotList = value
		End Set
	End Property

	Private _cCertificationSnapshotDeletedList As New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCertificationSnapshot)
	Public Overridable Property cCertificationSnapshotDeletedList() As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCertificationSnapshot)
		Get
			Return _cCertificationSnapshotDeletedList
		End Get
		Set( ByVal value As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCertificationSnapshot))
			_cCertificationSnapshotDeletedList = value
		End Set
	End Property

	#End Region

	#Region "Methods"

	'Check if any of the snapshot information in the list or deleted list has changed
	Public Overridable Function CheckIfSaveNeeded() As Boolean

		Dim snapshotdeleted As Boolean = False

		If snapshotdeleted = False Then
			' The loop stops at the first snapshot that reports a pending save, and an empty list
			' leaves the flag False.
			For Each cowcs As cCertificationSnapshot In _cCertificationSnapshotList
				snapshotdeleted = cowcs.CheckIfSaveNeeded()
				If snapshotdeleted = True Then
					Exit For
				End If
			Next
		End If

		' A non-empty deleted list forces True even when no live snapshot changed, so a pending
		' deletion by itself makes a save needed.
		snapshotdeleted = snapshotdeleted OrElse (_cCertificationSnapshotDeletedList.Count > 0)

		Return snapshotdeleted
	End Function

	'Fully remove unchanged snapshots in deleted list
	Public Overridable Function RemoveUnchanged() As Boolean

		Dim allSnapshotRemoved As Boolean = True

		Dim iCertSnapshot As Integer = 0
		' The index moves forward only when an item is kept, because RemoveAt shifts the later
		' items down. With three snapshots where the first is removed, index 0 next points at what
		' was the second item.
		While iCertSnapshot <= _cCertificationSnapshotList.Count - 1
			If _cCertificationSnapshotList(iCertSnapshot).RemoveUnchanged Then
				Dim ccertsnapshot As cCertificationSnapshot = _cCertificationSnapshotList(iCertSnapshot)
				_cCertificationSnapshotList.RemoveAt(iCertSnapshot)
				' The snapshot is disposed only after it leaves the list, so the list never holds
				' a disposed snapshot.
				ccertsnapshot.Dispose()
			Else
				iCertSnapshot = iCertSnapshot + 1
				allSnapshotRemoved = False
			End If
		End While

		iCertSnapshot = 0
		While iCertSnapshot <= _cCertificationSnapshotDeletedList.Count - 1
			' In the deleted list, only entries still marked isNew are dropped and disposed; the
			' rest stay so their deletion can be saved.
			If _cCertificationSnapshotDeletedList(iCertSnapshot).isNew Then
				Dim ccertsnapshot As cCertificationSnapshot = _cCertificationSnapshotDeletedList(iCertSnapshot)
				_cCertificationSnapshotDeletedList.RemoveAt(iCertSnapshot)
				ccertsnapshot.Dispose()
			Else
				iCertSnapshot = iCertSnapshot + 1
				allSnapshotRemoved = False
			End If
		End While

		' The result is True only if both lists finished empty, and two lists that were empty on
		' entry also give True.
		Return allSnapshotRemoved

	End Function
	#End Region

End Class
