' Holds one participant's answer session for a survey and owns its responses: a live response list
' and a list of removed responses still pending. CheckIfSaveNeeded reports True when the survey,
' any live response or any pending deletion needs saving. RemoveUnchanged prunes and disposes
' responses that need nothing and reports whether the whole survey is unchanged. CloneMe copies
' the survey and its live responses, and CollectedDtString gives the collected date as month-first
' text.
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
<HasSelfValidation(), Serializable()> _
Public Class cParticipantSurvey
    Inherits cWICBusinessObject
    ''' <summary>
    ''' With isNew False nothing is assigned, and both the survey and participant arguments are
    ''' ignored. CollectedDt starts as UTC now, so its offset is zero, and InsertStfpID gets a newly
    ''' generated Guid.
    ''' </summary>
    Public Sub New(isNew As [Boolean], surveyid As Guid, partid As Guid)
        If isNew Then
            _ID = System.Guid.NewGuid()
            _Sur_ID = surveyid
            _Part_ID = partid
            _DeclinedIn = False
            _CollectedDt = DateTime.UtcNow
            _InsertDt = DateTime.UtcNow
            _InsertStfpID = System.Guid.NewGuid()
        End If
    End Sub
    ''' <summary>
    ''' Cached text behind CollectedDtString; it survives a read only while CollectedDt has no
    ''' value.
    ''' </summary>
    Private _collectedDtString As String
    Public Property CollectedDtString() As String
        Get
            ' A Nullable with no value gives an empty string from ToString, so this test means
            ' CollectedDt is set. In that case the cache is rebuilt from the date, and any text
            ' written by the setter is overwritten. For example, with CollectedDt unset, setting
            ' "abc" reads back "abc"; once CollectedDt is set, reads return its MM/dd/yyyy form
            ' instead. The setter never changes CollectedDt.
            If _CollectedDt.ToString() <> [String].Empty Then
                _collectedDtString = _CollectedDt.Value.ToString("MM/dd/yyyy")
            End If
            Return _collectedDtString
        End Get
        Set(value As String)
            _collectedDtString = value
        End Set
    End Property
    Public Sub New()

    End Sub


    Private _ID As Guid

    Private _Sur_ID As Guid

    Private _Part_ID As Guid

    Private _DeclinedIn As [Boolean]

    Private _InsertStfpID As Guid

    Private _InsertDt As DateTime

    Private _CollectedDt As Nullable(Of DateTimeOffset)

    Private _CollectedDtAsSaved As Nullable(Of DateTimeOffset)

    Private _CollectedDtDate As Nullable(Of DateTime)

    ''' <summary>
    ''' Live responses; RemoveUnchanged removes and disposes entries from here, and CloneMe copies
    ''' them one by one.
    ''' </summary>
    Private _cParticipantResponseList As New ClientList(Of cParticipantResponse)

    ''' <summary>
    ''' Responses removed from the survey; while this list holds any entry, CheckIfSaveNeeded
    ''' returns True. CloneMe does not copy it, so a clone starts with the empty list from this
    ''' initializer.
    ''' </summary>
    Private _cParticipantResponseDeletedList As New ClientList(Of cParticipantResponse)

    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property Sur_ID() As Guid
        Get
            Return _Sur_ID
        End Get
        Set(ByVal value As Guid)
            _Sur_ID = value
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

    Public Overridable Property DeclinedIn() As [Boolean]
        Get
            Return _DeclinedIn
        End Get
        Set(ByVal value As [Boolean])
            _DeclinedIn = value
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

    Public Overridable Property CollectedDt() As Nullable(Of DateTimeOffset)
        Get
            Return _CollectedDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _CollectedDt = value
        End Set
    End Property

    Public Overridable Property CollectedDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _CollectedDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _CollectedDtAsSaved = value
        End Set
    End Property

    Public Overridable Property CollectedDtDate() As Nullable(Of DateTime)
        Get
            Return _CollectedDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _CollectedDtDate = value
        End Set
    End Property

    Public Overridable Property cParticipantResponseList() As ClientList(Of cParticipantResponse)
        Get
            Return _cParticipantResponseList
        End Get
        Set(ByVal value As ClientList(Of cParticipantResponse))
            _cParticipantResponseList = value
        End Set
    End Property

    Public Overridable Property cParticipantResponseDeletedList() As ClientList(Of cParticipantResponse)
        Get
            Return _cParticipantResponseDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantResponse))
            _cParticipantResponseDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' The loop runs only when the survey itself is clean, and it stops at the first response that
    ''' needs saving. Pending deletions are checked last and make the result True on their own: a
    ''' clean survey with clean responses and one deleted entry still needs a save.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As [Boolean]
        Dim itemFlag As [Boolean] = isNew OrElse isChanged

        If Not itemFlag Then
            For Each obj As cParticipantResponse In _cParticipantResponseList
                itemFlag = obj.CheckIfSaveNeeded()
                If itemFlag = True Then
                    Exit For
                End If
            Next
        End If
        itemFlag = itemFlag OrElse (_cParticipantResponseDeletedList.Count > 0)
        Return itemFlag
    End Function

    Public Overridable Function RemoveUnchanged() As [Boolean]
        Dim removeFlag As [Boolean] = Not (isNew OrElse isChanged)

        Dim i As Integer = 0
        ' The index advances only past a kept response, because RemoveAt shifts the next entry
        ' into slot i. For example, [clean, changed, clean] ends as [changed], and the kept entry
        ' sets removeFlag to False.
        Do While i <= _cParticipantResponseList.Count - 1
            If _cParticipantResponseList(i).RemoveUnchanged Then
                Dim tmpObj As cParticipantResponse = _cParticipantResponseList(i)
                _cParticipantResponseList.RemoveAt(i)
                tmpObj.Dispose()
            Else
                i += 1
                removeFlag = False
            End If
        Loop

        i = 0
        ' Deleted entries still marked new are dropped and disposed. Any other entry stays in the
        ' list and sets removeFlag to False.
        Do While i <= _cParticipantResponseDeletedList.Count - 1
            If _cParticipantResponseDeletedList(i).isNew Then
                Dim tmpObj As cParticipantResponse = _cParticipantResponseDeletedList(i)
                _cParticipantResponseDeletedList.RemoveAt(i)
                tmpObj.Dispose()
            Else
                i += 1
                removeFlag = False
            End If
        Loop

        Return removeFlag
    End Function

    Public Overridable Function CloneMe() As cParticipantSurvey
        Dim newObj As New cParticipantSurvey()
        newObj.ID = _ID
        newObj.Sur_ID = _Sur_ID
        newObj.Part_ID = _Part_ID
        newObj.DeclinedIn = _DeclinedIn
        newObj.InsertStfpID = _InsertStfpID
        newObj.InsertDt = _InsertDt
        newObj.CollectedDt = _CollectedDt
        newObj.CollectedDtAsSaved = _CollectedDtAsSaved
        newObj.CollectedDtDate = _CollectedDtDate

        For Each obj As cParticipantResponse In _cParticipantResponseList
            newObj.cParticipantResponseList.Add(obj.CloneMe)
        Next

        Return newObj
    End Function

End Class
