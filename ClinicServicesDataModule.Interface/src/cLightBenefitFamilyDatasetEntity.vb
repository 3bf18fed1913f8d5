Option Strict On
Option Explicit On
Option Infer Off

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

''' <summary>
''' Holds a family's light member list plus the members marked for deletion. It has no state
''' flags of its own, so the need to save comes only from its two lists.
''' </summary>
Public Class cLightBenefitFamilyDatasetEntity

    Public Overridable Property cServiceMessages As New ClientList(Of String)
    Public Overridable Property cLightFamilyMemberList As New ClientList(Of cLightFamilyMember)
    Public Overridable Property cLightFamilyMemberDeletedList As New ClientList(Of cLightFamilyMember)

    Public Overridable Function CheckIfSaveNeeded() As Boolean

        CheckIfSaveNeeded = False

        ' Stops at the first member that needs a save. An empty list leaves the result False.
        For Each cLightFamilyMember As cLightFamilyMember In cLightFamilyMemberList
            CheckIfSaveNeeded = cLightFamilyMember.CheckIfSaveNeeded()
            If CheckIfSaveNeeded = True Then Exit For
        Next

        ' A pending delete forces a save even when every live member is clean.
        CheckIfSaveNeeded = CheckIfSaveNeeded OrElse cLightFamilyMemberDeletedList.Count > 0

    End Function

    ''' <summary>
    ''' Returns True only when nothing left in either list still needs a save. With two empty
    ''' lists it returns True.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        RemoveUnchanged = True

        Dim iIndex As Integer

        iIndex = 0
        'Copy to separate list and then delete from list (low overhead)
        While iIndex <= cLightFamilyMemberList.Count - 1
            ' RemoveAt shifts the next member into this slot, so the index advances only when
            ' a member is kept.
            If cLightFamilyMemberList(iIndex).RemoveUnchanged() = True Then
                Dim cLightFamilyMember As cLightFamilyMember
                cLightFamilyMember = cLightFamilyMemberList(iIndex)
                'Remove and clean
                cLightFamilyMemberList.RemoveAt(iIndex)
                cLightFamilyMember.Dispose()
            Else
                iIndex = iIndex + 1
                'If we have not removed this and all its children, then there is still something here to be saved in future and so cannot remove self either.
                RemoveUnchanged = False
            End If
        End While

        iIndex = 0
        'Remove deleted list if new (because row never existed in db so nothing to delete from db later)
        While iIndex <= cLightFamilyMemberDeletedList.Count - 1
            ' Deleted members that are not new are kept, because their rows still have to be
            ' deleted on the next save.
            If cLightFamilyMemberDeletedList(iIndex).isNew = True Then
                'Copy to separate list and then delete from list (low overhead)
                Dim cLightFamilyMember As cLightFamilyMember
                cLightFamilyMember = cLightFamilyMemberDeletedList(iIndex)
                'Remove and clean
                cLightFamilyMemberDeletedList.RemoveAt(iIndex)
                cLightFamilyMember.Dispose()
            Else
                iIndex = iIndex + 1
                'If we have not removed this and all its children, then there is still something here to be saved in future and so cannot remove self either.
                RemoveUnchanged = False
            End If
        End While

    End Function

End Class
