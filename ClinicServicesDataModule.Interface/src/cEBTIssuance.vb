' Represents an EBT issuance that owns two child collections, issued foods and unique issuances,
' each paired with a list of removed children. The save check and the pruning look at the issuance
' itself first, then at each collection in turn. Both hand each child off to that child's own
' CheckIfSaveNeeded or RemoveUnchanged. CloneMe copies the issuance and, through the children's
' own CloneMe, its live children. Time values again come as offset, AsSaved and Date triples.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable(), HasSelfValidation()> _
Public Class cEBTIssuance

    Inherits cWICBusinessObject

    Public Overridable Property ID As Guid

    Public Overridable Property EBTC_ID As Guid

    Public Overridable Property IssueDt As DateTimeOffset
    Public Overridable Property IssueDtAsSaved As DateTimeOffset
    Public Overridable Property IssueDtDate As Date

    Public Overridable Property ProrationOverrideCd As String

    Public Overridable Property InsertStfpID As Guid

    Public Overridable Property InsertDt As Date

    Public Overridable Property EBTMailedReasonCd As String

    Public Overridable Property OfflineLoadIn As Boolean

    Public Overridable Property EBTIssueTypeCd As String

    Public Overridable Property ProrationReissueOverrideCd As String

    Public Overridable Property SendDt As DateTimeOffset?
    Public Overridable Property SendDtAsSaved As DateTimeOffset?
    Public Overridable Property SendDtDate As Date?

    Public Overridable Property SendFileNm As String

    Public Overridable Property ReadCardContentsXML As String

    ''' <summary>
    ''' Holds the live issued-food rows. Any entry in cEBTIssuedFoodDeletedList is enough on its own
    ''' to make CheckIfSaveNeeded return True.
    ''' </summary>
    Public Overridable Property cEBTIssuedFoodList As New ClientList(Of cEBTIssuedFood)

    Public Overridable Property cEBTIssuedFoodDeletedList As New ClientList(Of cEBTIssuedFood)

    Public Overridable Property cEBTUniqueIssuanceList As New ClientList(Of cEBTUniqueIssuance)

    Public Overridable Property cEBTUniqueIssuanceDeletedList As New ClientList(Of cEBTUniqueIssuance)

    ''' <summary>
    ''' Checks in a fixed order and stops at the first True: the issuance's own flags, each issued
    ''' food, a non-empty food deleted list, each unique issuance, and finally a non-empty unique
    ''' deleted list. An unchanged issuance with one deleted food therefore returns True without
    ''' visiting the unique issuances.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        Dim result As Boolean = (MyBase.isNew OrElse MyBase.isChanged)

        If result = False Then
            For Each cEBTIssuedFoodItem As cEBTIssuedFood In Me._cEBTIssuedFoodList
                result = cEBTIssuedFoodItem.CheckIfSaveNeeded()
                If result = True Then
                    Exit For
                End If
            Next
        End If

        If result = False Then
            result = (Me._cEBTIssuedFoodDeletedList.Count > 0)
        End If

        If result = False Then
            For Each cEBTUniqueIssuanceItem As cEBTUniqueIssuance In Me._cEBTUniqueIssuanceList
                result = cEBTUniqueIssuanceItem.CheckIfSaveNeeded()
                If result = True Then
                    Exit For
                End If
            Next
        End If

        If result = False Then
            result = (Me._cEBTUniqueIssuanceDeletedList.Count > 0)
        End If

        Return result

    End Function

    ''' <summary>
    ''' Prunes all four lists but never removes the issuance itself; the caller acts on the returned
    ''' value.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        ' Starts from the issuance's own state. Any child kept in any list later sets the result
        ' to False, so True means nothing here or below needs saving.
        Dim result As Boolean = Not (MyBase.isNew OrElse MyBase.isChanged)

        Dim i As Integer
        i = 0
        ' The index advances only when a child is kept, because RemoveAt shifts the next child
        ' into slot i. Take three foods where only the middle one is changed: i stays at 0 while
        ' the first is removed, the changed one is kept at 0, i becomes 1, and the last is
        ' removed, leaving one food and a result of False.
        Do While (i <= Me._cEBTIssuedFoodList.Count - 1)
            If Me._cEBTIssuedFoodList(i).RemoveUnchanged() Then
                Dim item As cEBTIssuedFood = Me._cEBTIssuedFoodList(i)
                Me._cEBTIssuedFoodList.RemoveAt(i)
                item.Dispose()
            Else
                i = i + 1
                result = False
            End If
        Loop

        i = 0
        ' In the deleted lists only entries still flagged isNew are dropped. Any other deleted
        ' entry stays for the save and forces the result to False.
        Do While (i <= Me._cEBTIssuedFoodDeletedList.Count - 1)
            If Me._cEBTIssuedFoodDeletedList(i).isNew = True Then
                Dim item As cEBTIssuedFood = Me._cEBTIssuedFoodDeletedList(i)
                Me._cEBTIssuedFoodDeletedList.RemoveAt(i)
                item.Dispose()
            Else
                i = i + 1
                result = False
            End If
        Loop

        i = 0
        ' Unique issuances are pruned with the same keep-or-remove index pattern as the food list.
        Do While (i <= Me._cEBTUniqueIssuanceList.Count - 1)
            If Me._cEBTUniqueIssuanceList(i).RemoveUnchanged() Then
                Dim item As cEBTUniqueIssuance = Me._cEBTUniqueIssuanceList(i)
                Me._cEBTUniqueIssuanceList.RemoveAt(i)
                item.Dispose()
            Else
                i = i + 1
                result = False
            End If
        Loop

        i = 0
        Do While (i <= Me._cEBTUniqueIssuanceDeletedList.Count - 1)
            If Me._cEBTUniqueIssuanceDeletedList(i).isNew = True Then
                Dim item As cEBTUniqueIssuance = Me._cEBTUniqueIssuanceDeletedList(i)
                Me._cEBTUniqueIssuanceDeletedList.RemoveAt(i)
                item.Dispose()
            Else
                i = i + 1
                result = False
            End If
        Loop

        Return result

    End Function

    ''' <summary>
    ''' Builds a new issuance with New, so the inherited flags come from the constructor rather than
    ''' from the source. Scalar values are copied from the backing fields.
    ''' </summary>
    Public Overridable Function CloneMe() As cEBTIssuance

        Dim clone As New cEBTIssuance

        clone.ID = Me._ID

        clone.EBTC_ID = Me._EBTC_ID

        clone.IssueDt = Me._IssueDt
        clone.IssueDtAsSaved = Me._IssueDtAsSaved
        clone.IssueDtDate = Me._IssueDtDate

        clone.ProrationOverrideCd = Me._ProrationOverrideCd

        clone.InsertStfpID = Me._InsertStfpID

        clone.InsertDt = Me._InsertDt

        clone.EBTMailedReasonCd = Me._EBTMailedReasonCd

        clone.OfflineLoadIn = Me._OfflineLoadIn

        clone.EBTIssueTypeCd = Me._EBTIssueTypeCd

        clone.ProrationReissueOverrideCd = Me._ProrationReissueOverrideCd

        clone.SendDt = Me._SendDt
        clone.SendDtAsSaved = Me._SendDtAsSaved
        clone.SendDtDate = Me._SendDtDate

        clone.SendFileNm = Me._SendFileNm

        clone.ReadCardContentsXML = Me._ReadCardContentsXML

        ' Only live children are cloned, so both deleted lists on the clone start empty and the
        ' clone carries no pending deletions.
        For Each cSource As cEBTIssuedFood In Me._cEBTIssuedFoodList
            clone.cEBTIssuedFoodList.Add(cSource.CloneMe)
        Next

        For Each cSource As cEBTUniqueIssuance In Me._cEBTUniqueIssuanceList
            clone.cEBTUniqueIssuanceList.Add(cSource.CloneMe)
        Next

        Return clone

    End Function

End Class
