' Holds one grouping record with its own ID, three optional Guid references, an optional byte
' sequence number and insert audit fields, and inherits the isNew and isChanged flags from
' cWICBusinessObject. CheckIfSaveNeeded and RemoveUnchanged read those base flags and always
' return opposite answers, so either one can decide whether the record must be kept for saving.
' CloneMe builds a separate instance carrying the same field values.
Option Infer Off

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports Microsoft.Practices.EnterpriseLibrary.Validation
<Serializable(), HasSelfValidation()> _
Public Class cMFIGrouping
    Inherits cWICBusinessObject

    Private _ID As Guid
    Private _FI_ID As Nullable(Of Guid)
    Private _MRx_ID As Nullable(Of Guid)
    Private _GroupID As Nullable(Of Guid)
    ''' <summary>
    ''' Nullable, so an unset sequence stays distinct from 0; when set it holds a value from 0 to
    ''' 255.
    ''' </summary>
    Private _SequenceNR As Nullable(Of Byte)
    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    Public Sub New()

    End Sub

    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property FI_ID() As Nullable(Of Guid)
        Get
            Return _FI_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _FI_ID = value
        End Set
    End Property

    Public Overridable Property MRx_ID() As Nullable(Of Guid)
        Get
            Return _MRx_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _MRx_ID = value
        End Set
    End Property

    Public Overridable Property GroupID() As Nullable(Of Guid)
        Get
            Return _GroupID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _GroupID = value
        End Set
    End Property

    Public Overridable Property SequenceNR() As Nullable(Of Byte)
        Get
            Return _SequenceNR
        End Get
        Set(ByVal value As Nullable(Of Byte))
            _SequenceNR = value
        End Set
    End Property

    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As Guid)
            _InsertStfpID = value
        End Set
    End Property

    Public Overridable Property InsertDt() As DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As DateTime)
            _InsertDt = value
        End Set
    End Property

    ''' <summary>
    ''' True for a record that is new or modified; both flags come from cWICBusinessObject, and the
    ''' result is always the negation of RemoveUnchanged.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return isNew OrElse isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' The copy is built through the Overridable property setters, so a subclass override runs
    ''' during cloning; state held in cWICBusinessObject is not copied by this method.
    ''' </summary>
    Public Overridable Function CloneMe() As cMFIGrouping

        Return New cMFIGrouping With {.ID = _ID, .FI_ID = _FI_ID, .MRx_ID = _MRx_ID, .GroupID = _GroupID, .SequenceNR = _SequenceNR, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt}

    End Function

End Class
