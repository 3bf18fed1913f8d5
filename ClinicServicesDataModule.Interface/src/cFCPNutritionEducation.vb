' Holds one nutrition education entry that ties an FCP_ID to a Part_ID and a ParticipantTypeCd,
' with insert and modify audit fields. The flag constructor fills the keys for a new entry, and
' the parameterless one leaves every field at its default. CloneMe copies all eight fields into a
' fresh instance. CheckIfSaveNeeded and RemoveUnchanged read the base isNew and isChanged flags
' and always return opposite values, so a caller can use either one to split entries to save from
' entries to drop.
Imports System
Imports TALMEBEX.Infrastructure
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<HasSelfValidation(), Serializable()>
Public Class cFCPNutritionEducation
    Inherits Infrastructure.[Interface].BusinessEntities.cWICBusinessObject

#Region " Class Members "
    Private _ID As Guid
    Private _FCP_ID As Guid
    Private _Part_ID As Guid
    Private _ParticipantTypeCd As String
    Private _InsertDt As Date
    Private _InsertStfpID As Guid
    Private _ModifyStfpID As Guid
    Private _ModifyDt As Date


#End Region

    ''' <summary>
    ''' The isNew parameter is separate from the base isNew flag. When it is False nothing is set,
    ''' so ID, FCP_ID and Part_ID stay Guid.Empty and ParticipantTypeCd stays Nothing. The audit
    ''' fields are not set here on either path.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal fcp_id As Guid, ByVal part_id As Guid, ByVal partType As String)
        MyBase.new()

        If isNew Then
            ' A fresh Guid is made only on this path, so each new entry gets its own key while a
            ' loaded or cloned one keeps its stored ID.
            _ID = Guid.NewGuid
            _FCP_ID = fcp_id
            _Part_ID = part_id
            _ParticipantTypeCd = partType
        End If

    End Sub


#Region " Properties "

    Public Sub New()
        MyBase.new()
    End Sub

    Public Overridable Property ID As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property FCP_ID As Guid
        Get
            Return _FCP_ID
        End Get
        Set(ByVal value As Guid)
            _FCP_ID = value
        End Set
    End Property

    Public Overridable Property Part_ID As Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal value As Guid)
            _Part_ID = value
        End Set
    End Property

    Public Overridable Property ParticipantTypeCd As String
        Get
            Return _ParticipantTypeCd
        End Get
        Set(ByVal value As String)
            _ParticipantTypeCd = value
        End Set
    End Property

    Public Overridable Property InsertDt As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As Date)
            _InsertDt = value
        End Set
    End Property

    Public Overridable Property InsertStfpID As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As Guid)
            _InsertStfpID = value
        End Set
    End Property

    Public Overridable Property ModifyStfpID As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal value As Guid)
            _ModifyStfpID = value
        End Set
    End Property

    Public Overridable Property ModifyDt As Date
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As Date)
            _ModifyDt = value
        End Set
    End Property


#End Region

    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' True when the base marks the object new or changed; OrElse skips isChanged once isNew is
        ' True.
        Return MyBase.isNew OrElse MyBase.isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (MyBase.isNew OrElse MyBase.isChanged)
    End Function

    ''' <summary>
    ''' Builds the copy through the parameterless constructor, so no new ID is made and the copy's
    ''' base flags come from that constructor rather than from this object. Values go through the
    ''' Overridable setters, so a subclass override runs on the copy.
    ''' </summary>
    Public Overridable Function CloneMe() As cFCPNutritionEducation
        Dim ClonedBusinessObject As New cFCPNutritionEducation()
        ClonedBusinessObject.ID = Me._ID
        ClonedBusinessObject.FCP_ID = Me._FCP_ID
        ClonedBusinessObject.Part_ID = Me._Part_ID
        ClonedBusinessObject.ParticipantTypeCd = Me._ParticipantTypeCd
        ClonedBusinessObject.InsertDt = Me._InsertDt
        ClonedBusinessObject.InsertStfpID = Me._InsertStfpID
        ClonedBusinessObject.ModifyStfpID = Me._ModifyStfpID
        ClonedBusinessObject.ModifyDt = Me._ModifyDt

        Return ClonedBusinessObject
    End Function
End Class
