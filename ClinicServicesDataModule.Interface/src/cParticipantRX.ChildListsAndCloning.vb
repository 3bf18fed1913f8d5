' Holds the part of the participant Rx business object that covers audit and date fields, two
' child lists (medical documentation and product containers) and the routines that walk them. Each
' child list has a matching deleted list of removed children. CheckIfSaveNeeded and
' RemoveUnchanged both look at this Rx's own isNew/isChanged flags, then call the same-named
' method on each active child, then check the deleted lists. RemoveUnchanged prunes and disposes
' children that need no save. CloneMe builds a new Rx from the backing fields and clones each
' active child.
#Region " Namespaces "

Imports System.ComponentModel
Imports Microsoft.Practices.CompositeUI.Utility
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities

#End Region

#Region " cParticipantRx "
' ********************************************************************************
' Class:            cParticipantRx
' Description:      Participant RX business object
' ********************************************************************************
Partial Public Class cParticipantRX
    Inherits cWICBusinessObject

#Region " Declarations "

    ''' <summary>
    ''' Offset-aware form of the tailored date; CloneMe copies it together with TailoredDt and
    ''' TailoredDtDate.
    ''' </summary>
    Public Overridable Property TailoredDtAsSaved As Nullable(Of DateTimeOffset)
        Get
            Return _TailoredDtAsSaved
        End Get
        Set(value As Nullable(Of DateTimeOffset))
            _TailoredDtAsSaved = value
        End Set
    End Property

    ''' <summary>
    ''' Date-only form of the tailored date, copied by CloneMe alongside the other two forms.
    ''' </summary>
    Public Overridable Property TailoredDtDate As Nullable(Of Date)
        Get
            Return _TailoredDtDate
        End Get
        Set(value As Nullable(Of Date))
            _TailoredDtDate = value
        End Set
    End Property

    ''' <summary>
    ''' CreateDt, CreateStfpId, UpdateDt and UpdateStfpId are copied by CloneMe next to the
    ''' Insert/Modify fields; none of them is read by the change checks in this file.
    ''' </summary>
    Public Overridable Property CreateDt As Nullable(Of Date)
        Get
            Return _CreateDt
        End Get
        Set(value As Nullable(Of Date))
            _CreateDt = value
        End Set
    End Property

    Public Overridable Property CreateStfpId As Nullable(Of Guid)
        Get
            Return _CreateStfpId
        End Get
        Set(value As Nullable(Of Guid))
            _CreateStfpId = value
        End Set
    End Property

    Public Overridable Property UpdateDt As Nullable(Of Date)
        Get
            Return _UpdateDt
        End Get
        Set(value As Nullable(Of Date))
            _UpdateDt = value
        End Set
    End Property

    Public Overridable Property UpdateStfpId As Nullable(Of Guid)
        Get
            Return _UpdateStfpId
        End Get
        Set(value As Nullable(Of Guid))
            _UpdateStfpId = value
        End Set
    End Property

    ''' <summary>
    ''' UpdatedUserName, CreatedUserName and the two local date strings are not among the values
    ''' CloneMe copies, so a clone starts without them.
    ''' </summary>
    Public Property UpdatedUserName() As String
        Get
            Return _updatedUserName

        End Get
        Set(ByVal Value As String)
            _updatedUserName = Value

        End Set
    End Property
    Public Property CreatedUserName() As String
        Get
            Return _createdUserName

        End Get
        Set(ByVal Value As String)
            _createdUserName = Value

        End Set
    End Property
    ''' <summary>
    ''' Kept as a String, not a date; nothing here parses or validates it.
    ''' </summary>
    Public Property LocalCreatedDate() As String
        Get
            Return _localCreatedDate

        End Get
        Set(ByVal Value As String)
            _localCreatedDate = Value

        End Set

    End Property
    Public Property LocalUpdatedDate() As String
        Get
            Return _localUpdatedDate

        End Get
        Set(ByVal Value As String)
            _localUpdatedDate = Value

        End Set

    End Property


#End Region

#Region "Properties"

    ''' <summary>
    ''' Active medical documents; each one is asked for CheckIfSaveNeeded, pruned through its
    ''' RemoveUnchanged and cloned through its CloneMe.
    ''' </summary>
    Public Overridable Property cMedicalDocumentationList() As ClientList(Of cMedicalDocumentation)
        Get
            Return _cMedicalDocumentationList
        End Get
        Set(ByVal Value As ClientList(Of cMedicalDocumentation))
            _cMedicalDocumentationList = Value
        End Set
    End Property

    ''' <summary>
    ''' Removed medical documents: any entry here makes CheckIfSaveNeeded return True.
    ''' RemoveUnchanged drops entries that are still new. CloneMe does not copy this list.
    ''' </summary>
    Public Overridable Property cMedicalDocumentationDeletedList() As ClientList(Of cMedicalDocumentation)
        Get
            Return _cMedicalDocumentationDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cMedicalDocumentation))
            _cMedicalDocumentationDeletedList = Value
        End Set
    End Property

    'it is possible for a product to be put on a bus pass for one container, removed, 
    'and then added to the bus pass for another container without an appointment in between
    'therefore, this objects needs to be indexed to a specific container id
    ''' <summary>
    ''' A list of the food packages (single package) as initially assigned to this participant (vendors/clinic will harvest container names from this).
    ''' </summary>
    Public Overridable Property cParticipantRxProdContainerList() As ClientList(Of cParticipantRXProdContainer)
        Get
            Return _cParticipantRxProdContainerList
        End Get
        Set(ByVal Value As ClientList(Of cParticipantRXProdContainer))
            _cParticipantRxProdContainerList = Value
        End Set
    End Property

    ''' <summary>
    ''' A list of the food packages (single package) as initially assigned to this participant but removed. 
    ''' </summary>
    Public Overridable Property cParticipantRxProdContainerDeletedList() As ClientList(Of cParticipantRXProdContainer)
        Get
            ' Removed containers: a non-empty list forces a save. RemoveUnchanged drops entries
            ' that are still new, and CloneMe leaves the clone's copy of this list as the
            ' constructor created it.
            Return _cParticipantRxProdContainerDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cParticipantRXProdContainer))
            _cParticipantRxProdContainerDeletedList = Value
        End Set
    End Property

#End Region

#Region " Public Sub New "

    ''' <summary>
    ''' An empty Rx for a translator or a clone to fill; the child lists start empty.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Friend Sub New "

#End Region

#Region " Public Shared Functions "

#End Region

#Region " Friend Shared Functions "

#End Region

#Region " Public Instance Functions "

    'Overridable CheckIfSaveNeeded because it can be customized if the list includes calculations.
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        ' A new or changed Rx needs saving no matter what its children hold, so the child loops
        ' are skipped.
        Dim blnChangesFound As Boolean = Me.isNew OrElse Me.isChanged

        If Not blnChangesFound Then
            ' Stops at the first child that needs saving; the children after it are not visited.
            For Each cMF As cMedicalDocumentation In _cMedicalDocumentationList
                blnChangesFound = cMF.CheckIfSaveNeeded
                If blnChangesFound Then Exit For
            Next
        End If

        ' A pending removal counts as a change even when every remaining child is unchanged.
        blnChangesFound = blnChangesFound OrElse _cMedicalDocumentationDeletedList.Count > 0

        If Not blnChangesFound Then
            For Each par As cParticipantRXProdContainer In _cParticipantRxProdContainerList
                blnChangesFound = par.CheckIfSaveNeeded
                If blnChangesFound Then Exit For
            Next
        End If

        ' Checked last, so an Rx whose only change is a removed container still reports True.
        blnChangesFound = blnChangesFound OrElse _cParticipantRxProdContainerDeletedList.Count > 0

        Return blnChangesFound

    End Function 'CheckIfSaveNeeded
    ''' <summary>
    ''' Returns True only when this Rx is neither new nor changed and all four lists end up empty. A
    ''' parent can then remove and dispose this Rx, the same way this method handles its own
    ''' children.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        Dim AllNestedListsAreUnchanged As Boolean = Not (Me.isNew OrElse Me.isChanged)

        Dim iIndex As Int32

        iIndex = 0
        ' The index advances only when an item is kept, because RemoveAt shifts the next item into
        ' the same slot. For example, with three documents where only the second changed: slot 0
        ' is removed, the changed one moves to slot 0 and is kept (index becomes 1), the third is
        ' then at slot 1 and is removed, leaving a Count of 1.
        Do While iIndex <= _cMedicalDocumentationList.Count - 1
            If _cMedicalDocumentationList.Item(iIndex).RemoveUnchanged Then
                'This remove will free the object
                Dim nestedEntity As cMedicalDocumentation = _cMedicalDocumentationList.Item(iIndex)
                _cMedicalDocumentationList.RemoveAt(iIndex)
                ' The item is taken out of the list first, so the list never holds a disposed
                ' object.
                nestedEntity.Dispose()
            Else
                iIndex = iIndex + 1
                AllNestedListsAreUnchanged = False
            End If
        Loop

        iIndex = 0
        Do While iIndex <= _cMedicalDocumentationDeletedList.Count - 1
            ' An item that is still new has no saved state to delete, so it is dropped. Items that
            ' are not new stay in the list and make the result False.
            If _cMedicalDocumentationDeletedList.Item(iIndex).isNew Then
                'This remove will free the object
                Dim nestedEntity As cMedicalDocumentation = _cMedicalDocumentationDeletedList.Item(iIndex)
                _cMedicalDocumentationDeletedList.RemoveAt(iIndex)
                nestedEntity.Dispose()
            Else
                iIndex = iIndex + 1
                AllNestedListsAreUnchanged = False
            End If
        Loop

        iIndex = 0
        Do While iIndex <= _cParticipantRxProdContainerList.Count - 1
            ' Same prune-and-dispose pass as for medical documents, delegating the decision to
            ' each container's own RemoveUnchanged.
            If _cParticipantRxProdContainerList.Item(iIndex).RemoveUnchanged Then
                'This remove will free the object
                Dim nestedEntity As cParticipantRXProdContainer = _cParticipantRxProdContainerList.Item(iIndex)
                _cParticipantRxProdContainerList.RemoveAt(iIndex)
                nestedEntity.Dispose()
            Else
                iIndex = iIndex + 1
                AllNestedListsAreUnchanged = False
            End If
        Loop

        iIndex = 0
        Do While iIndex <= _cParticipantRxProdContainerDeletedList.Count - 1
            ' Same rule as the medical deleted list: only entries that are still new are
            ' discarded.
            If _cParticipantRxProdContainerDeletedList.Item(iIndex).isNew Then
                'This remove will free the object
                Dim nestedEntity As cParticipantRXProdContainer = _cParticipantRxProdContainerDeletedList.Item(iIndex)
                _cParticipantRxProdContainerDeletedList.RemoveAt(iIndex)
                nestedEntity.Dispose()
            Else
                iIndex = iIndex + 1
                AllNestedListsAreUnchanged = False
            End If
        Loop

        Return AllNestedListsAreUnchanged

    End Function 'RemoveUnchanged

    ''' <summary>
    ''' Copies the scalar values from the backing fields into a new Rx through its public setters.
    ''' Active children are duplicated by calling their own CloneMe, so the clone does not share
    ''' child objects with this Rx.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantRX

        Dim clonedObject As New cParticipantRX
        clonedObject.ID = Me._ID
        clonedObject.Part_ID = Me._Part_ID
        clonedObject.SRx_ID = Me._SRx_ID
        clonedObject.Name = Me._Name
        clonedObject.PPro_ID = Me._PPro_ID
        clonedObject.SpecialDietIn = Me._SpecialDietIn
        clonedObject.VerifiedIn = Me._VerifiedIn
        clonedObject.DuplicateIn = Me._DuplicateIn
        clonedObject.EditableIn = Me._EditableIn
        clonedObject.LockUseofPkgIn = Me._LockUseofPkgIn
        clonedObject.Comment = Me._Comment
        clonedObject.InsertStfpID = Me._InsertStfpID
        clonedObject.InsertDt = Me._InsertDt
        clonedObject.ModifyStfpID = Me._ModifyStfpID
        clonedObject.ModifyDt = Me._ModifyDt
        clonedObject.SRx1_ID = Me._SRx1_ID
        clonedObject.SRX2_ID = Me._SRX2_ID
        clonedObject.SelfReportingIn = Me._SelfReportingIn
        clonedObject.SelfReportingDetail = Me._SelfReportingDetail
        clonedObject.TailoredStfpID = Me._TailoredStfpID
        clonedObject.EffectiveEndDt = Me._EffectiveEndDt
        clonedObject.EffectiveEndDtAsSaved = Me._EffectiveEndDtAsSaved
        clonedObject.EffectiveEndDtDate = Me._EffectiveEndDtDate
        clonedObject.EffectiveBegDt = Me._EffectiveBegDt
        clonedObject.EffectiveBegDtAsSaved = Me._EffectiveBegDtAsSaved
        clonedObject.EffectiveBegDtDate = Me._EffectiveBegDtDate
        clonedObject.TailoredDt = Me._TailoredDt
        clonedObject.TailoredDtAsSaved = Me._TailoredDtAsSaved
        clonedObject.TailoredDtDate = Me._TailoredDtDate
        clonedObject.CreateDt = Me._CreateDt
        clonedObject.CreateStfpId = Me._CreateStfpId
        clonedObject.UpdateDt = Me._UpdateDt
        clonedObject.UpdateStfpId = Me._UpdateStfpId
        ' Each document is cloned by its own CloneMe before being added, so edits to the clone's
        ' documents leave the originals untouched.
        For Each cMedicalDoc As cMedicalDocumentation In _cMedicalDocumentationList
            clonedObject.cMedicalDocumentationList.Add(cMedicalDoc.CloneMe)
        Next

        ' Containers are cloned the same way; removed containers are not carried over to the
        ' clone.
        For Each pckrx As cParticipantRXProdContainer In Me._cParticipantRxProdContainerList
            clonedObject.cParticipantRxProdContainerList.Add(pckrx.CloneMe())
        Next

        Return clonedObject

    End Function 'CloneMe

#End Region

#Region " Private Instance Functions "

#End Region

End Class 'cParticipantRx
#End Region
