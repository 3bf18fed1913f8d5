Imports Microsoft.Practices.EnterpriseLibrary.Validation

Namespace [Interface].BusinessEntities

    ''' <summary>
    ''' A failed rule of an entity: the error-message catalogue code, the field labels that fill its format
    ''' items, and the field (key) it concerns.
    ''' </summary>
    Public Class WICValidationResult
        Inherits ValidationResult

        Public Sub New(ByVal messageArguments As List(Of String), ByVal messageCode As String, ByVal target As Object, ByVal key As String)
            Me.New(messageArguments, messageCode, target, key, Nothing, Nothing)
        End Sub

        Public Sub New(ByVal messageArguments As List(Of String), ByVal messageCode As String, ByVal target As Object, ByVal key As String, ByVal tag As String, ByVal validator As Validator)
            MyBase.New(messageCode, target, key, tag, validator)
            Me.MessageArguments = messageArguments
            Me.MessageCode = messageCode
        End Sub

        Public Property MessageArguments As List(Of String)
        Public Property MessageCode As String

    End Class

End Namespace
