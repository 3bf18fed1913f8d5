Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

''' <summary>
''' An income family (economic unit) of a benefit family: the endorser's name as Description,
''' its EBT account, its income determinations, cards, removed issuances and undistributed food.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cIncomeFamily
    Inherits cWICBusinessObject

#Region " Data Members "

    ''' <summary>
    ''' Key of the income family; CloneMe copies it as is.
    ''' </summary>
    Private _ID As Guid
    ''' <summary>
    ''' Link to the benefit family, stored without any check.
    ''' </summary>
    Private _BFam_ID As Guid
    Private _Description As String
    Private _InsertStfpId As Guid
    Private _InsertDt As Date
    ''' <summary>
    ''' Kept as a plain Long; no code here relates it to CardNr or to the cards in cEBTCardList.
    ''' </summary>
    Private _EconomicUnitNr As Long
    ''' <summary>
    ''' Any nonzero value makes EverIssuedEBTCard True, whatever the card list holds; zero leaves
    ''' that answer to the card list.
    ''' </summary>
    Private _CardNr As Decimal
    ''' <summary>
    ''' The transfer availability, first-use and last-use times are nullable and each comes as a
    ''' value, an AsSaved value and a Date, all set independently; nothing here checks that first
    ''' use comes before last use.
    ''' </summary>
    Private _TransferAvailDtTm As DateTimeOffset?
    Private _TransferAvailDtTmAsSaved As DateTimeOffset?
    Private _TransferAvailDtTmDate As Date?
    Private _TransferFirstUseDt As DateTimeOffset?
    Private _TransferFirstUseDtAsSaved As DateTimeOffset?
    Private _TransferFirstUseDtDate As Date?
    Private _TransferLastUseDt As DateTimeOffset?
    Private _TransferLastUseDtAsSaved As DateTimeOffset?
    Private _TransferLastUseDtDate As Date?
    ''' <summary>
    ''' EffectiveDt is non-nullable, so the family always has a start value (the default
    ''' DateTimeOffset if it is never set), while EndDt below is nullable and may be absent; no code
    ''' here checks that the end follows the start.
    ''' </summary>
    Private _EffectiveDt As DateTimeOffset
    Private _EffectiveDtAsSaved As DateTimeOffset
    Private _EffectiveDtDate As Date
    Private _EndDt As DateTimeOffset?
    Private _EndDtAsSaved As DateTimeOffset?
    Private _EndDtDate As Date?
    Private _ModifyStfpID As Guid
    Private _ModifyDt As Date
    ''' <summary>
    ''' This is one of four child collections, each paired with a deleted list: income
    ''' determinations, EBT cards, removed issuances and undistributed food. Each live list starts
    ''' empty with the instance.
    ''' </summary>
    Private _cIncomeDetermList As New ClientList(Of cIncomeDeterm)
    ''' <summary>
    ''' The deleted lists are only counted and pruned in this class and are never copied into a
    ''' clone.
    ''' </summary>
    Private _cIncomeDetermDeletedList As New ClientList(Of cIncomeDeterm)
    ''' <summary>
    ''' Besides its part in saving and pruning, this list feeds EverIssuedEBTCard through its Count.
    ''' </summary>
    Private _cEBTCardList As New ClientList(Of cEBTCard)
    Private _cEBTCardDeletedList As New ClientList(Of cEBTCard)
    Private _cEUIssuanceRemovedList As New ClientList(Of cEUIssuanceRemoved)
    Private _cEUIssuanceRemovedDeletedList As New ClientList(Of cEUIssuanceRemoved)
    Private _cEBTUndistributedFoodList As New ClientList(Of cEBTUndistributedFood)
    Private _cEBTUndistributedFoodDeletedList As New ClientList(Of cEBTUndistributedFood)

#End Region

    ''' <summary>
    ''' Empty constructor: the nullable dates and strings start as Nothing, and CardNr starts at
    ''' zero, so a new family reports no card until one is set or added.
    ''' </summary>
    Public Sub New()

    End Sub

#Region " Public Properties "

    ''' <summary>
    ''' Every property of this class only reads and writes its backing field, with no checks and no
    ''' change tracking.
    ''' </summary>
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property

    Public Overridable Property BFam_ID() As Guid
        Get
            Return _BFam_ID
        End Get
        Set(ByVal Value As Guid)
            _BFam_ID = Value
        End Set
    End Property

    Public Overridable Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Overridable Property InsertStfpId() As Guid
        Get
            Return _InsertStfpId
        End Get
        Set(ByVal Value As Guid)
            _InsertStfpId = Value
        End Set
    End Property

    Public Overridable Property InsertDt() As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As Date)
            _InsertDt = Value
        End Set
    End Property

    Public Overridable Property EconomicUnitNr() As Long
        Get
            Return _EconomicUnitNr
        End Get
        Set(ByVal Value As Long)
            _EconomicUnitNr = Value
        End Set
    End Property

    Public Overridable Property CardNr() As Decimal
        Get
            Return _CardNr
        End Get
        Set(ByVal Value As Decimal)
            _CardNr = Value
        End Set
    End Property

    Public Overridable Property TransferAvailDtTm() As DateTimeOffset?
        Get
            Return _TransferAvailDtTm
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _TransferAvailDtTm = Value
        End Set
    End Property

    Public Overridable Property TransferAvailDtTmAsSaved() As DateTimeOffset?
        Get
            Return _TransferAvailDtTmAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _TransferAvailDtTmAsSaved = Value
        End Set
    End Property

    Public Overridable Property TransferAvailDtTmDate() As Date?
        Get
            Return _TransferAvailDtTmDate
        End Get
        Set(ByVal Value As Date?)
            _TransferAvailDtTmDate = Value
        End Set
    End Property

    Public Overridable Property TransferFirstUseDt() As DateTimeOffset?
        Get
            Return _TransferFirstUseDt
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _TransferFirstUseDt = Value
        End Set
    End Property

    Public Overridable Property TransferFirstUseDtAsSaved() As DateTimeOffset?
        Get
            Return _TransferFirstUseDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _TransferFirstUseDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property TransferFirstUseDtDate() As Date?
        Get
            Return _TransferFirstUseDtDate
        End Get
        Set(ByVal Value As Date?)
            _TransferFirstUseDtDate = Value
        End Set
    End Property

    Public Overridable Property TransferLastUseDt() As DateTimeOffset?
        Get
            Return _TransferLastUseDt
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _TransferLastUseDt = Value
        End Set
    End Property

    Public Overridable Property TransferLastUseDtAsSaved() As DateTimeOffset?
        Get
            Return _TransferLastUseDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _TransferLastUseDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property TransferLastUseDtDate() As Date?
        Get
            Return _TransferLastUseDtDate
        End Get
        Set(ByVal Value As Date?)
            _TransferLastUseDtDate = Value
        End Set
    End Property

    Public Overridable Property EffectiveDt() As DateTimeOffset
        Get
            Return _EffectiveDt
        End Get
        Set(ByVal Value As DateTimeOffset)
            _EffectiveDt = Value
        End Set
    End Property

    Public Overridable Property EffectiveDtAsSaved() As DateTimeOffset
        Get
            Return _EffectiveDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset)
            _EffectiveDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property EffectiveDtDate() As Date
        Get
            Return _EffectiveDtDate
        End Get
        Set(ByVal Value As Date)
            _EffectiveDtDate = Value
        End Set
    End Property

    Public Overridable Property EndDt() As DateTimeOffset?
        Get
            Return _EndDt
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _EndDt = Value
        End Set
    End Property

    Public Overridable Property EndDtAsSaved() As DateTimeOffset?
        Get
            Return _EndDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _EndDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property EndDtDate() As Date?
        Get
            Return _EndDtDate
        End Get
        Set(ByVal Value As Date?)
            _EndDtDate = Value
        End Set
    End Property

    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal Value As Guid)
            _ModifyStfpID = Value
        End Set
    End Property

    Public Overridable Property ModifyDt() As Date
        Get
            Return _ModifyDt
        End Get
        Set(ByVal Value As Date)
            _ModifyDt = Value
        End Set
    End Property

    Public Overridable Property cIncomeDetermList() As ClientList(Of cIncomeDeterm)
        Get
            Return _cIncomeDetermList
        End Get
        Set(ByVal Value As ClientList(Of cIncomeDeterm))
            _cIncomeDetermList = Value
        End Set
    End Property

    Public Overridable Property cIncomeDetermDeletedList() As ClientList(Of cIncomeDeterm)
        Get
            Return _cIncomeDetermDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cIncomeDeterm))
            _cIncomeDetermDeletedList = Value
        End Set
    End Property

    ''' <summary>
    ''' Replacing this list also changes what EverIssuedEBTCard sees, and the pruning and cloning
    ''' code reads the field directly, so the list must not be Nothing.
    ''' </summary>
    Public Overridable Property cEBTCardList() As ClientList(Of cEBTCard)
        Get
            Return _cEBTCardList
        End Get
        Set(ByVal Value As ClientList(Of cEBTCard))
            _cEBTCardList = Value
        End Set
    End Property

    Public Overridable Property cEBTCardDeletedList() As ClientList(Of cEBTCard)
        Get
            Return _cEBTCardDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cEBTCard))
            _cEBTCardDeletedList = Value
        End Set
    End Property

    Public Overridable Property cEUIssuanceRemovedList() As ClientList(Of cEUIssuanceRemoved)
        Get
            Return _cEUIssuanceRemovedList
        End Get
        Set(ByVal Value As ClientList(Of cEUIssuanceRemoved))
            _cEUIssuanceRemovedList = Value
        End Set
    End Property

    Public Overridable Property cEUIssuanceRemovedDeletedList() As ClientList(Of cEUIssuanceRemoved)
        Get
            Return _cEUIssuanceRemovedDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cEUIssuanceRemoved))
            _cEUIssuanceRemovedDeletedList = Value
        End Set
    End Property

    Public Overridable Property cEBTUndistributedFoodList() As ClientList(Of cEBTUndistributedFood)
        Get
            Return _cEBTUndistributedFoodList
        End Get
        Set(ByVal Value As ClientList(Of cEBTUndistributedFood))
            _cEBTUndistributedFoodList = Value
        End Set
    End Property

    Public Overridable Property cEBTUndistributedFoodDeletedList() As ClientList(Of cEBTUndistributedFood)
        Get
            Return _cEBTUndistributedFoodDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cEBTUndistributedFood))
            _cEBTUndistributedFoodDeletedList = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' True once the income family has had an EBT card: a card number is recorded or a card is
    ''' in its card list.
    ''' </summary>
    Public ReadOnly Property EverIssuedEBTCard() As Boolean
        Get
            ' OrElse skips the list when a card number is set. CardNr 0 with an empty list gives
            ' False, CardNr 0 with one card gives True, and a nonzero CardNr gives True even with
            ' no cards; cards in cEBTCardDeletedList do not count. Because RemoveUnchanged drops
            ' unchanged cards from this list, calling it can turn the answer from True to False
            ' when CardNr is 0.
            Return _CardNr <> 0 OrElse _cEBTCardList.Count > 0
        End Get
    End Property

#Region " Public Functions "

    ''' <summary>
    ''' True when this record is new or changed, when a child needs saving, or when a child is
    ''' queued for deletion.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' The family's own state is tested first, and each of the four child scans below runs only
        ' while nothing has yet needed saving.
        Dim saveNeeded As Boolean = (Me.isNew OrElse Me.isChanged)
        If Not saveNeeded Then
            For Each child As cIncomeDeterm In _cIncomeDetermList
                ' Stops at the first income determination whose own CheckIfSaveNeeded returns
                ' True.
                saveNeeded = child.CheckIfSaveNeeded()
                If saveNeeded Then Exit For
            Next
        End If
        ' Queued deletions of income determinations force True, and OrElse skips the Count once
        ' the result is already True.
        saveNeeded = (saveNeeded OrElse _cIncomeDetermDeletedList.Count > 0)
        ' Every later block has the same guard, so once any list reports work the rest are not
        ' visited. For a clean family with clean determinations and one card in
        ' cEBTCardDeletedList, the result turns True at the card deletion check, and removed
        ' issuances and undistributed food are never scanned.
        If Not saveNeeded Then
            For Each child As cEBTCard In _cEBTCardList
                saveNeeded = child.CheckIfSaveNeeded()
                If saveNeeded Then Exit For
            Next
        End If
        saveNeeded = (saveNeeded OrElse _cEBTCardDeletedList.Count > 0)
        If Not saveNeeded Then
            For Each child As cEUIssuanceRemoved In _cEUIssuanceRemovedList
                saveNeeded = child.CheckIfSaveNeeded()
                If saveNeeded Then Exit For
            Next
        End If
        ' Pending deletions of removed issuances count the same way as those of the other lists.
        saveNeeded = (saveNeeded OrElse _cEUIssuanceRemovedDeletedList.Count > 0)
        If Not saveNeeded Then
            For Each child As cEBTUndistributedFood In _cEBTUndistributedFoodList
                saveNeeded = child.CheckIfSaveNeeded()
                If saveNeeded Then Exit For
            Next
        End If
        ' The undistributed food lists are checked last, and only when all the earlier checks left
        ' False.
        saveNeeded = (saveNeeded OrElse _cEBTUndistributedFoodDeletedList.Count > 0)
        Return saveNeeded
    End Function

    ''' <summary>
    ''' Drops and disposes the children that need no save and the queued deletions that were never
    ''' saved. True only when this record is unchanged and nothing is left under it.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        ' Unlike CheckIfSaveNeeded, this walks all eight lists to the end with no early exit,
        ' because its job is to prune them; the flag only records whether anything was kept.
        Dim IAmRemovable As Boolean = Not (Me.isNew OrElse Me.isChanged)
        Dim i As Integer
        i = 0
        ' The same index pattern is used in all eight loops: i resets to 0 and advances only when
        ' an item is kept, because RemoveAt shifts later items down. For determinations [A dirty,
        ' B clean], A is kept and i becomes 1, then B is removed, leaving one item and the flag
        ' False.
        While i <= _cIncomeDetermList.Count - 1
            If _cIncomeDetermList(i).RemoveUnchanged() Then
                ' The child is captured before RemoveAt, because index i then names the next item,
                ' and it is disposed only after it leaves the list.
                Dim child As cIncomeDeterm = _cIncomeDetermList(i)
                _cIncomeDetermList.RemoveAt(i)
                child.Dispose()
            Else
                i += 1
                IAmRemovable = False
            End If
        End While
        i = 0
        While i <= _cIncomeDetermDeletedList.Count - 1
            ' Deleted entries are tested with isNew rather than RemoveUnchanged: never-saved ones
            ' are discarded, and saved ones stay queued and block removal.
            If _cIncomeDetermDeletedList(i).isNew Then
                Dim child As cIncomeDeterm = _cIncomeDetermDeletedList(i)
                _cIncomeDetermDeletedList.RemoveAt(i)
                child.Dispose()
            Else
                i += 1
                IAmRemovable = False
            End If
        End While
        i = 0
        ' Pruning cards here changes the Count that EverIssuedEBTCard reads afterwards when CardNr
        ' is 0.
        While i <= _cEBTCardList.Count - 1
            If _cEBTCardList(i).RemoveUnchanged() Then
                Dim child As cEBTCard = _cEBTCardList(i)
                _cEBTCardList.RemoveAt(i)
                child.Dispose()
            Else
                i += 1
                IAmRemovable = False
            End If
        End While
        i = 0
        While i <= _cEBTCardDeletedList.Count - 1
            If _cEBTCardDeletedList(i).isNew Then
                Dim child As cEBTCard = _cEBTCardDeletedList(i)
                _cEBTCardDeletedList.RemoveAt(i)
                child.Dispose()
            Else
                i += 1
                IAmRemovable = False
            End If
        End While
        i = 0
        While i <= _cEUIssuanceRemovedList.Count - 1
            If _cEUIssuanceRemovedList(i).RemoveUnchanged() Then
                Dim child As cEUIssuanceRemoved = _cEUIssuanceRemovedList(i)
                _cEUIssuanceRemovedList.RemoveAt(i)
                child.Dispose()
            Else
                i += 1
                IAmRemovable = False
            End If
        End While
        i = 0
        ' A queued removal that was already saved is kept, since its delete still has to be saved.
        While i <= _cEUIssuanceRemovedDeletedList.Count - 1
            If _cEUIssuanceRemovedDeletedList(i).isNew Then
                Dim child As cEUIssuanceRemoved = _cEUIssuanceRemovedDeletedList(i)
                _cEUIssuanceRemovedDeletedList.RemoveAt(i)
                child.Dispose()
            Else
                i += 1
                IAmRemovable = False
            End If
        End While
        i = 0
        While i <= _cEBTUndistributedFoodList.Count - 1
            If _cEBTUndistributedFoodList(i).RemoveUnchanged() Then
                Dim child As cEBTUndistributedFood = _cEBTUndistributedFoodList(i)
                _cEBTUndistributedFoodList.RemoveAt(i)
                child.Dispose()
            Else
                i += 1
                IAmRemovable = False
            End If
        End While
        i = 0
        ' This is the last of the eight loops, and any item it keeps also makes the result False.
        While i <= _cEBTUndistributedFoodDeletedList.Count - 1
            If _cEBTUndistributedFoodDeletedList(i).isNew Then
                Dim child As cEBTUndistributedFood = _cEBTUndistributedFoodDeletedList(i)
                _cEBTUndistributedFoodDeletedList.RemoveAt(i)
                child.Dispose()
            Else
                i += 1
                IAmRemovable = False
            End If
        End While
        ' True only when the family is neither new nor changed and all eight lists came out empty.
        Return IAmRemovable
    End Function

    ''' <summary>
    ''' Copies the fields and a clone of each live child; deleted lists start empty in the clone.
    ''' The base class's new and changed state is not copied.
    ''' </summary>
    Public Overridable Function CloneMe() As cIncomeFamily
        Dim clone As New cIncomeFamily
        clone.ID = Me._ID
        clone.BFam_ID = Me._BFam_ID
        clone.Description = Me._Description
        clone.InsertStfpId = Me._InsertStfpId
        clone.InsertDt = Me._InsertDt
        clone.EconomicUnitNr = Me._EconomicUnitNr
        ' CardNr is copied and one clone is added per live card below, so EverIssuedEBTCard works
        ' from the same inputs on the clone.
        clone.CardNr = Me._CardNr
        clone.TransferAvailDtTm = Me._TransferAvailDtTm
        clone.TransferAvailDtTmAsSaved = Me._TransferAvailDtTmAsSaved
        clone.TransferAvailDtTmDate = Me._TransferAvailDtTmDate
        clone.TransferFirstUseDt = Me._TransferFirstUseDt
        clone.TransferFirstUseDtAsSaved = Me._TransferFirstUseDtAsSaved
        clone.TransferFirstUseDtDate = Me._TransferFirstUseDtDate
        clone.TransferLastUseDt = Me._TransferLastUseDt
        clone.TransferLastUseDtAsSaved = Me._TransferLastUseDtAsSaved
        clone.TransferLastUseDtDate = Me._TransferLastUseDtDate
        clone.EffectiveDt = Me._EffectiveDt
        clone.EffectiveDtAsSaved = Me._EffectiveDtAsSaved
        clone.EffectiveDtDate = Me._EffectiveDtDate
        clone.EndDt = Me._EndDt
        clone.EndDtAsSaved = Me._EndDtAsSaved
        clone.EndDtDate = Me._EndDtDate
        clone.ModifyStfpID = Me._ModifyStfpID
        clone.ModifyDt = Me._ModifyDt
        ' Children are cloned in list order (determinations, cards, removed issuances,
        ' undistributed food), each by its own CloneMe, so the clone shares no child object with
        ' the source.
        For Each child As cIncomeDeterm In Me._cIncomeDetermList
            clone.cIncomeDetermList.Add(child.CloneMe())
        Next
        For Each child As cEBTCard In Me._cEBTCardList
            clone.cEBTCardList.Add(child.CloneMe())
        Next
        For Each child As cEUIssuanceRemoved In Me._cEUIssuanceRemovedList
            clone.cEUIssuanceRemovedList.Add(child.CloneMe())
        Next
        For Each child As cEBTUndistributedFood In Me._cEBTUndistributedFoodList
            clone.cEBTUndistributedFoodList.Add(child.CloneMe())
        Next
        ' The clone's deleted lists are the empty ones made by New, so the source's pending
        ' deletions play no part in the clone's CheckIfSaveNeeded answer.
        Return clone
    End Function

#End Region

End Class
