' Accumulates food-benefit quantities per participant, first year and month of use, and container,
' keeping distributed and pending amounts apart in a list of items. Each method scans the list for
' an item that matches all four keys and appends a new one when none matches. As a result, even
' the lookup and decrement calls add zero-quantity items. AddPendingQty, GetPendingQty and
' DecrementPendingQty all report the sum of pending and distributed quantity.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace Custom
Public Class ParticipantFoodBeneDistribution
    ''' <summary>
    ''' Items hands out this same list, so changes made through it are seen by every method here.
    ''' </summary>
    Private _items As New ClientList(Of ParticipantFoodBeneDistributionItem)
    Public ReadOnly Property Items As ClientList(Of ParticipantFoodBeneDistributionItem)
        Get
            Return _items
        End Get
    End Property
    ''' <summary>
    ''' Adds to the distributed quantity of a matching item, or creates an item with no pending
    ''' quantity. Calling with 2 and then 3 for the same key leaves DistributedQty at 5.
    ''' </summary>
    Public Sub AddDistributedQty(ByVal partID As Guid, ByVal firstYearToUse As Integer, ByVal firstMonthToUse As Integer, ByVal containerID As Guid, ByVal distributedQty As Int16)
        Dim itemFound As Boolean = False
        For Each pbdi In _items
            If (pbdi.PartID = partID AndAlso pbdi.FirstYearToUse = firstYearToUse AndAlso pbdi.FirstMonthToUse = firstMonthToUse AndAlso pbdi.ContainerID = containerID) Then
                ' Int16 arithmetic is overflow-checked in VB by default, so a total past 32767
                ' raises OverflowException.
                pbdi.DistributedQty += distributedQty
                itemFound = True
                Exit For
            End If
        Next

        If (Not itemFound) Then
            Dim pbdi As New ParticipantFoodBeneDistributionItem
            pbdi.PartID = partID
            pbdi.FirstYearToUse = firstYearToUse
            pbdi.FirstMonthToUse = firstMonthToUse
            pbdi.ContainerID = containerID
            pbdi.DistributedQty = distributedQty
            pbdi.PendingNewQty = 0
            _items.Add(pbdi)
        End If

    End Sub
    ''' <summary>
    ''' Returns pending plus distributed for the key after adding, and pendingQty itself for a new
    ''' key. For example, after AddDistributedQty of 2, AddPendingQty of 1 returns 3.
    ''' </summary>
    Public Function AddPendingQty(ByVal partID As Guid, ByVal firstYearToUse As Integer, ByVal firstMonthToUse As Integer, ByVal containerID As Guid, ByVal pendingQty As Int16) As Int16
        Dim result As Int16 = pendingQty
        Dim itemFound As Boolean = False
        For Each pbdi In _items
            If (pbdi.PartID = partID AndAlso pbdi.FirstYearToUse = firstYearToUse AndAlso pbdi.FirstMonthToUse = firstMonthToUse AndAlso pbdi.ContainerID = containerID) Then
                pbdi.PendingNewQty += pendingQty
                result = pbdi.PendingNewQty + pbdi.DistributedQty
                itemFound = True
                Exit For
            End If
        Next

        If (Not itemFound) Then
            Dim pbdi As New ParticipantFoodBeneDistributionItem
            pbdi.PartID = partID
            pbdi.FirstYearToUse = firstYearToUse
            pbdi.FirstMonthToUse = firstMonthToUse
            pbdi.ContainerID = containerID
            pbdi.DistributedQty = 0
            pbdi.PendingNewQty = pendingQty
            _items.Add(pbdi)
        End If

        Return result
    End Function
    ''' <summary>
    ''' Returns pending plus distributed, not pending alone, and 0 for an unknown key, which is also
    ''' added with both quantities at 0.
    ''' </summary>
    Public Function GetPendingQty(ByVal partID As Guid, ByVal firstYearToUse As Integer, ByVal firstMonthToUse As Integer, ByVal containerID As Guid) As Int16
        Dim result As Int16 = 0
        Dim itemFound As Boolean = False
        For Each pbdi In _items
            If (pbdi.PartID = partID AndAlso pbdi.FirstYearToUse = firstYearToUse AndAlso pbdi.FirstMonthToUse = firstMonthToUse AndAlso pbdi.ContainerID = containerID) Then
                result = pbdi.PendingNewQty + pbdi.DistributedQty
                itemFound = True
                Exit For
            End If
        Next

        If (Not itemFound) Then
            Dim pbdi As New ParticipantFoodBeneDistributionItem
            pbdi.PartID = partID
            pbdi.FirstYearToUse = firstYearToUse
            pbdi.FirstMonthToUse = firstMonthToUse
            pbdi.ContainerID = containerID
            pbdi.DistributedQty = 0
            pbdi.PendingNewQty = 0
            _items.Add(pbdi)
        End If

        Return result
    End Function
    ''' <summary>
    ''' Removes one pending unit but never goes below zero and never changes DistributedQty. With 3
    ''' distributed and 1 pending it returns 3, and a further call still returns 3.
    ''' </summary>
    Public Function DecrementPendingQty(ByVal partID As Guid, ByVal firstYearToUse As Integer, ByVal firstMonthToUse As Integer, ByVal containerID As Guid) As Int16
        Dim result As Int16 = 0
        Dim itemFound As Boolean = False

        For Each pbdi In _items
            If (pbdi.PartID = partID AndAlso pbdi.FirstYearToUse = firstYearToUse AndAlso pbdi.FirstMonthToUse = firstMonthToUse AndAlso pbdi.ContainerID = containerID) Then
                If (pbdi.PendingNewQty > 0) Then
                    pbdi.PendingNewQty -= 1
                End If
                result = pbdi.PendingNewQty + pbdi.DistributedQty
                itemFound = True
                Exit For
            End If
        Next

        If (Not itemFound) Then
            Dim pbdi As New ParticipantFoodBeneDistributionItem
            pbdi.PartID = partID
            pbdi.FirstYearToUse = firstYearToUse
            pbdi.FirstMonthToUse = firstMonthToUse
            pbdi.ContainerID = containerID
            pbdi.DistributedQty = 0
            pbdi.PendingNewQty = 0
            _items.Add(pbdi)
        End If

        Return result
    End Function
End Class

''' <summary>
''' Holds one row per combination of the four keys; both quantities are Int16.
''' </summary>
Public Class ParticipantFoodBeneDistributionItem
    Public Property PartID As Guid
    Public Property FirstYearToUse As Integer
    Public Property FirstMonthToUse As Integer
    Public Property ContainerID As Guid
    Public Property DistributedQty As Int16
    Public Property PendingNewQty As Int16
End Class
End Namespace
