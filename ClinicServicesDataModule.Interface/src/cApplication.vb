' Represents an application whose type code, date fields and two child lists (participant statuses
' and certifications) live here, and works out which certification or status applies on a given
' day. The flags IsVOC and IsPreCertify rewrite ApplicationTypeCd. Setting IsVOC to False also
' clears the four VOC dates, which Validate checks only while the code is VOC. Certification
' lookups filter cCertificationList through private predicate functions. CertificationAsOf passes
' its date to its predicate through the shared _asOfDate field, so that field must be set before
' FindAll runs. CheckIfSaveNeeded, RemoveUnchanged and CloneMe walk the same child lists to
' detect, prune and copy pending changes.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports TALMEBEX.Infrastructure.[Interface].WICExtensions
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable, HasSelfValidation>
Partial Public Class cApplication
    Inherits cWICBusinessObject


#Region " Fields "
    ''' <summary>
    ''' Holds the date that CurrentCertificationsAsOf compares against. FindAll passes only the
    ''' certification to its predicate, so CertificationAsOf stores its argument here first. Until
    ''' then the field keeps the moment the object was constructed, and a clone gets its own
    ''' construction time.
    ''' </summary>
    Private _asOfDate As DateTime = Date.Now

#End Region
End Class


#Region " Called First "
Partial Public Class cApplication

#Region " Fields, Enums, Constants "
    Public ReadOnly Property ApplicationLocalDate As Date
        Get
            ' Converts the stored offset to this machine's local zone before dropping the time, so
            ' the result can differ from ApplicationDt.Date. For example, 02:00 at +00:00 read on
            ' a machine at -05:00 becomes 21:00 on the previous day.
            Return _ApplicationDt.ToLocalTime().Date
        End Get
    End Property

    ''' <summary>
    ''' Returns the as-saved value only when both values exist and the current value's clock time
    ''' equals the as-saved instant converted to local time. Otherwise it returns the current value,
    ''' which may be Nothing. Example: a saved 00:00 at -05:00 on a -05:00 machine has a
    ''' LocalDateTime of 00:00, so a current value whose DateTime is 00:00 on that day returns the
    ''' saved object with its saved offset.
    ''' </summary>
    Public ReadOnly Property VOCBenefitStartDtToUse As DateTimeOffset?
        Get
            'VOCBenefitStartDtAsSaved is used for a sanity check, in this case hhtp-screen
            'uses the as-saved value if the med-screen date has not changed.
            If Not VOCBenefitStartDtAsSaved.HasValue Then Return VOCBenefitStartDt
            If VOCBenefitStartDt.HasValue Then
                ' DateTime drops the current value's offset, while LocalDateTime converts the
                ' saved one to local time. A current value that differs from the saved one only in
                ' its offset can therefore still match.
                If VOCBenefitStartDt.Value.DateTime = VOCBenefitStartDtAsSaved.Value.LocalDateTime Then
                    Return VOCBenefitStartDtAsSaved
                End If
            End If
            Return VOCBenefitStartDt
        End Get
    End Property

    ''' <summary>
    ''' Follows the same rule as VOCBenefitStartDtToUse, applied to the benefit end date and its
    ''' as-saved value.
    ''' </summary>
    Public ReadOnly Property VOCBenefitEndDtToUse As DateTimeOffset?
        Get
            'VOCBenefitEndDtAsSaved is used for a sanity check, in this case hhtp-screen
            'uses the as-saved value if the med-screen date has not changed.
            If Not VOCBenefitEndDtAsSaved.HasValue Then Return VOCBenefitEndDt
            If VOCBenefitEndDt.HasValue Then
                If VOCBenefitEndDt.Value.DateTime = VOCBenefitEndDtAsSaved.Value.LocalDateTime Then
                    Return VOCBenefitEndDtAsSaved
                End If
            End If
            Return VOCBenefitEndDt
        End Get
    End Property

#End Region

#Region " Validation "

    'New Validation routine for verified crtcn data

    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)

        ' Every check below runs only for VOC applications, and each one adds its own result
        ' independently, so one date can collect several results. For example, a benefit start
        ' after today can add both 9024 and 9009. Each result carries the field labels, the code
        ' and this object.
        If Me.IsVOC Then
            'CR-704
            If Not VOCLastCertBegDt.HasValue OrElse VOCLastCertBegDt.Value.Date = Nothing Then
                ' A date counts as missing when it is Nothing or when its date part equals
                ' Nothing, which for a Date is the default value DateTime.MinValue. Either case
                ' adds 9001 with the field label.
                Dim fields As New List(Of String)
                fields.Add("Certification Start Date")
                results.AddResult(New WICValidationResult(fields, "9001", Me, String.Empty, Nothing, Nothing))
            End If
            ' Applies the same missing-date rule to the certification end date.
            If Not VOCLastCertEndDt.HasValue OrElse VOCLastCertEndDt.Value.Date = Nothing Then
                Dim fields As New List(Of String)
                fields.Add("Certification End Date")
                results.AddResult(New WICValidationResult(fields, "9001", Me, String.Empty, Nothing, Nothing))
            End If

            If Not VOCBenefitStartDt.HasValue OrElse VOCBenefitStartDt.Value.Date = Nothing Then
                Dim fields As New List(Of String)
                fields.Add("Last Benefits Start Date")
                results.AddResult(New WICValidationResult(fields, "9001", Me, String.Empty, Nothing, Nothing))
            End If
            ' Compares against Date.Today, the local date. A start of today passes and a start of
            ' tomorrow adds 9024. The .Date of the offset value is the clock date in its own
            ' offset, not converted to local time.
            If VOCBenefitStartDt.HasValue Then
                If VOCBenefitStartDt.Value.Date > Date.Today Then
                    Dim fields As New List(Of String)
                    fields.Add("Last Benefits Start Date")
                    results.AddResult(New WICValidationResult(fields, "9024", Me, String.Empty, Nothing, Nothing))
                End If
            End If

            ' Requires the benefit start to fall in the half-open range from the certification
            ' start (inclusive) to the certification end (exclusive). With a certification from
            ' today-30 to today+30, a benefit start of today+30 adds 9009 and a start of today-30
            ' does not. The check is skipped when any of the three dates is missing.
            If VOCBenefitStartDt.HasValue Then
                If VOCLastCertBegDt.HasValue Then
                    If VOCLastCertEndDt.HasValue Then
                        If VOCBenefitStartDt.Value.Date < VOCLastCertBegDt.Value.Date OrElse VOCBenefitStartDt.Value.Date >= VOCLastCertEndDt.Value.Date Then
                            Dim fields As New List(Of String)
                            fields.Add("Last Benefits Start Date")
                            fields.Add("Certification Start Date")
                            fields.Add("Certification End Date")
                            results.AddResult(New WICValidationResult(fields, "9009", Me, String.Empty, Nothing, Nothing))
                        End If
                    End If
                End If
            End If

            ' Applies the same missing-date rule to the benefit end date.
            If Not VOCBenefitEndDt.HasValue OrElse VOCBenefitEndDt.Value.Date = Nothing Then
                Dim fields As New List(Of String)
                fields.Add("Last Benefits End Date")
                results.AddResult(New WICValidationResult(fields, "9001", Me, String.Empty, Nothing, Nothing))
            End If

            ' A certification start later than today's local date adds 9024, and a start of today
            ' passes.
            If VOCLastCertBegDt.HasValue Then
                If VOCLastCertBegDt.Value.Date > Date.Today Then
                    Dim fields As New List(Of String)
                    fields.Add("Certification Start Date")
                    results.AddResult(New WICValidationResult(fields, "9024", Me, String.Empty, Nothing, Nothing))
                End If
            End If

            ' A certification end earlier than today adds 9023, and an end of today passes.
            If VOCLastCertEndDt.HasValue Then
                If VOCLastCertEndDt.Value.Date < Date.Today Then
                    Dim fields As New List(Of String)
                    fields.Add("Certification End Date")
                    results.AddResult(New WICValidationResult(fields, "9023", Me, String.Empty, Nothing, Nothing))
                End If
            End If

            ' Only an end strictly earlier than the start adds 9022, so equal start and end dates
            ' are accepted. The field list names the end date first.
            If VOCLastCertEndDt.HasValue Then
                If VOCLastCertBegDt.HasValue Then
                    If VOCLastCertEndDt.Value.Date < VOCLastCertBegDt.Value.Date Then
                        Dim fields As New List(Of String)
                        fields.Add("Certification End Date")
                        fields.Add("Certification Start Date")
                        results.AddResult(New WICValidationResult(fields, "9022", Me, String.Empty, Nothing, Nothing))
                    End If
                End If
            End If

            ' Applies the same ordering rule to the benefit dates, so a benefit end on the same
            ' day as the start passes.
            If VOCBenefitStartDt.HasValue Then
                If VOCBenefitEndDt.HasValue Then
                    If VOCBenefitEndDt.Value.Date < VOCBenefitStartDt.Value.Date Then
                        Dim fields As New List(Of String)
                        fields.Add("Last Benefits End Date")
                        fields.Add("Last Benefits Start Date")
                        results.AddResult(New WICValidationResult(fields, "9022", Me, String.Empty, Nothing, Nothing))
                    End If
                End If
            End If

        End If

    End Sub

    Public ReadOnly Property IsProvisionalCertification As Boolean
        Get
            ' Compares the raw code exactly and case-sensitively with no trimming, unlike
            ' IsPreCertify and IsVOC, so a padded "PROV " reads False.
            Return _ApplicationTypeCd = "PROV"
        End Get
    End Property

    Public ReadOnly Property ApplicationType As String
        Get
            Dim app As String = String.Empty
            ' Creates a new CodeService on every read and looks up the description for the current
            ' type code in the application-type category. Reading the property in a loop therefore
            ' costs one lookup per read.
            Dim codeSvc As New TALMEBEX.CodeController.Services.CodeService()

            app = codeSvc.GetCodeDescription(WIC_Code_Category_ClinicServices_Code.App_Type_cd, _ApplicationTypeCd)

            Return app
        End Get
    End Property

    Public Property IsPreCertify As Boolean
        Get
            ' Returns True only when the trimmed code is exactly "PREC", compared
            ' case-sensitively. Return Nothing for a Boolean yields False.
            If Not String.IsNullOrEmpty(Me._ApplicationTypeCd) Then
                If Me._ApplicationTypeCd.Trim() = "PREC" Then
                    Return True
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal value As Boolean)

            'CR 695
            If value Then
                ' Setting True overwrites any code, including VOC, with PREC.
                Me._ApplicationTypeCd = "PREC"
            Else
                ' Setting False moves the code to REG unless it is blank, VOC or already REG
                ' (trimmed, case-insensitive). Clearing the flag on a VOC application therefore
                ' keeps it VOC, and a null code stays null.
                If Not String.IsNullOrWhiteSpace(Me._ApplicationTypeCd) _
                    AndAlso Not Me._ApplicationTypeCd.Trim().Equals("VOC", System.StringComparison.CurrentCultureIgnoreCase) _
                    AndAlso Not Me._ApplicationTypeCd.Trim().Equals("REG".Trim(), System.StringComparison.CurrentCultureIgnoreCase) Then
                    Me._ApplicationTypeCd = "REG"
                End If
            End If

        End Set

    End Property

    Public Property IsVOC As Boolean
        Get
            ' Returns True only when the trimmed code is exactly "VOC", compared case-sensitively.
            ' Otherwise it returns False through Return Nothing.
            If Not String.IsNullOrWhiteSpace(Me._ApplicationTypeCd) Then
                If Me._ApplicationTypeCd.Trim() = "VOC" Then
                    Return True
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal value As Boolean)
            ' Setting True replaces only a non-blank code that is not already VOC. A null or
            ' whitespace code is left unchanged, so IsVOC still reads False afterward.
            If value Then
                If Not String.IsNullOrWhiteSpace(Me._ApplicationTypeCd) Then
                    If Not Me._ApplicationTypeCd.Trim().Equals("VOC".Trim(), System.StringComparison.CurrentCultureIgnoreCase) Then
                        Me._ApplicationTypeCd = "VOC"
                    End If
                End If

            Else
                ' Setting False moves the code to REG unless it is blank, PREC or already REG,
                ' compared trimmed and case-insensitively.
                If Not String.IsNullOrWhiteSpace(Me._ApplicationTypeCd) _
                    AndAlso Not Me._ApplicationTypeCd.Trim().Equals("PREC", System.StringComparison.CurrentCultureIgnoreCase) _
                    AndAlso Not Me._ApplicationTypeCd.Trim().Equals("REG".Trim(), System.StringComparison.CurrentCultureIgnoreCase) Then
                    Me._ApplicationTypeCd = "REG"
                End If
                ' Every False assignment clears the four VOC dates, even when the code was PREC or
                ' REG, so Validate and the ToUse properties see no current VOC dates. The matching
                ' AsSaved and Date properties are not touched here.
                Me.VOCLastCertBegDt = Nothing
                Me.VOCLastCertEndDt = Nothing
                Me.VOCBenefitStartDt = Nothing
                Me.VOCBenefitEndDt = Nothing
            End If
        End Set
    End Property

    Public Property FormattedDate As String
        Get
            ' Formats the date part of ApplicationDt in its own offset, using the current
            ' culture's short date pattern.
            Return Me.ApplicationDt.Date.ToShortDateString()
        End Get
        Set(ByVal value As String)
            ' Parses with the current culture and relies on the implicit
            ' DateTime-to-DateTimeOffset conversion, which gives a parsed time of unspecified kind
            ' the local offset. Text that cannot be parsed makes DateTime.Parse throw
            ' FormatException.
            Me.ApplicationDt = (DateTime.Parse(value))
        End Set
    End Property

    Public ReadOnly Property FormattedEndDate As String
        Get
            Dim s As String = String.Empty
            ' Returns an empty string when there is no end date. Otherwise it returns the clock
            ' date in the value's own offset, short-date formatted.
            If Me.ApplicationEndDt.HasValue Then s = Me.ApplicationEndDt.Value.DateTime.ToShortDateString()
            Return s
        End Get
    End Property

    Public ReadOnly Property AreThereAnyFutureDatedCertifications As Boolean
        Get
            Dim ret As Boolean = False
            ' Stops at the first certification that starts after today's local date. A
            ' certification starting today is not future dated, and an empty list gives False.
            For Each cert In cCertificationList
                If cert.StartDt.Date.CompareTo(Date.Now.Date) > 0 Then
                    ret = True
                    Exit For
                End If
            Next
            Return ret
        End Get

    End Property

    Public ReadOnly Property LatestCertification As cCertification
        Get
            Dim ret As cCertification = Nothing


            ' Scans every certification and keeps the latest start date. Equal start dates are
            ' settled by the later InsertDt, and a full tie keeps the one met first. Example:
            ' starts of today-20, today-10 inserted earlier and today-10 inserted later return the
            ' later-inserted today-10 entry. An empty list gives Nothing.
            For Each cert In cCertificationList

                    If ret Is Nothing Then
                        ret = cert
                    Else
                    If ret.StartDt.Date.CompareTo(cert.StartDt.Date) < 0 Then
                        ret = cert
                    ElseIf ret.StartDt.Date.CompareTo(cert.StartDt.Date) = 0 Then
                        If ret.InsertDt.CompareTo(cert.InsertDt) < 0 Then
                            ret = cert
                        End If
                    End If
                End If

            Next
            Return ret
        End Get
    End Property
    Public ReadOnly Property FirstCertification As cCertification
        Get
            Dim ret As cCertification = Nothing


            ' Works as the mirror image of LatestCertification: the earliest start date wins, and
            ' ties go to the earlier InsertDt.
            For Each cert In cCertificationList

                If ret Is Nothing Then
                    ret = cert
                Else
                    If ret.StartDt.Date.CompareTo(cert.StartDt.Date) > 0 Then
                        ret = cert
                    ElseIf ret.StartDt.Date.CompareTo(cert.StartDt.Date) = 0 Then
                        If ret.InsertDt.CompareTo(cert.InsertDt) > 0 Then
                            ret = cert
                        End If
                    End If
                End If

            Next
            Return ret
        End Get
    End Property
    Public ReadOnly Property FutureCertification As cCertification
        Get
            Dim ret As cCertification = Nothing

            ' Returns the first certification in list order whose start is after today, which is
            ' not necessarily the one starting soonest. It returns Nothing if none qualifies.
            For Each cert In cCertificationList

                If cert.StartDt.Date.CompareTo(Date.Now.Date) > 0 Then
                    ret = cert
                    Exit For
                End If
            Next

            Return ret
        End Get
    End Property
    Public ReadOnly Property CurrentCertification As cCertification
        Get
            Dim ret As cCertification = Nothing
            Dim currentCerts As New ClientList(Of cCertification)
            ' CurrentCertifications keeps only certifications that have started by today and does
            ' not test the end date. The loop then picks the latest start date, with ties going to
            ' the later InsertDt.
            currentCerts.AddRange(cCertificationList.FindAll(AddressOf CurrentCertifications))


            For Each cert In currentCerts
                If ret Is Nothing Then
                    ret = cert
                Else
                    If ret.StartDt.Date.CompareTo(cert.StartDt.Date) < 0 Then
                        ret = cert
                    ElseIf ret.StartDt.Date.CompareTo(cert.StartDt.Date) = 0 Then
                        If ret.InsertDt.CompareTo(cert.InsertDt) < 0 Then
                            ret = cert
                        End If
                    End If
                End If
            Next

            Return ret
        End Get
    End Property

    Public ReadOnly Property CurrentCertificationWithinRange As cCertification
        Get
            Dim ret As cCertification = Nothing
            Dim currentCerts As New ClientList(Of cCertification)
            ' Filters to certifications whose start-to-end range includes today, with both ends
            ' inclusive.
            currentCerts.AddRange(cCertificationList.FindAll(AddressOf CurrentCertificationsWithinRange))
            currentCerts.SortList("StartLocalDate", ComponentModel.ListSortDirection.Descending)

            ' The result changes only on a strictly later start date, so it holds the greatest
            ' start date. On ties it holds whichever entry comes first after the sort, and
            ' InsertDt is not consulted.
            For Each cert In currentCerts
                If ret Is Nothing Then
                    ret = cert
                Else
                    'If certification start date is greater in the loop then retain the value.
                    If ret.StartDt.Date < cert.StartDt.Date Then
                        ret = cert
                    End If
                End If

            Next

            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Return the Certification as of the given asOfDate parameter.
    ''' </summary>
    ''' <param name="asOfDate">Date as of which the Certification is needed.</param>
    ''' <returns>Current Certification which has start date earlier or on the asOfDate and end date on or later than the asOfDate.</returns>
    ''' <remarks>Even though the certification Start Date &lt;= asOfDate, this function may return nothing as the end date does not meet the criteria.</remarks>
    Public Function CertificationAsOf(asOfDate As Date) As cCertification
        Dim ret As cCertification = Nothing
        Dim currentCerts As New ClientList(Of cCertification)

        ' This must be set before FindAll, because CurrentCertificationsAsOf reads the field
        ' rather than a parameter. The value stays in the field after this call returns.
        _asOfDate = asOfDate
        ' Example: given one certification covering today-60 to today-1 and another covering
        ' today-30 to today+30, an asOfDate of today returns the second and an asOfDate of
        ' today-45 returns the first.
        currentCerts.AddRange(cCertificationList.FindAll(AddressOf CurrentCertificationsAsOf))
        currentCerts.SortList("StartDt", ComponentModel.ListSortDirection.Descending)

        For Each cert In currentCerts
            If ret Is Nothing Then
                ret = cert
            Else
                'If certification start date is greater in the loop then retain the value.
                If ret.StartDt.Date < cert.StartDt.Date Then
                    ret = cert
                End If
            End If
        Next

        Return ret
    End Function

    Public ReadOnly Property CurrentParticipantStatus As cParticipantStatus
        Get
            Dim ret As cParticipantStatus = Nothing
            Dim maxRecordedDt As Date? = Nothing
            Dim tempList As New ClientList(Of cParticipantStatus)

            ' Copies the entries into a temporary list, so sorting does not reorder
            ' cParticipantStatusList itself.
            tempList.AddRange(cParticipantStatusList)
            tempList.SortList("RecordedDt", System.ComponentModel.ListSortDirection.Descending)

            ' The running maximum starts at the first entry and only moves up, and an entry
            ' replaces the result whenever it is at least that maximum. Whatever the sort did, the
            ' result is the last entry in iteration order with the greatest RecordedDt.DateTime.
            ' Example: values 5, 3, 7, 7 end on the second 7. An empty list gives Nothing.
            For Each status In tempList

                If Not maxRecordedDt.HasValue Then
                    maxRecordedDt = status.RecordedDt.DateTime
                End If

                If status.RecordedDt.DateTime >= maxRecordedDt.Value Then
                    ret = status
                    maxRecordedDt = status.RecordedDt.DateTime
                End If

            Next

            Return ret
        End Get
    End Property

    Public ReadOnly Property CurrentParticipantStatusToday As cParticipantStatus
        Get
            Dim ret As cParticipantStatus = Nothing
            Dim maxRecordedDt As Date? = Nothing
            Dim maxInsertDt As Date? = Nothing
            Dim tempList As New ClientList(Of cParticipantStatus)

            ' Only statuses recorded on or before today's local date are kept, so future-recorded
            ' statuses are ignored. The selection below then follows the same rule as
            ' CurrentParticipantStatus.
            For Each ps In Me.cParticipantStatusList
                If ps.RecordedDt.Date <= Date.Now.Date Then
                    tempList.Add(ps)
                End If
            Next
            tempList.SortList("RecordedDt", System.ComponentModel.ListSortDirection.Descending)

            For Each status In tempList

                If Not maxRecordedDt.HasValue Then
                    maxRecordedDt = status.RecordedDt.DateTime
                End If

                If Not maxInsertDt.HasValue Then
                    maxInsertDt = status.InsertDt
                End If
                If status.RecordedDt.DateTime >= maxRecordedDt.Value Then
                    ret = status
                    maxRecordedDt = status.RecordedDt.DateTime
                End If

            Next

            Return ret
        End Get
    End Property


    Public Function CreateParticipantStatus(ByVal statusCd As String, changeReasonCd As String) As cParticipantStatus
        ' Binds the new status to this application's ID and appends it to the live list. Later
        ' status queries, CheckIfSaveNeeded and CloneMe therefore all include it.
        Dim ret As cParticipantStatus = New cParticipantStatus(True, ID)
        ret.WICStatusCd = WICExtensions.AssignCode(statusCd)
        ret.ChangeReasonCd = WICExtensions.AssignCode(changeReasonCd)
        cParticipantStatusList.Add(ret)
        Return ret
    End Function

    Public Function GetParticipantStatus(ByVal asofDate As Date) As cParticipantStatus

        Dim currentStatus As cParticipantStatus = Nothing
        ' Keeps, in a single pass without sorting, the entry with the latest RecordedDt date on or
        ' before asofDate. Same-day entries go to the later or equal InsertDt, so an exact tie
        ' picks the later entry in the list. Example: with asofDate today, entries for day -2, day
        ' -1 inserted at 09:00 and day -1 inserted at 10:00 return the 10:00 entry.
        For Each ps In cParticipantStatusList
            If ps.RecordedDt.Date <= asofDate.Date Then
                If currentStatus Is Nothing Then
                    currentStatus = ps
                ElseIf ps.RecordedDt.Date > currentStatus.RecordedDt.Date Then
                    currentStatus = ps
                ElseIf ps.RecordedDt.Date = currentStatus.RecordedDt.Date AndAlso ps.InsertDt >= currentStatus.InsertDt Then
                    currentStatus = ps
                End If
            End If
        Next

        Return currentStatus
    End Function
    ''' <summary>
    ''' Serves as the predicate for CurrentCertification. It returns True for a non-null
    ''' certification whose start date is on or before today's local date, without checking the end
    ''' date.
    ''' </summary>
    Private Function CurrentCertifications(ByVal certification As cCertification) As Boolean
        Dim ret As Boolean = False
        Dim today As Date = Date.Now

        If certification IsNot Nothing Then
            If certification.StartDt.Date <= today.Date Then
                ret = True
            End If
        End If

        Return ret

    End Function
    ''' <summary>
    ''' Serves as the predicate for CurrentCertificationWithinRange. It returns True when today lies
    ''' between StartDt and CertificationEndDt, with both bounds inclusive.
    ''' </summary>
    Private Function CurrentCertificationsWithinRange(ByVal certification As cCertification) As Boolean
        Dim ret As Boolean = False
        Dim today As Date = Date.Now

        If certification.CertificationEndDt.Date >= today.Date Then
            If certification.StartDt.Date <= today.Date Then
                ret = True
            End If
        End If

        Return ret

    End Function

    ''' <summary>
    ''' Serves as the predicate for CertificationAsOf, with both bounds inclusive. It reads
    ''' _asOfDate, so it reflects the requested date only after CertificationAsOf has stored it.
    ''' </summary>
    Private Function CurrentCertificationsAsOf(ByVal certification As cCertification) As Boolean
        Dim ret As Boolean = False
        Dim asOfDateVar As Date = _asOfDate

        If certification.CertificationEndDt.Date >= asOfDateVar.Date Then
            If certification.StartDt.Date <= asOfDateVar.Date Then
                ret = True
            End If
        End If

        Return ret

    End Function

#End Region

End Class
#End Region


#Region " Initialize View Model (Has No Validations) "

Partial Public Class cApplication

#Region " Constructor "

    ''' <summary>
    ''' Leaves every field at its default, such as Guid.Empty for ID and Nothing for the type code,
    ''' and creates empty child lists from the field initializers. CloneMe uses this constructor and
    ''' then copies values in.
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

#Region " Managed Properties "


#End Region


#Region " cParticipantStatusList Property "

    ''' <summary>
    ''' Current List of Participant Status Objects
    ''' </summary>
    Private _cParticipantStatusList As New ClientList(Of cParticipantStatus)
    ''' <summary>
    ''' The setter swaps the whole list. CheckIfSaveNeeded, RemoveUnchanged and CloneMe read the
    ''' backing field, so they follow whichever list was last assigned.
    ''' </summary>
    Public Overridable Property cParticipantStatusList As ClientList(Of cParticipantStatus)
        Get
            Return _cParticipantStatusList
        End Get
        Set(value As ClientList(Of cParticipantStatus))
            _cParticipantStatusList = value
        End Set
    End Property

    ''' <summary>
    ''' Any entry here makes CheckIfSaveNeeded return True. RemoveUnchanged discards entries still
    ''' marked new and keeps the rest.
    ''' </summary>
    Private _cParticipantStatusDeletedList As New ClientList(Of cParticipantStatus)
    Public Overridable Property cParticipantStatusDeletedList As ClientList(Of cParticipantStatus)
        Get
            Return _cParticipantStatusDeletedList
        End Get
        Set(value As ClientList(Of cParticipantStatus))
            _cParticipantStatusDeletedList = value
        End Set
    End Property

#End Region

#Region " cCertificationList Property "

    ''' <summary>
    ''' Current List of Certification Objects
    ''' </summary>
    Private _cCertificationList As New ClientList(Of cCertification)
    ''' <summary>
    ''' The setter replaces the whole list, as with cParticipantStatusList. Every certification
    ''' lookup above reads from this list.
    ''' </summary>
    Public Overridable Property cCertificationList As ClientList(Of cCertification)
        Get
            Return _cCertificationList
        End Get
        Set(value As ClientList(Of cCertification))
            _cCertificationList = value
        End Set
    End Property

    Private _cCertificationDeletedList As New ClientList(Of cCertification)
    ''' <summary>
    ''' Follows the same rules as the deleted-status list: a non-empty list forces a save, and
    ''' RemoveUnchanged discards entries still marked new.
    ''' </summary>
    Public Overridable Property cCertificationDeletedList As ClientList(Of cCertification)
        Get
            Return _cCertificationDeletedList
        End Get
        Set(value As ClientList(Of cCertification))
            _cCertificationDeletedList = value
        End Set
    End Property

#End Region


End Class
#End Region


#Region " Initialize Entity (Really Has No Defaults) "

Partial Public Class cApplication
    Inherits cWICBusinessObject

#Region " Constructor "

    ''' <summary>
    ''' With isNew True, assigns a fresh Guid, the REG type code, the local current time as
    ''' ApplicationDt and the UTC current time as InsertDt. With False, every field keeps its
    ''' default.
    ''' </summary>
    Sub New(isNew As Boolean)
        If isNew Then


                _ID = Guid.NewGuid()
                _ApplicationTypeCd = "REG"

                _ApplicationDt = DateTime.Now
                _InsertDt = DateTime.UtcNow


            ' Initialize all Non Nullable Fields
        End If
    End Sub

#End Region

#Region " Auto-Generated Managed Properties "
    'Auto-Generated CRUD

    ''' <summary>
    ''' ID
    ''' </summary>
    Private _ID As Guid
    Public Overridable Property ID As Guid
        Get
            Return _ID
        End Get
        Set(value As Guid)
            _ID = value
        End Set
    End Property
    ''' <summary>
    ''' References Part table
    ''' </summary>
    Private _Part_ID As Guid
    Public Overridable Property Part_ID As Guid
        Get
            Return _Part_ID
        End Get
        Set(value As Guid)
            _Part_ID = value
        End Set
    End Property
    ''' <summary>
    ''' References Application_Type table
    ''' </summary>
    Private _ApplicationTypeCd As String
    ''' <summary>
    ''' IsVOC, IsPreCertify and IsProvisionalCertification all read this code. Assigning it directly
    ''' skips the clearing of the VOC dates that IsVOC = False performs.
    ''' </summary>
    Public Overridable Property ApplicationTypeCd As String
        Get
            Return _ApplicationTypeCd
        End Get
        Set(value As String)
            _ApplicationTypeCd = value
        End Set
    End Property
    ''' <summary>
    ''' References staff_profile table
    ''' </summary>
    Private _InsertStfpID As Guid
    Public Overridable Property InsertStfpID As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(value As Guid)
            _InsertStfpID = value
        End Set
    End Property
    ''' <summary>
    ''' Insert Date/Time
    ''' </summary>
    Private _InsertDt As DateTime
    Public Overridable Property InsertDt As DateTime
        Get
            Return _InsertDt
        End Get
        Set(value As DateTime)
            _InsertDt = value
        End Set
    End Property
    ''' <summary>
    ''' References staff_profile table
    ''' </summary>
    Private _ModifyStfpID As Guid
    Public Overridable Property ModifyStfpID As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(value As Guid)
            _ModifyStfpID = value
        End Set
    End Property
    ''' <summary>
    ''' Modify Date/Time
    ''' </summary>
    Private _ModifyDt As DateTime
    Public Overridable Property ModifyDt As DateTime
        Get
            Return _ModifyDt
        End Get
        Set(value As DateTime)
            _ModifyDt = value
        End Set
    End Property
    ''' <summary>
    ''' Date/Time
    ''' </summary>
    Private _ApplicationDt As DateTimeOffset
    Public Overridable Property ApplicationDt As DateTimeOffset
        Get
            Return _ApplicationDt
        End Get
        Set(value As DateTimeOffset)
            _ApplicationDt = value
        End Set
    End Property
    ''' <summary>
    ''' Date/Time As Saved
    ''' </summary>
    Private _ApplicationDtAsSaved As DateTimeOffset
    Public Overridable Property ApplicationDtAsSaved As DateTimeOffset
        Get
            Return _ApplicationDtAsSaved
        End Get
        Set(value As DateTimeOffset)
            _ApplicationDtAsSaved = value
        End Set
    End Property
    ''' <summary>
    ''' Date
    ''' </summary>
    Private _ApplicationDtDate As Date
    Public Overridable Property ApplicationDtDate As Date
        Get
            Return _ApplicationDtDate
        End Get
        Set(value As Date)
            _ApplicationDtDate = value
        End Set
    End Property
    ''' <summary>
    ''' CertificationBeginDate
    ''' </summary>
    Private _VOCLastCertBegDt As DateTimeOffset?
    ''' <summary>
    ''' Validate checks this date while the application is VOC, and IsVOC = False clears it.
    ''' </summary>
    Public Overridable Property VOCLastCertBegDt As DateTimeOffset?
        Get
            Return _VOCLastCertBegDt
        End Get
        Set(value As DateTimeOffset?)
            _VOCLastCertBegDt = value
        End Set
    End Property
    ''' <summary>
    ''' Date/Time As Saved
    ''' </summary>
    Private _VOCLastCertBegDtAsSaved As DateTimeOffset?
    Public Overridable Property VOCLastCertBegDtAsSaved As DateTimeOffset?
        Get
            Return _VOCLastCertBegDtAsSaved
        End Get
        Set(value As DateTimeOffset?)
            _VOCLastCertBegDtAsSaved = value
        End Set
    End Property
    ''' <summary>
    ''' Date
    ''' </summary>
    Private _VOCLastCertBegDtDate As Date?
    Public Overridable Property VOCLastCertBegDtDate As Date?
        Get
            Return _VOCLastCertBegDtDate
        End Get
        Set(value As Date?)
            _VOCLastCertBegDtDate = value
        End Set
    End Property
    ''' <summary>
    ''' CertificationEndDate
    ''' </summary>
    Private _VOCLastCertEndDt As DateTimeOffset?
    Public Overridable Property VOCLastCertEndDt As DateTimeOffset?
        Get
            Return _VOCLastCertEndDt
        End Get
        Set(value As DateTimeOffset?)
            _VOCLastCertEndDt = value
        End Set
    End Property
    ''' <summary>
    ''' Date/Time As Saved
    ''' </summary>
    Private _VOCLastCertEndDtAsSaved As DateTimeOffset?
    Public Overridable Property VOCLastCertEndDtAsSaved As DateTimeOffset?
        Get
            Return _VOCLastCertEndDtAsSaved
        End Get
        Set(value As DateTimeOffset?)
            _VOCLastCertEndDtAsSaved = value
        End Set
    End Property
    ''' <summary>
    ''' Date
    ''' </summary>
    Private _VOCLastCertEndDtDate As Date?
    Public Overridable Property VOCLastCertEndDtDate As Date?
        Get
            Return _VOCLastCertEndDtDate
        End Get
        Set(value As Date?)
            _VOCLastCertEndDtDate = value
        End Set
    End Property
    ''' <summary>
    ''' BenefitsStartDate
    ''' </summary>
    Private _VOCBenefitStartDt As DateTimeOffset?
    Public Overridable Property VOCBenefitStartDt As DateTimeOffset?
        Get
            Return _VOCBenefitStartDt
        End Get
        Set(value As DateTimeOffset?)
            _VOCBenefitStartDt = value
        End Set
    End Property
    ''' <summary>
    ''' Date/Time As Saved
    ''' </summary>
    Private _VOCBenefitStartDtAsSaved As DateTimeOffset?
    ''' <summary>
    ''' VOCBenefitStartDtToUse compares this value against VOCBenefitStartDt to decide which of the
    ''' two to return.
    ''' </summary>
    Public Overridable Property VOCBenefitStartDtAsSaved As DateTimeOffset?
        Get
            Return _VOCBenefitStartDtAsSaved
        End Get
        Set(value As DateTimeOffset?)
            _VOCBenefitStartDtAsSaved = value
        End Set
    End Property
    ''' <summary>
    ''' Date
    ''' </summary>
    Private _VOCBenefitStartDtDate As Date?
    Public Overridable Property VOCBenefitStartDtDate As Date?
        Get
            Return _VOCBenefitStartDtDate
        End Get
        Set(value As Date?)
            _VOCBenefitStartDtDate = value
        End Set
    End Property
    ''' <summary>
    ''' BenefitsEndDate
    ''' </summary>
    Private _VOCBenefitEndDt As DateTimeOffset?
    Public Overridable Property VOCBenefitEndDt As DateTimeOffset?
        Get
            Return _VOCBenefitEndDt
        End Get
        Set(value As DateTimeOffset?)
            _VOCBenefitEndDt = value
        End Set
    End Property
    ''' <summary>
    ''' Date/Time As Saved
    ''' </summary>
    Private _VOCBenefitEndDtAsSaved As DateTimeOffset?
    ''' <summary>
    ''' VOCBenefitEndDtToUse compares this value against VOCBenefitEndDt to decide which of the two
    ''' to return.
    ''' </summary>
    Public Overridable Property VOCBenefitEndDtAsSaved As DateTimeOffset?
        Get
            Return _VOCBenefitEndDtAsSaved
        End Get
        Set(value As DateTimeOffset?)
            _VOCBenefitEndDtAsSaved = value
        End Set
    End Property
    ''' <summary>
    ''' Date
    ''' </summary>
    Private _VOCBenefitEndDtDate As Date?
    Public Overridable Property VOCBenefitEndDtDate As Date?
        Get
            Return _VOCBenefitEndDtDate
        End Get
        Set(value As Date?)
            _VOCBenefitEndDtDate = value
        End Set
    End Property
    ''' <summary>
    ''' ApplicationEndDate
    ''' </summary>
    Private _ApplicationEndDt As DateTimeOffset?
    ''' <summary>
    ''' FormattedEndDate reads this value and shows an empty string when it is Nothing.
    ''' </summary>
    Public Overridable Property ApplicationEndDt As DateTimeOffset?
        Get
            Return _ApplicationEndDt
        End Get
        Set(value As DateTimeOffset?)
            _ApplicationEndDt = value
        End Set
    End Property
    ''' <summary>
    ''' Date/Time As Saved
    ''' </summary>
    Private _ApplicationEndDtAsSaved As DateTimeOffset?
    Public Overridable Property ApplicationEndDtAsSaved As DateTimeOffset?
        Get
            Return _ApplicationEndDtAsSaved
        End Get
        Set(value As DateTimeOffset?)
            _ApplicationEndDtAsSaved = value
        End Set
    End Property
    ''' <summary>
    ''' Date
    ''' </summary>
    Private _ApplicationEndDtDate As Date?
    Public Overridable Property ApplicationEndDtDate As Date?
        Get
            Return _ApplicationEndDtDate
        End Get
        Set(value As Date?)
            _ApplicationEndDtDate = value
        End Set
    End Property
#End Region

    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' Checks in a fixed order and stops at the first hit: this object's own new or changed
        ' flags, each participant status, a non-empty deleted-status list, each certification,
        ' then a non-empty deleted-certification list. Each child check calls that child's own
        ' CheckIfSaveNeeded.
        Dim returnValue As Boolean = Me.isNew OrElse Me.isChanged

        ' Check Lists for Changes
        If Not returnValue Then
            For Each item As cParticipantStatus In Me._cParticipantStatusList
                returnValue = item.CheckIfSaveNeeded
                If returnValue Then
                    Exit For
                End If
            Next
        End If
        returnValue = returnValue OrElse _cParticipantStatusDeletedList.Count > 0
        If Not returnValue Then
            For Each item As cCertification In Me._cCertificationList
                returnValue = item.CheckIfSaveNeeded
                If returnValue Then
                    Exit For
                End If
            Next
        End If
        returnValue = returnValue OrElse _cCertificationDeletedList.Count > 0
        Return returnValue

    End Function


    Public Overridable Function RemoveUnchanged() As Boolean
        ' Starts as True only when this object is neither new nor changed. Any child or deleted
        ' entry that survives the passes below sets it to False, so the result is True only when
        ' nothing here or under it was kept.
        Dim removeMe As Boolean = Not (Me.isNew OrElse Me.isChanged)

        ' Remove Unchanged Children from Lists
        Dim statusIndex As Integer = 0
        ' The index advances only when an item is kept, because RemoveAt shifts the next item into
        ' the current slot. Example: for [A unchanged, B changed], A is removed, B is found at
        ' index 0 and kept, and removeMe ends False. Each removed child is disposed after it
        ' leaves the list.
        While statusIndex <= Me._cParticipantStatusList.Count - 1
            If Me._cParticipantStatusList(statusIndex).RemoveUnchanged Then
                Dim p = Me._cParticipantStatusList(statusIndex)
                Me._cParticipantStatusList.RemoveAt(statusIndex)
                p.Dispose()
            Else
                statusIndex += 1
                removeMe = False

            End If
        End While
        statusIndex = 0
        While statusIndex <= Me._cParticipantStatusDeletedList.Count - 1
            ' In the deleted list, only items still marked new are discarded. Any other entry
            ' stays and keeps this object from being reported as removable.
            If Me._cParticipantStatusDeletedList(statusIndex).isNew Then
                Dim p = Me._cParticipantStatusDeletedList(statusIndex)
                Me._cParticipantStatusDeletedList.RemoveAt(statusIndex)
                p.Dispose()
            Else
                statusIndex += 1
                removeMe = False

            End If
        End While
        Dim certIndex As Integer = 0
        While certIndex <= Me._cCertificationList.Count - 1
            ' Walks the certifications with the same remove-or-advance rule, asking each child's
            ' RemoveUnchanged whether it can go.
            If Me._cCertificationList(certIndex).RemoveUnchanged Then
                Dim p = Me._cCertificationList(certIndex)
                Me._cCertificationList.RemoveAt(certIndex)
                p.Dispose()
            Else
                certIndex += 1
                removeMe = False

            End If
        End While
        certIndex = 0
        While certIndex <= Me._cCertificationDeletedList.Count - 1
            ' Prunes the deleted certifications the same way as the deleted statuses.
            If Me._cCertificationDeletedList(certIndex).isNew Then
                Dim p = Me._cCertificationDeletedList(certIndex)
                Me._cCertificationDeletedList.RemoveAt(certIndex)
                p.Dispose()
            Else
                certIndex += 1
                removeMe = False

            End If
        End While
        Return removeMe

    End Function

    Public Overridable Function CloneMe() As cApplication
        ' Copies each scalar field through its property and deep-copies the two live child lists
        ' through each child's CloneMe. The deleted lists are not copied and start empty, and
        ' _asOfDate takes the clone's construction time.
        Dim ret As New cApplication()

        ret.ID = _ID
        ret.Part_ID = _Part_ID
        ret.ApplicationTypeCd = _ApplicationTypeCd
        ret.InsertStfpID = _InsertStfpID
        ret.InsertDt = _InsertDt
        ret.ModifyStfpID = _ModifyStfpID
        ret.ModifyDt = _ModifyDt
        ret.ApplicationDt = _ApplicationDt
        ret.ApplicationDtAsSaved = _ApplicationDtAsSaved
        ret.ApplicationDtDate = _ApplicationDtDate
        ret.VOCLastCertBegDt = _VOCLastCertBegDt
        ret.VOCLastCertBegDtAsSaved = _VOCLastCertBegDtAsSaved
        ret.VOCLastCertBegDtDate = _VOCLastCertBegDtDate
        ret.VOCLastCertEndDt = _VOCLastCertEndDt
        ret.VOCLastCertEndDtAsSaved = _VOCLastCertEndDtAsSaved
        ret.VOCLastCertEndDtDate = _VOCLastCertEndDtDate
        ret.VOCBenefitStartDt = _VOCBenefitStartDt
        ret.VOCBenefitStartDtAsSaved = _VOCBenefitStartDtAsSaved
        ret.VOCBenefitStartDtDate = _VOCBenefitStartDtDate
        ret.VOCBenefitEndDt = _VOCBenefitEndDt
        ret.VOCBenefitEndDtAsSaved = _VOCBenefitEndDtAsSaved
        ret.VOCBenefitEndDtDate = _VOCBenefitEndDtDate
        ret.ApplicationEndDt = _ApplicationEndDt
        ret.ApplicationEndDtAsSaved = _ApplicationEndDtAsSaved
        ret.ApplicationEndDtDate = _ApplicationEndDtDate

        ' Appends the children one by one in order, so the clone's lists keep the source order
        ' that the tie-breaking in the lookup properties depends on.
        For Each p In _cParticipantStatusList
            ret.cParticipantStatusList.Add(p.CloneMe)
        Next

        For Each p In _cCertificationList
            ret.cCertificationList.Add(p.CloneMe)
        Next


        Return ret
    End Function


End Class
#End Region
