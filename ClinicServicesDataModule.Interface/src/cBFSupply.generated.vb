' Holds one supply row with an ID, a BP_ID key, an optional NSIT_ID key and insert audit fields,
' with no modify fields. CheckIfSaveNeeded and RemoveUnchanged report only from the base class's
' isNew and isChanged flags, and CloneMe copies the five generated fields into a fresh instance.
Option Explicit On
Option Strict On

Imports System
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities


<Serializable()>  _
Partial Public Class cBFSupply
    Inherits TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject
    
#Region "Constructor"
    Public Sub New()
        MyBase.New
        
        
    End Sub
#End Region
#Region "Properties"
    
    Public Overridable Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set
            _ID = value
        End Set
    End Property
    Private _ID As System.Guid
        
    Public Overridable Property BP_ID() As System.Guid
        Get
            Return _BP_ID
        End Get
        Set
            _BP_ID = value
        End Set
    End Property
    Private _BP_ID As System.Guid
        
    ''' <summary>
    ''' Nullable, so the item can be left unset; Validate in cBFSupply.vb reports Item both when
    ''' this is Nothing and when it holds Guid.Empty.
    ''' </summary>
    Public Overridable Property NSIT_ID() As System.Nullable(Of System.Guid)
        Get
            Return _NSIT_ID
        End Get
        Set
            _NSIT_ID = value
        End Set
    End Property
    Private _NSIT_ID As System.Nullable(Of System.Guid)
        
    Public Overridable Property InsertStfpID() As System.Guid
        Get
            Return _InsertStfpID
        End Get
        Set
            _InsertStfpID = value
        End Set
    End Property
    Private _InsertStfpID As System.Guid
        
    Public Overridable Property InsertDt() As System.DateTime
        Get
            Return _InsertDt
        End Get
        Set
            _InsertDt = value
        End Set
    End Property
    Private _InsertDt As System.DateTime
        
#End Region
#Region "Functions"
    
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return (MyBase.isNew _
                    OrElse MyBase.isChanged)
    End Function
    
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not ((MyBase.isNew _
                        OrElse MyBase.isChanged))
    End Function
    
    ''' <summary>
    ''' CategoryId from cBFSupply.vb is not copied, so the clone's stays Guid.Empty and fails the
    ''' Category check in Validate until it is set.
    ''' </summary>
    Public Overridable Function CloneMe() As cBFSupply
        CloneMe = New cBFSupply
        CloneMe.ID = Me._ID
        CloneMe.BP_ID = Me._BP_ID
        CloneMe.NSIT_ID = Me._NSIT_ID
        CloneMe.InsertStfpID = Me._InsertStfpID
        CloneMe.InsertDt = Me._InsertDt
    End Function
#End Region
    
End Class
