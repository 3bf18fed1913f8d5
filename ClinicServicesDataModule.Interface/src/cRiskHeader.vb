Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

''' <summary>
''' Risk assessment header for one participant. It owns its cRiskDet lines plus a separate list of
''' deleted lines, and the save checks and pruning walk both lists.
''' </summary>
<Serializable(), Global.Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
Public Class cRiskHeader
    Inherits cWICBusinessObject

#Region " Properties Data"

    Private _myModifiedDate As String = String.Empty
    Private _myModifiedUser As String = String.Empty
    Private _staffPersonResolvedHR As String = String.Empty
    Private _isNameSet As Boolean = False
    Private _updatedUserName As String = String.Empty

    ''' <summary>
    ''' Sets the participant and lists Cert_ID in the base class's _skippedProperties. The
    ''' parameterless constructor does not set that list, so a copy made by CloneMe does not carry
    ''' it.
    ''' </summary>
    Public Sub New(ByVal participantId As Guid)
        MyBase.New()
        Part_ID = participantId
        _skippedProperties = New List(Of String) From {"Cert_ID"}
    End Sub

    Public Sub New(ByVal participantId As Guid, ByVal isNew As Boolean)
        MyClass.New(participantId)
        If isNew Then
            Me._ID = System.Guid.NewGuid()  ' Need to do this here since identity specification in HBMX file for Guid is to be assigned not generated
            _RecordedDt = DateTime.Now()
            _InsertDt = DateTime.UtcNow
        End If
        _skippedProperties = New List(Of String) From {"Cert_ID"}
    End Sub

#Region " Properties Data"

    Public Property IsNameSet() As Boolean
        Get
            Return _isNameSet
        End Get
        Set(ByVal Value As Boolean)
            _isNameSet = Value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' This provides a clean way to return the property data as a string and handle any null data
    ''' </summary>
    ''' <value></value>
    ''' <returns>A 10 position string in the format MM/DD/YYYY</returns>
    ''' <remarks>This will be read only for use in screens and reports</remarks>
    Public ReadOnly Property RecordDtFormatted() As String
        Get
            ' A header that was never given a RecordedDt formats as 01/01/0001. In a custom format
            ' the "/" is the current culture's date separator, so the output is not always
            ' slash-separated.
            Return _RecordedDt.ToString("MM/dd/yyyy")
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string, not a placeholder date, when no resolved date is set.
    ''' </summary>
    Public ReadOnly Property HRResolvedDtFormatted() As String
        Get
            Dim _HRResolvedDtFormatted As String = String.Empty
            If _HRResolvedDt.HasValue() Then
                _HRResolvedDtFormatted = _HRResolvedDt.Value().ToString("MM/dd/yyyy")
            End If
            Return _HRResolvedDtFormatted
        End Get
    End Property

    Public Property StaffPersonHRResolved() As String
        Get
            Return _staffPersonResolvedHR
        End Get
        Set(ByVal Value As String)
            _staffPersonResolvedHR = Value
        End Set
    End Property

    Public Property UpdatedUserName() As String
        Get
            Return _updatedUserName
        End Get
        Set(ByVal Value As String)
            _updatedUserName = Value
        End Set
    End Property

    ''' <summary>
    ''' Worked out once and cached. A new object always gets an empty string. For an object that is
    ''' not new, the insert date stands in when _UpdateDt holds no value.
    ''' </summary>
    Public ReadOnly Property MyModifiedDate() As String
        Get
            If Not isNew AndAlso String.IsNullOrEmpty(_myModifiedDate) Then
                ' ToLocalTime treats a DateTime of unspecified kind as UTC. A value already marked
                ' Local is returned unchanged.
                Dim dtLocalTime As DateTime = If(_UpdateDt, _InsertDt).ToLocalTime        'Since DB time is always in UTC
                _myModifiedDate = dtLocalTime.ToString("MM/dd/yyyy")
                _myModifiedUser = _updatedUserName

                ' Takes the latest of the header and all detail lines. The strict ">" keeps the
                ' earlier winner on a tie. Example: header 10:00, detail A 11:00, detail B 11:00
                ' gives A's date and user.
                For Each item As cRiskDet In Me.cRiskDetList
                    ' Get the lastest modified date
                    If item.LocalModifiedDt > dtLocalTime Then
                        ' LocalModifiedDt is compared against a local-time value, so it must also
                        ' be local time for the comparison to hold.
                        dtLocalTime = item.LocalModifiedDt
                        _myModifiedDate = dtLocalTime.ToString("MM/dd/yyyy")
                        _myModifiedUser = item.ModifiedUserName
                    End If
                Next
            End If
            Return _myModifiedDate
        End Get
    End Property

    ''' <summary>
    ''' Same calculation as MyModifiedDate, filling both caches. After either property is read once,
    ''' the other returns the cached value. Later changes to detail lines are not reflected. An
    ''' empty result is worked out again on each read.
    ''' </summary>
    Public ReadOnly Property MyModifiedUser() As String
        Get
            If Not isNew AndAlso String.IsNullOrEmpty(_myModifiedUser) Then
                Dim dtLocalTime As DateTime = If(_UpdateDt, _InsertDt).ToLocalTime        'Since DB time is always in UTC
                _myModifiedDate = dtLocalTime.ToString("MM/dd/yyyy")
                _myModifiedUser = _updatedUserName

                For Each item As cRiskDet In Me.cRiskDetList
                    ' Get the lastest modified date
                    If item.LocalModifiedDt > dtLocalTime Then
                        dtLocalTime = item.LocalModifiedDt
                        _myModifiedDate = dtLocalTime.ToString("MM/dd/yyyy")
                        _myModifiedUser = item.ModifiedUserName
                    End If
                Next
            End If
            Return _myModifiedUser
        End Get
    End Property

    <Global.Microsoft.Practices.EnterpriseLibrary.Validation.Validators.SelfValidation()> _
    Public Sub Validate(ByVal results As Global.Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults)
    End Sub
#End Region

#Region " Name/Value Property Data"

    ' Name/Value Property Data
    Public Sub New()
        MyBase.New()
    End Sub
#End Region
#Region " Primative Properties"

    'Primary Key 
    Private _ID As Guid

    'Not Primary Key 
    Private _HighRiskIn As Boolean

    'Primary Key 
    Private _Part_ID As Guid

    'Not Primary Key 
    Private _MoreAssessmentIn As Boolean

    'Not Primary Key 
    Private _HRResolvedIn As Boolean

    'Not Primary Key 
    Private _HRResolvedStfpID As Guid?

    'Primary Key 
    Private _Cert_ID As Guid?

    'Primary Key 
    Private _InsertStfpID As Guid

    'Not Primary Key 
    Private _InsertDt As Date

    'Primary Key 
    Private _ModifyStfpID As Guid

    'Not Primary Key 
    Private _ModifyDt As Date

    'Not Primary Key 
    Private _RecordedDt As DateTimeOffset

    'Not Primary Key 
    Private _RecordedDtAsSaved As DateTimeOffset

    'Not Primary Key 
    Private _RecordedDtDate As Date

    'Not Primary Key 
    Private _HRResolvedDt As DateTimeOffset?

    'Not Primary Key 
    Private _HRResolvedDtAsSaved As DateTimeOffset?

    'Not Primary Key 
    Private _HRResolvedDtDate As Date?

    'Not Primary Key 
    Private _UpdateDt As Date?

    'Not Primary Key 
    Private _UpdateStfpID As Guid?


#End Region
#Region " Primative Property Accessors"

    'Primary Key 
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property HighRiskIn() As Boolean
        Get
            Return _HighRiskIn
        End Get
        Set(ByVal Value As Boolean)
            _HighRiskIn = Value
        End Set
    End Property

    'Primary Key 
    Public Overridable Property Part_ID() As Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal Value As Guid)
            _Part_ID = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property MoreAssessmentIn() As Boolean
        Get
            Return _MoreAssessmentIn
        End Get
        Set(ByVal Value As Boolean)
            _MoreAssessmentIn = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property HRResolvedIn() As Boolean
        Get
            Return _HRResolvedIn
        End Get
        Set(ByVal Value As Boolean)
            _HRResolvedIn = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property HRResolvedStfpID() As Guid?
        Get
            Return _HRResolvedStfpID
        End Get
        Set(ByVal Value As Guid?)
            _HRResolvedStfpID = Value
        End Set
    End Property

    'Primary Key 
    Public Overridable Property Cert_ID() As Guid?
        Get
            Return _Cert_ID
        End Get
        Set(ByVal Value As Guid?)
            _Cert_ID = Value
        End Set
    End Property

    'Primary Key 
    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As Guid)
            _InsertStfpID = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property InsertDt() As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As Date)
            _InsertDt = Value
        End Set
    End Property

    'Primary Key 
    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal Value As Guid)
            _ModifyStfpID = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property ModifyDt() As Date
        Get
            Return _ModifyDt
        End Get
        Set(ByVal Value As Date)
            _ModifyDt = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property RecordedDt() As DateTimeOffset
        Get
            Return _RecordedDt
        End Get
        Set(ByVal Value As DateTimeOffset)
            _RecordedDt = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property RecordedDtAsSaved() As DateTimeOffset
        Get
            Return _RecordedDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset)
            _RecordedDtAsSaved = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property RecordedDtDate() As Date
        Get
            Return _RecordedDtDate
        End Get
        Set(ByVal Value As Date)
            _RecordedDtDate = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property HRResolvedDt() As DateTimeOffset?
        Get
            Return _HRResolvedDt
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _HRResolvedDt = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property HRResolvedDtAsSaved() As DateTimeOffset?
        Get
            Return _HRResolvedDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _HRResolvedDtAsSaved = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property HRResolvedDtDate() As Date?
        Get
            Return _HRResolvedDtDate
        End Get
        Set(ByVal Value As Date?)
            _HRResolvedDtDate = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property UpdateDt() As Date?
        Get
            Return _UpdateDt
        End Get
        Set(ByVal Value As Date?)
            _UpdateDt = Value
        End Set
    End Property

    'Not Primary Key 
    Public Overridable Property UpdateStfpID() As Guid?
        Get
            Return _UpdateStfpID
        End Get
        Set(ByVal Value As Guid?)
            _UpdateStfpID = Value
        End Set
    End Property


#End Region
#Region " Related Properties"
    ''' <summary>
    ''' Both lists exist from construction, so the loops below see an empty list rather than Nothing
    ''' unless a setter assigns Nothing.
    ''' </summary>
    Private _cRiskDetList As New ClientList(Of cRiskDet)
    Private _cRiskDetDeletedList As New ClientList(Of cRiskDet)
#End Region
#Region " Related Property Accessors"
    Public Overridable Property cRiskDetList() As ClientList(Of cRiskDet)
        Get
            Return _cRiskDetList
        End Get
        Set(ByVal Value As ClientList(Of cRiskDet))
            _cRiskDetList = Value
        End Set
    End Property
    Public Overridable Property cRiskDetDeletedList() As ClientList(Of cRiskDet)
        Get
            Return _cRiskDetDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cRiskDet))
            _cRiskDetDeletedList = Value
        End Set
    End Property
#End Region
#Region "Custom Methods and SubClases"

    ''' <summary>
    ''' True when the header is new or changed, when any live detail needs saving, or when the
    ''' deleted list has any entry.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        'beginning with self
        Dim isSaveNeeded As Boolean = Me.isNew OrElse Me.isChanged

        'iterate through all dependents
        If Not isSaveNeeded Then
            For Each dependent As cRiskDet In _cRiskDetList
                isSaveNeeded = dependent.CheckIfSaveNeeded()
                If isSaveNeeded Then Exit For  'no sense in checking any more if we find one that needs saving
            Next
        End If

        'or deleted dependents
        isSaveNeeded = isSaveNeeded OrElse _cRiskDetDeletedList.Count > 0
        ' Any deleted entry counts here, including new ones that RemoveUnchanged would discard.
        Return isSaveNeeded
    End Function

    ''' <summary>
    ''' Removes and disposes unchanged detail lines and new deleted lines. Returns True only when
    ''' the header is unchanged and both lists end up empty. Example: an unchanged header with three
    ''' details, one of them changed, removes two and returns False.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        'beginning with self
        Dim isRemoveUnchanged As Boolean = Not (Me.isNew OrElse Me.isChanged)

        'iterate through all dependents
        Dim idx As Integer = 0       'Can't use FOR EACH with a removal from the collection (Error 76)

        ' The index advances only when an item is kept. Removing at position 0 moves the old item
        ' 1 into position 0, and that item is checked next.
        While idx <= _cRiskDetList.Count - 1     'Don't use FOR ...NEXT since the size of the list changes inside the loop
            If _cRiskDetList(idx).RemoveUnchanged() Then
                Dim checkitem As cRiskDet = _cRiskDetList(idx)
                ' Taken out of the list before Dispose, so the list never holds a disposed item.
                _cRiskDetList.RemoveAt(idx)
                checkitem.Dispose()
            Else
                idx += 1    'if we remove one then this moves to the next after that item moves down
                isRemoveUnchanged = False
            End If
        End While

        'and deleted dependents - these need to be saved
        '  As do their children
        idx = 0
        While idx <= _cRiskDetDeletedList.Count - 1     'Don't use FOR ...NEXT since the size of the list changes inside the loop
            ' A deleted line that is not new stays in the list and makes the result False.
            If _cRiskDetDeletedList(idx).isNew Then
                Dim checkitem As cRiskDet = _cRiskDetDeletedList(idx)
                _cRiskDetDeletedList.RemoveAt(idx) 'these don't need to be saved to the middle tier
                checkitem.Dispose()
            Else
                idx += 1    'if we remove one then this moves to the next after that item moves down
                isRemoveUnchanged = False
            End If
        End While

        Return isRemoveUnchanged
    End Function

    ''' <summary>
    ''' The copy keeps the same ID. Detail lines are copied through cRiskDet.CloneMe, but the
    ''' deleted list, IsNameSet, StaffPersonHRResolved, UpdatedUserName and the cached modified date
    ''' and user are not copied.
    ''' </summary>
    Public Overridable Function CloneMe() As cRiskHeader

        'create a new object
        Dim cloned As New cRiskHeader

        'first clone the base data
        '   NOTE: Since the base data we are calling is within the business layer it can access the base class fields directly
        cloned.ID = Me._ID
        cloned.HighRiskIn = Me._HighRiskIn
        cloned.Part_ID = Me._Part_ID
        cloned.MoreAssessmentIn = Me._MoreAssessmentIn
        cloned.HRResolvedIn = Me._HRResolvedIn
        cloned.HRResolvedStfpID = Me._HRResolvedStfpID
        cloned.Cert_ID = Me._Cert_ID
        cloned.InsertStfpID = Me._InsertStfpID
        cloned.InsertDt = Me._InsertDt
        cloned.ModifyStfpID = Me._ModifyStfpID
        cloned.ModifyDt = Me._ModifyDt
        cloned.RecordedDt = Me._RecordedDt
        cloned.RecordedDtAsSaved = Me._RecordedDtAsSaved
        cloned.RecordedDtDate = Me._RecordedDtDate
        cloned.HRResolvedDt = Me._HRResolvedDt
        cloned.HRResolvedDtAsSaved = Me._HRResolvedDtAsSaved
        cloned.HRResolvedDtDate = Me._HRResolvedDtDate
        cloned.UpdateDt = Me._UpdateDt
        cloned.UpdateStfpID = Me._UpdateStfpID

        'next clone all dependents
        For Each cRiskDetItem As cRiskDet In _cRiskDetList
            cloned.cRiskDetList.Add(cRiskDetItem.CloneMe())
        Next


        Return cloned
    End Function
#End Region
End Class
