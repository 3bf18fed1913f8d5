''' <summary>
''' Holds one quantity row: an ID, a PCon_ID and a decimal ItemQt. The save-check pair reads the
''' inherited isNew and isChanged flags and always returns opposite values. CloneMe copies the three
''' fields into a new instance through their setters.
''' </summary>
<Serializable(), Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
Public Class cSFIFoodItem
    Inherits Infrastructure.Interface.BusinessEntities.cWICBusinessObject
#Region " Member Variables "
    Private _ID As Guid
    Private _PCon_ID As Guid
    Private _ItemQt As Decimal

#End Region
#Region " Constructors "
    Public Sub New()

	End Sub
#End Region
#Region " Properties "
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property
    ''' <summary>
    ''' Non-nullable here, so an unset PCon_ID reads as the default Guid rather than Nothing, unlike
    ''' the nullable PCon_ID in cParticipantEBTIssueFood.
    ''' </summary>
    Public Overridable Property PCon_ID() As Guid
        Get
            Return _PCon_ID
        End Get
        Set(ByVal value As Guid)
            _PCon_ID = value
        End Set
    End Property
    Public Overridable Property ItemQt() As Decimal
        Get
            Return _ItemQt
        End Get
        Set(ByVal value As Decimal)
            _ItemQt = value
        End Set
    End Property
#End Region
#Region " Methods "
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return Me.isNew OrElse Me.isChanged
    End Function
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (Me.isNew OrElse Me.isChanged)
    End Function
    Public Overridable Function CloneMe() As cSFIFoodItem
        Dim Clone As New cSFIFoodItem
        With Me
            Clone.ID = ._ID
            Clone.PCon_ID = ._PCon_ID
            Clone.ItemQt = ._ItemQt
        End With
        Return Clone
    End Function
#End Region
End Class
