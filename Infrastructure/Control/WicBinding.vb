Namespace Control

    ''' <summary>
    ''' The binding the forms use for their controls: a plain Windows Forms binding of a control
    ''' property to a member of the items of a data source (usually a BindingSource).
    ''' </summary>
    Public Class WicBinding
        Inherits System.Windows.Forms.Binding

        ''' <summary>
        ''' Binds <paramref name="propertyName"/> of the control to <paramref name="dataMember"/>
        ''' of the current item of <paramref name="dataSource"/>; with
        ''' <paramref name="formattingEnabled"/> the value is converted to the property's type.
        ''' </summary>
        Public Sub New(ByVal propertyName As String, ByVal dataSource As Object, ByVal dataMember As String, ByVal formattingEnabled As Boolean)
            MyBase.New(propertyName, dataSource, dataMember, formattingEnabled)
        End Sub

    End Class

End Namespace
