' Holds one peer group price record as a serializable business object. It carries Guids for the
' record itself, its FI and its peer group, two optional amounts, and insert and modify audit
' stamps. Values are read and written through the property setters. CloneMe produces a
' field-for-field copy. Save checks use the isNew and isChanged flags inherited from the base
' class.
Option Strict On
Imports System
Imports System.ComponentModel
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

''' <Description>
''' The PeerGroupPrice business object represents system defined prices for Fi's.
''' </Description>
<Serializable()>
<HasSelfValidation()>
Public Class cFIPeerGroupPrice
    Inherits TALMEBEX.Infrastructure.[Interface].BusinessEntities.cWICBusinessObject

    ''' <summary>
    ''' This is Peer Group Price Constructor
    ''' </summary>
    Public Sub New()

    End Sub

#Region " Relationships "
#Region " C_1_1 Relationships "
#End Region

#End Region

#Region " Properties "
    Private _ID As Global.System.Guid
    Public Overridable Property ID() As Global.System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Global.System.Guid)
            _ID = Value
        End Set
    End Property
    Private _FI_ID As Global.System.Guid
    Public Overridable Property FI_ID() As Global.System.Guid
        Get
            Return _FI_ID
        End Get
        Set(ByVal Value As Global.System.Guid)
            _FI_ID = Value
        End Set
    End Property
    Private _PG_ID As Global.System.Guid
    Public Overridable Property PG_ID() As Global.System.Guid
        Get
            Return _PG_ID
        End Get
        Set(ByVal Value As Global.System.Guid)
            _PG_ID = Value
        End Set
    End Property
    ''' <summary>
    ''' Nullable, so a missing not-to-exceed amount is Nothing rather than 0; callers must check
    ''' HasValue before reading .Value.
    ''' </summary>
    Private _NotToExceedAmt As Nullable(Of Global.System.Decimal)
    Public Overridable Property NotToExceedAmt() As Nullable(Of Global.System.Decimal)
        Get
            Return _NotToExceedAmt
        End Get
        Set(ByVal Value As Nullable(Of Global.System.Decimal))
            _NotToExceedAmt = Value
        End Set
    End Property
    ''' <summary>
    ''' Likewise Nothing when no average is set, which is distinct from a real average of 0.
    ''' </summary>
    Private _AvgPriceAmt As Nullable(Of Global.System.Decimal)
    Public Overridable Property AvgPriceAmt() As Nullable(Of Global.System.Decimal)
        Get
            Return _AvgPriceAmt
        End Get
        Set(ByVal Value As Nullable(Of Global.System.Decimal))
            _AvgPriceAmt = Value
        End Set
    End Property
    Private _InsertStfpID As Global.System.Guid
    Public Overridable Property InsertStfpID() As Global.System.Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As Global.System.Guid)
            _InsertStfpID = Value
        End Set
    End Property
    ''' <summary>
    ''' Plain DateTime stored exactly as set; no time zone conversion happens in this class.
    ''' </summary>
    Private _InsertDt As Global.System.DateTime
    Public Overridable Property InsertDt() As Global.System.DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As Global.System.DateTime)
            _InsertDt = Value
        End Set
    End Property
    Private _ModifyStfpID As Global.System.Guid
    Public Overridable Property ModifyStfpID() As Global.System.Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal Value As Global.System.Guid)
            _ModifyStfpID = Value
        End Set
    End Property
    Private _ModifyDt As Global.System.DateTime
    Public Overridable Property ModifyDt() As Global.System.DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal Value As Global.System.DateTime)
            _ModifyDt = Value
        End Set
    End Property
#End Region

#Region " Functions "

#Region " Override Methods "


#End Region

    ''' <summary>
    ''' True when the inherited isNew or isChanged flag is set.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Exact negation of CheckIfSaveNeeded, so exactly one of the two is True for any flag state.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Copies all nine fields into a new instance, so the clone and the original share one ID. The
    ''' Nullable amounts are copied as values, including Nothing, and base-class state comes from
    ''' the new instance's constructor.
    ''' </summary>
    Public Overridable Function CloneMe() As cFIPeerGroupPrice
        Dim obj As cFIPeerGroupPrice = New cFIPeerGroupPrice()


        With obj
            .ID = _ID
            .FI_ID = _FI_ID
            .PG_ID = _PG_ID
            .NotToExceedAmt = _NotToExceedAmt
            .AvgPriceAmt = _AvgPriceAmt
            .InsertStfpID = _InsertStfpID
            .InsertDt = _InsertDt
            .ModifyStfpID = _ModifyStfpID
            .ModifyDt = _ModifyDt
        End With
        Return obj
    End Function

#End Region

#Region " Validation Methods "


#End Region

End Class
