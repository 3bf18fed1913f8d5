Namespace Control

    ''' <summary>
    ''' The button bar of a header form: Previous, Next, Add, Edit and Delete. Each button raises
    ''' its event; the form decides what it does. A button that is not used is hidden, one that
    ''' is not enabled is shown greyed out.
    ''' </summary>
    Public Class NavigatorUserControl

        ''' <summary>
        ''' Each Used and Enabled pair starts True, and its getter returns this field, the last
        ''' value set, rather than reading the button back.
        ''' </summary>
        Private _navigatorAddIsEnabled As Boolean = True
        Private _navigatorAddIsUsed As Boolean = True
        Private _navigatorDeleteIsEnabled As Boolean = True
        Private _navigatorDeleteIsUsed As Boolean = True
        Private _navigatorEditIsEnabled As Boolean = True
        Private _navigatorEditIsUsed As Boolean = True

        ''' <summary>
        ''' Each event is raised with the user control as sender and EventArgs.Empty, so a handler
        ''' knows which button was pressed only by the event it handles, not by the sender.
        ''' </summary>
        Public Event MovePreviousItemClick As EventHandler
        Public Event MoveNextItemClick As EventHandler
        Public Event AddNewItemClick As EventHandler
        Public Event EditItemClick As EventHandler
        Public Event DeleteItemClick As EventHandler

        Public Sub New()
            InitializeComponent()
        End Sub

#Region " Public Properties "
        ''' <summary>
        ''' Changes btnAdd.Enabled at once; because Enabled and Visible are separate button
        ''' properties, a value set while the button is hidden still holds when it is shown again.
        ''' </summary>
        Public Property NavigatorAddIsEnabled() As Boolean
            Get
                Return _navigatorAddIsEnabled
            End Get
            Set(ByVal value As Boolean)
                _navigatorAddIsEnabled = value
                Me.btnAdd.Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Hiding the button leaves _navigatorAddIsEnabled untouched, so when it is shown again it
        ''' is greyed out or not according to NavigatorAddIsEnabled.
        ''' </summary>
        Public Property NavigatorAddIsUsed() As Boolean
            Get
                Return _navigatorAddIsUsed
            End Get
            Set(ByVal value As Boolean)
                _navigatorAddIsUsed = value
                Me.btnAdd.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' Like NavigatorAddIsEnabled, but for btnDelete.
        ''' </summary>
        Public Property NavigatorDeleteIsEnabled() As Boolean
            Get
                Return _navigatorDeleteIsEnabled
            End Get
            Set(ByVal value As Boolean)
                _navigatorDeleteIsEnabled = value
                Me.btnDelete.Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Like NavigatorAddIsUsed, but for btnDelete.
        ''' </summary>
        Public Property NavigatorDeleteIsUsed() As Boolean
            Get
                Return _navigatorDeleteIsUsed
            End Get
            Set(ByVal value As Boolean)
                _navigatorDeleteIsUsed = value
                Me.btnDelete.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' Like NavigatorAddIsEnabled, but for btnEdit.
        ''' </summary>
        Public Property NavigatorEditIsEnabled() As Boolean
            Get
                Return _navigatorEditIsEnabled
            End Get
            Set(ByVal value As Boolean)
                _navigatorEditIsEnabled = value
                Me.btnEdit.Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Like NavigatorAddIsUsed, but for btnEdit.
        ''' </summary>
        Public Property NavigatorEditIsUsed() As Boolean
            Get
                Return _navigatorEditIsUsed
            End Get
            Set(ByVal value As Boolean)
                _navigatorEditIsUsed = value
                Me.btnEdit.Visible = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Previous and Next have no Used or Enabled property here, so nothing in this class hides
        ''' or greys them out.
        ''' </summary>
        Private Sub btnPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
            RaiseEvent MovePreviousItemClick(Me, System.EventArgs.Empty)
        End Sub

        Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
            RaiseEvent MoveNextItemClick(Me, System.EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Windows Forms raises Click only for a visible, enabled button, so AddNewItemClick never
        ''' fires while the Add button is hidden or disabled.
        ''' </summary>
        Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
            RaiseEvent AddNewItemClick(Me, System.EventArgs.Empty)
        End Sub

        Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdit.Click
            RaiseEvent EditItemClick(Me, System.EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Deletes nothing itself; any confirmation or deletion is up to the handler of
        ''' DeleteItemClick.
        ''' </summary>
        Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
            RaiseEvent DeleteItemClick(Me, System.EventArgs.Empty)
        End Sub

    End Class

End Namespace
