' Holds a mother's ID and name as overridable properties, with no logic of its own.
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface

Namespace Custom
Public Class ParticipantMother

    Public Overridable Property ID As Guid

    Public Overridable Property MothersName As String

End Class
End Namespace
