' Models one residency record for a BFam_ID: a proof-of-address code, an optional affidavit reason
' and SI_ID, insert and modify stamps, and a recorded date kept as a DateTimeOffset with AsSaved
' and Date companions. The two-argument constructor fills a new record's defaults. The Enterprise
' Library validation block runs Validate through the class's HasSelfValidation attribute and the
' method's SelfValidation attribute. RecordedDtString exposes RecordedDt as month-first text. The
' save-check pair and CloneMe follow the same pattern as the other business objects in this
' module.
Imports Microsoft.Practices.EnterpriseLibrary.Validation

<Serializable(), Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
Public Class cResidency
    Inherits Infrastructure.Interface.BusinessEntities.cWICBusinessObject

#Region "Fields"
    Private _ID As Guid
    Private _BFam_ID As Guid
    Private _ProofOfAddressCd As String
    Private _AffidavitReasonCd As String
	Private _SI_ID As Nullable(Of Guid)
	Private _InsertStfpID As Guid
	Private _InsertDt As System.DateTime
	Private _ModifyStfpID As Guid
	Private _ModifyDt As System.DateTime
	Private _RecordedDt As DateTimeOffset
	Private _RecordedDtAsSaved As DateTimeOffset
	Private _RecordedDtDate As Date

#End Region

#Region "Properties"
    ''' <summary>
    ''' Formats the clock time held in RecordedDt as month/day/four-digit year, dropping the time of
    ''' day and the offset. The '/' is written as the current culture's date separator, which the
    ''' setter's exact parse accepts back. Setting the string the getter returned therefore moves
    ''' RecordedDt to midnight of the same day.
    ''' </summary>
    Public Property RecordedDtString() As String
        Get
            Return Me.RecordedDt.ToString("MM/dd/yyyy")
        End Get
        Set(value As String)
            ' Text in the getter's month-first form is read in that order; other text goes to
            ' Date.Parse, which follows the current culture's date order and throws FormatException
            ' on text it cannot read. The parsed Date takes the local offset when it becomes a
            ' DateTimeOffset.
            Dim parsed As Date
            If Date.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, parsed) Then
                Me.RecordedDt = parsed
            Else
                Me.RecordedDt = Date.Parse(value)
            End If
        End Set
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' When isNew is True, gives the record a fresh Guid, the famId key, the current local time as
    ''' RecordedDt, and UTC times for InsertDt and ModifyDt, so RecordedDt and the stamps use
    ''' different clocks. When isNew is False, famId is ignored and every field keeps its default.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal famId As Guid)
        If isNew Then
            _ID = Guid.NewGuid
            _BFam_ID = famId
            _RecordedDt = DateTime.Now
            _ProofOfAddressCd = String.Empty
            _InsertDt = Date.UtcNow
            _ModifyDt = Date.UtcNow
        End If
    End Sub

    ''' <summary>
    ''' Adds one result per missing item; each result has the same code, target and key, plus a
    ''' one-item argument list naming what is missing. A code that is Nothing or whitespace gives
    ''' "Proof of Residency". A code equal to AFFD, compared ignoring case, also requires a
    ''' non-blank AffidavitReasonCd and an SI_ID holding a value other than Guid.Empty. Example:
    ''' code "affd" with AffidavitReasonCd Nothing and SI_ID Nothing yields two results, "Affidavit
    ''' Reason" and "Signature".
    ''' </summary>
    <Validators.SelfValidation()>
    Public Sub Validate(results As ValidationResults)
        If String.IsNullOrWhiteSpace(Me.ProofOfAddressCd) Then
            Dim args As New List(Of String)
            args.Add("Proof of Residency")
            results.AddResult(New Infrastructure.Interface.BusinessEntities.WICValidationResult(args, "9001", Me, "Residency", Nothing, Nothing))
        End If
        If Not String.IsNullOrWhiteSpace(Me.ProofOfAddressCd) AndAlso String.Equals(Me.ProofOfAddressCd, "AFFD", StringComparison.CurrentCultureIgnoreCase) Then
            If String.IsNullOrWhiteSpace(Me.AffidavitReasonCd) Then
                Dim args As New List(Of String)
                args.Add("Affidavit Reason")
                results.AddResult(New Infrastructure.Interface.BusinessEntities.WICValidationResult(args, "9001", Me, "Residency", Nothing, Nothing))
            End If
            If Not (Me.SI_ID.HasValue AndAlso Not Me.SI_ID.Equals(Guid.Empty)) Then
                Dim args As New List(Of String)
                args.Add("Signature")
                results.AddResult(New Infrastructure.Interface.BusinessEntities.WICValidationResult(args, "9001", Me, "Residency", Nothing, Nothing))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaves every field at its default. CloneMe uses this constructor, so a clone keeps the
    ''' original's ID instead of receiving a new Guid.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

    Public Overridable Property ID() As Guid
		Get
			Return Me._ID
		End Get
		Set(ByVal value As Guid)
			Me._ID = value
		End Set
    End Property

    Public Overridable Property BFam_ID() As Guid
        Get
            Return Me._BFam_ID
        End Get
        Set(ByVal value As Guid)
            Me._BFam_ID = value
        End Set
    End Property

    Public Overridable Property ProofOfAddressCd() As String
        Get
            Return Me._ProofOfAddressCd
        End Get
        Set(ByVal value As String)
            Me._ProofOfAddressCd = value
        End Set
    End Property

    Public Overridable Property AffidavitReasonCd() As String
        Get
            Return Me._AffidavitReasonCd
        End Get
        Set(ByVal value As String)
            Me._AffidavitReasonCd = value
        End Set
    End Property

    Public Overridable Property SI_ID() As Nullable(Of Guid)
		Get
			Return Me._SI_ID
		End Get
		Set(ByVal value As Nullable(Of Guid))
			Me._SI_ID = value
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
    Public Overridable Property RecordedDt() As DateTimeOffset
        Get
            Return Me._RecordedDt
        End Get
        Set(ByVal value As DateTimeOffset)
            Me._RecordedDt = value
        End Set
    End Property
    Public Overridable Property RecordedDtAsSaved() As DateTimeOffset
        Get
            Return Me._RecordedDtAsSaved
        End Get
        Set(ByVal value As DateTimeOffset)
            Me._RecordedDtAsSaved = value
        End Set
    End Property
    Public Overridable Property RecordedDtDate() As Date
        Get
            Return Me._RecordedDtDate
        End Get
        Set(ByVal value As Date)
            Me._RecordedDtDate = value
        End Set
    End Property

#Region " Methods "
    ''' <summary>
    ''' Returns True when isNew or isChanged is set; RemoveUnchanged returns its negation.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
		Return Me.isNew OrElse Me.isChanged
	End Function
	Public Overridable Function RemoveUnchanged() As Boolean
		Return Not (Me.isNew OrElse Me.isChanged)
    End Function
    ''' <summary>
    ''' Copies all twelve fields through the Overridable setters onto an instance from the
    ''' parameterless constructor. Validate is not run, so a record that fails validation is copied
    ''' unchanged.
    ''' </summary>
    Public Overridable Function CloneMe() As cResidency
        Dim Clone As New cResidency
        With Me
            Clone.ID = ._ID
            Clone.BFam_ID = ._BFam_ID

            Clone.ProofOfAddressCd = ._ProofOfAddressCd
            Clone.AffidavitReasonCd = ._AffidavitReasonCd

            Clone.SI_ID = ._SI_ID
            Clone.InsertStfpID = ._InsertStfpID
            Clone.InsertDt = ._InsertDt
            Clone.ModifyStfpID = ._ModifyStfpID
            Clone.ModifyDt = ._ModifyDt
            Clone.RecordedDt = ._RecordedDt
            Clone.RecordedDtAsSaved = ._RecordedDtAsSaved
            Clone.RecordedDtDate = ._RecordedDtDate
        End With
        Return Clone
    End Function
#End Region

End Class
