''' <summary>
''' Groups a list of cScannedDocument objects, a list of those marked deleted, and a list of service
''' message strings. CheckIfSaveNeeded asks each live document and then treats any deleted entry as
''' work to save. RemoveUnchanged prunes both lists in place, disposing what it drops, and reports
''' whether nothing remains to save.
''' </summary>
Public Class cScannedDocumentDatasetEntity
	''' <summary>
	''' Neither method below reads these messages.
	''' </summary>
	Private _cServiceMessages As Infrastructure.Interface.BusinessEntities.ClientList(Of String) = New Infrastructure.Interface.BusinessEntities.ClientList(Of String)
	Private _cScannedDocumentList As Infrastructure.Interface.BusinessEntities.ClientList(Of cScannedDocument) = New Infrastructure.Interface.BusinessEntities.ClientList(Of cScannedDocument)
	Private _cScannedDocumentDeletedList As Infrastructure.Interface.BusinessEntities.ClientList(Of cScannedDocument) = New Infrastructure.Interface.BusinessEntities.ClientList(Of cScannedDocument)
	Public Overridable Property cServiceMessages() As Infrastructure.Interface.BusinessEntities.ClientList(Of String)
		Get
			Return _cServiceMessages
		End Get
		Set(ByVal value As Infrastructure.Interface.BusinessEntities.ClientList(Of String))
			_cServiceMessages = value
		End Set
    End Property
    Public Overridable Property cScannedDocumentList() As Infrastructure.Interface.BusinessEntities.ClientList(Of cScannedDocument)
		Get
			Return _cScannedDocumentList
		End Get
		Set(ByVal value As Infrastructure.Interface.BusinessEntities.ClientList(Of cScannedDocument))
			_cScannedDocumentList = value
		End Set
	End Property
	Public Overridable Property cScannedDocumentDeletedList() As Infrastructure.Interface.BusinessEntities.ClientList(Of cScannedDocument)
		Get
			Return _cScannedDocumentDeletedList
		End Get
		Set(ByVal value As Infrastructure.Interface.BusinessEntities.ClientList(Of cScannedDocument))
			_cScannedDocumentDeletedList = value
		End Set
	End Property
    ''' <summary>
    ''' Stops at the first document whose own check returns True; if none does, any entry in the
    ''' deleted list makes the result True. Example: two unchanged documents plus one deleted entry
    ''' returns True.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Dim retVal As Boolean = False
        If Not retVal Then
            For Each cScannedDocument As cScannedDocument In _cScannedDocumentList
                retVal = cScannedDocument.CheckIfSaveNeeded
                If retVal Then Exit For
            Next
        End If
		retVal = retVal OrElse _cScannedDocumentDeletedList.Count > 0
		Return retVal
	End Function
	''' <summary>
	''' The index advances only when an item is kept, because RemoveAt shifts the next item into the
	''' same slot. Example: [unchanged A, changed B, unchanged C] drops A at index 0, keeps B, then
	''' drops C, leaving [B] and returning False. Deleted entries are dropped only while isNew is
	''' set. The method returns True only when both lists end up empty.
	''' </summary>
	Public Overridable Function RemoveUnchanged() As Boolean
		Dim retVal As Boolean = True
		Dim i As Integer = 0
		Do While i <= _cScannedDocumentList.Count - 1
			If _cScannedDocumentList.Item(i).RemoveUnchanged Then
				Dim cScannedDocument As cScannedDocument = _cScannedDocumentList.Item(i)
                _cScannedDocumentList.RemoveAt(i)
				cScannedDocument.Dispose()
			Else
				i = i + 1
				retVal = False
			End If
		Loop
        i = 0
		Do While i <= _cScannedDocumentDeletedList.Count - 1
			If _cScannedDocumentDeletedList.Item(i).isNew Then
				Dim cScannedDocument As cScannedDocument = _cScannedDocumentDeletedList.Item(i)
                _cScannedDocumentDeletedList.RemoveAt(i)
				cScannedDocument.Dispose()
			Else
				i = i + 1
				retVal = False
			End If
		Loop
        Return retVal
    End Function
End Class
