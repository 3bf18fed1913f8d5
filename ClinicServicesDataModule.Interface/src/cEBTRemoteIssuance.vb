Option Strict On
Option Explicit On
Option Infer off

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

''' <summary>
''' Remote issuance with its issued foods. A save is needed when this row, any issued food, or
''' any pending food delete needs one.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cEBTRemoteIssuance : Inherits cWICBusinessObject

#Region "    Declarations    "

    Public Overridable Property ID As System.Guid
    Public Overridable Property EBTC_ID As System.Guid
    Public Overridable Property Vend_ID As System.Guid?
    Public Overridable Property RemoteRefNr As Integer
    Public Overridable Property StatusCd As String
    Public Overridable Property AvailFileNm As String
    Public Overridable Property LoadFileNm As String
    Public Overridable Property EBTIssueTypeCd As String
    Public Overridable Property ProrationOverrideCd As String
    Public Overridable Property InsertStfpID As System.Guid
    Public Overridable Property InsertDt As Date
    Public Overridable Property IssueDt As DateTimeOffset
    Public Overridable Property IssueDtAsSaved As DateTimeOffset
    Public Overridable Property IssueDtDate As Date
    Public Overridable Property SentAvailableDt As DateTimeOffset?
    Public Overridable Property SentAvailableDtAsSaved As DateTimeOffset?
    Public Overridable Property SentAvailableDtDate As Date?
    Public Overridable Property CancelDt As DateTimeOffset?
    Public Overridable Property CancelDtAsSaved As DateTimeOffset?
    Public Overridable Property CancelDtDate As Date?
    Public Overridable Property ProrationReissueOverrideCd As String
    Public Overridable Property cEBTRemoteIssuedFoodList As New ClientList(Of cEBTRemoteIssuedFood)
    Public Overridable Property cEBTRemoteIssuedFoodDeletedList As New ClientList(Of cEBTRemoteIssuedFood)

#End Region '    Declarations    

#Region "    Savable State    "

    Public Overridable Function CheckIfSaveNeeded() As Boolean

        'Determine if any further saving required.
        'This will save all keys through all levels if anything not yet saved.

        'Is there anything to be saved here?
        CheckIfSaveNeeded = (isNew OrElse isChanged)
        ' Foods are only checked when this row is clean, since a new or changed row already
        ' needs a save.
        If CheckIfSaveNeeded = False Then
            For Each cEBTRemoteIssuedFood As cEBTRemoteIssuedFood In cEBTRemoteIssuedFoodList
                CheckIfSaveNeeded = cEBTRemoteIssuedFood.CheckIfSaveNeeded()
                If CheckIfSaveNeeded = True Then Exit For
            Next
        End If

        'We could have an entire set of un-needed deleted records BUT 
        'we have an existing saved row in database which we need to delete on next save.
        CheckIfSaveNeeded = (CheckIfSaveNeeded OrElse cEBTRemoteIssuedFoodDeletedList.Count > 0)

    End Function

#End Region '    Savable State    

#Region "    Unchanged and New State    "

    ''' <summary>
    ''' Foods are pruned even when this row is new or changed, so the lists shrink either way.
    ''' The result is True only when this row is clean and nothing remains that needs a save.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        'If everything above clean then this can be cleaned from parent
        RemoveUnchanged = Not (isNew OrElse isChanged)

        Dim iIndex As Integer

        '-------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------

        iIndex = 0
        'Copy to separate list and then delete from list (low overhead)
        While iIndex <= cEBTRemoteIssuedFoodList.Count - 1
            ' RemoveAt shifts the next food into this slot, so the index advances only when a
            ' food is kept.
            If cEBTRemoteIssuedFoodList(iIndex).RemoveUnchanged() = True Then
                Dim cEBTRemoteIssuedFood As cEBTRemoteIssuedFood
                cEBTRemoteIssuedFood = cEBTRemoteIssuedFoodList(iIndex)
                'Remove and clean
                cEBTRemoteIssuedFoodList.RemoveAt(iIndex)
                cEBTRemoteIssuedFood.Dispose()
            Else
                iIndex = iIndex + 1
                'If we have not removed this and all its children, then there is still something here to be saved in future and so cannot remove self either.
                RemoveUnchanged = False
            End If
        End While 'iindex <= cEBTRemoteIssuedFoodList.Count - 1 

        '-------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------

        iIndex = 0
        'Remove deleted list if new (because row never existed in db so nothing to delete from db later)
        While iIndex <= cEBTRemoteIssuedFoodDeletedList.Count - 1
            ' A deleted food that is not new still has a row to delete. It is kept and stops
            ' this issuance from being removed.
            If cEBTRemoteIssuedFoodDeletedList(iIndex).isNew = True Then
                'Copy to separate list and then delete from list (low overhead)
                Dim cEBTRemoteIssuedFood As cEBTRemoteIssuedFood
                cEBTRemoteIssuedFood = cEBTRemoteIssuedFoodDeletedList(iIndex)
                'Remove and clean
                cEBTRemoteIssuedFoodDeletedList.RemoveAt(iIndex)
                cEBTRemoteIssuedFood.Dispose()
            Else
                iIndex = iIndex + 1
                'If we have not removed this and all its children, then there is still something here to be saved in future and so cannot remove self either.
                RemoveUnchanged = False
            End If
        End While 'iindex <= cEBTRemoteIssuedFoodDeletedList.Count - 1 

    End Function

#End Region '    Unchanged and New State    

    ''' <summary>
    ''' Copies through the backing fields, so overridden getters are bypassed.
    ''' </summary>
    Public Overridable Function CloneMe() As cEBTRemoteIssuance

        CloneMe = New cEBTRemoteIssuance()

        CloneMe.ID = _ID
        CloneMe.EBTC_ID = _EBTC_ID
        CloneMe.Vend_ID = _Vend_ID
        CloneMe.RemoteRefNr = _RemoteRefNr
        CloneMe.StatusCd = _StatusCd
        CloneMe.AvailFileNm = _AvailFileNm
        CloneMe.LoadFileNm = _LoadFileNm
        CloneMe.EBTIssueTypeCd = _EBTIssueTypeCd
        CloneMe.ProrationOverrideCd = _ProrationOverrideCd
        CloneMe.InsertStfpID = _InsertStfpID
        CloneMe.InsertDt = _InsertDt
        ' Each date is held as a value, an AsSaved value and a Date. All three are copied so
        ' they stay in step.
        CloneMe.IssueDt = _IssueDt
        CloneMe.IssueDtAsSaved = _IssueDtAsSaved
        CloneMe.IssueDtDate = _IssueDtDate
        CloneMe.SentAvailableDt = _SentAvailableDt
        CloneMe.SentAvailableDtAsSaved = _SentAvailableDtAsSaved
        CloneMe.SentAvailableDtDate = _SentAvailableDtDate
        CloneMe.CancelDt = _CancelDt
        CloneMe.CancelDtAsSaved = _CancelDtAsSaved
        CloneMe.CancelDtDate = _CancelDtDate
        CloneMe.ProrationReissueOverrideCd = _ProrationReissueOverrideCd

        ' Each food is cloned rather than shared, so edits to the copy's foods leave the
        ' original untouched. The deleted food list is not copied and starts empty in the
        ' clone.
        Dim cEBTRemoteIssuedFood As cEBTRemoteIssuedFood
        For Each cEBTRemoteIssuedFood In cEBTRemoteIssuedFoodList
            CloneMe.cEBTRemoteIssuedFoodList.Add(cEBTRemoteIssuedFood.CloneMe())
        Next

    End Function

End Class
