' Groups food instrument issuance for one issuance period and month, holding the FIParticipant
' entries and FIFoodPkg packages that belong to it. Both lists are created with the object and
' exposed read-only, so callers add to them rather than replace them, and neither property returns
' Nothing.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace Custom
Public Class FIIssuance

#Region "Constructors and Properties"
    Private _issuancePeriod As String
    ''' <summary>
    ''' Held as Long here, while the EBT counterpart keeps its month as Integer.
    ''' </summary>
    Private _issuanceMonth As Long
    Private _participants As New ClientList(Of FIParticipant)
    Private _packages As New ClientList(Of FIFoodPkg)

    Public Sub New(ByVal issuancePeriod As String, ByVal issuanceMonth As Long)
        _issuancePeriod = issuancePeriod
        _issuanceMonth = issuanceMonth
    End Sub

    Public Property IssuancePeriod() As String
        Get
            Return _issuancePeriod
        End Get
        Set(ByVal Value As String)
            _issuancePeriod = Value
        End Set
    End Property
    Public Property IssuanceMonth() As Long
        Get
            Return _issuanceMonth
        End Get
        Set(ByVal Value As Long)
            _issuanceMonth = Value
        End Set
    End Property
    Public ReadOnly Property Participants() As ClientList(Of FIParticipant)
        Get
            Return _participants
        End Get
    End Property
    Public ReadOnly Property Packages() As ClientList(Of FIFoodPkg)
        Get
            Return _packages
        End Get
    End Property
#End Region

End Class
End Namespace
