' Wraps a cParticipant for food instrument issuance, copying the fields needed for display and
' keeping the source object in TheParticipant. The Issuances and Packages lists start empty and
' are read-only properties, so they are filled by adding items. No property has a setter, so the
' copied values change only by constructing a new instance.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace Custom
Public Class FIParticipant

#Region "Constructors and Properties"
    Private _ID As Guid
    Private _familyMember As cFamilyMember
    Private _name As String
    Private _BirthDt As DateTime?
    Private _FIIssuanceCd As String
    Private _WICStatusDesc As String
    Private _issuances As New ClientList(Of FIIssuance)
    Private _packages As New ClientList(Of FIFoodPkg)
    Private _theParticipant As cParticipant

    Public ReadOnly Property ID() As Guid
        Get
            Return _ID
        End Get
    End Property
    Public ReadOnly Property FamilyMember() As cFamilyMember
        Get
            Return _familyMember
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property BirthDt() As DateTime?
        Get
            Return _BirthDt
        End Get
    End Property
    Public ReadOnly Property FIIssuanceCd() As String
        Get
            Return _FIIssuanceCd
        End Get
    End Property
    Public ReadOnly Property CurrentWicStatusDesc() As String
        Get
            Return _WICStatusDesc
        End Get
    End Property
    Public ReadOnly Property Issuances() As ClientList(Of FIIssuance)
        Get
            Return _issuances
        End Get
    End Property
    Public ReadOnly Property Packages() As ClientList(Of FIFoodPkg)
        Get
            Return _packages
        End Get
    End Property

    Public ReadOnly Property TheParticipant() As cParticipant
        Get
            Return _theParticipant
        End Get
    End Property

    ''' <summary>
    ''' Leaves every field at its default: Name and TheParticipant are Nothing and ID is Guid.Empty.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reads the source once, so later edits to the participant's name, birth date, codes or status
    ''' are not seen here. TheParticipant and FamilyMember still refer to the same objects as the
    ''' source. participant must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal participant As cParticipant)
        _familyMember = participant.FamilyMember
        _BirthDt = participant.BirthDtDate
        _name = participant.FullNameFirstNameFirst
        _FIIssuanceCd = participant.FIIssuanceCd
        _ID = participant.ID
        _WICStatusDesc = participant.CurrentWicStatusDescription
        _theParticipant = participant
    End Sub

#End Region

End Class
End Namespace
