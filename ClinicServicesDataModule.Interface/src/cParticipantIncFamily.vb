' Holds one link between a participant (Part_ID) and an IncF_ID record, plus who inserted and last
' modified it and when. CheckIfSaveNeeded and RemoveUnchanged both read only the base class isNew
' and isChanged flags, and CloneMe builds a field-for-field copy.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable()> _
<HasSelfValidation()> _
Public Class cParticipantIncFamily
    Inherits cWICBusinessObject

    Private _ID As Guid
    Private _Part_ID As Guid
    Private _IncF_ID As Guid
    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    Private _ModifyStfpID As Guid
    Private _ModifyDt As DateTime

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each setter only stores its field and none sets isChanged, so assigning a value here does
    ''' not by itself make CheckIfSaveNeeded return True.
    ''' </summary>
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property Part_ID() As Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal value As Guid)
            _Part_ID = value
        End Set
    End Property

    Public Overridable Property IncF_ID() As Guid
        Get
            Return _IncF_ID
        End Get
        Set(ByVal value As Guid)
            _IncF_ID = value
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

    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal value As Guid)
            _ModifyStfpID = value
        End Set
    End Property

    Public Overridable Property ModifyDt() As DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As DateTime)
            _ModifyDt = value
        End Set
    End Property

    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return MyBase.isNew OrElse MyBase.isChanged
    End Function

    ''' <summary>
    ''' Exact negation of CheckIfSaveNeeded: with isNew False and isChanged False it returns True,
    ''' and any new or changed record returns False.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (MyBase.isNew OrElse MyBase.isChanged)
    End Function

    ''' <summary>
    ''' Copies all seven stored fields, including the audit IDs and dates. Guid and DateTime are
    ''' value types, so the copy shares no field state with the original.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantIncFamily
        Return New cParticipantIncFamily() With {.ID = _ID, .Part_ID = _Part_ID, .IncF_ID = _IncF_ID, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt, .ModifyStfpID = _ModifyStfpID, .ModifyDt = _ModifyDt}
    End Function

End Class
