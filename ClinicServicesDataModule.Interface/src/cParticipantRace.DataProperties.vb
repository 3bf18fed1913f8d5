' Holds the five stored fields of a participant race record as plain get/set properties over
' backing fields, and no setter checks its value. The isnew constructor, CheckIfSaveNeeded,
' RemoveUnchanged and CloneMe of the same partial class fill and copy these fields.
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities


Partial Public Class cParticipantRace
    Inherits TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject

#Region "Private Variables"

    Private _ID As System.Guid
    Private _Part_ID As System.Guid
    ''' <summary>
    ''' Free text. No shown code checks or requires it.
    ''' </summary>
    Private _RaceCd As String
    Private _InsertStfpID As System.Guid
    Private _InsertDt As Date

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Leaves both keys as Guid.Empty and RaceCd as Nothing. CloneMe builds its copy from here.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub

#End Region

#Region "Public Properties"

    Public Overridable Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As System.Guid)
            _ID = Value
        End Set
    End Property

    Public Overridable Property Part_ID() As System.Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal Value As System.Guid)
            _Part_ID = Value
        End Set
    End Property

    Public Overridable Property RaceCd() As String
        Get
            Return _RaceCd
        End Get
        Set(ByVal Value As String)
            _RaceCd = Value
        End Set
    End Property

    Public Overridable Property InsertStfpID() As System.Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As System.Guid)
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

#End Region

End Class
