Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities

Namespace ErrorMessageController.Interface.Services

    ''' <summary>
    ''' The error-message catalogue.
    ''' </summary>
    Public Interface IErrorMessageService

        ''' <summary>
        ''' The message of that number, or Nothing when the catalogue has none.
        ''' </summary>
        Function GetErrorMessage(ByVal errorNumber As Integer) As cErrorMessage

    End Interface

End Namespace
