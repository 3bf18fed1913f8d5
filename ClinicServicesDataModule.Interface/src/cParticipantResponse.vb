' Links a participant survey (PSur_ID) to one chosen answer (Ans_ID), with insert audit fields.
' cParticipantSurvey keeps these in its response and deleted lists and calls CheckIfSaveNeeded,
' RemoveUnchanged and CloneMe on each.
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
<HasSelfValidation(), Serializable()> _
Public Class cParticipantResponse
    Inherits cWICBusinessObject

    Private _ID As Guid

    Private _PSur_ID As Guid

    Private _Ans_ID As Guid

    Private _InsertStfpID As Guid

    Private _InsertDt As DateTime

    ''' <summary>
    ''' Leaves every Guid empty and InsertDt at its default; CloneMe builds its copy from here.
    ''' </summary>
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

    Public Overridable Property PSur_ID() As Guid
        Get
            Return _PSur_ID
        End Get
        Set(ByVal value As Guid)
            _PSur_ID = value
        End Set
    End Property

    Public Overridable Property Ans_ID() As Guid
        Get
            Return _Ans_ID
        End Get
        Set(ByVal value As Guid)
            _Ans_ID = value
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

    Public Overridable Function CheckIfSaveNeeded() As [Boolean]
        Return isNew OrElse isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As [Boolean]
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Copies all five fields; the inherited isNew and isChanged flags are not set by this method.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantResponse
        Dim newObj As New cParticipantResponse()
        newObj.ID = _ID
        newObj.PSur_ID = _PSur_ID
        newObj.Ans_ID = _Ans_ID
        newObj.InsertStfpID = _InsertStfpID
        newObj.InsertDt = _InsertDt

        Return newObj
    End Function

    ''' <summary>
    ''' Nothing is assigned when isNew is False. When it is True, the record gets a fresh ID, its
    ''' survey and answer links and a UTC insert time. InsertStfpID receives a newly generated Guid
    ''' rather than an argument.
    ''' </summary>
    Public Sub New(isNew As [Boolean], partsurid As Guid, answerid As Guid)
        If isNew Then
            _ID = System.Guid.NewGuid()
            _PSur_ID = partsurid
            _Ans_ID = answerid
            _InsertDt = DateTime.UtcNow
            _InsertStfpID = System.Guid.NewGuid()
        End If
    End Sub
End Class
