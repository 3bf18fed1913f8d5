' Adds construction and change-tracking helpers to the pamphlet record. It has no child lists, so
' both save checks depend only on the base isNew and isChanged flags.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

<Serializable(), HasSelfValidation()> _
Partial Public Class cParticipantPamphlet
    Inherits cWICBusinessObject

    Public Sub New(ByVal isnew As Boolean, ByVal CNE_ID As Guid, ByVal NEP_ID As Guid)
        MyBase.new()
        ' When isnew is False, both passed keys are ignored and every field keeps its default.
        If isnew Then
            Me._ID = System.Guid.NewGuid
            Me._NEP_ID = NEP_ID
            Me._CNE_ID = CNE_ID
            Me._InsertStfpID = Guid.NewGuid
            ' InsertDt is stamped in UTC.
            Me._InsertDt = Date.UtcNow
        End If
    End Sub

#Region "Public Properties"

    Public Overridable Function CheckIfSaveNeeded() As Boolean
        CheckIfSaveNeeded = Me.isNew OrElse Me.isChanged
    End Function

    ''' <summary>
    ''' Always returns the negation of CheckIfSaveNeeded, so exactly one of the two is True.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        RemoveUnchanged = Not (Me.isNew OrElse Me.isChanged)
    End Function

    ''' <summary>
    ''' Copies all five stored fields through the setters of a default instance.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantPamphlet
        CloneMe = New cParticipantPamphlet

        CloneMe.ID = Me._ID
        CloneMe.CNE_ID = Me._CNE_ID
        CloneMe.NEP_ID = Me._NEP_ID
        CloneMe.InsertStfpID = Me._InsertStfpID
        CloneMe.InsertDt = Me._InsertDt

    End Function

#End Region

End Class
