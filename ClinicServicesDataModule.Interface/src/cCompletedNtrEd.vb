' Holds one completed education record for a participant and owns two child collections,
' counseling points and pamphlets, each paired with a deleted list of removed children. New(True,
' participantId) stamps a fresh record, while the parameterless constructor leaves every field at
' its default and is what CloneMe uses. Before a save, CheckIfSaveNeeded asks this object and its
' children whether anything must be written. RemoveUnchanged prunes children that need no write
' and reports whether the whole record can be dropped. Validate is picked up through the
' Enterprise Library self-validation attributes and requires at least one counseling point unless
' RefusedIn is set.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

<Serializable(), HasSelfValidation()> _
Public Class cCompletedNtrEd
    Inherits cWICBusinessObject

#Region "Properties"

    ''' <summary>
    ''' Only read and written through Current, and CloneMe does not copy it, so a clone starts with
    ''' False.
    ''' </summary>
    Private _current As Boolean
    Private _ID As Guid
    Private _Part_ID As Guid
    Private _HighRiskFollowUpIn As Boolean
    Private _RefusedIn As Boolean
    Private _ModifyStfpID As Guid
    Private _ModifyDt As DateTime
    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    Private _LA_ID As Guid
    ''' <summary>
    ''' FormattedDate reads and writes only this field, and this class never syncs RecordedDtAsSaved
    ''' or RecordedDtDate with it.
    ''' </summary>
    Private _RecordedDt As DateTimeOffset
    Private _RecordedDtAsSaved As DateTimeOffset
    Private _RecordedDtDate As DateTime
    ''' <summary>
    ''' Active children: Validate counts them, and CheckIfSaveNeeded, RemoveUnchanged and CloneMe
    ''' each walk them.
    ''' </summary>
    Private _cParticipantCounselingPointList As New ClientList(Of cParticipantCounselingPoint)
    ''' <summary>
    ''' Children taken out of the active list but kept here. Any entry forces CheckIfSaveNeeded to
    ''' return True, and RemoveUnchanged keeps only the entries that are not isNew.
    ''' </summary>
    Private _cParticipantCounselingPointDeletedList As New ClientList(Of cParticipantCounselingPoint)
    Private _cParticipantPamphletList As New ClientList(Of cParticipantPamphlet)
    Private _cParticipantPamphletDeletedList As New ClientList(Of cParticipantPamphlet)


    ''' <summary>
    ''' With isNew True, the record gets a fresh ID, the given participant, UTC insert and modify
    ''' stamps with newly generated staff Guids, and DateTime.Now as RecordedDt, which is converted
    ''' to a DateTimeOffset with the machine's local offset. With False, every field keeps its
    ''' default and currPart is ignored.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal currPart As Guid)
        MyBase.New()
        If isNew Then
            '   Setting defaults for a new common, completed ntr ed goes here.
            _ID = Guid.NewGuid
            _RecordedDt = DateTime.Now
            _Part_ID = currPart

            '   Setting of standard audit properties.
            _InsertStfpID = Guid.NewGuid
            _InsertDt = Date.UtcNow
            _ModifyStfpID = Guid.NewGuid
            _ModifyDt = Date.UtcNow
        End If
        ' Runs after the isNew block, so if the base object already reports a change, the modify
        ' stamp is regenerated even on a record stamped just above.
        If MyBase.isChanged Then
            '   Setting of standard audit properties.
            _ModifyStfpID = Guid.NewGuid
            _ModifyDt = Date.UtcNow
        End If
    End Sub

#Region "Methods"

    ''' <summary>
    ''' An empty counseling list is an error only when RefusedIn is False. Zero points with
    ''' RefusedIn True adds nothing; zero points with RefusedIn False adds one result with code 9057
    ''' naming both labels.
    ''' </summary>
    <SelfValidation()> _
    Public Sub Validate(ByVal results As ValidationResults)
        '   Validations:
        If _cParticipantCounselingPointList.Count < 1 AndAlso Not _RefusedIn Then
            Dim propList As New List(Of String)
            propList.Add("Counseling Point")
            propList.Add("Nutrition Education")
            results.AddResult(New WICValidationResult(propList, "9057", Me, "CompletedNtrEdu", Nothing, Nothing))
        End If
    End Sub

#End Region

#End Region
#Region "CALCULATED PROPERTIES"
    Public Property FormattedDate() As String
        Get
            ' Takes the calendar date on the offset's own clock, not UTC, and formats it with the
            ' current culture's short date pattern.
            Return _RecordedDt.Date.ToShortDateString
        End Get
        Set(ByVal value As String)
            ' Date.Parse uses the current culture and throws FormatException for unreadable text
            ' or ArgumentNullException for Nothing. The parsed DateTime converts implicitly, so an
            ' unspecified kind gets the local offset and any time of day in the text is kept.
            _RecordedDt = Date.Parse(value)
        End Set

    End Property

    Public Property Current() As Boolean
        Get
            Return _current
        End Get
        Set(ByVal value As Boolean)
            _current = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' ID, participant and dates stay at Guid.Empty and MinValue, while the child lists still come
    ''' from their field initialisers.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property Part_ID() As Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal value As Guid)
            _Part_ID = value
        End Set
    End Property

    Public Overridable Property HighRiskFollowUpIn() As Boolean
        Get
            Return _HighRiskFollowUpIn
        End Get
        Set(ByVal value As Boolean)
            _HighRiskFollowUpIn = value
        End Set
    End Property

    Public Overridable Property RefusedIn() As Boolean
        Get
            Return _RefusedIn
        End Get
        Set(ByVal value As Boolean)
            _RefusedIn = value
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

    Public Overridable Property ModifyDt() As DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As DateTime)
            _ModifyDt = value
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

    Public Overridable Property InsertDt() As DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As DateTime)
            _InsertDt = value
        End Set
    End Property

    Public Overridable Property LA_ID() As Guid
        Get
            Return _LA_ID
        End Get
        Set(ByVal value As Guid)
            _LA_ID = value
        End Set
    End Property

    Public Overridable Property RecordedDt() As DateTimeOffset
        Get
            Return _RecordedDt
        End Get
        Set(ByVal value As DateTimeOffset)
            _RecordedDt = value
        End Set
    End Property

    Public Overridable Property RecordedDtAsSaved() As DateTimeOffset
        Get
            Return _RecordedDtAsSaved
        End Get
        Set(ByVal value As DateTimeOffset)
            _RecordedDtAsSaved = value
        End Set
    End Property

    Public Overridable Property RecordedDtDate() As DateTime
        Get
            Return _RecordedDtDate
        End Get
        Set(ByVal value As DateTime)
            _RecordedDtDate = value
        End Set
    End Property

    Public Overridable Property cParticipantCounselingPointList() As ClientList(Of cParticipantCounselingPoint)
        Get
            Return _cParticipantCounselingPointList
        End Get
        Set(ByVal value As ClientList(Of cParticipantCounselingPoint))
            _cParticipantCounselingPointList = value
        End Set
    End Property

    Public Overridable Property cParticipantCounselingPointDeletedList() As ClientList(Of cParticipantCounselingPoint)
        Get
            Return _cParticipantCounselingPointDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantCounselingPoint))
            _cParticipantCounselingPointDeletedList = value
        End Set
    End Property

    Public Overridable Property cParticipantPamphletList() As ClientList(Of cParticipantPamphlet)
        Get
            Return _cParticipantPamphletList
        End Get
        Set(ByVal value As ClientList(Of cParticipantPamphlet))
            _cParticipantPamphletList = value
        End Set
    End Property

    Public Overridable Property cParticipantPamphletDeletedList() As ClientList(Of cParticipantPamphlet)
        Get
            Return _cParticipantPamphletDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantPamphlet))
            _cParticipantPamphletDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Checks short-circuit in order: this object's own flags, then each active counseling point,
    ''' then a non-empty deleted counseling list, then each active pamphlet, then a non-empty
    ''' deleted pamphlet list. Each loop runs only while nothing has yet asked for a save and stops
    ''' at the first child that does. Example: an unchanged record whose children report no save,
    ''' but with one pamphlet in the deleted list, returns True at the last step.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Dim saveNeeded As Boolean = isNew OrElse isChanged
        If Not saveNeeded Then
            For Each counselingPoint As cParticipantCounselingPoint In _cParticipantCounselingPointList
                saveNeeded = counselingPoint.CheckIfSaveNeeded()
                If saveNeeded Then
                    Exit For
                End If
            Next
        End If
        saveNeeded = saveNeeded OrElse _cParticipantCounselingPointDeletedList.Count > 0
        If Not saveNeeded Then
            For Each pamphlet As cParticipantPamphlet In _cParticipantPamphletList
                saveNeeded = pamphlet.CheckIfSaveNeeded()
                If saveNeeded Then
                    Exit For
                End If
            Next
        End If
        saveNeeded = saveNeeded OrElse _cParticipantPamphletDeletedList.Count > 0
        Return saveNeeded
    End Function

    ''' <summary>
    ''' Returns True only when this record is neither new nor changed and every list is empty after
    ''' pruning. Active children whose own RemoveUnchanged returns True are removed and disposed,
    ''' new entries in the deleted lists are removed and disposed, and anything left behind sets
    ''' removeMe to False.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Dim removeMe As Boolean = Not (isNew OrElse isChanged)
        Dim counselingIndex As Integer = 0
        ' The index advances only when an item is kept, because RemoveAt shifts later items down
        ' one slot. Example: with [A removable, B kept], A is removed at index 0, B now sits at
        ' index 0 and is kept, the index moves to 1, and removeMe ends False.
        While counselingIndex <= _cParticipantCounselingPointList.Count - 1
            If _cParticipantCounselingPointList(counselingIndex).RemoveUnchanged() Then
                Dim counselingPoint As cParticipantCounselingPoint = _cParticipantCounselingPointList(counselingIndex)
                _cParticipantCounselingPointList.RemoveAt(counselingIndex)
                counselingPoint.Dispose()
            Else
                counselingIndex += 1
                removeMe = False
            End If
        End While
        counselingIndex = 0
        While counselingIndex <= _cParticipantCounselingPointDeletedList.Count - 1
            ' Deleted entries are judged by isNew alone rather than by their RemoveUnchanged.
            If _cParticipantCounselingPointDeletedList(counselingIndex).isNew Then
                Dim deletedCounselingPoint As cParticipantCounselingPoint = _cParticipantCounselingPointDeletedList(counselingIndex)
                _cParticipantCounselingPointDeletedList.RemoveAt(counselingIndex)
                deletedCounselingPoint.Dispose()
            Else
                counselingIndex += 1
                removeMe = False
            End If
        End While
        Dim pamphletIndex As Integer = 0
        ' Same keep-or-remove index walk as the counseling list.
        While pamphletIndex <= _cParticipantPamphletList.Count - 1
            If _cParticipantPamphletList(pamphletIndex).RemoveUnchanged() Then
                Dim pamphlet As cParticipantPamphlet = _cParticipantPamphletList(pamphletIndex)
                _cParticipantPamphletList.RemoveAt(pamphletIndex)
                pamphlet.Dispose()
            Else
                pamphletIndex += 1
                removeMe = False
            End If
        End While
        pamphletIndex = 0
        ' Same isNew-based pruning as the deleted counseling list.
        While pamphletIndex <= _cParticipantPamphletDeletedList.Count - 1
            If _cParticipantPamphletDeletedList(pamphletIndex).isNew Then
                Dim deletedPamphlet As cParticipantPamphlet = _cParticipantPamphletDeletedList(pamphletIndex)
                _cParticipantPamphletDeletedList.RemoveAt(pamphletIndex)
                deletedPamphlet.Dispose()
            Else
                pamphletIndex += 1
                removeMe = False
            End If
        End While
        Return removeMe
    End Function

    ''' <summary>
    ''' Copies each scalar field and rebuilds both active lists from each child's CloneMe, so the
    ''' copy shares no child objects with this one. The deleted lists and Current are not carried
    ''' over. Because the copy comes from the parameterless constructor, no new ID or audit stamp is
    ''' generated.
    ''' </summary>
    Public Overridable Function CloneMe() As cCompletedNtrEd
        Dim newCompletedNtrEdObj As New cCompletedNtrEd
        newCompletedNtrEdObj.ID = _ID
        newCompletedNtrEdObj.Part_ID = _Part_ID
        newCompletedNtrEdObj.HighRiskFollowUpIn = _HighRiskFollowUpIn
        newCompletedNtrEdObj.RefusedIn = _RefusedIn
        newCompletedNtrEdObj.ModifyStfpID = _ModifyStfpID
        newCompletedNtrEdObj.ModifyDt = _ModifyDt
        newCompletedNtrEdObj.InsertStfpID = _InsertStfpID
        newCompletedNtrEdObj.InsertDt = _InsertDt
        newCompletedNtrEdObj.LA_ID = _LA_ID
        newCompletedNtrEdObj.RecordedDt = _RecordedDt
        newCompletedNtrEdObj.RecordedDtAsSaved = _RecordedDtAsSaved
        newCompletedNtrEdObj.RecordedDtDate = _RecordedDtDate
        For Each counselingPoint As cParticipantCounselingPoint In _cParticipantCounselingPointList
            newCompletedNtrEdObj.cParticipantCounselingPointList.Add(counselingPoint.CloneMe())
        Next
        For Each pamphlet As cParticipantPamphlet In _cParticipantPamphletList
            newCompletedNtrEdObj.cParticipantPamphletList.Add(pamphlet.CloneMe())
        Next
        Return newCompletedNtrEdObj
    End Function

End Class
