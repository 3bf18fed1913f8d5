' Carries one alert as a plain value object: a title, a number, the alert text, an entity Guid, a
' sort name and one Boolean flag. The constructors chain from five arguments down to three. Each
' longer one first runs the shorter one and then sets its extra field. Two read-only properties
' build keys by joining a text field with the Guid's text.
Namespace Custom
	Public Class Alert
		Private _title As String
		Private _sortName As String
		Private _number As String
		Private _alert As String
		Private _entityId As Guid
		''' <summary>
		''' No constructor sets this flag, so it stays False until the property is assigned.
		''' </summary>
		Private _partIsOverAgedorDeceased As Boolean = False
		Public Sub New()
		End Sub
		Public Sub New(ByVal title As String, ByVal number As String, ByVal alert As String)
			_title = title
			_number = number
			_alert = alert
		End Sub
		Public Sub New(ByVal title As String, ByVal number As String, ByVal alert As String, ByVal entityId As Guid)
			Me.New(title, number, alert)
			_entityId = entityId
		End Sub
		Public Sub New(ByVal title As String, ByVal number As String, ByVal alert As String, ByVal entityId As Guid, ByVal sortName As String)
			Me.New(title, number, alert, entityId)
			_sortName = sortName
		End Sub
		Public Property Title() As String
			Get
				Return _title
			End Get
			Set(ByVal value As String)
				_title = value
			End Set
		End Property
		Public Property SortName() As String
			Get
				Return _sortName
			End Get
			Set(ByVal value As String)
				_sortName = value
			End Set
		End Property

		Public Property Number() As String
			Get
				Return _number
			End Get
			Set(ByVal value As String)
				_number = value
			End Set
		End Property

		''' <summary>
		''' Reads and writes the alert text given to the constructors.
		''' </summary>
		Public Property Description() As String
			Get
				Return _alert
			End Get
			Set(ByVal value As String)
				_alert = value
			End Set
		End Property

		Public Property EntityId() As Guid
			Get
				Return _entityId
			End Get
			Set(ByVal value As Guid)
				_entityId = value
			End Set
		End Property

		''' <summary>
		''' Appends the Guid text straight after the title with no separator. Two alerts with the
		''' same title but different EntityId values therefore give different keys. An unset title
		''' adds nothing, because string concatenation treats Nothing as empty.
		''' </summary>
		Public ReadOnly Property UniqueTitle()
			Get
				Return _title + _entityId.ToString
			End Get
		End Property

		Public ReadOnly Property SortTitle()
			Get
				Return _sortName + _entityId.ToString
			End Get
		End Property

		Public Property PartIsOverAgedorDeceased() As Boolean
			Get
				Return _partIsOverAgedorDeceased
			End Get
			Set(ByVal value As Boolean)
				_partIsOverAgedorDeceased = value
			End Set
		End Property
	End Class
End Namespace
