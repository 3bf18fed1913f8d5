' Holds one contact record as Guid, string and date fields, together with a list of
' cBFPCDocumentation children and a second list of children taken out of it. The three functions
' combine the base class's isNew and isChanged flags with both lists. CheckIfSaveNeeded asks
' whether anything must be written, and RemoveUnchanged strips entries with nothing to write and
' reports whether the contact itself has nothing left. CloneMe builds a copy whose children are
' cloned one by one. Each function calls the same-named function on the child type, so the two
' classes must keep those functions in step.
Option Explicit On
Option Strict On

Imports System
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities


<Serializable()>  _
Partial Public Class cBFPCContact
    Inherits TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject
    
#Region "Constructor"
    Public Sub New()
        MyBase.New
        
        
    End Sub
#End Region
#Region "Properties"
    
    Public Overridable Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set
            _ID = value
        End Set
    End Property
    Private _ID As System.Guid
        
    Public Overridable Property Preg_ID() As System.Guid
        Get
            Return _Preg_ID
        End Get
        Set
            _Preg_ID = value
        End Set
    End Property
    Private _Preg_ID As System.Guid
        
    Public Overridable Property ContactTypeCd() As String
        Get
            Return _ContactTypeCd
        End Get
        Set
            _ContactTypeCd = value
        End Set
    End Property
    Private _ContactTypeCd As String
        
    Public Overridable Property BFPC_ID() As System.Guid
        Get
            Return _BFPC_ID
        End Get
        Set
            _BFPC_ID = value
        End Set
    End Property
    Private _BFPC_ID As System.Guid
        
    Public Overridable Property Notes() As String
        Get
            Return _Notes
        End Get
        Set
            _Notes = value
        End Set
    End Property
    Private _Notes As String
        
    Public Overridable Property InsertStfpID() As System.Guid
        Get
            Return _InsertStfpID
        End Get
        Set
            _InsertStfpID = value
        End Set
    End Property
    Private _InsertStfpID As System.Guid
        
    Public Overridable Property InsertDt() As System.DateTime
        Get
            Return _InsertDt
        End Get
        Set
            _InsertDt = value
        End Set
    End Property
    Private _InsertDt As System.DateTime
        
    Public Overridable Property ModifyStfpID() As System.Guid
        Get
            Return _ModifyStfpID
        End Get
        Set
            _ModifyStfpID = value
        End Set
    End Property
    Private _ModifyStfpID As System.Guid
        
    Public Overridable Property ModifyDt() As System.DateTime
        Get
            Return _ModifyDt
        End Get
        Set
            _ModifyDt = value
        End Set
    End Property
    Private _ModifyDt As System.DateTime
        
    Public Overridable Property RecordedDt() As System.DateTimeOffset
        Get
            Return _RecordedDt
        End Get
        Set
            _RecordedDt = value
        End Set
    End Property
    Private _RecordedDt As System.DateTimeOffset
        
    Public Overridable Property RecordedDtAsSaved() As System.DateTimeOffset
        Get
            Return _RecordedDtAsSaved
        End Get
        Set
            _RecordedDtAsSaved = value
        End Set
    End Property
    Private _RecordedDtAsSaved As System.DateTimeOffset
        
    Public Overridable Property RecordedDtDate() As System.DateTime
        Get
            Return _RecordedDtDate
        End Get
        Set
            _RecordedDtDate = value
        End Set
    End Property
    Private _RecordedDtDate As System.DateTime
        
    Public Overridable Property ContactDt() As System.DateTimeOffset
        Get
            Return _ContactDt
        End Get
        Set
            _ContactDt = value
        End Set
    End Property
    Private _ContactDt As System.DateTimeOffset
        
    Public Overridable Property ContactDtAsSaved() As System.DateTimeOffset
        Get
            Return _ContactDtAsSaved
        End Get
        Set
            _ContactDtAsSaved = value
        End Set
    End Property
    Private _ContactDtAsSaved As System.DateTimeOffset
        
    Public Overridable Property ContactDtDate() As System.DateTime
        Get
            Return _ContactDtDate
        End Get
        Set
            _ContactDtDate = value
        End Set
    End Property
    Private _ContactDtDate As System.DateTime
        
    Public Overridable Property cBFPCDocumentationList() As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cBFPCDocumentation)
        Get
            Return _cBFPCDocumentationList
        End Get
        Set
            _cBFPCDocumentationList = value
        End Set
    End Property
    ''' <summary>
    ''' Each instance starts with its own empty list, and the isNew constructor replaces it with
    ''' another empty one; the functions below expect it never to be Nothing.
    ''' </summary>
    Private _cBFPCDocumentationList As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cBFPCDocumentation) = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cBFPCDocumentation)()
        
    Public Overridable Property cBFPCDocumentationDeletedList() As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cBFPCDocumentation)
        Get
            Return _cBFPCDocumentationDeletedList
        End Get
        Set
            _cBFPCDocumentationDeletedList = value
        End Set
    End Property
    ''' <summary>
    ''' Any entry here makes CheckIfSaveNeeded return True, and RemoveUnchanged keeps only the
    ''' entries that are not new.
    ''' </summary>
    Private _cBFPCDocumentationDeletedList As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cBFPCDocumentation) = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cBFPCDocumentation)()
        
#End Region
#Region "Functions"
    
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' Starts from the contact's own flags; the child scan below runs only when both are False,
        ' and it stops at the first child that needs a save.
        CheckIfSaveNeeded = (MyBase.isNew _
                    OrElse MyBase.isChanged)
        If (Not (CheckIfSaveNeeded)) Then
            For Each item As cBFPCDocumentation In Me._cBFPCDocumentationList
                CheckIfSaveNeeded = item.CheckIfSaveNeeded()
                If CheckIfSaveNeeded Then
                    Exit For
                End If
            Next
        End If
        ' A non-empty deleted list forces True even when the contact and every remaining child are
        ' unchanged: with no changes anywhere, one entry in the deleted list gives True and an
        ' empty one gives False.
        CheckIfSaveNeeded = (CheckIfSaveNeeded _
                    OrElse (Me._cBFPCDocumentationDeletedList.Count > 0))
    End Function
    
    Public Overridable Function RemoveUnchanged() As Boolean
        ' The result starts True only for an unchanged contact, and any child kept in either list
        ' turns it False, so True means the contact is unchanged and both lists ended empty.
        RemoveUnchanged = Not ((MyBase.isNew _
                        OrElse MyBase.isChanged))
        Dim childitemindex As Integer = 0
        ' The index advances only when an item is kept, because RemoveAt shifts the next item into
        ' the current slot. For children unchanged, changed, unchanged, the first is removed at
        ' index 0, the changed one is then kept at index 0, and the last is removed at index 1.
        Do While (childitemindex <= (Me._cBFPCDocumentationList.Count - 1))
            If Me._cBFPCDocumentationList(childitemindex).RemoveUnchanged Then
                Dim disposeItem As cBFPCDocumentation = Me._cBFPCDocumentationList(childitemindex)
                Me._cBFPCDocumentationList.RemoveAt(childitemindex)
                ' Removed children are disposed here, so callers must not keep using references to
                ' them.
                disposeItem.Dispose
            Else
                childitemindex = (childitemindex + 1)
                RemoveUnchanged = false
            End If
        Loop
        childitemindex = 0
        Do While (childitemindex <= (Me._cBFPCDocumentationDeletedList.Count - 1))
            ' Entries flagged isNew are dropped and disposed; every other entry stays and keeps
            ' the result False.
            If Me._cBFPCDocumentationDeletedList(childitemindex).isNew Then
                Dim disposeItem As cBFPCDocumentation = Me._cBFPCDocumentationDeletedList(childitemindex)
                Me._cBFPCDocumentationDeletedList.RemoveAt(childitemindex)
                disposeItem.Dispose
            Else
                childitemindex = (childitemindex + 1)
                RemoveUnchanged = false
            End If
        Loop
    End Function
    
    ''' <summary>
    ''' Scalar fields are copied through the Overridable setters, and each child is copied with its
    ''' own CloneMe, so the copy shares no children with the original. The deleted list is not
    ''' copied, which leaves the clone with the empty list from its field initializer. Members
    ''' declared in cBFPCContact.vb, such as PrevBFPC, NextBFPC, BFPCName and the topics list, keep
    ''' their defaults.
    ''' </summary>
    Public Overridable Function CloneMe() As cBFPCContact
        CloneMe = New cBFPCContact
        CloneMe.ID = Me._ID
        CloneMe.Preg_ID = Me._Preg_ID
        CloneMe.ContactTypeCd = Me._ContactTypeCd
        CloneMe.BFPC_ID = Me._BFPC_ID
        CloneMe.Notes = Me._Notes
        CloneMe.InsertStfpID = Me._InsertStfpID
        CloneMe.InsertDt = Me._InsertDt
        CloneMe.ModifyStfpID = Me._ModifyStfpID
        CloneMe.ModifyDt = Me._ModifyDt
        CloneMe.RecordedDt = Me._RecordedDt
        CloneMe.RecordedDtAsSaved = Me._RecordedDtAsSaved
        CloneMe.RecordedDtDate = Me._RecordedDtDate
        CloneMe.ContactDt = Me._ContactDt
        CloneMe.ContactDtAsSaved = Me._ContactDtAsSaved
        CloneMe.ContactDtDate = Me._ContactDtDate
        For Each item As cBFPCDocumentation In Me._cBFPCDocumentationList
            CloneMe.cBFPCDocumentationList.Add(item.CloneMe)
        Next
    End Function
#End Region
    
End Class
