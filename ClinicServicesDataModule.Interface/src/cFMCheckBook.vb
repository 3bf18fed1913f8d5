Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

''' <summary>
''' A farmers' market check book given to a participant (or declined), with its checks.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cFMCheckBook
    Inherits cWICBusinessObject

#Region " Data Members "

    ''' <summary>
    ''' Key of the check book; CloneMe copies it as is.
    ''' </summary>
    Private _ID As Guid
    ''' <summary>
    ''' Link to the participant, stored without any check.
    ''' </summary>
    Private _Part_ID As Guid
    Private _FMGS_ID As Guid
    ''' <summary>
    ''' DeclinedIn and DeclinedRsnCd are separate fields; no code in this class ties a reason code
    ''' to the flag or clears one when the other changes.
    ''' </summary>
    Private _DeclinedIn As Boolean
    Private _DeclinedRsnCd As String
    ''' <summary>
    ''' FirstCheckNr, LastCheckNr and TotalAmt are stored as given; nothing here checks that the
    ''' first number is not above the last, or that TotalAmt matches the checks in
    ''' cFMCheckBookDetailList.
    ''' </summary>
    Private _FirstCheckNr As Integer
    Private _LastCheckNr As Integer
    Private _TotalAmt As Decimal
    ''' <summary>
    ''' Stored and cloned as is, and no code in this class reads it.
    ''' </summary>
    Private _DBSource As String
    Private _InsertStfpID As Guid
    Private _InsertDt As Date
    Private _ModifyStfpID As Guid
    Private _ModifyDt As Date
    ''' <summary>
    ''' Non-nullable, so a book always has a recorded time, which is the default DateTimeOffset if
    ''' it is never set; the AsSaved and Date fields beside it are set independently.
    ''' </summary>
    Private _RecordedDt As DateTimeOffset
    Private _RecordedDtAsSaved As DateTimeOffset
    Private _RecordedDtDate As Date
    ''' <summary>
    ''' Live checks of the book, created as an empty list with each instance.
    ''' </summary>
    Private _cFMCheckBookDetailList As New ClientList(Of cFMCheckBookDetail)
    ''' <summary>
    ''' Checks queued for deletion: counted by CheckIfSaveNeeded, pruned by RemoveUnchanged, and
    ''' left empty in a clone.
    ''' </summary>
    Private _cFMCheckBookDetailDeletedList As New ClientList(Of cFMCheckBookDetail)

#End Region

    Public Sub New()

    End Sub

#Region " Public Properties "

    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property

    Public Overridable Property Part_ID() As Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal Value As Guid)
            _Part_ID = Value
        End Set
    End Property

    Public Overridable Property FMGS_ID() As Guid
        Get
            Return _FMGS_ID
        End Get
        Set(ByVal Value As Guid)
            _FMGS_ID = Value
        End Set
    End Property

    Public Overridable Property DeclinedIn() As Boolean
        Get
            Return _DeclinedIn
        End Get
        Set(ByVal Value As Boolean)
            _DeclinedIn = Value
        End Set
    End Property

    Public Overridable Property DeclinedRsnCd() As String
        Get
            Return _DeclinedRsnCd
        End Get
        Set(ByVal Value As String)
            _DeclinedRsnCd = Value
        End Set
    End Property

    Public Overridable Property FirstCheckNr() As Integer
        Get
            Return _FirstCheckNr
        End Get
        Set(ByVal Value As Integer)
            _FirstCheckNr = Value
        End Set
    End Property

    Public Overridable Property LastCheckNr() As Integer
        Get
            Return _LastCheckNr
        End Get
        Set(ByVal Value As Integer)
            _LastCheckNr = Value
        End Set
    End Property

    Public Overridable Property TotalAmt() As Decimal
        Get
            Return _TotalAmt
        End Get
        Set(ByVal Value As Decimal)
            _TotalAmt = Value
        End Set
    End Property

    Public Overridable Property DBSource() As String
        Get
            Return _DBSource
        End Get
        Set(ByVal Value As String)
            _DBSource = Value
        End Set
    End Property

    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As Guid)
            _InsertStfpID = Value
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

    Public Overridable Property RecordedDt() As DateTimeOffset
        Get
            Return _RecordedDt
        End Get
        Set(ByVal Value As DateTimeOffset)
            _RecordedDt = Value
        End Set
    End Property

    Public Overridable Property RecordedDtAsSaved() As DateTimeOffset
        Get
            Return _RecordedDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset)
            _RecordedDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property RecordedDtDate() As Date
        Get
            Return _RecordedDtDate
        End Get
        Set(ByVal Value As Date)
            _RecordedDtDate = Value
        End Set
    End Property

    ''' <summary>
    ''' The save, prune and clone methods read this field directly, so a list assigned here replaces
    ''' the one they walk and must not be Nothing.
    ''' </summary>
    Public Overridable Property cFMCheckBookDetailList() As ClientList(Of cFMCheckBookDetail)
        Get
            Return _cFMCheckBookDetailList
        End Get
        Set(ByVal Value As ClientList(Of cFMCheckBookDetail))
            _cFMCheckBookDetailList = Value
        End Set
    End Property

    Public Overridable Property cFMCheckBookDetailDeletedList() As ClientList(Of cFMCheckBookDetail)
        Get
            Return _cFMCheckBookDetailDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cFMCheckBookDetail))
            _cFMCheckBookDetailDeletedList = Value
        End Set
    End Property

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' True when this record is new or changed, when a child needs saving, or when a child is
    ''' queued for deletion.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' The book's own state is tested first, and the check scan is skipped when this record
        ' alone already needs saving.
        Dim saveNeeded As Boolean = (Me.isNew OrElse Me.isChanged)
        If Not saveNeeded Then
            For Each child As cFMCheckBookDetail In _cFMCheckBookDetailList
                ' cFMCheckBookDetail.CheckIfSaveNeeded is only that check's own new-or-changed
                ' test, so the scan stops at the first check that is new or changed.
                saveNeeded = child.CheckIfSaveNeeded()
                If saveNeeded Then Exit For
            Next
        End If
        ' For a clean book with clean checks and one check in the deleted list, the scan leaves
        ' False and this line turns it True.
        saveNeeded = (saveNeeded OrElse _cFMCheckBookDetailDeletedList.Count > 0)
        Return saveNeeded
    End Function

    ''' <summary>
    ''' Drops and disposes the children that need no save and the queued deletions that were never
    ''' saved. True only when this record is unchanged and nothing is left under it.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        ' Both lists are pruned whatever the book's own state is; this flag only decides the
        ' return value.
        Dim IAmRemovable As Boolean = Not (Me.isNew OrElse Me.isChanged)
        Dim i As Integer
        i = 0
        While i <= _cFMCheckBookDetailList.Count - 1
            ' A check is dropped when its RemoveUnchanged returns True, which for
            ' cFMCheckBookDetail means it is neither new nor changed. For [clean, changed, clean],
            ' the first is removed, the changed one is kept at 0 so i becomes 1, and the last is
            ' removed, leaving one check and a result of False.
            If _cFMCheckBookDetailList(i).RemoveUnchanged() Then
                Dim child As cFMCheckBookDetail = _cFMCheckBookDetailList(i)
                _cFMCheckBookDetailList.RemoveAt(i)
                child.Dispose()
            Else
                i += 1
                IAmRemovable = False
            End If
        End While
        i = 0
        While i <= _cFMCheckBookDetailDeletedList.Count - 1
            ' Uses isNew rather than RemoveUnchanged: a queued deletion of a never-saved check is
            ' discarded, while a saved one must stay so its delete can still be saved.
            If _cFMCheckBookDetailDeletedList(i).isNew Then
                Dim child As cFMCheckBookDetail = _cFMCheckBookDetailDeletedList(i)
                _cFMCheckBookDetailDeletedList.RemoveAt(i)
                child.Dispose()
            Else
                i += 1
                IAmRemovable = False
            End If
        End While
        Return IAmRemovable
    End Function

    ''' <summary>
    ''' Copies the fields and a clone of each live child; deleted lists start empty in the clone.
    ''' The base class's new and changed state is not copied.
    ''' </summary>
    Public Overridable Function CloneMe() As cFMCheckBook
        Dim clone As New cFMCheckBook
        clone.ID = Me._ID
        clone.Part_ID = Me._Part_ID
        clone.FMGS_ID = Me._FMGS_ID
        clone.DeclinedIn = Me._DeclinedIn
        clone.DeclinedRsnCd = Me._DeclinedRsnCd
        clone.FirstCheckNr = Me._FirstCheckNr
        clone.LastCheckNr = Me._LastCheckNr
        clone.TotalAmt = Me._TotalAmt
        clone.DBSource = Me._DBSource
        clone.InsertStfpID = Me._InsertStfpID
        clone.InsertDt = Me._InsertDt
        clone.ModifyStfpID = Me._ModifyStfpID
        clone.ModifyDt = Me._ModifyDt
        clone.RecordedDt = Me._RecordedDt
        clone.RecordedDtAsSaved = Me._RecordedDtAsSaved
        clone.RecordedDtDate = Me._RecordedDtDate
        ' Each check is cloned by cFMCheckBookDetail.CloneMe, which copies its fields but not its
        ' new or changed state; the cloned checks keep the source's FMCB_ID.
        For Each child As cFMCheckBookDetail In Me._cFMCheckBookDetailList
            clone.cFMCheckBookDetailList.Add(child.CloneMe())
        Next
        Return clone
    End Function

#End Region

End Class
