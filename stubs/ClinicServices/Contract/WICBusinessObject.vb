' Stand-in for the clinic web service: base class of every business object of its data contract.
Namespace TALMEBEX.Services.Base.BusinessObjects

    ''' <summary>
    ''' Change flags every record carries over the wire: the client sets them on the way to the
    ''' server, and the server clears them in what it returns.
    ''' </summary>
    Public Class WICBusinessObject
        Public Property isNew As Boolean
        Public Property isChanged As Boolean
    End Class

End Namespace
