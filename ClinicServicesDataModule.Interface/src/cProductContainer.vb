Imports TALMEBEX.Infrastructure.Interface
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

''' <summary>
''' Container row with a quantity, a code and an optional OPCon_ID. There is no initializing
''' constructor, so ID stays Guid.Empty until a caller assigns it.
''' </summary>
<Serializable, HasSelfValidation()> _
Public Class cProductContainer
    Inherits cWICBusinessObject


	Private _ID As Guid
	''' <summary>
	''' Int16, so quantities are limited to -32768 through 32767.
	''' </summary>
	Private _ItemQt As Int16
	Private _FIDc As String
	''' <summary>
	''' Nullable; Nothing means no OPCon_ID is linked, and CloneMe carries that through unchanged.
	''' </summary>
	Private _OPCon_ID As Nullable(Of Guid)

	''' <summary>
	''' Access to the ID property.
	''' </summary>
    Public Overridable Property ID As Guid
        Get
            Return Me._ID
        End Get
        Set(value As Guid)
            Me._ID = value
        End Set
    End Property

	''' <summary>
	''' Access to the ItemQt property.
	''' </summary>
    Public Overridable Property ItemQt As Int16
        Get
            Return Me._ItemQt
        End Get
        Set(value As Int16)
            Me._ItemQt = value
        End Set
    End Property

	''' <summary>
	''' Access to the FIDc property.
	''' </summary>
    Public Overridable Property FIDc As String
        Get
            Return Me._FIDc
        End Get
        Set(value As String)
            Me._FIDc = value
        End Set
    End Property

	''' <summary>
	''' Access to the OPCon_ID property.
	''' </summary>
    Public Overridable Property OPCon_ID As Nullable(Of Guid)
        Get
            Return Me._OPCon_ID
        End Get
        Set(value As Nullable(Of Guid))
            Me._OPCon_ID = value
        End Set
    End Property

    Public Overridable Function CheckIfSaveNeeded() As Boolean

		Return Me.isNew Or Me.isChanged

    End Function

    Public Overridable Function RemoveUnchanged() As Boolean

		Return Not (Me.isNew Or Me.isChanged)

    End Function

    ''' <summary>
    ''' Creates an exact copy of this object.
    ''' </summary>
    ''' <remarks>The clone does not know that it is a clone; you must mark it as "new" to inform the system.
	''' </remarks>
    Public Overridable Function CloneMe() As cProductContainer

		' The clone keeps the same ID, so it refers to the same row until it is marked new and
		' given a key.
		Dim retVal As cProductContainer = New cProductContainer
        retVal.ID = Me._ID
        retVal.ItemQt = Me._ItemQt
        retVal.FIDc = Me._FIDc
        retVal.OPCon_ID = Me._OPCon_ID
        Return retVal

    End Function

End Class
