' Holds one participant's benefit restriction record as a serializable business object built on
' cWICBusinessObject: a no-food flag, a free-text comment and insert/modify audit stamps. The
' two-argument constructor fills in a fresh ID, the participant and UTC times for a new record.
' The parameterless one leaves every field at its default for CloneMe to fill. CheckIfSaveNeeded
' and RemoveUnchanged both read the inherited isNew and isChanged flags and always give opposite
' answers.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.ClinicServicesDataModule.[Interface].BusinessEntities
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

<Serializable(), HasSelfValidation()>
Public Class cParticipantBenefitRestriction
    Inherits cWICBusinessObject

#Region "Constructor"
    ''' <summary>
    ''' The isNew parameter shadows the inherited isNew member here. Only when it is True are ID,
    ''' participant and timestamps set; with False every field stays at its default (Guid.Empty,
    ''' Date.MinValue), so the caller must assign them.
    ''' </summary>
    Public Sub New(ByVal participantId As Guid, ByVal isNew As Boolean)
        If isNew = True Then
            _ID = Guid.NewGuid
            _Part_ID = participantId
            ' InsertDt and ModifyDt come from two separate UtcNow reads, so they can differ by a
            ' few ticks.
            _InsertDt = System.DateTime.UtcNow
            _ModifyDt = System.DateTime.UtcNow


        End If
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Leaves all fields at their defaults; CloneMe builds on it before copying values in.
    ''' </summary>
    Public Sub New()

    End Sub

    Private _ID As System.Guid
    Public Overridable Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As System.Guid)
            _ID = value
        End Set
    End Property

    Private _Part_ID As System.Guid
    Public Overridable Property Part_ID() As System.Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal value As System.Guid)
            _Part_ID = value
        End Set
    End Property

    Private _NoFoodIn As Boolean
    Public Overridable Property NoFoodIn() As Boolean
        Get
            Return _NoFoodIn
        End Get
        Set(ByVal value As Boolean)
            _NoFoodIn = value
        End Set
    End Property

    Private _Comment As String
    Public Overridable Property Comment() As String
        Get
            Return _Comment
        End Get
        Set(ByVal value As String)
            _Comment = value
        End Set
    End Property

    Private _InsertStfpID As System.Guid
    Public Overridable Property InsertStfpID() As System.Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As System.Guid)
            _InsertStfpID = value
        End Set
    End Property

    Private _InsertDt As System.DateTime
    Public Overridable Property InsertDt() As System.DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As System.DateTime)
            _InsertDt = value
        End Set
    End Property

    Private _ModifyStfpID As System.Guid
    Public Overridable Property ModifyStfpID() As System.Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal value As System.Guid)
            _ModifyStfpID = value
        End Set
    End Property

    Private _ModifyDt As System.DateTime
    Public Overridable Property ModifyDt() As System.DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As System.DateTime)
            _ModifyDt = value
        End Set
    End Property


#End Region

#Region "Methods"
    ''' <summary>
    ''' True when either inherited flag is set; this record has no child collections to consult.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        Return isNew OrElse isChanged

    End Function

    Public Overridable Function RemoveUnchanged() As Boolean

        ' Exact negation of CheckIfSaveNeeded, so True means nothing here needs saving.
        Return Not (isNew OrElse isChanged)

    End Function


    ''' <summary>
    ''' Sets only the eight properties below on an instance from the parameterless constructor; any
    ''' inherited state on the copy is whatever that constructor leaves.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantBenefitRestriction

        Dim Obj As New cParticipantBenefitRestriction()

        With Obj
            .ID = _ID
            .Part_ID = _Part_ID
            .NoFoodIn = _NoFoodIn
            .Comment = _Comment
            .InsertStfpID = _InsertStfpID
            .InsertDt = _InsertDt
            .ModifyStfpID = _ModifyStfpID
            .ModifyDt = _ModifyDt

        End With

        Return Obj

    End Function

#End Region

End Class
