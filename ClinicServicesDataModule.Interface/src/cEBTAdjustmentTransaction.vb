' Holds one adjustment transaction as a serializable business object: its scalar fields, a list of
' child cEBTAdjustmentFood items and a second list of children taken out of it. CheckIfSaveNeeded,
' RemoveUnchanged and CloneMe each walk the child list and call the child method of the same name,
' so the parent's result depends on the whole tree. The isNew and isChanged flags used by these
' methods are not declared here, and nothing in this class sets them. The property setters only
' store values; they do no validation, conversion or change tracking.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

''' <summary>
''' Because the class is Serializable, all the fields below are serialized with it, including both
''' child lists and the elements they hold.
''' </summary>
<Serializable(), HasSelfValidation()> _
Public Class cEBTAdjustmentTransaction
    Inherits cWICBusinessObject


#Region "Constructors"
    Public Sub New()
    End Sub
#End Region

#Region "Constants"
#End Region

#Region "Data Members and supporting methods"

#Region "Members required for persisting/reading the object"

    Private _ID As Guid
    Private _EBTC_ID As Guid?
    Private _InsertStfpID As Guid
    Private _InsertDt As Date
    Private _TransTypeCd As String
    Private _TransactionDt As DateTimeOffset?
    ''' <summary>
    ''' TransactionDt, TransactionDtAsSaved and TransactionDtDate are kept as three independent
    ''' values, and so are the three SendDt fields; no code here derives one from another, so each
    ''' must be set on its own.
    ''' </summary>
    Private _TransactionDtAsSaved As DateTimeOffset?
    Private _TransactionDtDate As Date?
    Private _SendDt As DateTimeOffset?
    Private _SendDtAsSaved As DateTimeOffset?
    Private _SendDtDate As Date?
    Private _SendFileNm As String
    Private _ReadCardContentsXML As String
    Private _ManAdjReasonCd As String
    Private _ManAdjReason As String
    Private _UniqueNr As Integer
    Private _WorkstationID As String
    Private _InitiatingUserID As String
#End Region

#Region "Child Objects"
    ''' <summary>
    ''' Both lists are created with the object, so the methods below can walk them on a fresh
    ''' instance without checking for Nothing.
    ''' </summary>
    Private _cEBTAdjustmentFoodList As New ClientList(Of cEBTAdjustmentFood)
    ''' <summary>
    ''' Any entry here makes CheckIfSaveNeeded return True, even if everything else is unchanged.
    ''' RemoveUnchanged drops and disposes only the entries flagged isNew.
    ''' </summary>
    Private _cEBTAdjustmentFoodDeletedList As New ClientList(Of cEBTAdjustmentFood)
#End Region

#End Region

#Region "Public Properties"

#Region "Object properties"

    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property

    Public Overridable Property EBTC_ID() As Guid?
        Get
            Return _EBTC_ID
        End Get
        Set(value As Guid?)
            _EBTC_ID = value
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

    Public Overridable Property TransTypeCd() As String
        Get
            Return _TransTypeCd
        End Get
        Set(value As String)
            _TransTypeCd = value
        End Set
    End Property

    Public Overridable Property TransactionDt() As DateTimeOffset?
        Get
            Return _TransactionDt
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _TransactionDt = Value
        End Set
    End Property

    Public Overridable Property TransactionDtAsSaved() As DateTimeOffset?
        Get
            Return _TransactionDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _TransactionDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property TransactionDtDate() As Date?
        Get
            Return _TransactionDtDate
        End Get
        Set(ByVal Value As Date?)
            _TransactionDtDate = Value
        End Set
    End Property


    Public Overridable Property SendDt() As DateTimeOffset?
        Get
            Return _SendDt
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _SendDt = Value
        End Set
    End Property

    Public Overridable Property SendDtAsSaved() As DateTimeOffset?
        Get
            Return _SendDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _SendDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property SendDtDate() As Date?
        Get
            Return _SendDtDate
        End Get
        Set(ByVal Value As Date?)
            _SendDtDate = Value
        End Set
    End Property

    Public Overridable Property SendFileNm() As String
        Get
            Return _SendFileNm
        End Get
        Set(value As String)
            _SendFileNm = value
        End Set
    End Property

    Public Overridable Property ReadCardContentsXML() As String
        Get
            Return _ReadCardContentsXML
        End Get
        Set(value As String)
            _ReadCardContentsXML = value
        End Set
    End Property

    Public Overridable Property ManAdjReasonCd() As String
        Get
            Return _ManAdjReasonCd
        End Get
        Set(ByVal Value As String)
            _ManAdjReasonCd = Value
        End Set
    End Property

    Public Overridable Property UniqueNr() As Integer
        Get
            Return _UniqueNr
        End Get
        Set(value As Integer)
            _UniqueNr = value
        End Set
    End Property

    Public Overridable Property ManAdjReason() As String
        Get
            Return _ManAdjReason
        End Get
        Set(ByVal Value As String)
            _ManAdjReason = Value
        End Set
    End Property

    Public Overridable Property WorkstationID() As String
        Get
            Return _WorkstationID
        End Get
        Set(ByVal Value As String)
            _WorkstationID = Value
        End Set
    End Property

    Public Overridable Property InitiatingUserID() As String
        Get
            Return _InitiatingUserID
        End Get
        Set(ByVal Value As String)
            _InitiatingUserID = Value
        End Set
    End Property

#End Region

#Region "Child Objects"

    ''' <summary>
    ''' The methods below read the backing field, so a list assigned here replaces the one they
    ''' walk.
    ''' </summary>
    Public Overridable Property cEBTAdjustmentFoodList() As ClientList(Of cEBTAdjustmentFood)
        Get
            Return _cEBTAdjustmentFoodList
        End Get
        Set(ByVal value As ClientList(Of cEBTAdjustmentFood))
            _cEBTAdjustmentFoodList = value
        End Set
    End Property

    Public Overridable Property cEBTAdjustmentFoodDeletedList() As ClientList(Of cEBTAdjustmentFood)
        Get
            Return _cEBTAdjustmentFoodDeletedList
        End Get
        Set(ByVal value As ClientList(Of cEBTAdjustmentFood))
            _cEBTAdjustmentFoodDeletedList = value
        End Set
    End Property

#End Region

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns True if this object is new or changed, if any child's own CheckIfSaveNeeded returns
    ''' True, or if the deleted list has entries. For example, an unchanged parent with two
    ''' unchanged children and one deleted entry returns True.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Dim lisDirty As Boolean = isNew OrElse isChanged


        ' The child scan runs only while nothing is dirty yet, and it stops at the first child
        ' that needs saving.
        If Not lisDirty Then
            For Each lcEBTAdjustmentFoodObj As cEBTAdjustmentFood In _cEBTAdjustmentFoodList
                lisDirty = lcEBTAdjustmentFoodObj.CheckIfSaveNeeded()
                If lisDirty Then
                    Exit For
                End If
            Next
        End If

        ' if not dirty then check the delete lists.  Any members mean that we are dirty
        lisDirty = lisDirty OrElse _cEBTAdjustmentFoodDeletedList.Count > 0

        Return lisDirty
    End Function

    ''' <summary>
    ''' Prunes this object's tree in place and returns True only if this object is neither new nor
    ''' changed and both lists end up empty. The parent uses that result to drop a child in the same
    ''' way this loop drops its own children.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Dim lisUnchanged As Boolean = Not (isNew OrElse isChanged)

        Dim llngCctr As Integer

        llngCctr = 0
        ' Count is read again on every pass, so the loop bound stays correct as items are removed.
        Do While llngCctr <= _cEBTAdjustmentFoodList.Count - 1
            ' The counter does not advance after a removal because RemoveAt shifts the next item
            ' into the same index. For example, with [A unchanged, B changed, C unchanged], A is
            ' removed at 0, B moves to 0 and is kept, the counter becomes 1, and C is removed
            ' there, leaving [B] and a result of False.
            If _cEBTAdjustmentFoodList.Item(llngCctr).RemoveUnchanged() Then
                Dim lcEBTAdjustmentFoodObj As cEBTAdjustmentFood = _cEBTAdjustmentFoodList.Item(llngCctr)
                _cEBTAdjustmentFoodList.RemoveAt(llngCctr)
                ' The removed child is disposed right away, so no other reference to it should be
                ' used after this call.
                lcEBTAdjustmentFoodObj.Dispose()
            Else
                llngCctr += 1
                lisUnchanged = False
            End If
        Loop

        llngCctr = 0
        Do While llngCctr <= _cEBTAdjustmentFoodDeletedList.Count - 1
            ' Deleted entries flagged isNew are removed and disposed. Any other entry stays in the
            ' list, so the result becomes False.
            If _cEBTAdjustmentFoodDeletedList.Item(llngCctr).isNew Then
                Dim lcEBTAdjustmentFoodObj As cEBTAdjustmentFood = _cEBTAdjustmentFoodDeletedList.Item(llngCctr)
                _cEBTAdjustmentFoodDeletedList.RemoveAt(llngCctr)
                lcEBTAdjustmentFoodObj.Dispose()
            Else
                llngCctr += 1
                lisUnchanged = False
            End If
        Loop

        Return lisUnchanged

    End Function

    ''' <summary>
    ''' Builds a new instance with every scalar field copied, including ID, so the copy has the same
    ''' identity as the original. The isNew and isChanged flags are not copied, and the deleted list
    ''' is not copied either, so the clone starts with an empty one.
    ''' </summary>
    Public Overridable Function CloneMe() As cEBTAdjustmentTransaction

        Dim lcEBTAdjustmentTransactionObj As New cEBTAdjustmentTransaction

        lcEBTAdjustmentTransactionObj.ID = _ID
        lcEBTAdjustmentTransactionObj.EBTC_ID = _EBTC_ID
        lcEBTAdjustmentTransactionObj.InsertStfpID = _InsertStfpID
        lcEBTAdjustmentTransactionObj.InsertDt = _InsertDt
        lcEBTAdjustmentTransactionObj.TransTypeCd = _TransTypeCd
        lcEBTAdjustmentTransactionObj.TransactionDt = _TransactionDt
        lcEBTAdjustmentTransactionObj.TransactionDtAsSaved = _TransactionDtAsSaved
        lcEBTAdjustmentTransactionObj.TransactionDtDate = _TransactionDtDate
        lcEBTAdjustmentTransactionObj.SendDt = _SendDt
        lcEBTAdjustmentTransactionObj.SendDtAsSaved = _SendDtAsSaved
        lcEBTAdjustmentTransactionObj.SendDtDate = _SendDtDate
        lcEBTAdjustmentTransactionObj.SendFileNm = _SendFileNm
        lcEBTAdjustmentTransactionObj.ReadCardContentsXML = _ReadCardContentsXML
        lcEBTAdjustmentTransactionObj.ManAdjReasonCd = _ManAdjReasonCd
        lcEBTAdjustmentTransactionObj.ManAdjReason = _ManAdjReason
        lcEBTAdjustmentTransactionObj.UniqueNr = _UniqueNr
        lcEBTAdjustmentTransactionObj.WorkstationID = _WorkstationID
        lcEBTAdjustmentTransactionObj.InitiatingUserID = _InitiatingUserID

        ' Each child is added as that child's own CloneMe result rather than as a shared
        ' reference, so adding or removing items in the clone's list does not change this object's
        ' list.
        For Each lcEBTAdjustmentFoodObj As cEBTAdjustmentFood In _cEBTAdjustmentFoodList
            lcEBTAdjustmentTransactionObj.cEBTAdjustmentFoodList.Add(lcEBTAdjustmentFoodObj.CloneMe)
        Next

        Return lcEBTAdjustmentTransactionObj

    End Function

#End Region



End Class
