Namespace SignatureCaptureController.Interface.BusinessEntities

    ''' <summary>
    ''' A person who may sign for the family: the family member's id and name.
    ''' </summary>
    Public Class Signee

        Private _id As Guid
        Private _name As String

        Public Property Id() As Guid
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                _id = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

    End Class

End Namespace
