Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.Services

Namespace ErrorMessageController.Services

    ''' <summary>
    ''' The error-message catalogue from Data\ErrorMessages.txt (lines "number TAB text"; lines
    ''' starting with # are comments).
    ''' </summary>
    Public Class ErrorMessageService
        Implements IErrorMessageService

        Private Shared _messages As Dictionary(Of Integer, String)

        ''' <summary>
        ''' A new object each call, holding the number and the text of the message.
        ''' </summary>
        Public Function GetErrorMessage(ByVal errorNumber As Integer) As cErrorMessage Implements IErrorMessageService.GetErrorMessage
            Dim text As String = Nothing
            If Not Messages.TryGetValue(errorNumber, text) Then Return Nothing
            Dim message As New cErrorMessage
            message.PublicErrorCd = errorNumber
            message.PublicErrorDc = text
            Return message
        End Function

        Private Shared ReadOnly Property Messages() As Dictionary(Of Integer, String)
            Get
                If _messages Is Nothing Then
                    Dim table As New Dictionary(Of Integer, String)
                    For Each fields() As String In ReadRows(DataFilePath("ErrorMessages.txt"))
                        table.Add(Integer.Parse(fields(0)), fields(1))
                    Next
                    _messages = table
                End If
                Return _messages
            End Get
        End Property

    End Class

End Namespace
