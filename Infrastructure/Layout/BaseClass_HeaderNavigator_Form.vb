Namespace Layout

    ''' <summary>
    ''' Base of the forms that show a header over a list of items: <c>pnlHeader</c> holds the
    ''' navigator bar <c>bngPrimary</c> (a combo box over a BindingSource), and
    ''' <c>baseNavigatorUserControl</c> holds the Previous, Next, Add, Edit and Delete buttons,
    ''' which call the overridable members below.
    ''' </summary>
    Public Class BaseClass_HeaderNavigator_Form

        ''' <summary>
        ''' True while the user is adding or editing an item, so derived forms validate their
        ''' input; derived forms set it False while they load data into their controls.
        ''' </summary>
        Protected _enableValidate As Boolean

        Public Sub New()
            InitializeComponent()
        End Sub

#Region " Public Properties "
        ''' <summary>
        ''' The Previous, Next, Add, Edit and Delete button bar.
        ''' </summary>
        Public ReadOnly Property NavigatorControl() As TALMEBEX.Infrastructure.Control.NavigatorUserControl
            Get
                Return Me.baseNavigatorUserControl
            End Get
        End Property
#End Region

#Region " Navigator Actions "
        ''' <summary>
        ''' Called by the Add button. Turns validation on; derived forms add their item.
        ''' </summary>
        Protected Overridable Sub OnAddNewItemClick()
            _enableValidate = True
        End Sub

        ''' <summary>
        ''' Called by the Edit button. Turns validation on; derived forms open their item for editing.
        ''' </summary>
        Protected Overridable Sub OnEditItemClick()
            _enableValidate = True
        End Sub

        ''' <summary>
        ''' Called by the Delete button. Derived forms delete the current item and return True when
        ''' it was deleted; the base deletes nothing and returns False.
        ''' </summary>
        Protected Overridable Function DeleteItem() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Called by the Next button: moves the navigator's BindingSource to the next item.
        ''' </summary>
        Protected Overridable Sub OnMoveNextItemClick()
            If Me.bngPrimary.BindingSource IsNot Nothing Then
                Me.bngPrimary.BindingSource.MoveNext()
            End If
        End Sub

        ''' <summary>
        ''' Called by the Previous button: moves the navigator's BindingSource to the previous item.
        ''' </summary>
        Protected Overridable Sub OnMovePreviousItemClick()
            If Me.bngPrimary.BindingSource IsNot Nothing Then
                Me.bngPrimary.BindingSource.MovePrevious()
            End If
        End Sub
#End Region

        Private Sub baseNavigatorUserControl_AddNewItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles baseNavigatorUserControl.AddNewItemClick
            OnAddNewItemClick()
        End Sub

        Private Sub baseNavigatorUserControl_EditItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles baseNavigatorUserControl.EditItemClick
            OnEditItemClick()
        End Sub

        Private Sub baseNavigatorUserControl_DeleteItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles baseNavigatorUserControl.DeleteItemClick
            DeleteItem()
        End Sub

        Private Sub baseNavigatorUserControl_MoveNextItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles baseNavigatorUserControl.MoveNextItemClick
            OnMoveNextItemClick()
        End Sub

        Private Sub baseNavigatorUserControl_MovePreviousItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles baseNavigatorUserControl.MovePreviousItemClick
            OnMovePreviousItemClick()
        End Sub

    End Class

End Namespace
