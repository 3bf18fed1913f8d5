Namespace Control

    ''' <summary>
    ''' The navigator bar of a header form: a label and a combo box listing the items of
    ''' <see cref="BindingSource"/> by <see cref="DisplayMember"/>. The combo box shares the
    ''' BindingSource's currency, so choosing an item moves the BindingSource's Position and
    ''' moving the BindingSource selects the item in the combo box.
    ''' </summary>
    Public Class HeaderBindingNavigator

        Private _bindingSource As System.Windows.Forms.BindingSource

        Public Sub New()
            InitializeComponent()
        End Sub

#Region " Public Properties "
        ''' <summary>
        ''' The items to navigate. Nothing empties the combo box.
        ''' </summary>
        Public Property BindingSource() As System.Windows.Forms.BindingSource
            Get
                Return _bindingSource
            End Get
            Set(ByVal value As System.Windows.Forms.BindingSource)
                _bindingSource = value
                Me.cboNavigator.DataSource = value
            End Set
        End Property

        ''' <summary>
        ''' Text of the label in front of the combo box (e.g. "Participant").
        ''' </summary>
        Public Property NavigatorLabelText() As String
            Get
                Return Me.lblNavigator.Text
            End Get
            Set(ByVal value As String)
                Me.lblNavigator.Text = value
            End Set
        End Property

        ''' <summary>
        ''' Member of the items shown in the combo box.
        ''' </summary>
        Public Property DisplayMember() As String
            Get
                Return Me.cboNavigator.DisplayMember
            End Get
            Set(ByVal value As String)
                Me.cboNavigator.DisplayMember = value
            End Set
        End Property

        ''' <summary>
        ''' Member of the items used as the combo box's SelectedValue.
        ''' </summary>
        Public Property ValueMember() As String
            Get
                Return Me.cboNavigator.ValueMember
            End Get
            Set(ByVal value As String)
                Me.cboNavigator.ValueMember = value
            End Set
        End Property
#End Region

    End Class

End Namespace
