' Models a medical documentation record attached to a PRx_ID, with string properties that convert
' between typed values and text for display and entry. The Enterprise Library validation block
' calls Validate through the SelfValidation attribute, and each failed rule adds its own result to
' the supplied collection instead of throwing. Effective and renewal dates each have a working
' value, an as-saved value and a date-only value. SpclForRenewDtToUse chooses between the working
' and as-saved renewal dates. Validate combines SpclForRenewDateChanged with the base isNew and
' isChanged flags to decide when a past renewal date is an error.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.Infrastructure.Interface.WICExtensions

<Serializable(), HasSelfValidation()> _
Public Class cMedicalDocumentation
    Inherits cWICBusinessObject

    ''' <summary>
    ''' Set from outside this class; for an existing record, Validate rechecks a past renewal date
    ''' only when this flag and isChanged are both True.
    ''' </summary>
    Private _spclForRenewDateChanged As Boolean = False

    Private _medicalDiagnosis As String

    Private _ID As Guid
    Private _DocumentationIDNr As System.Nullable(Of Byte)
    Private _PRx_ID As Guid
    Private _ReligiousNeedIn As Boolean
    Private _MedicalDocumentationIn As Boolean
    Private _MedicalDiagCd As String
    Private _MedicalDetail As String
    Private _ApprovedByNm As String
    Private _PrescribingAuthNm As String
    Private _InsertStfpID As Guid
    Private _InsertDt As Date
    Private _ModifyStfpID As Guid
    Private _ModifyDt As Date
    Private _EffectiveDt As DateTimeOffset
    Private _EffectiveDtAsSaved As DateTimeOffset
    Private _EffectiveDtDate As Date
    ''' <summary>
    ''' SpclForRenewDt is the editable renewal date and SpclForRenewDtAsSaved the stored one;
    ''' SpclForRenewDtToUse compares the two.
    ''' </summary>
    Private _SpclForRenewDt As System.Nullable(Of DateTimeOffset)
    Private _SpclForRenewDtAsSaved As Nullable(Of DateTimeOffset)
    Private _SpclForRenewDtDate As System.Nullable(Of Date)

    ''' <summary>
    ''' With isNew True the record gets a fresh ID, the current local time as its effective date,
    ''' the given PRx_ID and the medical-documentation reason selected. With isNew False nothing is
    ''' set and prx_id is ignored. Inside this constructor the isNew parameter shadows the base
    ''' member of the same name.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal prx_id As Guid)


        If isNew = True Then
            _ID = Guid.NewGuid
            _EffectiveDt = New DateTimeOffset(DateTime.Now)
            _PRx_ID = prx_id
            _ReligiousNeedIn = False
            _MedicalDocumentationIn = True
        End If


    End Sub

    Public Property DisplayMedDocNr() As String
        Get

            ' Null and 0 both show as empty text, and Validate rejects both of them as well. Any
            ' other value converts to its decimal text, so 12 gives "12".
            If Not DocumentationIDNr.HasValue OrElse DocumentationIDNr.Value = 0 Then
                Return ""
            Else
                Return DocumentationIDNr.Value

            End If
        End Get

        Set(ByVal value As String)

            If String.IsNullOrWhiteSpace(value) Then

                DocumentationIDNr = Nothing

            Else
                Dim tempValue As Byte
                ' Text that is not a whole number from 0 to 255 clears the value instead of
                ' throwing: "300" or "abc" leave DocumentationIDNr as Nothing, while "12" stores
                ' 12.
                If Byte.TryParse(value, tempValue) = True Then
                    DocumentationIDNr = value

                Else
                    DocumentationIDNr = Nothing
                End If

            End If

        End Set

    End Property

    Public Property DisplayEffectiveDt() As String

        Get
            ' The date produced by CDate here is treated as a blank marker and shows as empty
            ' text. It is converted to a DateTimeOffset at the local offset before the instants
            ' are compared.
            If EffectiveDt = CDate("1/1/1900") Then
                Return String.Empty

            Else
                ' The slash in the format becomes the current culture's date separator, which is
                ' the same culture the exact parse in the setter uses.
                Return EffectiveDt.ToString("MM/dd/yyyy")
            End If

        End Get

        Set(ByVal value As String)

            Dim parsed As Date
            ' Tries the exact month/day/year form first, then any form IsDate accepts. Text that
            ' neither accepts is ignored, and EffectiveDt keeps its previous value. A parsed Date
            ' becomes a DateTimeOffset at the local offset.
            If Date.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, parsed) Then
                EffectiveDt = parsed
            ElseIf IsDate(value) Then

                EffectiveDt = Date.Parse(value)

            End If
        End Set

    End Property

    Public ReadOnly Property DisplayEndDt() As String

        Get

            ' Shows the working renewal date rather than SpclForRenewDtToUse, and empty text when
            ' that date is null.
            If Me.SpclForRenewDt IsNot Nothing Then
                Return Me.SpclForRenewDt.Value.ToString("MM/dd/yyyy")
            Else
                Return ""
            End If
        End Get


    End Property


    Public Property SpclForRenewDateChanged As Boolean
        Get
            Return _spclForRenewDateChanged
        End Get
        Set(ByVal value As Boolean)
            _spclForRenewDateChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the as-saved renewal date whenever NullableDTOEquals reports it equal to the working
    ''' one, so an unedited value comes back as stored; a differing or newly set working value is
    ''' returned instead.
    ''' </summary>
    Public ReadOnly Property SpclForRenewDtToUse() As Nullable(Of DateTimeOffset)
        Get

            If NullableDTOEquals(SpclForRenewDt, SpclForRenewDtAsSaved) = True Then
                Return SpclForRenewDtAsSaved

            Else
                Return SpclForRenewDt

            End If

        End Get

    End Property

    Public Property MedicalDiagnosis() As String
        Get
            Return _medicalDiagnosis
        End Get
        Set(ByVal value As String)
            _medicalDiagnosis = value

        End Set
    End Property

    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)

        ' DateTimeOffset.MinValue means the effective date was never set, as after the
        ' parameterless constructor. A date later than today fails with 9024; only calendar dates
        ' are compared, so any time today passes.
        If EffectiveDt = DateTimeOffset.MinValue Then

            Dim columns As New List(Of String)
            columns.Add("Effective Date")

            results.AddResult(New WICValidationResult(columns, "9001", Me, "Effective Date", Nothing, Nothing))

        ElseIf EffectiveDt.Date > Today.Date Then

            Dim columns As New List(Of String)
            columns.Add("Effective Date")

            results.AddResult(New WICValidationResult(columns, "9024", Me, "Effective Date", Nothing, Nothing))

        End If

        Dim statusTrue As Boolean = True
        ' Select Case True runs the first Case whose flag is True, so when both flags are set
        ' MedicalDocumentationIn wins and only its rules apply. With neither flag set, Case Else
        ' reports that one reason must be chosen.
        Select Case statusTrue

            Case MedicalDocumentationIn

                If SpclForRenewDt IsNot Nothing Then

                    ' A past renewal date fails for a new record. For an existing record it fails
                    ' only when the record is changed and SpclForRenewDateChanged is set, so an
                    ' old saved date that was not edited still passes.
                    If (isNew And SpclForRenewDt.Value.Date < Today.Date) Then

                        Dim columns As New List(Of String)
                        columns.Add("RX Expiration Date")

                        results.AddResult(New WICValidationResult(columns, "9025", Me, "RX Expiration Date", Nothing, Nothing))

                    ElseIf (isChanged And SpclForRenewDateChanged And SpclForRenewDt.Value.Date < Today.Date) Then

                        Dim columns As New List(Of String)
                        columns.Add("RX ExpirationDate")

                        results.AddResult(New WICValidationResult(columns, "9025", Me, "RX Expiration Date", Nothing, Nothing))

                    End If
                Else
                    ' Under the medical reason a missing renewal date is a required-field error.
                    Dim columns As New List(Of String)
                    columns.Add("Rx Expiration Date")

                    results.AddResult(New WICValidationResult(columns, "9001", Me, "Rx Expiration Date", Nothing, Nothing))

                End If

                ' The diagnosis code fails only when it is null or empty; unlike the name checks
                ' below, whitespace passes.
                If String.IsNullOrEmpty(MedicalDiagCd) Then

                    Dim columns As New List(Of String)
                    columns.Add("Medical Diagnosis")

                    results.AddResult(New WICValidationResult(columns, "9001", Me, "Medical Diagnosis", Nothing, Nothing))

                End If

                If String.IsNullOrEmpty(PrescribingAuthNm) OrElse String.IsNullOrEmpty(PrescribingAuthNm.Trim) Then

                    Dim columns As New List(Of String)
                    columns.Add("Authority")

                    results.AddResult(New WICValidationResult(columns, "9001", Me, "Authority", Nothing, Nothing))

                End If

                'We are not checking for ApprovedByNm here on purpose.

            Case ReligiousNeedIn
                ' Under the religious reason only the trimmed details text is required.
                If String.IsNullOrEmpty(MedicalDetail) OrElse String.IsNullOrEmpty(MedicalDetail.Trim) Then

                    Dim columns As New List(Of String)
                    columns.Add("Additional Details")

                    results.AddResult(New WICValidationResult(columns, "9001", Me, "Additional Details", Nothing, Nothing))

                End If

                'We are not checking for ApprovedByNm here on purpose.

            Case Else

                Dim columns As New List(Of String)
                columns.Add("Either Medical Documentation or Religious Reason")

                results.AddResult(New WICValidationResult(columns, "9001", Me, "Additional Details", Nothing, Nothing))


        End Select

        ' This check runs whichever reason was chosen. A null or zero Doc ID fails, so a valid
        ' value lies between 1 and 255.
        If DocumentationIDNr Is Nothing OrElse Not IsNumeric(DocumentationIDNr.Value) OrElse DocumentationIDNr.Value = 0 Then

            Dim columns As New List(Of String)
            columns.Add("Doc ID")

            results.AddResult(New WICValidationResult(columns, "9001", Me, "Doc ID", Nothing, Nothing))

        End If

    End Sub

    ''' <summary>
    ''' Leaves every field at its default, so EffectiveDt is DateTimeOffset.MinValue and both reason
    ''' flags are False until they are assigned; CloneMe starts from this constructor.
    ''' </summary>
    Public Sub New()

    End Sub


    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property

    Public Overridable Property DocumentationIDNr() As System.Nullable(Of Byte)
        Get
            Return _DocumentationIDNr
        End Get
        Set(ByVal Value As System.Nullable(Of Byte))
            _DocumentationIDNr = Value
        End Set
    End Property

    Public Overridable Property PRx_ID() As Guid
        Get
            Return _PRx_ID
        End Get
        Set(ByVal Value As Guid)
            _PRx_ID = Value
        End Set
    End Property

    Public Overridable Property ReligiousNeedIn() As Boolean
        Get
            Return _ReligiousNeedIn
        End Get
        Set(ByVal Value As Boolean)
            _ReligiousNeedIn = Value
        End Set
    End Property

    Public Overridable Property MedicalDocumentationIn() As Boolean
        Get
            Return _MedicalDocumentationIn
        End Get
        Set(ByVal Value As Boolean)
            _MedicalDocumentationIn = Value
        End Set
    End Property

    Public Overridable Property MedicalDiagCd() As String
        Get
            Return _MedicalDiagCd
        End Get
        Set(ByVal Value As String)
            _MedicalDiagCd = Value
        End Set
    End Property

    Public Overridable Property MedicalDetail() As String
        Get
            Return _MedicalDetail
        End Get
        Set(ByVal Value As String)
            _MedicalDetail = Value
        End Set
    End Property

    Public Overridable Property ApprovedByNm() As String
        Get
            Return _ApprovedByNm
        End Get
        Set(ByVal Value As String)
            _ApprovedByNm = Value
        End Set
    End Property

    Public Overridable Property PrescribingAuthNm() As String
        Get
            Return _PrescribingAuthNm
        End Get
        Set(ByVal Value As String)
            _PrescribingAuthNm = Value
        End Set
    End Property

    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As Guid)
            _InsertStfpID = Value
        End Set
    End Property

    Public Overridable Property InsertDt() As DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As DateTime)
            _InsertDt = Value
        End Set
    End Property

    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal Value As Guid)
            _ModifyStfpID = Value
        End Set
    End Property

    Public Overridable Property ModifyDt() As DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal Value As DateTime)
            _ModifyDt = Value
        End Set
    End Property

    Public Overridable Property EffectiveDt() As DateTimeOffset
        Get
            Return _EffectiveDt
        End Get
        Set(ByVal Value As DateTimeOffset)
            _EffectiveDt = Value
        End Set
    End Property

    Public Overridable Property EffectiveDtAsSaved() As DateTimeOffset
        Get
            Return _EffectiveDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset)
            _EffectiveDtAsSaved = Value
        End Set
    End Property


    Public Overridable Property EffectiveDtDate As DateTime
        Get
            Return _EffectiveDtDate
        End Get
        Set(ByVal value As DateTime)
            _EffectiveDtDate = value
        End Set
    End Property

    Public Overridable Property SpclForRenewDt() As System.Nullable(Of DateTimeOffset)
        Get
            Return _SpclForRenewDt
        End Get
        Set(ByVal Value As System.Nullable(Of DateTimeOffset))
            _SpclForRenewDt = Value
        End Set
    End Property


    Public Overridable Property SpclForRenewDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _SpclForRenewDtAsSaved
        End Get
        Set(ByVal Value As Nullable(Of DateTimeOffset))
            _SpclForRenewDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property SpclForRenewDtDate() As System.Nullable(Of DateTime)
        Get
            Return _SpclForRenewDtDate
        End Get
        Set(ByVal Value As System.Nullable(Of DateTime))
            _SpclForRenewDtDate = Value
        End Set
    End Property

    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return (isNew OrElse isChanged)
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Copies the nineteen backing fields through the property setters; MedicalDiagnosis and
    ''' SpclForRenewDateChanged are not copied and stay Nothing and False on the clone.
    ''' </summary>
    Public Overridable Function CloneMe() As cMedicalDocumentation

        Return New cMedicalDocumentation With _
               {.ID = _ID, _
                .DocumentationIDNr = _DocumentationIDNr, _
                .PRx_ID = _PRx_ID, _
                .ReligiousNeedIn = _ReligiousNeedIn, _
                .MedicalDocumentationIn = _MedicalDocumentationIn, _
                .MedicalDiagCd = _MedicalDiagCd, _
                .MedicalDetail = _MedicalDetail, _
                .ApprovedByNm = _ApprovedByNm, _
                .PrescribingAuthNm = _PrescribingAuthNm, _
                .InsertStfpID = _InsertStfpID, _
                .InsertDt = _InsertDt, _
                .ModifyStfpID = _ModifyStfpID, _
                .ModifyDt = _ModifyDt, _
                .EffectiveDt = _EffectiveDt, _
                .EffectiveDtAsSaved = _EffectiveDtAsSaved, _
                .EffectiveDtDate = _EffectiveDtDate, _
                .SpclForRenewDt = _SpclForRenewDt, _
                .SpclForRenewDtAsSaved = _SpclForRenewDtAsSaved, _
                .SpclForRenewDtDate = _SpclForRenewDtDate}

    End Function

End Class
