Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.CodeController.Services
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.ClinicServicesDataModule.Services

#Region "cParticipant"

'This class extends the generated class cParticipant
Partial Public Class cParticipant
    Inherits cWICBusinessObject


    'Constants
    'members


#Region "Derived Classes Added by developer:  A nother method of inheritance that extends the class and adds new properties."
    ''' <summary>
    ''' Returns Yes/No for the premature answer of the birth measurement
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BirthMeasurementPremature As String
        Get
            Dim Rtn As String = String.Empty
            ' Takes the first birth measurement in list order that has a premature answer.
            ' Birth measurements without one are skipped. The empty string means none was
            ' answered.
            Dim birthAnthro As cAnthro = cAnthroList.FirstOrDefault(Function(thisAnthro As cAnthro) thisAnthro.BirthMeasureIn AndAlso thisAnthro.PrematureIn.HasValue)
            If birthAnthro IsNot Nothing Then
                If birthAnthro.PrematureIn.Value Then
                    Rtn = "Yes"
                Else
                    Rtn = "No"
                End If
            End If
            Return Rtn
        End Get
    End Property
    ''' <summary>
    ''' Returns Yes/No for the LGA answer of the birth measurement
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BirthMeasurementLGA As String
        Get
            Dim Rtn As String = String.Empty
            ' Takes the first birth measurement with an LGA answer, skipping those without
            ' one. The empty string means none was answered.
            Dim birthAnthro As cAnthro = cAnthroList.FirstOrDefault(Function(thisAnthro As cAnthro) thisAnthro.BirthMeasureIn AndAlso thisAnthro.LGAIn.HasValue)
            If birthAnthro IsNot Nothing Then
                If birthAnthro.LGAIn.Value Then
                    Rtn = "Yes"
                Else
                    Rtn = "No"
                End If
            End If
            Return Rtn
        End Get
    End Property
    Public ReadOnly Property BirthMeasurementUnknown As Boolean
        Get
            Dim Rtn As Boolean = False
            ' Unlike the two properties above, this takes the first birth measurement whether
            ' or not it has answers. An earlier record therefore decides the result even if a
            ' later one is marked unknown. With no birth measurement the result is False.
            Dim birthAnthro As cAnthro = cAnthroList.FirstOrDefault(Function(thisAnthro As cAnthro) thisAnthro.BirthMeasureIn)
            If birthAnthro IsNot Nothing Then
                Rtn = birthAnthro.BirthMeasureUnknIn
            End If
            Return Rtn
        End Get
    End Property
    Public ReadOnly Property EnableAnthroRisk(ByVal asofdate As DateTime) As Boolean
        Get
            Dim Rtn As Boolean = IsPregnant
            Dim preg As cPregnancy = GetPregnancyUsingLMP(asofdate)
            ' False whenever no pregnancy is found by LMP as of the date, or that pregnancy is
            ' multifetal. Otherwise the result is IsPregnant.
            If preg Is Nothing OrElse preg IsNot Nothing AndAlso preg.MultifetalIn Then
                Rtn = False
            End If
            Return Rtn
        End Get
    End Property
    Public ReadOnly Property InfantMeasurement As Boolean
        Get
            Dim Rtn As Boolean = False
            For Each anthro As cAnthro In cAnthroList
                If anthro.BirthMeasureIn Then
                    ' The loop does not stop at a match, so the answer comes from the last
                    ' birth measurement in list order. A measurement counts only if it was
                    ' collected before the first birthday. One taken on the birthday, or with
                    ' either date missing, gives False.
                    Rtn = If(anthro.CollectedDt.HasValue AndAlso BirthDtDate.HasValue,
                             anthro.CollectedDt.Value.Date < DateAdd(DateInterval.Year, 1, BirthDtDate.Value),
                             False)
                End If
            Next
            Return Rtn
        End Get
    End Property
    Public ReadOnly Property BreastfeedingDescription As String
        Get
            Dim Description As String = Nothing
            Dim infantInterview As cInterviewInfant = CurrentInterviewInfant
            Dim childInterview As cInterviewChild = CurrentInterviewChild
            Dim useChild As Boolean, useInfant As Boolean
            If infantInterview IsNot Nothing AndAlso childInterview IsNot Nothing Then
                ' The more recent interview wins. On equal RecordedDt the child interview is
                ' used.
                If infantInterview.RecordedDt > childInterview.RecordedDt Then
                    useInfant = True
                Else
                    useChild = True
                End If
            ElseIf infantInterview IsNot Nothing Then
                useInfant = True
            ElseIf childInterview IsNot Nothing Then
                useChild = True
            End If
            ' AndAlso binds tighter than OrElse, so this reads as useChild, or (useInfant and
            ' IsChild), or (IsInfant and IsUnder24MonthsOld). The last branch can pass with
            ' neither interview chosen. In that case both inner checks fail and Nothing is
            ' returned.
            If useChild OrElse (useInfant AndAlso IsChild OrElse IsInfant AndAlso IsUnder24MonthsOld) Then
                If useChild AndAlso childInterview IsNot Nothing AndAlso childInterview.BFActionCd IsNot Nothing Then
                    Description = New CodeService().GetCodeDescription(CodeTableEnum.BFAction, childInterview.BFActionCd)
                End If
                If useInfant AndAlso infantInterview IsNot Nothing AndAlso infantInterview.BFActionCd IsNot Nothing Then
                    Description = New CodeService().GetCodeDescription(CodeTableEnum.BFAction, infantInterview.BFActionCd)
                End If
            End If
            Return Description
        End Get
    End Property
    ''' <summary>
    ''' The breastfeeding action of the last four infant or child interviews that record one,
    ''' newest first, one "MM/dd/yyyy description" line each (the header shows it as a tooltip).
    ''' </summary>
    Public ReadOnly Property Last4BFDescriptions As String
        Get
            Dim codeService As New CodeService()
            Dim lines = (From interview In cInterviewInfantList.Select(Function(i) New With {i.RecordedDt, i.BFActionCd}).Concat(
                             cInterviewChildList.Select(Function(c) New With {c.RecordedDt, c.BFActionCd}))
                         Where interview.BFActionCd IsNot Nothing
                         Order By interview.RecordedDt Descending
                         Select interview.RecordedDt.ToString("MM/dd/yyyy") & " " & codeService.GetCodeDescription(CodeTableEnum.BFAction, interview.BFActionCd)).Take(4)
            Return String.Join(Environment.NewLine, lines)
        End Get
    End Property
    ''' <summary>
    ''' To display M/F if SOGI is enabled or for Infants and Children
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CategoryAndSex As String
        Get
            Dim Description As String = Nothing
            If Not CurrentParticipantType Is Nothing Then
                Description = New CodeService().GetCodeDescription(CodeTableEnum.ParticipantType, CurrentParticipantType.ParticipantTypeCD)

                ' With SOGI enabled the sex is shown for every category; otherwise it is shown
                ' only for infants and children.
                If SOGIEnabled Then
                    Description += " (" & Sex & ")"
                ElseIf (IsInfant() OrElse IsChild()) Then
                    Description += " (" & Sex & ")"
                End If
            End If
            Return Description
        End Get
    End Property
    ''' <summary>
    ''' To display P/I/C/W only
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Category As String
        Get
            Dim Description As String = Nothing
            If Not CurrentParticipantType Is Nothing Then
                Description = New CodeService().GetCodeDescription(CodeTableEnum.ParticipantType, CurrentParticipantType.ParticipantTypeCD)


            End If
            Return Description
        End Get
    End Property

    ''' <summary>
    ''' Get WIC participant status
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FormattedWICStatus() As String
        Get
            Dim svc As New CodeService
            ' The result is the empty string, not Nothing, when there is no status record.
            ' Category and CategoryAndSex return Nothing in the matching case.
            Dim Description = String.Empty
            'Get most recent participant status record i.e. application status or stand-alone status
            If Not MostRecentParticipantStatus Is Nothing Then
                Description = svc.GetCodeDescription(CodeTableEnum.WICStatus, Me.MostRecentParticipantStatus.WICStatusCd)

                If (Me.IsActiveStatus) Then
                    If (Not Me.LatestApplicationRec Is Nothing AndAlso Not String.IsNullOrEmpty(Me.LatestApplicationRec.ApplicationTypeCd)) Then
                        ' Trim lets padded type codes match. Any type other than PREC, VOC or
                        ' PROV adds no suffix.
                        Select Case Me.LatestApplicationRec.ApplicationTypeCd.Trim()
                            Case "PREC"
                                Description = Description + " - Pre"
                            Case "VOC"
                                Description = Description + " - VOC"
                            Case "PROV"
                                Description = Description + " - Prov"
                        End Select
                    End If

                ElseIf Not Me.MostCurrentCertificationTermination Is Nothing AndAlso Me.IsHiddenCategory Then
                    Description = Description + " - " + Me.MostCurrentCertificationTermination.CertTermReason
                End If
            End If

            Return Description

        End Get


    End Property

    ''' <summary>
    ''' To track if the participant requires an interpreter during eligibility interview
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsInterpreterNeeded As Boolean
        Get
            Return _isInterpreterNeeded
        End Get
        Set(value As Boolean)
            _isInterpreterNeeded = value
        End Set
    End Property

    Public ReadOnly Property HasBreastPump As Boolean
        Get
            ' True while any breast pump has an outstanding due-back date.
            Return Me.EarliestOutstandingBreastPumpDueBackDate.HasValue
        End Get
    End Property

    Public ReadOnly Property HasBloodWork As Boolean
        Get
            Return Not Me.CurrentBloodWork Is Nothing
        End Get
    End Property

    Public ReadOnly Property HasBloodWorkDue As Boolean
        Get
            ' return True if BloodWorkDue Date Range Exists
            Return Not BloodWorkDueDateRange Is Nothing

        End Get
    End Property
    ''' <summary>
    ''' Returns the Last Certification End Date/ Last Date of the service delivery month (MM/yyyy format) for participants.
    ''' Used for ViewService Delivery Month in the Participant Header.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CertificationEndDateForHeader As String
        Get
            Dim cert = Me.LatestCertificationOfThisParticipant
            Dim servicedeliveryMonthDate As String = String.Empty

            ' Both checks exclude an unset end date, which gives the empty string. In custom
            ' formats "/" is the current culture's date separator, so the output follows the
            ' culture.
            If (cert IsNot Nothing AndAlso Not cert.CertificationEndDt.Equals(Nothing) AndAlso Not cert.CertificationEndDt.Equals(DateTimeOffset.MinValue)) Then
                servicedeliveryMonthDate = cert.CertificationEndDt.ToString("MM/yyyy")
            End If

            Return servicedeliveryMonthDate
        End Get
    End Property

    Public ReadOnly Property CertificationEndDate() As String
        Get
            Dim Rtn As String = String.Empty
            If CurrentCertificationEndDate.HasValue Then
                ' In this custom format "/" is the current culture's date separator. The
                ' result is the empty string when there is no current end date.
                Rtn = CurrentCertificationEndDate.Value.ToString("MM/dd/yyyy")
            End If
            Return Rtn
        End Get

    End Property
    Public ReadOnly Property LatestCertificationEndDateString() As String
        Get
            Dim Rtn As String = String.Empty
            Dim latestCert As cCertification = Me.LatestCertification
            If Not latestCert Is Nothing Then
                Rtn = latestCert.CertificationEndDtstring
            Else
                Rtn = String.Empty
            End If
            Return Rtn
        End Get
    End Property
    Public ReadOnly Property LastFoodBenefitsDateForParticipantHeader() As String
        Get
            Dim Last_FB_Date As String = Nothing
            If Me.LastFoodBenefitUseDate.HasValue Then
                ' "MMM yy" gives the culture's abbreviated month name and a two-digit year.
                ' This returns Nothing, not the empty string, when no date exists.
                Last_FB_Date = Me.LastFoodBenefitUseDate.Value.ToString("MMM yy")
            End If
            Return Last_FB_Date
        End Get
    End Property
    Public ReadOnly Property Multiples As Boolean
        Get
            Return _multiples
        End Get

    End Property
    Public WriteOnly Property IncludePending As Boolean
        Set(value As Boolean)
            _includePending = value
        End Set
    End Property
    Public ReadOnly Property TotalPartINCount As Integer
        Get
            Return _totalPartINCount
        End Get
    End Property


#End Region

#Region "ValidationCode"
    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)
        '1: Sex
        If String.IsNullOrWhiteSpace(_SexCd) Then
            Dim propNameList As New List(Of String) From {"Sex"}
            ' Error 9001 is reported against the Sex property when the stored code is Nothing,
            ' empty or whitespace. The check reads _SexCd, not the Sex property.
            Dim vr As New WICValidationResult(propNameList, "9001", Me, "Participant", Nothing, Nothing)
            results.AddResult(vr)
        End If

    End Sub
#End Region

#Region "Calculate"
    ''' <summary>
    ''' Gets the total number of weeks (or '<Not Applicable>' if there are no previous breastfeeding records) 
    ''' in which the client did not breastfeed. 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TotalWeeksExclBF() As String
        Get
            Dim totalWeeks As String = NOT_APPLICABLE
            ' Only a Nothing list yields NA directly here. An empty list still goes through
            ' CalcTotWksExclBF, which also returns NA when no matching records exist.
            If cBreastfeedingList IsNot Nothing Then
                'There is a previous breastfeeding event to calculate from
                totalWeeks = CalcTotWksExclBF()
            End If
            Return totalWeeks
        End Get
    End Property
    'Calculate the Total Weeks Excluding BreastFeeding field

    '---Changed the way to query breastfeeding levels to take more relaxed way to match the criteria---

    Private Function CalcTotWksExclBF() As String
        Dim totalWeeks As String = NOT_APPLICABLE

        '---Get Recent Breastfeeding Start Date---
        'add condition to check for breast feeding level of "Exclusively, Compelete, or Partial"
        'because when the latest record has different breast feeding level but has the same start date and 
        'has different end dates. 
        'eg: 1) Exclusively 2/8/2011-3/15/2011 2)Partial 2/8/2011-3/3/2011
        Dim bfList As List(Of cBreastfeeding) = Me.cBreastfeedingList
        Dim recentBFStartRec As cBreastfeeding = Nothing
        Dim previousBFStartRec As cBreastfeeding = Nothing

        ' Ascending Order By with FirstOrDefault picks the earliest start date among EXCL,
        ' COMP and PRIM records, not the latest. LINQ ordering is stable, so records sharing
        ' that start date are taken in list order.
        recentBFStartRec =
            (From bf In bfList
             Order By bf.StartDate
             Where bf.BFActionCd.IsEqual("EXCL") Or bf.BFActionCd.IsEqual("COMP") Or bf.BFActionCd.IsEqual("PRIM")
             Select bf).FirstOrDefault

        If recentBFStartRec IsNot Nothing Then
            ' This is likewise the earliest TERM or PART record by start date. It is only
            ' looked for once an EXCL, COMP or PRIM record exists, so without one the result
            ' stays NA.
            previousBFStartRec =
          (From bf In bfList
           Order By bf.StartDate
           Where bf.BFActionCd.IsEqual("TERM") Or bf.BFActionCd.IsEqual("PART")
           Select bf).FirstOrDefault
        End If

        If previousBFStartRec IsNot Nothing AndAlso recentBFStartRec IsNot Nothing Then
            'parse the input...and calculate
            If IsDate(previousBFStartRec.StartDate) Then
                ' Equals(Nothing) compares against the default date value, so a start date
                ' that was never set leaves the result NA.
                If previousBFStartRec.StartDate.Equals(Nothing) = False Then
                    If IsDate(recentBFStartRec.StartDate) Then
                        If recentBFStartRec.StartDate.Equals(Nothing) = False Then

                            ' Days are counted from the EXCL/COMP/PRIM start to the TERM/PART
                            ' start. When the TERM/PART record starts earlier the count is
                            ' negative. For example, 20 days gives "2", 6 days gives "NA", and
                            ' minus 10 days gives "-1".
                            totalWeeks = CalcWeeks(recentBFStartRec.StartDate, previousBFStartRec.StartDate)
                        End If
                    End If
                End If
            End If
        End If
        Return totalWeeks
    End Function

    Private Function CalcWeeks(ByVal startDate As DateTime, ByVal endDate As DateTime) As String
        Dim totalWeeks As String
        Dim _Days As Integer
        Dim _Weeks As Decimal

        'subtract the two dates
        _Days = CInt(DateDiff(DateInterval.Day, startDate, endDate))

        'return the number of weeks where 
        '   d < 7 return 0
        '   7 <= d <= 13 return 1 (etc...)
        _Weeks = _Days \ 7


        ' The backslash is integer division and truncates toward zero, so any span from minus
        ' 6 to plus 6 days yields 0 weeks. That is reported as NA rather than "0".
        If _Weeks = 0 Then
            totalWeeks = NOT_APPLICABLE
        Else
            totalWeeks = _Weeks.ToString
        End If

        Return totalWeeks
    End Function

#End Region

#Region "Follow-Up"

    Public Sub GetInterviewAssociatedWithRisk(ByVal risk As cRiskHeader)


    End Sub


    ''' <summary>
    ''' Returns True only when all of these hold: the participant is breastfeeding; the rx is
    ''' editable, new or changed; the latest pregnancy as of the rx begin date has an actual
    ''' delivery date; the rx begins on or after delivery plus six months; and the breastfeeding
    ''' level is NOBF. Every other path leaves the default False.
    ''' </summary>
    Public Function IsMomBFLevelFullFOrmula(ByVal rx As cParticipantRX, ByVal startDt As Nullable(Of Date),
                                            ByVal endDt As Nullable(Of Date)) As Boolean

        'True if any one of the conditions below are met:
        IsMomBFLevelFullFOrmula = False
        If IsBreastfeeding Then
            If rx.EditableIn OrElse rx.isNew OrElse rx.isChanged Then
                'Pregnant AndAlso LMP is undefined (i.e. adult LMP) 
                'If LMP is defined per LMP date of birth from the system calc the Pregnancy to get Actual
                Dim myPreg = Me.GetLatestPregnancy(rx.EffectiveBegDt.DateTime)

                ' AddMonths clamps to the last day of a shorter month. A delivery on the 31st
                ' therefore reaches the six-month mark on the 30th, or on the last day of
                ' February.
                If myPreg IsNot Nothing Then

                    'OR Not pregnant AND <Any > Pregnancy exists with Delivered Date to the Latest Delivered date
                    'AND the Adult transition date is Later than the Latest Delivered Date.
                    If myPreg.ActualDeliveryDt.HasValue AndAlso
                        ((rx.EffectiveBegDt.Date >= myPreg.ActualDeliveryDt.Value.AddMonths(6).Date)) Then

                        'Also the Breast feeding Level is "Full Formula".
                        If startDt.HasValue AndAlso endDt.HasValue Then
                            ' The date test repeats the enclosing If and is already true here,
                            ' so only the level decides. If both startDt and endDt are given,
                            ' the level is read over that range. With startDt alone it is read
                            ' for that day. Without startDt the rx begin date is used, and an
                            ' endDt without a startDt is ignored.
                            Return ((rx.EffectiveBegDt.Date >= myPreg.ActualDeliveryDt.Value.AddMonths(6).Date)) AndAlso GetBFLevel(startDt, endDt).Equals("NOBF")

                        ElseIf startDt.HasValue Then
                            Return ((rx.EffectiveBegDt.Date >= myPreg.ActualDeliveryDt.Value.AddMonths(6).Date)) AndAlso GetBFLevel(startDt).Equals("NOBF")
                        Else
                            Return ((rx.EffectiveBegDt.Date >= myPreg.ActualDeliveryDt.Value.AddMonths(6).Date)) AndAlso GetBFLevel(rx.EffectiveBegDt.DateTime).Equals("NOBF")

                        End If


                    End If

                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' True if any one of the conditions below are met:
    ''' -Pregnant AndAlso LMP is undefined (i.e. adult LMP) 
    '''     'If LMP is defined per LMP date of birth from the system calc the Pregnancy to get Actual
    '''          OR Not pregnant AND <Any > Pregnancy exists with Delivered Date to the Latest Delivered date
    '''           AND the Adult transition date is Later than the Latest Delivered Date.
    '''          AND the Breast feeding Level is "Full Formula".
    ''' </summary>
    ''' <param name="rx"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsMomBFLevelFullFOrmula(ByVal rx As cParticipantRX) As Boolean
        ' Passing Nothing for both dates makes the level be read as of the rx begin date.
        Return IsMomBFLevelFullFOrmula(rx, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Uses the same gates as IsMomBFLevelFullFOrmula, but the breastfeeding level must be
    ''' PTOT.
    ''' </summary>
    Public Function IsMomBFLevelOutOfRange(ByVal rx As cParticipantRX, ByVal startDt As Nullable(Of Date),
                                           ByVal endDt As Nullable(Of Date)) As Boolean

        'True if any one of the conditions below are met:
        IsMomBFLevelOutOfRange = False
        If IsBreastfeeding Then
            If rx.EditableIn OrElse rx.isNew OrElse rx.isChanged Then
                'Pregnant AndAlso LMP is undefined (i.e. adult LMP) 
                'If LMP is defined per LMP date of birth from the system calc the Pregnancy to get Actual
                Dim myPreg = Me.GetLatestPregnancy(rx.EffectiveBegDt.DateTime)

                If myPreg IsNot Nothing Then

                    'OR Not pregnant AND <Any > Pregnancy exists with Delivered Date to the Latest Delivered date
                    'AND the Adult transition date is Later than the Latest Delivered Date.
                    If myPreg.ActualDeliveryDt.HasValue AndAlso
                        ((rx.EffectiveBegDt.Date >= myPreg.ActualDeliveryDt.Value.AddMonths(6).Date)) Then

                        'Also the Breast feeding Level is "Partial".
                        If startDt.HasValue AndAlso endDt.HasValue Then
                            ' As in IsMomBFLevelFullFOrmula, the date test is already true
                            ' here, and only the PTOT level decides.
                            Return ((rx.EffectiveBegDt.Date >= myPreg.ActualDeliveryDt.Value.AddMonths(6).Date)) AndAlso GetBFLevel(startDt, endDt).Equals("PTOT")

                        ElseIf startDt.HasValue Then
                            Return ((rx.EffectiveBegDt.Date >= myPreg.ActualDeliveryDt.Value.AddMonths(6).Date)) AndAlso GetBFLevel(startDt).Equals("PTOT")
                        Else
                            Return ((rx.EffectiveBegDt.Date >= myPreg.ActualDeliveryDt.Value.AddMonths(6).Date)) AndAlso GetBFLevel(rx.EffectiveBegDt.DateTime).Equals("PTOT")

                        End If


                    End If

                End If
            End If
        End If

    End Function

    Public Function IsMomBFOutOfRange(ByVal startDt As Date, ByVal endDt As Date) As Boolean
        'Changed check to IsBreastFeeding so the mom doesn't also have to be pregnant
        IsMomBFOutOfRange = False
        If IsBreastfeeding Then

            'Pregnant AndAlso LMP is undefined (i.e. adult LMP) 
            'If LMP is defined per LMP date of birth from the system calc the Pregnancy to get Actual
            Dim myPreg = Me.GetLatestPregnancy(endDt)

            ' The gate below compares the full startDt strictly against midnight of delivery
            ' plus six months. A startDt at midnight on that exact day therefore returns False
            ' here, while the Date/Date overload of IsMomBFLevelOutOfRange accepts it. Here
            ' the pregnancy is looked up as of endDt, not startDt.
            If myPreg IsNot Nothing Then
                'OR Not pregnant AND <Any > Pregnancy exists with Delivered Date to the Latest Delivered date
                'AND the Adult transition date is Later than the Latest Delivered Date.
                If myPreg.ActualDeliveryDt.HasValue AndAlso
                    ((startDt > myPreg.ActualDeliveryDt.Value.AddMonths(6).Date)) Then

                    'Also the Breast feeding Level is "Partial".
                    Return ((startDt.Date >= myPreg.ActualDeliveryDt.Value.AddMonths(6).Date)) AndAlso GetBFLevel(startDt, endDt).Equals("PTOT")

                End If

            End If
        End If
    End Function
    ''' <summary>
    ''' Returns true when the current date is past latest delivered date + 6 months 
    ''' and the participant BFLevel is Partial for the current date
    ''' </summary>
    ''' <param name="startDt"></param>
    ''' <param name="endDt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsMomBFLevelOutOfRange(ByVal startDt As Date, ByVal endDt As Date) As Boolean
        'Changed to check for IsBreastFeeding instead of IsPregnant so that the mom requesting does not also have to be pregnant
        IsMomBFLevelOutOfRange = False
        ' Here the pregnancy is found as of startDt, and the six-month boundary day itself
        ' counts.
        If IsBreastfeeding Then

            'Pregnant AndAlso LMP is undefined (i.e. adult LMP) 
            'If LMP is defined per LMP date of birth from the system calc the Pregnancy to get Actual
            Dim myPreg = Me.GetLatestPregnancy(startDt)

            If myPreg IsNot Nothing Then
                'OR Not pregnant AND <Any > Pregnancy exists with Delivered Date to the Latest Delivered date
                'AND the Adult transition date is Later than the Latest Delivered Date.
                If myPreg.ActualDeliveryDt.HasValue AndAlso
                     ((startDt.Date >= myPreg.ActualDeliveryDt.Value.AddMonths(6).Date)) Then

                    'Also the Breast feeding Level is "Partial".
                    Return ((startDt.Date >= myPreg.ActualDeliveryDt.Value.AddMonths(6).Date)) AndAlso GetBFLevel(startDt, endDt).Equals("PTOT")

                End If

            End If
        End If
    End Function
    ''' <summary>
    ''' Passing Nothing for both dates makes the level be read as of the rx begin date.
    ''' </summary>
    Public Function IsMomBFLevelOutOfRange(ByVal rx As cParticipantRX) As Boolean
        Return IsMomBFLevelOutOfRange(rx, Nothing, Nothing)

    End Function
#End Region

#Region "Get"

    ''' <summary>
    ''' Get the earliest participant type of a participant asof the specified date
    ''' </summary>
    ''' <param name="asOfDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFirstParticipantType(ByVal asOfDate As Date) As cParticipantType
        ' This returns the earliest type recorded on a day strictly after asOfDate, not on or
        ' before it. It returns Nothing when no such type exists. Ties on RecordedDt, time
        ' included, go to the earlier InsertDt.
        Dim ptList = Me.cParticipantTypeList
        Dim oPAR As cParticipantType = Nothing
        'get dates occurring only after departmentdate to include on the results list
        For Each pt As cParticipantType In ptList
            If pt.RecordedDt.Date > asOfDate Then
                If oPAR Is Nothing Then
                    oPAR = pt
                Else
                    If pt.RecordedDt < oPAR.RecordedDt Then
                        oPAR = pt
                    ElseIf pt.RecordedDt = oPAR.RecordedDt Then
                        If pt.InsertDt < oPAR.InsertDt Then
                            oPAR = pt
                        End If
                    End If
                End If
            End If
        Next
        Return oPAR
    End Function

    ''' <summary>
    ''' Get the latest or current participant type of a participant asof the specified date
    ''' </summary>
    ''' <param name="asOfDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLatestParticipantType(ByVal asOfDate As Date) As cParticipantType
        ' Picks the type with the latest RecordedDt, time included, among those recorded on or
        ' before the as-of day. On equal RecordedDt the later or equal InsertDt wins, so an
        ' exact tie goes to the record later in the list. Returns Nothing when every type is
        ' recorded after the day.
        Dim ptList = Me.cParticipantTypeList
        Dim oPar As cParticipantType = Nothing
        'get dates occurring only after departmentdate to include on the results list
        For Each pt As cParticipantType In ptList
            If pt.RecordedDt.Date <= asOfDate.Date Then
                If oPar Is Nothing Then
                    oPar = pt
                Else
                    If pt.RecordedDt > oPar.RecordedDt Then
                        oPar = pt
                    ElseIf pt.RecordedDt = oPar.RecordedDt Then
                        If pt.InsertDt >= oPar.InsertDt Then
                            oPar = pt
                        End If
                    End If
                End If
            End If
        Next
        Return oPar
    End Function
    ''' <summary>
    ''' Get the latest participant status of the latest application asof the specified date
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLatestParticipantStatus(ByVal asofDate As DateTime) As cParticipantStatus
        ' This works in two steps. First it finds the latest application dated on or before
        ' the as-of day, then the latest status within that application only. If that
        ' application has no status on or before the day, Nothing is returned even when an
        ' older application has one.
        Dim oPar As cParticipantStatus = Nothing
        Dim appl As cApplication = Nothing
        'get dates occurring before or on to include on the results list
        For Each apl As cApplication In cApplicationList
            If apl.ApplicationDt.Date <= asofDate.Date Then
                If appl Is Nothing Then
                    appl = apl
                Else
                    'override the current cert Object when a higher recorddt is found
                    If apl.ApplicationDt.Date > appl.ApplicationDt.Date Then
                        appl = apl
                    ElseIf apl.ApplicationDt.Date = appl.ApplicationDt.Date Then
                        'compare the recorddt is the same, then compare the inserts
                        If apl.InsertDt >= appl.InsertDt Then
                            appl = apl
                        End If
                    End If
                End If
            End If
        Next
        If Not appl Is Nothing Then
            For Each pstat As cParticipantStatus In appl.cParticipantStatusList
                'get dates occurring before or on to include on the results list
                If pstat.RecordedDt.Date <= asofDate.Date Then
                    If oPar Is Nothing Then
                        oPar = pstat
                    Else
                        'override the current cert Object when a higher recorddt is found
                        If pstat.RecordedDt.Date > oPar.RecordedDt.Date Then
                            oPar = pstat
                        ElseIf pstat.RecordedDt.Date = oPar.RecordedDt.Date Then
                            'compare the recorddt is the same, then compare the inserts
                            If pstat.InsertDt >= oPar.InsertDt Then
                                oPar = pstat
                            End If
                        End If
                    End If
                End If
            Next
        End If
        Return oPar
    End Function

    ''' <summary>
    ''' Get the latest participant status in the current application asof the specified date
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetParticipantStatusInCurrentApplication(ByVal asofDate As DateTime) As cParticipantStatus
        Dim oPar As cParticipantStatus = Nothing
        ' Returns Nothing when there is no current application.
        Dim appl As cApplication = CurrentApplication()
        If Not appl Is Nothing Then
            oPar = appl.GetParticipantStatus(asofDate)
        End If
        Return oPar
    End Function
    ''' <summary>
    ''' Retrieves the Latest Blood Work Record as of the Asof date specified
    ''' </summary>
    ''' <param name="asOfDate">System specified date</param>
    ''' <returns>Current Blood Work Object</returns>
    ''' <remarks></remarks>
    Public Function GetLatestBloodworkUsingCollectedDate(ByVal asOfDate As Date) As cBloodWork
        Dim bwList = Me.cBloodWorkList
        Dim oPar As cBloodWork = Nothing
        Dim par_CompareDate = DateTime.MinValue
        'get dates occurring only after departmentdate to include on the results list
        For Each bw As cBloodWork In bwList
            ' Each record is dated by CollectionDt when present, else by RecordedDt, and only
            ' the day part is compared.
            Dim bw_CompareDate As DateTime

            If bw.CollectionDt.HasValue Then
                bw_CompareDate = bw.CollectionDt.Value.Date
            Else
                bw_CompareDate = bw.RecordedDt.Date
            End If

            If bw_CompareDate.Date <= asOfDate.Date Then
                If oPar Is Nothing Then
                    oPar = bw
                    If oPar.CollectionDt.HasValue Then
                        par_CompareDate = oPar.CollectionDt.Value.Date
                    Else
                        par_CompareDate = oPar.RecordedDt.Date
                    End If
                Else
                    If bw_CompareDate.Date > par_CompareDate.Date Then
                        oPar = bw
                        If oPar.CollectionDt.HasValue Then
                            par_CompareDate = oPar.CollectionDt.Value.Date
                        Else
                            par_CompareDate = oPar.RecordedDt.Date
                        End If
                    ElseIf bw_CompareDate.Date = par_CompareDate.Date Then
                        ' Ties on the same day go to the strictly later InsertDt, so an exact
                        ' InsertDt tie keeps the record met first. This differs from the
                        ' participant type and status lookups, where the later record in the
                        ' list wins.
                        If bw.InsertDt > oPar.InsertDt Then
                            oPar = bw
                            If oPar.CollectionDt.HasValue Then
                                par_CompareDate = oPar.CollectionDt.Value.Date
                            Else
                                par_CompareDate = oPar.RecordedDt.Date
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return oPar
    End Function
#End Region

#Region "Functions"


    ''' <summary>
    ''' Returns "Child" or "Infant" only when all of these hold: the participant is an infant or
    ''' child; ChildCertificationDt and ChildCertificationIn are both set; the latest type as of
    ''' the certification day is "I"; and recordedDate falls from the certification day up to,
    ''' but not including, the day of the first type recorded after it. Otherwise the empty
    ''' string is returned.
    ''' </summary>
    Public Function DisplayCertificationCategory(ByVal recordedDate As Date) As String
        Dim Rtn As String = String.Empty
        If IsInfant() OrElse IsChild() Then
            If ChildCertificationDt.HasValue Then
                If ChildCertificationIn.HasValue Then


                    '1. Get First Participant Type
                    Dim PartTypeFirst = GetFirstParticipantType(ChildCertificationDt.Value.Date)

                    '2. Get Latest Participant Type
                    Dim PartTypeLatest = GetLatestParticipantType(ChildCertificationDt.Value.Date)

                    '3. Set default flag
                    Dim DisplayCertCat As Boolean = False

                    '4. If Latest Participant Type Is "Infant" set flag
                    If Not PartTypeLatest Is Nothing AndAlso
                        PartTypeLatest.ParticipantTypeCD.Trim().Equals("I") Then
                        '4a: If First Participant Type Is Nothing set flag
                        If PartTypeFirst Is Nothing Then
                            ' With no type recorded after the certification day, the window
                            ' has no end.
                            DisplayCertCat = recordedDate >= ChildCertificationDt.Value.Date
                        Else
                            DisplayCertCat = recordedDate >= ChildCertificationDt.Value.Date AndAlso
                                recordedDate < PartTypeFirst.RecordedDt.Date
                        End If
                    End If

                    '5 If Flag Return Pre-Cert
                    If DisplayCertCat Then
                        ' The label comes from ChildCertificationIn, not from the participant
                        ' type.
                        If ChildCertificationIn.Value Then
                            Rtn = "Child"
                        Else
                            Rtn = "Infant"
                        End If

                    End If

                End If
            End If
        End If
        Return Rtn
    End Function

#End Region


End Class

#End Region
