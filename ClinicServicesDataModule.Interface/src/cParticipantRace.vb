' Adds construction and change-tracking helpers to the race record. It has no child lists, so both
' save checks read only the base isNew and isChanged flags.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

<Serializable(), HasSelfValidation()> _
Partial Public Class cParticipantRace
    Inherits cWICBusinessObject

    Public Sub New(ByVal isnew As Boolean, ByVal part_id As Guid)
        MyBase.new()
        ' Only a new record gets a generated ID and the participant key. With isnew False, the
        ' passed key is ignored.
        If isnew Then
            Me._ID = System.Guid.NewGuid
            Me._Part_ID = part_id
        End If
    End Sub

#Region "Public Properties"

    Public Overridable Function CheckIfSaveNeeded() As Boolean
        CheckIfSaveNeeded = Me.isNew OrElse Me.isChanged
    End Function

    ''' <summary>
    ''' Always the negation of CheckIfSaveNeeded.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        RemoveUnchanged = Not (Me.isNew OrElse Me.isChanged)
    End Function

    ''' <summary>
    ''' Copies all five stored fields through the setters of a default instance.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantRace
        CloneMe = New cParticipantRace

        CloneMe.ID = Me._ID
        CloneMe.Part_ID = Me._Part_ID
        CloneMe.RaceCd = Me._RaceCd
        CloneMe.InsertStfpID = Me._InsertStfpID
        CloneMe.InsertDt = Me._InsertDt

    End Function

#End Region

End Class
