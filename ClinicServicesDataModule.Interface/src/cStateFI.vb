Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

''' <summary>
''' State food instrument with a reporting number. It owns its cSFIContents lines plus a separate
''' list of deleted lines.
''' </summary>
<Serializable(), Global.Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
Public Class cStateFI
    Inherits cWICBusinessObject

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
    Private _ReportingFINr As Integer

    'Primary Key 
    Private _InsertStfpID As Guid

    'Not Primary Key 
    Private _InsertDt As Date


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
    Public Overridable Property ReportingFINr() As Integer
        Get
            Return _ReportingFINr
        End Get
        Set(ByVal Value As Integer)
            _ReportingFINr = Value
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


#End Region
#Region " Related Properties"
    ''' <summary>
    ''' Both lists exist from construction, so the loops below see an empty list rather than Nothing
    ''' unless a setter assigns Nothing.
    ''' </summary>
    Private _cSFIContentsList As New ClientList(Of cSFIContents)
    Private _cSFIContentsDeletedList As New ClientList(Of cSFIContents)
#End Region
#Region " Related Property Accessors"
    Public Overridable Property cSFIContentsList() As ClientList(Of cSFIContents)
        Get
            Return _cSFIContentsList
        End Get
        Set(ByVal Value As ClientList(Of cSFIContents))
            _cSFIContentsList = Value
        End Set
    End Property
    Public Overridable Property cSFIContentsDeletedList() As ClientList(Of cSFIContents)
        Get
            Return _cSFIContentsDeletedList
        End Get
        Set(ByVal Value As ClientList(Of cSFIContents))
            _cSFIContentsDeletedList = Value
        End Set
    End Property
#End Region
#Region "Custom Methods"

    ''' <summary>
    ''' True when the instrument is new or changed, when any content line needs saving, or when the
    ''' deleted list has any entry.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        'beginning with self
        Dim isSaveNeeded As Boolean = Me.isNew OrElse Me.isChanged

        'iterate through all dependents
        If Not isSaveNeeded Then
            ' Stops at the first content line that needs saving. Lines after it are not checked.
            For Each dependent As cSFIContents In _cSFIContentsList
                isSaveNeeded = dependent.CheckIfSaveNeeded()
                If isSaveNeeded Then Exit For  'no sense in checking any more if we find one that needs saving
            Next
        End If

        'or deleted dependents
        isSaveNeeded = isSaveNeeded OrElse _cSFIContentsDeletedList.Count > 0
        Return isSaveNeeded
    End Function

    ''' <summary>
    ''' Removes and disposes unchanged content lines and new deleted lines. Returns True only when
    ''' the instrument is unchanged and both lists end up empty. Example: an unchanged instrument
    ''' with two unchanged lines and nothing deleted removes both and returns True.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        'beginning with self
        Dim isRemoveUnchanged As Boolean = Not (Me.isNew OrElse Me.isChanged)

        'iterate through all dependents
        Dim idx As Integer = 0       'Can't use FOR EACH with a removal from the collection (Error 76)

        ' The index advances only when a line is kept, because a removal shifts the next line into
        ' the current position.
        While idx <= _cSFIContentsList.Count - 1     'Don't use FOR ...NEXT since the size of the list changes inside the loop
            If _cSFIContentsList(idx).RemoveUnchanged() Then
                Dim checkitem As cSFIContents = _cSFIContentsList(idx)
                _cSFIContentsList.RemoveAt(idx)
                checkitem.Dispose()
            Else
                idx += 1    'if we remove one then this moves to the next after that item moves down
                isRemoveUnchanged = False
            End If
        End While

        'and deleted dependents - these need to be saved
        '  As do their children
        idx = 0
        While idx <= _cSFIContentsDeletedList.Count - 1     'Don't use FOR ...NEXT since the size of the list changes inside the loop
            ' A deleted line that is not new stays in the list and makes the result False.
            If _cSFIContentsDeletedList(idx).isNew Then
                Dim checkitem As cSFIContents = _cSFIContentsDeletedList(idx)
                _cSFIContentsDeletedList.RemoveAt(idx) 'these don't need to be saved to the middle tier
                checkitem.Dispose()
            Else
                idx += 1    'if we remove one then this moves to the next after that item moves down
                isRemoveUnchanged = False
            End If
        End While

        Return isRemoveUnchanged
    End Function

    ''' <summary>
    ''' The copy keeps the same ID. Content lines are copied through cSFIContents.CloneMe, but the
    ''' deleted list is not copied.
    ''' </summary>
    Public Overridable Function CloneMe() As cStateFI

        'create a new object
        Dim cloned As New cStateFI

        'first clone the base data
        '   NOTE: Since the base data we are calling is within the business layer it can access the base class fields directly
        cloned.ID = Me._ID
        cloned.ReportingFINr = Me._ReportingFINr
        cloned.InsertStfpID = Me._InsertStfpID
        cloned.InsertDt = Me._InsertDt

        'next clone all dependents
        For Each cSFIContentsItem As cSFIContents In _cSFIContentsList
            cloned.cSFIContentsList.Add(cSFIContentsItem.CloneMe())
        Next


        Return cloned
    End Function
#End Region
End Class
