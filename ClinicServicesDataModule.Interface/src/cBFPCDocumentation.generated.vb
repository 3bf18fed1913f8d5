' Holds one documentation entry as an ID, two Guid keys and insert and modify audit fields, with
' the three functions that cBFPCContact calls on each of its children. CheckIfSaveNeeded and
' RemoveUnchanged look only at the base class's isNew and isChanged flags and return opposite
' values for the same flags, so an entry is either kept for saving or pruned. CloneMe copies the
' seven generated fields into a fresh instance.
Option Explicit On
Option Strict On

Imports System
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities


<Serializable()>  _
Partial Public Class cBFPCDocumentation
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
        
    Public Overridable Property BFPCC_ID() As System.Guid
        Get
            Return _BFPCC_ID
        End Get
        Set
            _BFPCC_ID = value
        End Set
    End Property
    Private _BFPCC_ID As System.Guid
        
    Public Overridable Property BFPCT_ID() As System.Guid
        Get
            Return _BFPCT_ID
        End Get
        Set
            _BFPCT_ID = value
        End Set
    End Property
    Private _BFPCT_ID As System.Guid
        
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
        
    Public Overridable Property ModifyStfpID() As System.Guid
        Get
            Return _ModifyStfpID
        End Get
        Set
            _ModifyStfpID = value
        End Set
    End Property
    Private _ModifyStfpID As System.Guid
        
    Public Overridable Property ModifyDt() As System.DateTime
        Get
            Return _ModifyDt
        End Get
        Set
            _ModifyDt = value
        End Set
    End Property
    Private _ModifyDt As System.DateTime
        
#End Region
#Region "Functions"
    
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' True for a new or changed entry; cBFPCContact stops its child scan at the first True.
        Return (MyBase.isNew _
                    OrElse MyBase.isChanged)
    End Function
    
    Public Overridable Function RemoveUnchanged() As Boolean
        ' True means there is nothing to write, and cBFPCContact then removes and disposes the
        ' entry.
        Return Not ((MyBase.isNew _
                        OrElse MyBase.isChanged))
    End Function
    
    ''' <summary>
    ''' NameOfDoc from cBFPCDocumentation.vb is not copied, so the clone's value is Nothing; fields
    ''' are set through the Overridable setters.
    ''' </summary>
    Public Overridable Function CloneMe() As cBFPCDocumentation
        CloneMe = New cBFPCDocumentation
        CloneMe.ID = Me._ID
        CloneMe.BFPCC_ID = Me._BFPCC_ID
        CloneMe.BFPCT_ID = Me._BFPCT_ID
        CloneMe.InsertStfpID = Me._InsertStfpID
        CloneMe.InsertDt = Me._InsertDt
        CloneMe.ModifyStfpID = Me._ModifyStfpID
        CloneMe.ModifyDt = Me._ModifyDt
    End Function
#End Region
    
End Class
