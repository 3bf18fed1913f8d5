''' <summary>
''' Holds one scanned document: its image bytes, file extension, description, scan time, optional
''' BFam_ID, Part_Id and Vend_ID links, and insert and modify stamps. Unlike the dates in
''' cParticipantEBTIssueFood, ScannedDtTm and its AsSaved and Date companions are non-nullable, so
''' an unset value reads as the type's default rather than Nothing. The save-check methods mirror
''' each other over the inherited isNew and isChanged flags. CloneMe produces a field-for-field
''' copy.
''' </summary>
<Serializable(), Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
Public Class cParticipantScannedDocument
	Inherits Infrastructure.Interface.BusinessEntities.cWICBusinessObject
	Private _ID As Guid
	Private _Description As String
	''' <summary>
	''' The setter stores the caller's array reference without copying it, so later writes to that
	''' array show through DocumentImage.
	''' </summary>
	Private _DocumentImage As Byte()
	Private _InsertStfpID As Guid
	Private _InsertDt As Date
	Private _ModifyStfpID As Guid
	Private _ModifyDt As Date
	Private _ScannedDtTm As DateTimeOffset
	Private _ScannedDtTmAsSaved As DateTimeOffset
	Private _ScannedDtTmDate As Date
	Private _BFam_ID As Nullable(Of Guid)
	Private _Part_Id As Nullable(Of Guid)
	Private _FileExtension As String
	''' <summary>
	''' Nullable like BFam_ID and Part_Id, so any of the three links may be left without a value.
	''' </summary>
	Private _Vend_ID As Nullable(Of Guid)
	Public Sub New()
	End Sub
	Public Overridable Property ID() As Guid
		Get
			Return Me._ID
		End Get
		Set(ByVal value As Guid)
			Me._ID = value
		End Set
	End Property
	Public Overridable Property Description() As String
		Get
			Return Me._Description
		End Get
		Set(ByVal value As String)
			Me._Description = value
		End Set
	End Property
	Public Overridable Property DocumentImage() As Byte()
		Get
			Return Me._DocumentImage
		End Get
		Set(ByVal value As Byte())
			Me._DocumentImage = value
		End Set
	End Property
	Public Overridable Property InsertStfpID() As Guid
		Get
			Return Me._InsertStfpID
		End Get
		Set(ByVal value As Guid)
			Me._InsertStfpID = value
		End Set
	End Property
	Public Overridable Property InsertDt() As Date
		Get
			Return Me._InsertDt
		End Get
		Set(ByVal value As Date)
			Me._InsertDt = value
		End Set
	End Property
	Public Overridable Property ModifyStfpID() As Guid
		Get
			Return Me._ModifyStfpID
		End Get
		Set(ByVal value As Guid)
			Me._ModifyStfpID = value
		End Set
	End Property
	Public Overridable Property ModifyDt() As Date
		Get
			Return Me._ModifyDt
		End Get
		Set(ByVal value As Date)
			Me._ModifyDt = value
		End Set
	End Property
	Public Overridable Property ScannedDtTm() As DateTimeOffset
		Get
			Return Me._ScannedDtTm
		End Get
		Set(ByVal value As DateTimeOffset)
			Me._ScannedDtTm = value
		End Set
	End Property
	Public Overridable Property ScannedDtTmAsSaved() As DateTimeOffset
		Get
			Return Me._ScannedDtTmAsSaved
		End Get
		Set(ByVal value As DateTimeOffset)
			Me._ScannedDtTmAsSaved = value
		End Set
	End Property
	Public Overridable Property ScannedDtTmDate() As Date
		Get
			Return Me._ScannedDtTmDate
		End Get
		Set(ByVal value As Date)
			Me._ScannedDtTmDate = value
		End Set
	End Property
	Public Overridable Property BFam_ID() As Nullable(Of Guid)
		Get
			Return Me._BFam_ID
		End Get
		Set(ByVal value As Nullable(Of Guid))
			Me._BFam_ID = value
		End Set
	End Property
	Public Overridable Property Part_Id() As Nullable(Of Guid)
		Get
			Return Me._Part_Id
		End Get
		Set(ByVal value As Nullable(Of Guid))
			Me._Part_Id = value
		End Set
	End Property
	Public Overridable Property FileExtension() As String
		Get
			Return Me._FileExtension
		End Get
		Set(ByVal value As String)
			Me._FileExtension = value
		End Set
    End Property
    Public Overridable Property Vend_ID() As Nullable(Of Guid)
        Get
            Return Me._Vend_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            Me._Vend_ID = value
        End Set
    End Property
#Region " Methods "
    ''' <summary>
    ''' Returns True if the object is new or changed; RemoveUnchanged returns the opposite for every
    ''' flag state.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
		Return Me.isNew OrElse Me.isChanged
	End Function
	Public Overridable Function RemoveUnchanged() As Boolean
		Return Not (Me.isNew OrElse Me.isChanged)
	End Function
	''' <summary>
	''' Assigns each of the fourteen fields to a new instance. DocumentImage is an array, so the
	''' clone and the original share the same bytes, and a change to an element in one is seen in
	''' the other. The strings, Guids, dates and nullable values are independent once assigned.
	''' </summary>
	Public Overridable Function CloneMe() As cParticipantScannedDocument
		Dim Clone As New cParticipantScannedDocument
		With Me
			Clone.ID = ._ID
			Clone.Description = ._Description
			Clone.DocumentImage = ._DocumentImage
			Clone.InsertStfpID = ._InsertStfpID
			Clone.InsertDt = ._InsertDt
			Clone.ModifyStfpID = ._ModifyStfpID
			Clone.ModifyDt = ._ModifyDt
			Clone.ScannedDtTm = ._ScannedDtTm
			Clone.ScannedDtTmAsSaved = ._ScannedDtTmAsSaved
			Clone.ScannedDtTmDate = ._ScannedDtTmDate
			Clone.BFam_ID = ._BFam_ID
			Clone.Part_Id = ._Part_Id
			Clone.FileExtension = ._FileExtension
            Clone.Vend_ID = ._Vend_ID
        End With
		Return Clone
    End Function
#End Region
End Class
