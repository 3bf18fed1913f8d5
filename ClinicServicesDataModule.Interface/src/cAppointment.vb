Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

''' <summary>
''' A clinic appointment of a benefit family, with the participants booked on it.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cAppointment
    Inherits cWICBusinessObject

#Region " Data Members "

    ''' <summary>
    ''' Key of the appointment; CloneMe copies it, so the source and the clone share one ID.
    ''' </summary>
    Private _ID As Guid
    Private _BFam_ID As Guid
    Private _Cln_ID As Guid
    ''' <summary>
    ''' Non-nullable, so an appointment always has a start value, which is the default
    ''' DateTimeOffset if it is never set; StartTime, StartTimeAsSaved and StartTimeDate are set
    ''' independently, and nothing here derives one from another.
    ''' </summary>
    Private _StartTime As DateTimeOffset
    Private _StartTimeAsSaved As DateTimeOffset
    Private _StartTimeDate As Date
    Private _AppointmentTypeCd As String
    Private _AppointmentStatusCd As String
    Private _InsertStfpID As Guid
    Private _InsertDt As Date
    Private _ModifyStfpID As Guid
    Private _ModifyDt As Date
    ''' <summary>
    ''' Live participants, created as an empty list with each instance.
    ''' </summary>
    Private _cAppointmentParticipantList As New ClientList(Of cAppointmentParticipant)
    ''' <summary>
    ''' Participants queued for deletion, kept apart from the live list so the save test counts them
    ''' and the pruning tests them with isNew; CloneMe does not copy this list.
    ''' </summary>
    Private _cAppointmentParticipantDeletedList As New ClientList(Of cAppointmentParticipant)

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

    Public Overridable Property BFam_ID() As Guid
        Get
            Return _BFam_ID
        End Get
        Set(ByVal Value As Guid)
            _BFam_ID = Value
        End Set
    End Property

    Public Overridable Property Cln_ID() As Guid
        Get
            Return _Cln_ID
        End Get
        Set(ByVal Value As Guid)
            _Cln_ID = Value
        End Set
    End Property

    Public Overridable Property StartTime() As DateTimeOffset
        Get
            Return _StartTime
        End Get
        Set(ByVal Value As DateTimeOffset)
            _StartTime = Value
        End Set
    End Property

    Public Overridable Property StartTimeAsSaved() As DateTimeOffset
        Get
            Return _StartTimeAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset)
            _StartTimeAsSaved = Value
        End Set
    End Property

    Public Overridable Property StartTimeDate() As Date
        Get
            Return _StartTimeDate
        End Get
        Set(ByVal Value As Date)
            _StartTimeDate = Value
        End Set
    End Property

    Public Overridable Property AppointmentTypeCd() As String
        Get
            Return _AppointmentTypeCd
        End Get
        Set(ByVal Value As String)
            _AppointmentTypeCd = Value
        End Set
    End Property

    Public Overridable Property AppointmentStatusCd() As String
        Get
            Return _AppointmentStatusCd
        End Get
        Set(ByVal Value As String)
            _AppointmentStatusCd = Value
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

    ''' <summary>
    ''' The setter replaces the whole list object, and CheckIfSaveNeeded, RemoveUnchanged and
    ''' CloneMe read the field directly, so an assigned list must not be Nothing.
    ''' </summary>
    Public Overridable Property cAppointmentParticipantList() As ClientList(Of cAppointmentParticipant)
        Get
            Return _cAppointmentParticipantList
        End Get
        Set(ByVal Value As ClientList(Of cAppointmentParticipant))
            _cAppointmentParticipantList = Value
        End Set
    End Property

    Public Overridable Property cAppointmentParticipantDeletedList() As ClientList(Of cAppointmentParticipant)
        Get
            Return _cAppointmentParticipantDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cAppointmentParticipant))
            _cAppointmentParticipantDeletedList = Value
        End Set
    End Property

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' True when this record is new or changed, when a child needs saving, or when a child is
    ''' queued for deletion.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' The record's own state is tested first, and the participant scan runs only when that
        ' test is False.
        Dim saveNeeded As Boolean = (Me.isNew OrElse Me.isChanged)
        If Not saveNeeded Then
            For Each child As cAppointmentParticipant In _cAppointmentParticipantList
                ' Each pass overwrites saveNeeded, which works only because the loop exits on the
                ' first True; with three participants where the second needs saving, the third is
                ' never asked.
                saveNeeded = child.CheckIfSaveNeeded()
                If saveNeeded Then Exit For
            Next
        End If
        ' A queued deletion forces a save even when every live participant is clean; for example,
        ' an unchanged record with no dirty child and one entry in the deleted list returns True.
        saveNeeded = (saveNeeded OrElse _cAppointmentParticipantDeletedList.Count > 0)
        Return saveNeeded
    End Function

    ''' <summary>
    ''' Drops and disposes the children that need no save and the queued deletions that were never
    ''' saved. True only when this record is unchanged and nothing is left under it.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        ' Starts from the record's own state, and any child kept in either list below turns it
        ' False; both lists are pruned even when this record is itself new or changed.
        Dim IAmRemovable As Boolean = Not (Me.isNew OrElse Me.isChanged)
        Dim i As Integer
        i = 0
        ' A While loop with a manual index is needed because RemoveAt shifts later items down, so
        ' i advances only when an item is kept. For [A, B, C] with A and B removable, A goes at 0,
        ' B moves to 0 and goes, C is kept, i becomes 1 and the loop ends. On an empty list, Count
        ' - 1 is -1, so the body never runs.
        While i <= _cAppointmentParticipantList.Count - 1
            If _cAppointmentParticipantList(i).RemoveUnchanged() Then
                ' The child is captured before RemoveAt, because afterwards index i names the next
                ' item, and it is disposed only once it is out of the list.
                Dim child As cAppointmentParticipant = _cAppointmentParticipantList(i)
                _cAppointmentParticipantList.RemoveAt(i)
                child.Dispose()
            Else
                i += 1
                IAmRemovable = False
            End If
        End While
        i = 0
        While i <= _cAppointmentParticipantDeletedList.Count - 1
            ' Only never-saved deletions are dropped, because they need no delete sent; a saved
            ' one stays queued and keeps this record from being removable.
            If _cAppointmentParticipantDeletedList(i).isNew Then
                Dim child As cAppointmentParticipant = _cAppointmentParticipantDeletedList(i)
                _cAppointmentParticipantDeletedList.RemoveAt(i)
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
    Public Overridable Function CloneMe() As cAppointment
        Dim clone As New cAppointment
        clone.ID = Me._ID
        clone.BFam_ID = Me._BFam_ID
        clone.Cln_ID = Me._Cln_ID
        clone.StartTime = Me._StartTime
        clone.StartTimeAsSaved = Me._StartTimeAsSaved
        clone.StartTimeDate = Me._StartTimeDate
        clone.AppointmentTypeCd = Me._AppointmentTypeCd
        clone.AppointmentStatusCd = Me._AppointmentStatusCd
        clone.InsertStfpID = Me._InsertStfpID
        clone.InsertDt = Me._InsertDt
        clone.ModifyStfpID = Me._ModifyStfpID
        clone.ModifyDt = Me._ModifyDt
        ' Each participant is copied by its own CloneMe, so the clone shares no participant
        ' objects with the source; the deleted list is not walked.
        For Each child As cAppointmentParticipant In Me._cAppointmentParticipantList
            clone.cAppointmentParticipantList.Add(child.CloneMe())
        Next
        Return clone
    End Function

#End Region

End Class
