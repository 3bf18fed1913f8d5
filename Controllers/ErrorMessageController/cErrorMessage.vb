Namespace ErrorMessageController.Interface.BusinessEntities

    ''' <summary>
    ''' One message of the error-message catalogue: its number and its text, a String.Format
    ''' template when the caller fills in values.
    ''' </summary>
    Public Class cErrorMessage

        Private _publicErrorCd As Integer
        Private _publicErrorDc As String

        Public Property PublicErrorCd() As Integer
            Get
                Return _publicErrorCd
            End Get
            Set(ByVal value As Integer)
                _publicErrorCd = value
            End Set
        End Property

        Public Property PublicErrorDc() As String
            Get
                Return _publicErrorDc
            End Get
            Set(ByVal value As String)
                _publicErrorDc = value
            End Set
        End Property

    End Class

End Namespace
