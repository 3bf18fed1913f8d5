#Region " Imports "

Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

#End Region

''' <summary>
''' One benefit card with its issuances, card transactions, adjustments, cARFD4 entries and
''' remote issuances. The status properties sort a fresh copy of a child list on every read, so
''' the stored lists keep their own order.
''' </summary>
<Serializable(), HasSelfValidation()> _
Public Class cEBTCard
    Inherits cWICBusinessObject

#Region " Property Variables "

    Private _replacementTransDate As Date = Date.MinValue
    Private _ID As Guid
    Private _CardNr As Decimal
    Private _IncF_ID As Nullable(Of Guid)
    Private _InsertStfpID As Guid
    Private _InsertDt As Date
    Private _ModifyStfpID As Guid
    Private _ModifyDt As Date
    ''' <summary>
    ''' Every child type has a live list and a matching deleted list. CheckIfSaveNeeded treats
    ''' any entry in a deleted list as work to save, and RemoveUnchanged keeps deleted entries
    ''' unless they are new.
    ''' </summary>
    Private _cEBTIssuanceList As New ClientList(Of cEBTIssuance)
    Private _cEBTIssuanceDeletedList As New ClientList(Of cEBTIssuance)
    Private _cEBTCardTransactionList As New ClientList(Of cEBTCardTransaction)
    Private _cEBTCardTransactionDeletedList As New ClientList(Of cEBTCardTransaction)
    Private _cEBTAdjustmentTransactionList As New ClientList(Of cEBTAdjustmentTransaction)
    Private _cEBTAdjustmentTransactionDeletedList As New ClientList(Of cEBTAdjustmentTransaction)
    Private _cARFD4List As New ClientList(Of cARFD4)
    Private _cARFD4DeletedList As New ClientList(Of cARFD4)
    Private _cEBTRemoteIssuanceList As New ClientList(Of cEBTRemoteIssuance)
    Private _cEBTRemoteIssuanceDeletedList As New ClientList(Of cEBTRemoteIssuance)

    ''' <summary>
    ''' Holds a value only after IsAReplacementCard has returned True, either directly or
    ''' through ReplacementInitDate or HasPendingCurrentBeneTransfer. Before that it is
    ''' Date.MinValue.
    ''' </summary>
    Public ReadOnly Property ReplacementTransDate() As Date
        Get
            Return _replacementTransDate
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()

        'Call the new method in each child that is called from "New()"

        MyBase.New()

    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Returns the date part of the earliest TransactionDt or IssueDt across both lists, or
    ''' Date.MinValue when both lists are empty. MinValue also serves as the "nothing found yet"
    ''' marker inside the loops.
    ''' </summary>
    Public ReadOnly Property EarliestTransDate() As Date
        Get
            Dim result As Date = Date.MinValue

            'Sort List in ascending order
            Dim sortedCardTransList As New ClientList(Of cEBTCardTransaction)
            sortedCardTransList.AddRange(cEBTCardTransactionList)
            sortedCardTransList.SortList("TransactionDt", System.ComponentModel.ListSortDirection.Ascending)

            For Each cardtrans As cEBTCardTransaction In sortedCardTransList
                If result = Date.MinValue Then
                    result = cardtrans.TransactionDt.Value.Date
                End If
                If cardtrans.TransactionDt < result Then
                    result = cardtrans.TransactionDt.Value.Date
                End If
            Next

            'Sort cEBTIssuance by IssueDt in ascending order
            Dim sortedCardIssuanceList As New ClientList(Of cEBTIssuance)
            sortedCardIssuanceList.AddRange(cEBTIssuanceList)
            sortedCardIssuanceList.SortList("IssueDt", System.ComponentModel.ListSortDirection.Ascending)

            For Each cardIssue As cEBTIssuance In sortedCardIssuanceList
                If result = Date.MinValue Then
                    result = cardIssue.IssueDt.Date
                End If
                If cardIssue.IssueDt < result Then
                    result = cardIssue.IssueDt.Date
                End If
            Next
            Return result
        End Get
    End Property

    Public ReadOnly Property MostRecentCardTransaction() As cEBTCardTransaction
        Get
            Dim result As cEBTCardTransaction = Nothing
            Dim maxDate As Nullable(Of DateTimeOffset) = Nothing

            'Sort List in descending order
            Dim cardTxList As New ClientList(Of cEBTCardTransaction)
            cardTxList.AddRange(cEBTCardTransactionList)
            cardTxList.SortList("TransactionDt", System.ComponentModel.ListSortDirection.Descending)

            For Each transaction As cEBTCardTransaction In cardTxList
                If Not maxDate.HasValue AndAlso transaction.TransactionDt.HasValue Then
                    maxDate = transaction.TransactionDt.Value
                End If
                If transaction.TransactionDt.HasValue Then
                    ' maxDate keeps the full timestamp, so only a transaction at or after the
                    ' newest one replaces the result. Transactions without a date are skipped,
                    ' and an empty list returns Nothing.
                    If transaction.TransactionDt.Value >= maxDate.Value Then
                        result = transaction
                        maxDate = transaction.TransactionDt.Value
                    End If
                End If
            Next
            Return result
        End Get
    End Property

Public ReadOnly Property MostRecentActiveOrHotTransaction() As cEBTCardTransaction
Get
Dim result As cEBTCardTransaction = Nothing
Dim maxDate As Nullable(Of DateTimeOffset) = Nothing

'Sort List in descending order
            Dim cardTxList As New ClientList(Of cEBTCardTransaction)
cardTxList.AddRange(cEBTCardTransactionList)
cardTxList.SortList("TransactionDt", System.ComponentModel.ListSortDirection.Descending)

For Each transaction As cEBTCardTransaction In cardTxList
	If Not String.IsNullOrEmpty(transaction.EBTTransactionTypeCd) Then
		If transaction.EBTTransactionTypeCd.Trim = "HOTC" OrElse _
		   transaction.EBTTransactionTypeCd.Trim = "SETP" OrElse _
		   transaction.EBTTransactionTypeCd.Trim = "REPL" OrElse _
           transaction.EBTTransactionTypeCd.Trim = "REIN" Then
			If Not maxDate.HasValue AndAlso transaction.TransactionDt.HasValue Then
				' As in MostRecentCardTransaction, maxDate keeps the full timestamp,
				' so only a transaction at or after the first matching
				' timestamp replaces the result. Only HOTC, SETP, REPL and REIN
				' count, after trimming, and an empty or null code is skipped.
				maxDate = transaction.TransactionDt.Value
			End If
			If transaction.TransactionDt.HasValue Then
				If transaction.TransactionDt.Value >= maxDate.Value Then
					result = transaction
					maxDate = transaction.TransactionDt.Value
				End If
			End If
		End If
	End If


Next
Return result
End Get
End Property

    Public ReadOnly Property IsAReplacementCard() As Boolean
        Get
            ' Return value
            Dim result As Boolean = False

            ' Get the 4th month prior on first day
            Dim firstIssueCutoffDt As Date = Date.Today.AddMonths(-4)
            ' Moves back to day 1 of that month. On the 17th, AddDays(-17 + 1) subtracts 16
            ' days. Transactions before this cutoff never mark the card as a replacement.
            firstIssueCutoffDt = firstIssueCutoffDt.AddDays((firstIssueCutoffDt.Day * -1) + 1)
            'Sort List in descending order
            Dim cardTxList As New ClientList(Of cEBTCardTransaction)
            cardTxList.AddRange(cEBTCardTransactionList)
            cardTxList.SortList("TransactionDt", System.ComponentModel.ListSortDirection.Descending)

            For Each transaction As cEBTCardTransaction In cardTxList
                ' The list is newest first, so the first transaction older than the cutoff
                ' ends the scan, and the first REPL reached is the newest one. The code is
                ' compared exactly, without the Trim used in MostRecentActiveOrHotTransaction.
                If transaction.TransactionDt < firstIssueCutoffDt Then
                    Exit For
                ElseIf transaction.EBTTransactionTypeCd = "REPL" Then
                    result = True
                    'Track the replacement date. This date is needed when a Particular Change Date is submitted
                    _replacementTransDate = transaction.TransactionDt.Value.Date
                    Exit For
                End If
            Next

            ' Done return the value
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Empty unless IsACurrentHotCard is True. Uses the newest HOTC transaction's effective
    ''' date, or its transaction date when no effective date is set.
    ''' </summary>
    Public ReadOnly Property HotCardedDate() As Nullable(Of Date)
        Get
            ' Return value
            Dim result As New Nullable(Of Date)

            ' If this is a hot card
            If IsACurrentHotCard Then
	'Sort List in descending order
                Dim cardTxList As New ClientList(Of cEBTCardTransaction)
	cardTxList.AddRange(cEBTCardTransactionList)
	cardTxList.SortList("TransactionDt", System.ComponentModel.ListSortDirection.Descending)

	' Find the most recent hot card transaction
	For Each transaction As cEBTCardTransaction In cardTxList
		' Is it a hot card transaction?
		If transaction.EBTTransactionTypeCd = "HOTC" Then
			' Yes, Return the hot card effective date.
			If transaction.HotCardEffectiveDt.HasValue Then
				result = transaction.HotCardEffectiveDt.Value.Date
				Exit For
			Else
				result = transaction.TransactionDt.Value.Date
				Exit For
			End If
		End If
	Next
End If

            ' Done, return the value.
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Empty unless IsAReplacementCard is True. Otherwise gives the date of the newest REPL
    ''' transaction.
    ''' </summary>
    Public ReadOnly Property ReplacementInitDate() As Nullable(Of Date)
        Get
            ' Return value
            Dim result As New Nullable(Of Date)

            ' If this is a replacement card
            If IsAReplacementCard Then
	'Sort List in descending order
                Dim cardTxList As New ClientList(Of cEBTCardTransaction)
	cardTxList.AddRange(cEBTCardTransactionList)
	cardTxList.SortList("TransactionDt", System.ComponentModel.ListSortDirection.Descending)

	' Find the most recent replacement card transaction
	For Each transaction As cEBTCardTransaction In cardTxList
		' Is it a replacement card transaction?
		If transaction.EBTTransactionTypeCd = "REPL" Then
			' Yes, Return the replacement initiation date.
			result = transaction.TransactionDt.Value.Date
			Exit For
		End If
	Next
End If

            ' Done, return the value
            Return result
        End Get
    End Property

    Public ReadOnly Property HasPendingCurrentBeneTransfer() As Boolean
        Get
            ' Return Value
            Dim result As Boolean = False

            ' If this is the replacement card
            If IsAReplacementCard Then
                ' And the replacement date month is the current month
                If Date.Today.Month = _replacementTransDate.Month Then
                    ' Then mark as pending until an issuance is found with a CHIS for the replacement month
                    result = True

                    ' If there is no issuance including current benefit, there would be no pending issuance but if there is an
                    ' issuance that includes current benefit.

                    ' Get the prior month on first day
                    Dim firstIssueCutoffDt As Date = Date.Today.AddMonths(-1)
                    ' Same first-of-month step for the previous month, e.g. from the 17th of
                    ' one month to day 1 of the month before. Issuances older than that are
                    ' not examined.
                    firstIssueCutoffDt = firstIssueCutoffDt.AddDays((firstIssueCutoffDt.Day * -1) + 1)

                    '					If issuance has current benefit on issue date, then transfer still not pending. 
                    Dim issueList As New ClientList(Of cEBTIssuance)
                    issueList.AddRange(cEBTIssuanceList)
                    issueList.SortList("IssueDt", System.ComponentModel.ListSortDirection.Descending)

                    For Each EBTIssuance As cEBTIssuance In issueList
                        ' Issuances are newest first, so the first one before the cutoff ends
                        ' the scan.
                        If EBTIssuance.IssueDt < firstIssueCutoffDt Then
                            Exit For
                        End If
                        ' Only TRAN and ISSU issuances count. One issued food whose FirstUseDt
                        ' month matches the replacement month clears the pending flag, and no
                        ' later issuance can set it back to True.
                        If EBTIssuance.EBTIssueTypeCd = "TRAN" OrElse _
                                EBTIssuance.EBTIssueTypeCd = "ISSU" Then
                            For Each issuedFood As cEBTIssuedFood In EBTIssuance.cEBTIssuedFoodList
                                If issuedFood.FirstUseDt.Month = _replacementTransDate.Month Then
                                    result = False
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                End If
            End If
            ' Return
            Return result

        End Get
    End Property

    ''' <summary>
    ''' True whenever the latest HOTC, SETP, REPL or REIN transaction is a HOTC, even if its
    ''' effective date is still in the future.
    ''' </summary>
    Public ReadOnly Property IsAHotCard() As Boolean
        Get
            ' Return Value
            Dim result As Object = False

            ' Is it a hot card?
            If MostRecentActiveOrHotTransaction IsNot Nothing AndAlso _
               MostRecentActiveOrHotTransaction.EBTTransactionTypeCd = "HOTC" Then
                result = True

            End If
            ' Done, Return the value.
            Return CBool(result)
        End Get
    End Property

    Public ReadOnly Property IsACurrentHotCard() As Boolean
        Get
            ' Return Value
            Dim result As Object = False
' Unlike IsAHotCard, a HOTC whose effective date is still in the future does not
' count here.
Dim mostRecentTrans As cEBTCardTransaction = MostRecentActiveOrHotTransaction

            ' Is it a hot card?
If mostRecentTrans IsNot Nothing AndAlso _
   mostRecentTrans.EBTTransactionTypeCd = "HOTC" Then
	' Current hot card can either have no effective date or be effective on or before today.
	If Not mostRecentTrans.HotCardEffectiveDt.HasValue OrElse mostRecentTrans.HotCardEffectiveDt.Value.Date <= Today.Date Then
		result = True
	End If
End If
            ' Done, Return the value.
            Return CBool(result)
        End Get
    End Property

    Public ReadOnly Property IsAnActiveCard() As Boolean
        Get
            ' Return Value
            Dim result As Object = False
' When a tracked transaction exists, this is the exact opposite of
' IsACurrentHotCard. When none exists, both return False.
Dim mostRecentTrans As cEBTCardTransaction = MostRecentActiveOrHotTransaction

            If mostRecentTrans IsNot Nothing Then
                ' If it isn't a hot card than its active.
	If mostRecentTrans.EBTTransactionTypeCd <> "HOTC" Then
                    result = True
		' If it is a hot card than see if the effective date is in the future. If it is then its active
	ElseIf mostRecentTrans.HotCardEffectiveDt.HasValue Then
		If mostRecentTrans.HotCardEffectiveDt.Value.Date > Today.Date Then
                        result = True
                    End If
                End If
            End If

            ' Done, Return the value.
            Return CBool(result)
        End Get
    End Property

    Public ReadOnly Property HotCardReasonCode() As String
        Get
            ' Return Value
            Dim result As String = String.Empty

            ' Is it a hot card?
            If IsAHotCard Then
                result = MostRecentActiveOrHotTransaction.HotCardReasonCd
            End If
            Return result
        End Get
    End Property

    Public ReadOnly Property DisplayCardNr() As String
        Get
            Dim result As String
            Dim CardNr As String = Me.CardNr.ToString
            result = String.Empty

            ' A number of 16 or more digits is shown as two groups of 8, e.g. 1234567890123456
            ' becomes 12345678-90123456, and digits past the 16th are dropped. Shorter numbers
            ' are returned unchanged.
            If CardNr IsNot Nothing AndAlso CardNr.Length >= 16 Then
                result = CardNr.Substring(0, 8) + "-" + CardNr.Substring(8, 8)
            Else
                result = CardNr
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Matches on the date part of FirstUseDt only. An issuance with several foods on that date
    ''' can appear more than once, but FirstOrDefault takes just the one with the latest
    ''' IssueDt. Returns Nothing when no food matches.
    ''' </summary>
    Public Function LatestIssuanceForFDTU(ByVal fdtu As Date) As cEBTIssuance
        Dim filteredCEBTIssuance = From issue In cEBTIssuanceList _
                        From food In issue.cEBTIssuedFoodList _
                        Where food.FirstUseDt.Date = fdtu.Date _
                        Order By issue.IssueDt Descending _
                        Select issue

        Return filteredCEBTIssuance.FirstOrDefault
    End Function

    Public ReadOnly Property HasUnsentBenefits() As Boolean
        Get
            ' An issuance or adjustment counts as unsent when either SendDt or SendFileNm is
            ' missing, and only if one of its foods has a first-use date on or after day 1 of
            ' the current month. Entries whose foods all belong to earlier months are ignored.
            Dim result As Boolean = False

            'Issuance File
            Dim filteredEBTIssuances = From issuance As cEBTIssuance In cEBTIssuanceList _
                Where issuance.SendDt Is Nothing OrElse _
                      issuance.SendFileNm Is Nothing _
                    From issuedFood As cEBTIssuedFood In issuance.cEBTIssuedFoodList _
                    Where issuedFood.FirstUseDt.Date >= New Date(Date.Now.Year, Date.Now.Month, 1) _
                    Order By issuance.IssueDt Descending _
                    Select issuance _
                    Distinct

            'Post Transaction file
            Dim filteredAdjustmentTrans = From adjustment As cEBTAdjustmentTransaction In cEBTAdjustmentTransactionList _
                Where adjustment.SendDt Is Nothing OrElse _
                      adjustment.SendFileNm Is Nothing _
                    From adjustFood As cEBTAdjustmentFood In adjustment.cEBTAdjustmentFoodList _
                    Where adjustFood.FirstUseDt.Value.Date >= New Date(Date.Now.Year, Date.Now.Month, 1) _
                    Order By adjustment.TransactionDt Descending _
                    Select adjustment _
                    Distinct

            ' Only whether either query yields anything matters, so the ordering and Distinct
            ' do not change the outcome.
            If filteredEBTIssuances IsNot Nothing AndAlso filteredEBTIssuances.Count > 0 Then
                result = True
            End If

            If filteredAdjustmentTrans IsNot Nothing AndAlso filteredAdjustmentTrans.Count > 0 Then
                result = True
            End If

            Return result
        End Get
    End Property

    Public ReadOnly Property HasUnsentTransactions() As Boolean
        Get
            Dim result As Boolean = False
            ' REIN is not in this list, so unsent REIN transactions never make this True. A
            ' listed type counts as unsent when SendDt or SendFileNm is missing.
            Dim lstTransTypes As New List(Of String)(New String() {"SETP", "HOTC", "REPL"})

            For Each cardTx As cEBTCardTransaction In cEBTCardTransactionList
                If lstTransTypes.Contains(cardTx.EBTTransactionTypeCd.Trim()) Then
                    If cardTx.SendDt Is Nothing OrElse _
                       cardTx.SendFileNm Is Nothing Then
                        result = True
                        Exit For
                    End If
                End If
            Next

            Return result
        End Get
    End Property

    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property CardNr() As Decimal
        Get
            Return _CardNr
        End Get
        Set(ByVal value As Decimal)
            _CardNr = value
        End Set
    End Property

    Public Overridable Property IncF_ID() As Nullable(Of Guid)
        Get
            Return _IncF_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _IncF_ID = value
        End Set
    End Property

    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As Guid)
            _InsertStfpID = value
        End Set
    End Property

    Public Overridable Property InsertDt() As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As Date)
            _InsertDt = value
        End Set
    End Property

    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal value As Guid)
            _ModifyStfpID = value
        End Set
    End Property

    Public Overridable Property ModifyDt() As Date
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As Date)
            _ModifyDt = value
        End Set
    End Property

    Public Overridable Property cEBTIssuanceList() As ClientList(Of cEBTIssuance)
        Get
            Return _cEBTIssuanceList
        End Get
        Set(ByVal value As ClientList(Of cEBTIssuance))
            _cEBTIssuanceList = value
        End Set
    End Property

    Public Overridable Property cEBTIssuanceDeletedList() As ClientList(Of cEBTIssuance)
        Get
            Return _cEBTIssuanceDeletedList
        End Get
        Set(ByVal value As ClientList(Of cEBTIssuance))
            _cEBTIssuanceDeletedList = value
        End Set
    End Property

    Public Overridable Property cEBTCardTransactionList() As ClientList(Of cEBTCardTransaction)
        Get
            Return _cEBTCardTransactionList
        End Get
        Set(ByVal value As ClientList(Of cEBTCardTransaction))
            _cEBTCardTransactionList = value
        End Set
    End Property

    Public Overridable Property cEBTCardTransactionDeletedList() As ClientList(Of cEBTCardTransaction)
        Get
            Return _cEBTCardTransactionDeletedList
        End Get
        Set(ByVal value As ClientList(Of cEBTCardTransaction))
            _cEBTCardTransactionDeletedList = value
        End Set
    End Property

    Public Overridable Property cEBTAdjustmentTransactionList() As ClientList(Of cEBTAdjustmentTransaction)
        Get
            Return _cEBTAdjustmentTransactionList
        End Get
        Set(ByVal value As ClientList(Of cEBTAdjustmentTransaction))
            _cEBTAdjustmentTransactionList = value
        End Set
    End Property

    Public Overridable Property cEBTAdjustmentTransactionDeletedList() As ClientList(Of cEBTAdjustmentTransaction)
        Get
            Return _cEBTAdjustmentTransactionDeletedList
        End Get
        Set(ByVal value As ClientList(Of cEBTAdjustmentTransaction))
            _cEBTAdjustmentTransactionDeletedList = value
        End Set
    End Property

    Public Overridable Property cARFD4List() As ClientList(Of cARFD4)
        Get
            Return _cARFD4List
        End Get
        Set(ByVal value As ClientList(Of cARFD4))
            _cARFD4List = value
        End Set
    End Property

    Public Overridable Property cARFD4DeletedList() As ClientList(Of cARFD4)
        Get
            Return _cARFD4DeletedList
        End Get
        Set(ByVal value As ClientList(Of cARFD4))
            _cARFD4DeletedList = value
        End Set
    End Property

    Public Overridable Property cEBTRemoteIssuanceList() As ClientList(Of cEBTRemoteIssuance)
        Get
            Return _cEBTRemoteIssuanceList
        End Get
        Set(ByVal value As ClientList(Of cEBTRemoteIssuance))
            _cEBTRemoteIssuanceList = value
        End Set
    End Property

    Public Overridable Property cEBTRemoteIssuanceDeletedList() As ClientList(Of cEBTRemoteIssuance)
        Get
            Return _cEBTRemoteIssuanceDeletedList
        End Get
        Set(ByVal value As ClientList(Of cEBTRemoteIssuance))
            _cEBTRemoteIssuanceDeletedList = value
        End Set
    End Property

#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Returns True when this card, any live child or any pending deletion needs saving. The
    ''' card's own flags come first, each child list is scanned only while nothing has been
    ''' found yet, and a non-empty deleted list is enough on its own.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' Return Value
        Dim result As Boolean = MyBase.isNew OrElse MyBase.isChanged

        ' EBTIssuance subscription
        If Not (result) Then
            For Each cEBTIssuance As cEBTIssuance In _cEBTIssuanceList
                result = cEBTIssuance.CheckIfSaveNeeded
                If result Then Exit For
            Next
        End If
        result = result OrElse _cEBTIssuanceDeletedList.Count > 0

        ' cEBTCardTransaction subscription
        If Not (result) Then
            For Each cEBTCardTransaction As cEBTCardTransaction In _cEBTCardTransactionList
                result = cEBTCardTransaction.CheckIfSaveNeeded
                If result Then Exit For
            Next
        End If
        result = result OrElse _cEBTCardTransactionDeletedList.Count > 0

        ' cEBTAdjustmentTransaction subscription
        If Not (result) Then
            For Each cEBTAdjustmentTransaction As cEBTAdjustmentTransaction In _cEBTAdjustmentTransactionList
                result = cEBTAdjustmentTransaction.CheckIfSaveNeeded
                If result Then Exit For
            Next
        End If
        result = result OrElse _cEBTAdjustmentTransactionDeletedList.Count > 0

        ' cARFD4 subscription
        If Not (result) Then
            For Each cARFD4 As cARFD4 In _cARFD4List
                result = cARFD4.CheckIfSaveNeeded
                If result Then Exit For
            Next
        End If
        result = result OrElse _cARFD4DeletedList.Count > 0

        ' cEBTRemoteIssuance subscription
        If Not (result) Then
            For Each cEBTRemoteIssuance As cEBTRemoteIssuance In _cEBTRemoteIssuanceList
                result = cEBTRemoteIssuance.CheckIfSaveNeeded
                If result Then Exit For
            Next
        End If
        result = result OrElse _cEBTRemoteIssuanceDeletedList.Count > 0

        Return result
    End Function

    ''' <summary>
    ''' True means this card and everything under it can be discarded: the card itself is
    ''' neither new nor changed, every live list ended up empty, and every deleted list held
    ''' only new items. Removed items are disposed, so callers must not keep references to them.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        ' Return Value
        Dim result = Not (MyBase.isNew OrElse MyBase.isChanged)
        Dim idx As Integer = 0

        'cEBTIssuance subscription
        While idx <= _cEBTIssuanceList.Count - 1
            ' A child whose own RemoveUnchanged returns True is removed and disposed. idx is
            ' not advanced after RemoveAt because the next item has shifted into the same
            ' slot. Any child kept makes this card's result False.
            If (_cEBTIssuanceList(idx)).RemoveUnchanged Then
                ' Item was removed shift to next item without incrementing
                Dim tmpcEBTIssuance As cEBTIssuance = _cEBTIssuanceList(idx)
                _cEBTIssuanceList.RemoveAt(idx)
                tmpcEBTIssuance.Dispose()
            Else
                ' Item was not removed increment to the next item
                idx += 1
                result = False
            End If
        End While
        idx = 0
        'cEBTIssuance Deleted subscription
        While idx <= _cEBTIssuanceDeletedList.Count - 1
            ' A deleted item still flagged isNew is dropped and disposed. Any other deleted
            ' item stays in the list and keeps the result False.
            If (_cEBTIssuanceDeletedList(idx)).isNew Then
                ' New item should be removed shift to next item without incrementing
                Dim tmpcEBTIssuance As cEBTIssuance = _cEBTIssuanceDeletedList(idx)
                _cEBTIssuanceDeletedList.RemoveAt(idx)
                tmpcEBTIssuance.Dispose()
            Else
                ' Item was not removed increment to the next item
                idx += 1
                result = False
            End If
        End While

        'cEBTCardTransaction subscription
        idx = 0
        While idx <= _cEBTCardTransactionList.Count - 1
            If (_cEBTCardTransactionList(idx)).RemoveUnchanged Then
                ' Item was removed shift to next item without incrementing
                Dim tmpcEBTCardTransaction As cEBTCardTransaction = _cEBTCardTransactionList(idx)
                _cEBTCardTransactionList.RemoveAt(idx)
                tmpcEBTCardTransaction.Dispose()
            Else
                ' Item was not removed increment to the next item
                idx += 1
                result = False
            End If
        End While
        'cEBTCardTransaction Deleted subscription
        idx = 0
        While idx <= _cEBTCardTransactionDeletedList.Count - 1
            If (_cEBTCardTransactionDeletedList(idx)).isNew Then
                ' New item should be removed shift to next item without incrementing
                Dim tmpcEBTCardTransaction As cEBTCardTransaction = _cEBTCardTransactionDeletedList(idx)
                _cEBTCardTransactionDeletedList.RemoveAt(idx)
                tmpcEBTCardTransaction.Dispose()
            Else
                ' Item was not removed increment to the next item
                idx += 1
                result = False
            End If
        End While


        'cEBTAdjustmentTransaction subscription
        idx = 0
        While idx <= _cEBTAdjustmentTransactionList.Count - 1
            If (_cEBTAdjustmentTransactionList(idx)).RemoveUnchanged Then
                ' Item was removed shift to next item without incrementing
                Dim tmpcEBTAdjustmentTransaction As cEBTAdjustmentTransaction = _cEBTAdjustmentTransactionList(idx)
                _cEBTAdjustmentTransactionList.RemoveAt(idx)
                tmpcEBTAdjustmentTransaction.Dispose()
            Else
                ' Item was not removed increment to the next item
                idx += 1
                result = False
            End If
        End While
        'cEBTAdjustmentTransaction Deleted subscription
        idx = 0
        While idx <= _cEBTAdjustmentTransactionDeletedList.Count - 1
            If (_cEBTAdjustmentTransactionDeletedList(idx)).isNew Then
                ' New item should be removed shift to next item without incrementing
                Dim tmpcEBTAdjustmentTransaction As cEBTAdjustmentTransaction = _cEBTAdjustmentTransactionDeletedList(idx)
                _cEBTAdjustmentTransactionDeletedList.RemoveAt(idx)
                tmpcEBTAdjustmentTransaction.Dispose()
            Else
                ' Item was not removed increment to the next item
                idx += 1
                result = False
            End If
        End While


        'cARFD4 subscription
        idx = 0
        While idx <= _cARFD4List.Count - 1
            If (_cARFD4List(idx)).RemoveUnchanged Then
                ' Item was removed shift to next item without incrementing
                Dim tmpcARFD4 As cARFD4 = _cARFD4List(idx)
                _cARFD4List.RemoveAt(idx)
                tmpcARFD4.Dispose()
            Else
                ' Item was not removed increment to the next item
                idx += 1
                result = False
            End If
        End While
        'cARFD4 Deleted subscription
        idx = 0
        While idx <= _cARFD4DeletedList.Count - 1
            If (_cARFD4DeletedList(idx)).isNew Then
                ' New item should be removed shift to next item without incrementing
                Dim tmpcARFD4 As cARFD4 = _cARFD4DeletedList(idx)
                _cARFD4DeletedList.RemoveAt(idx)
                tmpcARFD4.Dispose()
            Else
                ' Item was not removed increment to the next item
                idx += 1
                result = False
            End If
        End While

        'cEBTRemoteIssuance subscription
        idx = 0
        While idx <= _cEBTRemoteIssuanceList.Count - 1
            If (_cEBTRemoteIssuanceList(idx)).RemoveUnchanged Then
                ' Item was removed shift to next item without incrementing
                Dim tmpcEBTRemoteIssuance As cEBTRemoteIssuance = _cEBTRemoteIssuanceList(idx)
                _cEBTRemoteIssuanceList.RemoveAt(idx)
                tmpcEBTRemoteIssuance.Dispose()
            Else
                ' Item was not removed increment to the next item
                idx += 1
                result = False
            End If
        End While
        idx = 0
        'cEBTRemoteIssuance Deleted subscription
        While idx <= _cEBTRemoteIssuanceDeletedList.Count - 1
            If (_cEBTRemoteIssuanceDeletedList(idx)).isNew Then
                ' New item should be removed shift to next item without incrementing
                Dim tmpcEBTRemoteIssuance As cEBTRemoteIssuance = _cEBTRemoteIssuanceDeletedList(idx)
                _cEBTRemoteIssuanceDeletedList.RemoveAt(idx)
                tmpcEBTRemoteIssuance.Dispose()
            Else
                ' Item was not removed increment to the next item
                idx += 1
                result = False
            End If
        End While
        Return result
    End Function

    ''' <summary>
    ''' Copies the card's fields and clones every live child through its own CloneMe. Deleted
    ''' lists are not copied, so the clone starts with empty ones. _replacementTransDate is not
    ''' carried over either; it is filled again on the clone's next IsAReplacementCard read.
    ''' Base-class state such as isNew or isChanged is not copied here.
    ''' </summary>
    Public Overridable Function CloneMe() As cEBTCard
        Dim NewcEBTCard As New cEBTCard

        'Clone My Properties
        NewcEBTCard.ID = _ID
        NewcEBTCard.CardNr = _CardNr
        NewcEBTCard.IncF_ID = _IncF_ID
        NewcEBTCard.InsertStfpID = _InsertStfpID
        NewcEBTCard.InsertDt = _InsertDt
        NewcEBTCard.ModifyStfpID = _ModifyStfpID
        NewcEBTCard.ModifyDt = _ModifyDt

        'Clone my children
        For Each cEBTIssuanceItem As cEBTIssuance In _cEBTIssuanceList
            NewcEBTCard.cEBTIssuanceList.Add(cEBTIssuanceItem.CloneMe)
        Next
        'Deleted list should be empty.

        For Each cEBTCardTransactionItem As cEBTCardTransaction In _cEBTCardTransactionList
            NewcEBTCard.cEBTCardTransactionList.Add(cEBTCardTransactionItem.CloneMe)
        Next
        'Deleted list should be empty.


        For Each cEBTAdjustmentTransactionItem As cEBTAdjustmentTransaction In _cEBTAdjustmentTransactionList
            NewcEBTCard.cEBTAdjustmentTransactionList.Add(cEBTAdjustmentTransactionItem.CloneMe)
        Next
        'Deleted list should be empty.

        For Each cARFD4Item As cARFD4 In _cARFD4List
            NewcEBTCard.cARFD4List.Add(cARFD4Item.CloneMe)
        Next

        For Each cEBTRemoteIssuanceItem As cEBTRemoteIssuance In _cEBTRemoteIssuanceList
            NewcEBTCard.cEBTRemoteIssuanceList.Add(cEBTRemoteIssuanceItem.CloneMe)
        Next

        'Deleted list should be empty.

        'Return the new object
        Return NewcEBTCard
    End Function
#End Region
End Class
