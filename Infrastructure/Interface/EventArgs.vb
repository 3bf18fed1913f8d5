Namespace [Interface]

    ''' <summary>
    ''' Event arguments carrying one value.
    ''' </summary>
    Public Class EventArgs(Of T)
        Inherits System.EventArgs

        Public Sub New(ByVal data As T)
            Me.Data = data
        End Sub

        Public ReadOnly Property Data As T
    End Class

    ''' <summary>
    ''' Event arguments carrying two values.
    ''' </summary>
    Public Class EventArgs(Of T1, T2)
        Inherits System.EventArgs

        Public Sub New(ByVal data1 As T1, ByVal data2 As T2)
            Me.Data1 = data1
            Me.Data2 = data2
        End Sub

        Public ReadOnly Property Data1 As T1
        Public ReadOnly Property Data2 As T2
    End Class

End Namespace

Namespace [Interface].Constants

    ''' <summary>
    ''' Name holders the modules extend with their own names.
    ''' </summary>
    Public Class CommandNames
    End Class

    Public Class UIExtensionSiteNames
    End Class

    Public Class EventTopicNames
    End Class

    Public Class WorkspaceNames
    End Class

End Namespace
