' Records a container assignment for a prescription as a serializable business object on
' cWICBusinessObject. It holds the two foreign keys, an optional medical document, an odd/even
' code, a direct-ship flag, a container duplication number and audit stamps. The two-argument
' constructor always assigns a new ID and both keys, with no new-record check. The parameterless
' one leaves everything at defaults for CloneMe. Save checks depend only on the inherited isNew
' and isChanged flags.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.ClinicServicesDataModule.[Interface].BusinessEntities
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

<Serializable(), HasSelfValidation()>
Public Class cParticipantRXProdContainer
    Inherits cWICBusinessObject

#Region "Constructor"
    ''' <summary>
    ''' Runs unconditionally, so every call yields a distinct ID; InsertDt and ModifyDt are not set
    ''' here and stay at Date.MinValue until assigned.
    ''' </summary>
    Public Sub New(ByVal prxid As Guid, ByVal pconid As Guid)
        _ID = Guid.NewGuid
        _PRx_ID = prxid
        _PCon_ID = pconid
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Separate from ContainerDuplicationNr below; nothing in this class moves a value between
    ''' them, and CloneMe does not copy this one, so a clone starts with Nothing here.
    ''' </summary>
    Private _oldContainerDuplicationNr As System.Nullable(Of Long)
    Public Overridable Property OldContainerDuplicationNr() As System.Nullable(Of Long)
        Get
            Return _oldContainerDuplicationNr
        End Get
        Set(ByVal value As System.Nullable(Of Long))
            _oldContainerDuplicationNr = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves all fields at defaults, including Nothing for every nullable field.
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

    Private _PRx_ID As System.Guid
    Public Overridable Property PRx_ID() As System.Guid
        Get
            Return _PRx_ID
        End Get
        Set(ByVal value As System.Guid)
            _PRx_ID = value
        End Set
    End Property

    Private _PCon_ID As System.Guid
    Public Overridable Property PCon_ID() As System.Guid
        Get
            Return _PCon_ID
        End Get
        Set(ByVal value As System.Guid)
            _PCon_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable, so an assignment can exist without a medical document; CloneMe passes Nothing
    ''' through.
    ''' </summary>
    Private _MedDoc_ID As System.Nullable(Of System.Guid)
    Public Overridable Property MedDoc_ID() As System.Nullable(Of System.Guid)
        Get
            Return _MedDoc_ID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
            _MedDoc_ID = value
        End Set
    End Property

    Private _OddEvenCd As String
    Public Overridable Property OddEvenCd() As String
        Get
            Return _OddEvenCd
        End Get
        Set(ByVal value As String)
            _OddEvenCd = value
        End Set
    End Property

    ''' <summary>
    ''' Three states: True, False or Nothing when not recorded; code reading it must handle Nothing
    ''' before using the Boolean.
    ''' </summary>
    Private _DirectShipIn As System.Nullable(Of Boolean)
    Public Overridable Property DirectShipIn() As System.Nullable(Of Boolean)
        Get
            Return _DirectShipIn
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            _DirectShipIn = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable Long; Nothing means no duplication number has been set.
    ''' </summary>
    Private _ContainerDuplicationNr As System.Nullable(Of Long)
    Public Overridable Property ContainerDuplicationNr() As System.Nullable(Of Long)
        Get
            Return _ContainerDuplicationNr
        End Get
        Set(ByVal value As System.Nullable(Of Long))
            _ContainerDuplicationNr = value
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
    ''' True when either inherited flag is set.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        Return isNew OrElse isChanged

    End Function

    ''' <summary>
    ''' Negation of CheckIfSaveNeeded: True means nothing here needs saving.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        Return Not (isNew OrElse isChanged)

    End Function

    ''' <summary>
    ''' Copies every persisted field listed below onto an instance from the parameterless
    ''' constructor; OldContainerDuplicationNr is the one property left at Nothing.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantRXProdContainer

        Dim Obj As New cParticipantRXProdContainer()

        With Obj
            .ID = _ID
            .PRx_ID = _PRx_ID
            .PCon_ID = _PCon_ID
            .MedDoc_ID = _MedDoc_ID
            .OddEvenCd = _OddEvenCd
            .DirectShipIn = _DirectShipIn
            .ContainerDuplicationNr = _ContainerDuplicationNr
            .InsertStfpID = _InsertStfpID
            .InsertDt = _InsertDt
            .ModifyStfpID = _ModifyStfpID
            .ModifyDt = _ModifyDt

        End With

        Return Obj

    End Function

#End Region

End Class
