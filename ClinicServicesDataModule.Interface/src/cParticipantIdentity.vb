' Adds the identity record's behaviour: constructors that seed a new record, an Enterprise Library
' self-validation method, and change tracking over the record and its child programs. Validate
' reads the code fields and three settings that a caller assigns beforehand:
' CollectReasonForAffidivit, IsProvisionalProofOfId and
' ProvisionalCertificationNoProofOfIDMaxMonths. It adds one WICValidationResult per failed rule.
' CheckIfSaveNeeded and RemoveUnchanged reach the program list and the deleted list through each
' child's method of the same name. CloneMe copies the stored fields and deep-clones only the
' program list.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions

<Serializable(), HasSelfValidation()> _
Partial Public Class cParticipantIdentity
    Inherits cWICBusinessObject

    Public Sub New(ByVal participantId As System.Guid)
        MyBase.new()

        Me.Part_ID = participantId

    End Sub

    ''' <summary>
    ''' Runs the participant constructor first, so Part_ID is set even when isnew is False. Only a
    ''' new record gets a fresh ID, empty strings in the four codes and audit stamps.
    ''' </summary>
    Public Sub New(ByVal participantId As System.Guid, ByVal staffpersonid As Guid, ByVal isnew As Boolean)
        Me.New(participantId)
        If isnew Then
            Me._ID = System.Guid.NewGuid

            'default values for screen
            Me._ProofOfIdentityCd = System.String.Empty
            Me._AffiidavitReasonCd = System.String.Empty
            Me._PhysicallySeenCd = System.String.Empty
            Me._MedicalReasonCd = System.String.Empty
            ' RecordedDt is a DateTimeOffset, so the local DateTime.Now converts with the local
            ' offset. The two audit dates below are UTC instead.
            Me._RecordedDt = DateTime.Now
            Me._InsertDt = Date.UtcNow
            Me._ModifyDt = DateTime.UtcNow
            Me._InsertStfpID = staffpersonid

        End If
    End Sub

    'Property used for validation
    Private _collectReasonForAffidivit As Boolean
    ''' <summary>
    ''' Switch for Validate that starts False, so the affidavit checks stay off until a caller sets
    ''' it True.
    ''' </summary>
    Public WriteOnly Property CollectReasonForAffidivit As Boolean
        Set(ByVal value As Boolean)
            Me._collectReasonForAffidivit = value
        End Set
    End Property

    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)

        ' Proof of Identity may be blank only when IsProvisionalProofOfId trims and upper-cases to
        ' "YES" and the month limit is above zero. For example, " yes" with 3 skips the error, but
        ' "YES" with 0 still adds code 9001. A code made only of spaces counts as present here.
        If String.IsNullOrEmpty(Me._ProofOfIdentityCd) AndAlso (Not (Me.IsProvisionalProofOfId.Trim.ToUpper.Equals("YES") And Me._provisionalCertificationNoProofOfIDMaxMonths > 0)) Then
            Dim fieldnames As New Generic.List(Of String)
            fieldnames.Add("Proof of Identity")
            results.AddResult(New WICValidationResult(fieldnames, "9001", Me, "Proof of Identity", Nothing, Nothing))
        End If

        'Validate Affidavit
        If Me._collectReasonForAffidivit AndAlso
                Not String.IsNullOrWhiteSpace(Me._ProofOfIdentityCd) AndAlso
                Me._ProofOfIdentityCd.IsEqual("AFFD") Then
            'The Reason filed should be complete
            If String.IsNullOrEmpty(Me._AffiidavitReasonCd) Then
                ' Reached only when the switch is True and ProofOfIdentityCd matches "AFFD"
                ' through the IsEqual extension. An empty or missing affidavit reason is then
                ' flagged.
                Dim fieldnames As New Generic.List(Of String)
                fieldnames.Add("Affidavit Reason")
                results.AddResult(New WICValidationResult(fieldnames, "9001", Me, "Affidavit Reason", Nothing, Nothing))
            End If

            'The signature is required
            If Not Me._SI_ID.HasValue OrElse Equals(Me._SI_ID, Guid.Empty) Then
                ' The affidavit case also needs a signature key, and both no value and Guid.Empty
                ' count as missing.
                Dim fieldnames As New Generic.List(Of String)
                fieldnames.Add("Signature")
                results.AddResult(New WICValidationResult(fieldnames, "9001", Me, "Signature", Nothing, Nothing))

            End If
        End If


        'Validate Identity Confirmation

        If Me._ConfirmationDt.HasValue Then
            ' Compares the confirmation's calendar date, taken at midnight in its own offset,
            ' against the current local time. Any date up to today passes, and tomorrow fails with
            ' code 9550.
            If (Me._ConfirmationDt.Value.Date > Date.Now) Then
                Dim fieldnames As New Generic.List(Of String)
                fieldnames.Add("Confirmation Date")
                results.AddResult(New WICValidationResult(fieldnames, "9550", Me, "Confirmation Date", Nothing, Nothing))
            End If
        End If

        If String.IsNullOrEmpty(Me._PhysicallySeenCd) Then
            Dim fieldnames As New Generic.List(Of String)
            fieldnames.Add("Physically Present")
            results.AddResult(New WICValidationResult(fieldnames, "9001", Me, "Physically Present", Nothing, Nothing))
        End If

        ' Only "NO", after trimming and upper-casing, adds rules: it requires both a confirmation
        ' date and a medical reason. Any other value adds none.
        If Not String.IsNullOrEmpty(Me._PhysicallySeenCd) Then
            Select Case Me._PhysicallySeenCd.Trim.ToUpper
                Case "NO"
                    If Not Me._ConfirmationDt.HasValue Then
                        Dim fieldnames As New Generic.List(Of String)
                        fieldnames.Add("Confirmation Date")
                        results.AddResult(New WICValidationResult(fieldnames, "9001", Me, "Confirmation Date", Nothing, Nothing))
                    End If
                    If String.IsNullOrEmpty(Me._MedicalReasonCd) Then
                        Dim fieldnames As New Generic.List(Of String)
                        fieldnames.Add("Reason")
                        results.AddResult(New WICValidationResult(fieldnames, "9001", Me, "Reason", Nothing, Nothing))
                    End If
            End Select
        End If

    End Sub

#Region "Private variables"

    Private _blnsignatureCaptured As Boolean
    Private _blnProvisionalProofOfId As String
    Private _provisionalCertificationNoProofOfIDMaxMonths As Integer
    Private _cParticipantProgramList As New ClientList(Of cParticipantProgram)
    Private _cParticipantProgramDeletedList As New ClientList(Of cParticipantProgram)

    Public Property IsSignatureCaptured() As Boolean
        Get
            Return _blnsignatureCaptured
        End Get
        Set(ByVal value As Boolean)
            _blnsignatureCaptured = value
        End Set
    End Property

    ''' <summary>
    ''' Holds text. Validate compares it, trimmed and upper-cased, against "YES".
    ''' </summary>
    Public Property IsProvisionalProofOfId() As String
        Get
            Return _blnProvisionalProofOfId
        End Get
        Set(ByVal value As String)
            _blnProvisionalProofOfId = value
        End Set
    End Property
    ''' <summary>
    ''' Validate checks only whether this is above zero, which allows a blank proof code when
    ''' provisional proof is "YES".
    ''' </summary>
    Public Property ProvisionalCertificationNoProofOfIDMaxMonths() As Integer
        Get
            Return _provisionalCertificationNoProofOfIDMaxMonths
        End Get
        Set(ByVal value As Integer)
            _provisionalCertificationNoProofOfIDMaxMonths = value
        End Set
    End Property

    ''' <summary>
    ''' Uses RecordedDt's own clock date, month first. The "/" in a custom format becomes the
    ''' current culture's date separator.
    ''' </summary>
    Public ReadOnly Property RecordDtFormatted As String
        Get
            Return _RecordedDt.ToString("MM/dd/yyyy")
        End Get
    End Property

    ''' <summary>
    ''' The setter reads the getter's month-first text in that order, other text with the current
    ''' culture, and drops the time part. Text that does not parse, including an empty string,
    ''' gives DateTimeOffset.MinValue instead of an exception. The plain DateTime becomes a
    ''' DateTimeOffset using the local offset.
    ''' </summary>
    Public Property ShortDate() As String
        Get
            Return RecordedDt.ToString("MM/dd/yyyy")
        End Get
        Set(ByVal value As String)
            Dim recordDt As DateTime
            If DateTime.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, recordDt) OrElse DateTime.TryParse(value, recordDt) Then
                RecordedDt = New DateTime(recordDt.Year, recordDt.Month, recordDt.Day)
            Else
                RecordedDt = DateTimeOffset.MinValue
            End If
        End Set
    End Property
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' True when this record is new or changed, when any program needs saving, or when the deleted
    ''' list holds anything. The loop stops at the first program that needs saving. For example, an
    ''' unchanged record with two unchanged programs and one deleted program still returns True.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        CheckIfSaveNeeded = Me.isNew OrElse Me.isChanged
        If Not CheckIfSaveNeeded Then
            For Each rec As cParticipantProgram In _cParticipantProgramList
                CheckIfSaveNeeded = rec.CheckIfSaveNeeded()
                If CheckIfSaveNeeded Then Exit For
            Next
        End If
        CheckIfSaveNeeded = CheckIfSaveNeeded OrElse _cParticipantProgramDeletedList.Count > 0
    End Function

    ''' <summary>
    ''' Starts True only for an unchanged record, then prunes its children. Unchanged programs are
    ''' removed and disposed, and deleted programs that are still new are removed and disposed. Any
    ''' child that remains in either list turns the result False.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Dim index As Integer
        RemoveUnchanged = Not (Me.isNew OrElse Me.isChanged)

        index = 0
        ' The index moves on only when nothing is removed, because RemoveAt shifts the next item
        ' into the same slot. For [unchanged, changed, unchanged], the list ends as [changed] and
        ' the result is False.
        Do While index <= _cParticipantProgramList.Count - 1
            If _cParticipantProgramList.Item(index).RemoveUnchanged Then
                Dim IdCm As cParticipantProgram = _cParticipantProgramList.Item(index)
                _cParticipantProgramList.RemoveAt(index)
                IdCm.Dispose()
            Else
                index += 1
                RemoveUnchanged = False

            End If
        Loop

        index = 0
        Do While index <= _cParticipantProgramDeletedList.Count - 1
            ' A deleted program that is not new stays in the list, and its presence makes the
            ' result False.
            If _cParticipantProgramDeletedList.Item(index).isNew Then
                Dim IdCm As cParticipantProgram = _cParticipantProgramDeletedList.Item(index)
                _cParticipantProgramDeletedList.RemoveAt(index)
                IdCm.Dispose()
            Else
                index += 1
                RemoveUnchanged = False

            End If
        Loop

    End Function

    ''' <summary>
    ''' Copies through the parameterless constructor and the property setters, and clones each
    ''' program through its own CloneMe. The deleted list, the three validation settings and
    ''' IsSignatureCaptured keep their defaults in the copy.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantIdentity
        CloneMe = New cParticipantIdentity

        CloneMe.ID = Me._ID
        CloneMe.Part_ID = Me._Part_ID
        CloneMe.ProofOfIdentityCd = Me._ProofOfIdentityCd
        CloneMe.AffiidavitReasonCd = Me._AffiidavitReasonCd
        CloneMe.PhysicallySeenCd = Me._PhysicallySeenCd
        CloneMe.MedicalReasonCd = Me._MedicalReasonCd
        CloneMe.SI_ID = Me._SI_ID
        CloneMe.InsertStfpID = Me._InsertStfpID
        CloneMe.InsertDt = Me._InsertDt
        CloneMe.ModifyStfpID = Me._ModifyStfpID
        CloneMe.ModifyDt = Me._ModifyDt
        CloneMe.ConfirmationDt = Me._ConfirmationDt
        CloneMe.ConfirmationDtAsSaved = Me._ConfirmationDtAsSaved
        CloneMe.ConfirmationDtDate = Me._ConfirmationDtDate
        CloneMe.RecordedDt = Me._RecordedDt
        CloneMe.RecordedDtAsSaved = Me._RecordedDtAsSaved
        CloneMe.RecordedDtDate = Me._RecordedDtDate
        CloneMe.UseHIECd = Me._UseHIECd
        For Each rec As cParticipantProgram In _cParticipantProgramList
            CloneMe.cParticipantProgramList.Add(rec.CloneMe)
        Next

    End Function

#End Region

End Class
