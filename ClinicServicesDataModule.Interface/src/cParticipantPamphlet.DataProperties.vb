' Holds the five stored fields of a participant pamphlet record as plain get/set properties over
' backing fields, and no setter checks its value. The isnew constructor, CheckIfSaveNeeded,
' RemoveUnchanged and CloneMe of the same partial class fill and copy these fields.
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities


Partial Public Class cParticipantPamphlet
    Inherits TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject

#Region "Private Variables"

    ''' <summary>
    ''' Primary key. Only the isnew constructor generates one.
    ''' </summary>
    Private _ID As System.Guid
    Private _CNE_ID As System.Guid
    Private _NEP_ID As System.Guid
    Private _InsertStfpID As System.Guid
    Private _InsertDt As Date

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Leaves every Guid as Guid.Empty and InsertDt at Date's minimum. CloneMe builds its copy from
    ''' here and then sets each field.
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

    Public Overridable Property CNE_ID() As System.Guid
        Get
            Return _CNE_ID
        End Get
        Set(ByVal Value As System.Guid)
            _CNE_ID = Value
        End Set
    End Property

    Public Overridable Property NEP_ID() As System.Guid
        Get
            Return _NEP_ID
        End Get
        Set(ByVal Value As System.Guid)
            _NEP_ID = Value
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
