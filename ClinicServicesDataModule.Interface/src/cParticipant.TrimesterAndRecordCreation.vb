' Supplies participant-level lookups and record builders: choosing the latest breastfeeding,
' infant-interview, application or certification record as of a date; deriving trimester and weeks
' of gestation; finding the normal bloodwork value for the clinic's altitude, a smoking code and
' the participant's age or trimester; filtering FI and EBT issuance records to a date range; and
' adding new status, termination and participant-type records to child lists. Bloodwork lookup
' flows from BloodNormal through the service rows to NormalBloodworkValue, which picks a column by
' age or trimester. ApplicationAsOf writes the shared _asOfDate field before filtering, and
' CertificationAsOf goes through it, so both leave that field set to the last date asked for.
Imports System.ComponentModel
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.ClinicServicesDataModule.Interface.oFood
Imports TALMEBEX.Constants
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.ClinicServicesDataModule.Utilities
Imports TALMEBEX.ClinicServicesDataModule.Interface.FoodRuleServicesInterface
Imports TALMEBEX.ClinicServicesDataModule.Interface.GrowthDataServicesInterface
Imports TALMEBEX.LAClinicCountiesController.Interface.BusinessEntities
Imports TALMEBEX.BloodworkRiskValueController.Interface.BusinessEntities
Imports TALMEBEX.RiskController.Interface.BusinessEntities
Partial Public Class cParticipant
    Inherits cWICBusinessObject

#Region "Methods"

    ''' <summary>
    ''' Returns the breastfeeding record with the latest RecordedDt whose date is on or before
    ''' asOfDate, or Nothing when the list is empty or every record is later.
    ''' </summary>
    Public Function GetLatestBFData(ByVal asOfDate As Date) As cBreastfeeding
        Dim r As cBreastfeeding = Nothing
        If cBreastfeedingList.Count > 0 Then
            r = (From app In cBreastfeedingList Where app.RecordedDt.Date <= asOfDate
                 Order By app.RecordedDt Descending Select app).FirstOrDefault
        End If
        Return r
    End Function

    ''' <summary>
    ''' Returns the infant interview with the latest RecordedDt whose date is on or before
    ''' cutOffDate's date, or Nothing if none qualifies. When two interviews share that RecordedDt,
    ''' the one with the larger or equal InsertDt wins, so later-inserted data replaces earlier data
    ''' on the same recorded moment.
    ''' </summary>
    Public Function GetInfantInterview(cutOffDate As Date) As cInterviewInfant

        Dim getInterviwed As cInterviewInfant = Nothing
        Dim latestRecordDate As Date? = Nothing
        Dim interviews As New ClientList(Of cInterviewInfant)
        ' The interviews are copied into a new list so the sort below does not reorder
        ' cInterviewInfantList itself.
        interviews.AddRange(cInterviewInfantList)
        interviews.SortList("RecordedDt", ListSortDirection.Descending)
        For Each interview As cInterviewInfant In interviews
            If interview.RecordedDt.Date <= cutOffDate.Date Then
                If Not latestRecordDate.HasValue Then
                    getInterviwed = interview
                    latestRecordDate = interview.RecordedDt.DateTime
                Else
                    ' The explicit comparisons keep the result correct whatever the sort does; the
                    ' sort only decides which of two fully equal entries is seen last.
                    If interview.RecordedDt > latestRecordDate.Value Then
                        getInterviwed = interview
                        latestRecordDate = interview.RecordedDt.DateTime
                    ElseIf interview.RecordedDt = latestRecordDate.Value Then
                        If interview.InsertDt >= getInterviwed.InsertDt Then
                            getInterviwed = interview
                        End If
                    End If
                End If

            End If
        Next
        Return getInterviwed
    End Function

    ''' <summary>
    ''' PRO-391 This method is used to return the Trimister (1,2,3) for a participant.
    ''' </summary>
    ''' <returns>Integer with 0 default for unknown</returns>
    Public ReadOnly Property Trimester() As Integer

        Get

            ' The default of 0 stays when the participant is not pregnant. Otherwise up to 13
            ' weeks gives 1, more than 13 and under 27 gives 2 (so 26.5 weeks is trimester 2), and
            ' 27 or more gives 3.
            Trimester = 0
            If Me.IsPregnant Then
                Select Case Me.WeeksGestation
                    Case Is <= 13
                        Return 1
                    Case Is < 27
                        Return 2
                    Case Is >= 27
                        Return 3
                End Select
            End If
        End Get

    End Property

    ''' <summary>
    ''' Trimester 1 ends at week 13 and trimester 2 at week 26; any other value, trimester 3
    ''' included, gives 0.
    ''' </summary>
    Public Function GetEndWeekOfTrimester(ByVal trimester As Integer) As Integer

        Select Case trimester
            Case 1
                Return 13
            Case 2
                Return 26
            Case Else
                Return 0
        End Select

    End Function

    ''' <summary>
    ''' Converts the end week into days, so trimester 1 gives 91, trimester 2 gives 182, and
    ''' anything else gives 0.
    ''' </summary>
    Public Function GetEndDayofTrimester(ByVal trimester As Integer) As Integer

        GetEndDayofTrimester = GetEndWeekOfTrimester(trimester) * 7
    End Function

    ''' <summary>
    ''' Applies the same week thresholds as Trimester, but to weeks counted today from the given
    ''' pregnancy's expected delivery date. A missing pregnancy or delivery date makes the week
    ''' count 0, which falls in the first band and yields 1 for a pregnant participant.
    ''' </summary>
    Public Function TrimesterForPregnancy(ByVal pregnancy As cPregnancy) As Integer

        TrimesterForPregnancy = 0
        If Me.IsPregnant Then
            Select Case WeeksGestationForPregnancy(pregnancy)
                Case Is <= 13
                    Return 1
                Case Is < 27
                    Return 2
                Case Is >= 27
                    Return 3
            End Select
        End If

    End Function

    ''' <summary>
    ''' Measures weeks from today's date to the pregnancy's expected delivery date through
    ''' ComputeWeeksGestation. Returns 0 when the participant is not pregnant, the pregnancy is
    ''' Nothing or it has no expected delivery date.
    ''' </summary>
    Public Function WeeksGestationForPregnancy(ByVal pregnancy As cPregnancy) As Decimal

        WeeksGestationForPregnancy = 0
        If Me.IsPregnant AndAlso Not pregnancy Is Nothing Then
            If pregnancy.ExpectedDeliveryDt.HasValue Then
                Return Me.ComputeWeeksGestation(Date.Now.Date, pregnancy.ExpectedDeliveryDt.Value.Date)
            End If
        End If

    End Function

    ''' <summary>
    ''' Estimates gestation at birth as 280 days shifted by how early or late the birth was, then
    ''' writes it as whole weeks plus leftover days in tenths. Born 14 days early gives 266 days, or
    ''' 38.0; born 3 days late gives 283 days, or 40 weeks and 3 days, returned as 40.3. Without
    ''' both a birth date and _ExpectedBirthDt it returns 40.
    ''' </summary>
    <Obsolete("This function is deprecated as of 01/16/2020, use 'CalcWksGestBasedOnPregRecord' in the 'ClinicServicesDataModule' instead.")>
    Public Function WeeksGestationForNonAdult() As Decimal
        WeeksGestationForNonAdult = 0
        If BirthDtDate.HasValue AndAlso _ExpectedBirthDt.HasValue Then
            Dim delta As TimeSpan
            delta = (BirthDtDate.Value.Date - _ExpectedBirthDtDate.Value.Date)
            Dim AvgPregnancyDays As Long = 280 + delta.Days
            Return New Decimal(AvgPregnancyDays \ 7) + (New Decimal(AvgPregnancyDays Mod 7) * 0.1D)
        End If
        Return 40
    End Function

    ''' <summary>
    ''' Same thresholds as the other overload, but weeks are measured as of asofDate instead of
    ''' today; a participant who is not pregnant gets 0.
    ''' </summary>
    Public Function TrimesterForPregnancy(ByVal pregnancy As cPregnancy, ByVal asofDate As DateTime) As Integer

        TrimesterForPregnancy = 0
        If Me.IsPregnant Then
            Select Case WeeksGestationForPregnancy(pregnancy, asofDate)
                Case Is <= 13
                    Return 1
                Case Is < 27
                    Return 2
                Case Is >= 27
                    Return 3
            End Select
        End If

    End Function

    ''' <summary>
    ''' Gives an empty string when no normal value is found, otherwise the decimal's ToString text.
    ''' </summary>
    Public Function BloodNormalFormatted(ByVal smokingCode As String, ByVal bloodCode As String) As String
        Dim bloodNrm As Nullable(Of Decimal)
        bloodNrm = Me.BloodNormal(smokingCode, bloodCode)
        BloodNormalFormatted = String.Empty
        If Not bloodNrm Is Nothing Then
            BloodNormalFormatted = bloodNrm.Value.ToString
        End If
    End Function

    ''' <summary>
    ''' Passing Nothing as the DateTime argument gives DateTime.MinValue, which the four-argument
    ''' overload treats as "use the participant's current Trimester".
    ''' </summary>
    Public Function BloodNormal(ByVal smokingCode As String, ByVal bloodCode As String) As Nullable(Of Decimal)

        Return BloodNormal(smokingCode, bloodCode, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' PRO-389 PRO-390 
    ''' Return the normal for a Pregnatn Participant and the bloodcode given.
    ''' </summary>
    Public Function BloodNormal(ByVal smokingCode As String, ByVal bloodCode As String, ByVal pregnancy As cPregnancy, ByVal asOfDate As DateTime) As Nullable(Of Decimal)
        ' Fetches every risk row for bloodCode, narrows it to rows for the clinic's AltitudeCd and
        ' then to rows for smokingCode, and takes the first survivor's normal value. The Hashtable
        ' is cleared and reused so each step matches on only one property.
        Dim bloodRiskValue As New ClientList(Of cBloodRiskValue)
        Dim bloodRiskValueSub As New ClientList(Of cBloodRiskValue)
        Dim dicProperties As New Collections.Hashtable
        Dim bloodNr As Nullable(Of Decimal) = Nothing
        Dim bloodWorkRiskSvc As New TALMEBEX.BloodworkRiskValueController.Services.BWRiskService()

        Dim bloodWorkRiskVal As ClientList(Of cBloodRiskValue) = bloodWorkRiskSvc.GetBWRiskValues(bloodCode)
        dicProperties.Clear()
        dicProperties.Add("AltitudeCd", Me.ClinicAltitudeCd)
        bloodWorkRiskVal.FindIntheList(dicProperties, bloodRiskValue)

        dicProperties.Clear()
        dicProperties.Add("SmokingCd", smokingCode)
        bloodRiskValue.FindIntheList(dicProperties, bloodRiskValueSub)

        If bloodRiskValueSub.Count > 0 Then

            ' A MinValue date, which the shorter overload passes, or a missing pregnancy falls
            ' back to the participant's current trimester instead of one computed for the given
            ' pregnancy and date.
            If asOfDate.Equals(DateTime.MinValue) OrElse asOfDate.Equals(Date.MinValue) OrElse pregnancy Is Nothing Then
                Return Me.NormalBloodworkValue(bloodRiskValueSub(0))
            Else
                Return Me.NormalBloodworkValue(bloodRiskValueSub(0), pregnancy, asOfDate)
            End If

        End If
        ' bloodNr is never assigned, so Nothing comes back when no row matches altitude and
        ' smoking code.
        Return bloodNr
    End Function

    ''' <summary>
    ''' Looks up the participant's clinic through the local agency service on each call and returns
    ''' its AltitudeCd, or Nothing when no clinic comes back.
    ''' </summary>
    Private Function ClinicAltitudeCd() As String
        Dim laClinic As cClinicList = New LAClinicCountiesController.Services.LocalAgencyService().GetClinic(Me.ClinicId)

        ClinicAltitudeCd = Nothing
        If Not laClinic Is Nothing Then
            ClinicAltitudeCd = laClinic.AltitudeCd
        End If
    End Function

    ''' <summary>
    ''' Picks, among applications that pass the ApplicationsAsOf filter, the one with the latest
    ''' ApplicationDt by date; on a same-day tie the strictly later InsertDt wins, so with equal
    ''' InsertDt the first one in sorted order stays. Returns Nothing when none pass.
    ''' </summary>
    Public Function ApplicationAsOf(ByVal asOfDate As DateTime) As cApplication

        Dim CurrentApplication As cApplication = Nothing
        Dim lstApplications As New ClientList(Of cApplication)
        ' The date is stored in the shared field before FindAll runs, so the filter, which
        ' receives only an application, can use it; the value stays set after the call.
        _asOfDate = asOfDate

        lstApplications.AddRange(cApplicationList.FindAll(AddressOf ApplicationsAsOf))
        lstApplications.SortList("ApplicationDt", ComponentModel.ListSortDirection.Descending)

        For Each application As cApplication In lstApplications

            If CurrentApplication Is Nothing Then
                CurrentApplication = application
            Else
                If CurrentApplication.ApplicationDt.Date < application.ApplicationDt.Date Then
                    CurrentApplication = application
                ElseIf CurrentApplication.ApplicationDt.Date = application.ApplicationDt.Date Then
                    If CurrentApplication.InsertDt < application.InsertDt Then
                        CurrentApplication = application
                    End If
                End If
            End If
        Next

        Return CurrentApplication
    End Function

    ''' <summary>
    ''' Computes the normal value twice, once for the null test and once for the text; an empty
    ''' string means no value applies.
    ''' </summary>
    Private Function NormalBloodworkValueFormatted(ByVal bloodRiskValue As cBloodRiskValue) As String
        NormalBloodworkValueFormatted = String.Empty
        If Not Me.NormalBloodworkValue(bloodRiskValue) Is Nothing Then
            NormalBloodworkValueFormatted = Me.NormalBloodworkValue(bloodRiskValue).Value.ToString
        End If
    End Function

    ''' <summary>
    ''' Passing Nothing for pregnancy and MinValue for the date makes the full overload use the
    ''' participant's current Trimester.
    ''' </summary>
    Private Function NormalBloodworkValue(ByVal bloodRiskValue As cBloodRiskValue) As Nullable(Of Decimal)
        Return Me.NormalBloodworkValue(bloodRiskValue, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Infants and children are matched by age in years: age 0 gets a value only from 6 months on,
    ''' age 1 and ages 2 to 4 use their own columns, and other ages get Nothing. Everyone else is
    ''' matched by trimester if pregnant, or otherwise by age bands under 15, 15 to 17 and 18 or
    ''' more. A pregnant woman at 20 weeks is trimester 2 and gets SecondTrimesterLevelNr.
    ''' </summary>
    Private Function NormalBloodworkValue(ByVal bloodRiskValue As cBloodRiskValue, ByVal pregnancy As cPregnancy, ByVal asofDate As DateTime) As Nullable(Of Decimal)
        NormalBloodworkValue = Nothing
        Dim ageYrs As Integer = Me.AgeInYears
        Dim ageMos As Integer = Me.AgeInMonths
        If Me.IsInfant Or Me.IsChild Then
            Select Case ageYrs
                Case 0
                    If ageMos >= 6 Then
                        Return bloodRiskValue.InfantUnder1YearNr
                    End If
                Case 1
                    Return bloodRiskValue.InfantUnder2YearNr
                Case 2 To 4
                    Return bloodRiskValue.InfantUnder5YearNr
            End Select
        Else
            If Me.IsPregnant Then
                Dim trimester As Integer
                If pregnancy Is Nothing OrElse asofDate.Equals(DateTime.MinValue) OrElse asofDate.Equals(Date.MinValue) Then
                    trimester = Me.Trimester
                Else
                    trimester = Me.TrimesterForPregnancy(pregnancy, asofDate)
                End If
                Select Case trimester
                    Case 1
                        Return New Nullable(Of Decimal)(bloodRiskValue.FirstTrimesterLevelNr)
                    Case 2
                        Return New Nullable(Of Decimal)(bloodRiskValue.SecondTrimesterLevelNr)
                    Case 3
                        Return New Nullable(Of Decimal)(bloodRiskValue.ThirdTrimesterLevelNr)
                End Select
                ' Stops here so a pregnant participant whose trimester comes out 0 gets Nothing
                ' rather than falling through to the age bands below.
                Exit Function
            End If
            Select Case ageYrs
                Case Is < 15
                    Return New Nullable(Of Decimal)(bloodRiskValue.PPUnder15LevelNr)
                Case 15 To 17
                    Return New Nullable(Of Decimal)(bloodRiskValue.PPUnder18LevelNr)
                Case Is >= 18
                    Return New Nullable(Of Decimal)(bloodRiskValue.PPOver18LevelNr)
            End Select
        End If
    End Function

    ''' <summary>
    ''' Keeps only FIs whose first and last use dates are both present and both fall, by date,
    ''' inside the inclusive range firstUseDt to lastUseDt. An FI starting inside the range but last
    ''' usable one day after lastUseDt is left out.
    ''' </summary>
    Public Function FIList(ByVal firstUseDt As DateTime, ByVal lastUseDt As DateTime) As ClientList(Of cFI)

        Dim LatestFI As New ClientList(Of cFI)
        For Each fi As cFI In cFIList
            If fi.FirstUseDt Is Nothing Then
                Continue For
            End If
            If fi.LastUseDt Is Nothing Then
                Continue For
            End If
            If fi.FirstUseDt.Value.Date < firstUseDt.Date Then
                Continue For
            End If
            If fi.FirstUseDt.Value.Date > lastUseDt.Date Then
                Continue For
            End If
            If fi.LastUseDt.Value.Date > lastUseDt.Date Then
                Continue For
            End If
            If fi.LastUseDt.Value.Date < firstUseDt.Date Then
                Continue For
            End If
            LatestFI.Add(fi)
        Next
        Return LatestFI
    End Function

    ''' <summary>
    ''' Selects EBT issuances whose InsertDt date lies in the inclusive range; the query is
    ''' deferred, so it runs once for Count and again for AddRange.
    ''' </summary>
    Public Function EBTIssuanceList(ByVal firstUseDt As DateTime, ByVal lastUseDt As DateTime) As ClientList(Of cParticipantEBTIssuance)
        Dim ls As New ClientList(Of cParticipantEBTIssuance)
        Dim l = From ebt In cParticipantEBTIssuanceList Where ebt.InsertDt.Date >= firstUseDt.Date AndAlso ebt.InsertDt.Date <= lastUseDt.Date

        If Not l Is Nothing AndAlso l.Count > 0 Then
            ls.AddRange(l)
        End If
        Return ls
    End Function

    ''' <summary>
    ''' Delegates to the certification lookup of the application chosen by ApplicationAsOf, which
    ''' also sets _asOfDate; with no such application the result stays Nothing.
    ''' </summary>
    Public Function CertificationAsOf(ByVal asOfDate As DateTime) As cCertification
        CertificationAsOf = Nothing

        Dim application = Me.ApplicationAsOf(asOfDate)

        If Not application Is Nothing Then
            Return application.CertificationAsOf(asOfDate)
        End If
    End Function

#End Region

    ''' <summary>
    ''' Builds a new application tied to this participant with one initial status carrying the "P"
    ''' WIC status and "APP" change reason. The application is only returned; adding it to
    ''' cApplicationList is left to the caller.
    ''' </summary>
    Public Function CreateApplication() As cApplication

        Dim application As New cApplication(True)
        application.Part_ID = Me.ID
        Dim status As New cParticipantStatus(True, application.ID)
        status.WICStatusCd = "P".AssignCode
        status.ChangeReasonCd = "APP".AssignCode
        application.cParticipantStatusList.Add(status)
        Return application

    End Function
    ''' <summary>
    ''' Works on the participant argument, not Me, and does nothing when it has no
    ''' LatestApplicationRec. The new status goes onto that application and, if the application has
    ''' no end date yet, dt becomes its end date unless the status code matches "W".
    ''' </summary>
    Public Sub CreateParticipantStatus(ByVal participant As cParticipant, ByVal WICStatusCd As String, ByVal changeReasonCode As String,
                                      ByVal dt As DateTime, ByVal staffpersonid As Guid)
        If Not participant.LatestApplicationRec Is Nothing Then
            Dim status As New cParticipantStatus()
            status.ID = Guid.NewGuid()
            status.RecordedDt = dt
            status.WICStatusCd = WICStatusCd.AssignCode
            status.ChangeReasonCd = changeReasonCode.AssignCode
            status.App_ID = participant.LatestApplicationRec.ID
            status.CreatedByEligibility = True
            ' InsertDt is stamped in UTC, while RecordedDt keeps the caller's dt unchanged.
            status.InsertDt = DateTime.UtcNow
            status.InsertStfpID = staffpersonid
            participant.LatestApplicationRec.cParticipantStatusList.Add(status)
            If Not participant.LatestApplicationRec.ApplicationEndDt.HasValue Then
                If Not WICStatusCd.IsEqual("W") Then
                    participant.LatestApplicationRec.ApplicationEndDt = dt
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' ChangeParticipantWICStatusToEligibilityWithCert
    '''  - when the terminated participant gets re-certified in a new application but still under the same consent.
    ''' </summary>
    Public Sub CreateParticipantStatus(ByVal participant As cParticipant, ByVal WICStatusCd As String, ByVal changeReasonCode As String,
                                       ByVal dt As DateTimeOffset, ByVal certTermId As Guid, ByVal staffpersonid As Guid)
        ' Same steps as the DateTime overload, but dt is a DateTimeOffset and the status also
        ' records the certification termination ID it belongs to.
        If Not participant.LatestApplicationRec Is Nothing Then
            Dim status As New cParticipantStatus()
            status.ID = Guid.NewGuid()
            status.RecordedDt = dt
            status.WICStatusCd = WICStatusCd.AssignCode
            status.ChangeReasonCd = changeReasonCode.AssignCode
            status.App_ID = participant.LatestApplicationRec.ID
            status.CreatedByEligibility = True
            status.CertTermID = certTermId
            status.InsertDt = DateTime.UtcNow
            status.InsertStfpID = staffpersonid
            participant.LatestApplicationRec.cParticipantStatusList.Add(status)
            If Not participant.LatestApplicationRec.ApplicationEndDt.HasValue Then
                If Not WICStatusCd.IsEqual("W") Then
                    participant.LatestApplicationRec.ApplicationEndDt = dt
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds a termination with the given reason and effective date to the participant's
    ''' CurrentCertification, and does nothing when there is none. Unlike the status records above,
    ''' it is marked as not created by eligibility.
    ''' </summary>
    Public Sub CreateCertificationTermination(ByVal participant As cParticipant, ByVal terminationReason As String,
                                              ByVal terminationeffectivedate As DateTime, ByVal staffpersonid As Guid)
        Dim certification As cCertification = participant.CurrentCertification
        If Not certification Is Nothing Then
            Dim termination As New cCertificationTermination(True, certification.ID)
            termination.Cert_ID = certification.ID
            termination.CertTermReasonCd = terminationReason
            termination.EffectiveDt = terminationeffectivedate
            termination.CreatedByEligibility = False
            termination.InsertStfpID = staffpersonid
            certification.cCertificationTerminationList.Add(termination)
        End If
    End Sub
    ''' <summary>
    ''' Builds the same termination as CreateCertificationTermination but also returns it, or
    ''' Nothing when the participant has no current certification.
    ''' </summary>
    Public Function CreateTermination(ByVal participant As cParticipant, ByVal terminationReason As String,
                                      ByVal terminationeffectivedate As DateTime, ByVal staffpersonid As Guid) As cCertificationTermination
        Dim certification As cCertification = participant.CurrentCertification
        Dim termination As cCertificationTermination = Nothing
        If Not certification Is Nothing Then
            termination = New cCertificationTermination(True, certification.ID)
            termination.Cert_ID = certification.ID
            termination.CertTermReasonCd = terminationReason
            termination.EffectiveDt = terminationeffectivedate
            termination.CreatedByEligibility = False
            termination.InsertStfpID = staffpersonid
            certification.cCertificationTerminationList.Add(termination)
        End If
        Return termination
    End Function
    ''' <summary>
    ''' Always appends a new type record with the UTC time and staff ID; an existing record with the
    ''' same type code does not stop the append.
    ''' </summary>
    Public Sub CreateParticipantType(ByVal participant As cParticipant, ByVal parttype As String, ByVal staffpersonid As Guid)
        Dim participantType As New cParticipantType(participant.ID)
        participantType.InsertStfpID = staffpersonid
        participantType.ParticipantTypeCD = parttype
        participantType.InsertDt = DateTime.UtcNow
        participant.cParticipantTypeList.Add(participantType)
    End Sub
End Class
