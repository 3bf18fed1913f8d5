' Derives read-only flags, display strings and ages for a participant from its related records:
' the current participant type, the most recent status, the current or as-of application, the most
' current certification termination, the latest infant and child interviews, the current risk
' header and the linked family member. Most flags fetch one record, return False when it or its
' code is missing, and otherwise compare the trimmed, upper-cased code with a fixed value.
' Composite members build on the simple ones: header indicators pair a base flag with IsDeceased
' and IsNoLongerWithFamily, and the overage checks pair age with IsChild, IsInfant and
' IsActiveStatus. Name and most age members read through the family member, while
' CalculateAgeInYears works purely from two dates. The only state written is the backing fields of
' DisplayCategory, SortedCertificationList and IsHispanic; every other member only reads.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports System.ComponentModel
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.Infrastructure.[Interface]

Partial Public Class cParticipant
    Inherits cWICBusinessObject



    ''' <summary>
    ''' Decides breastfeeding from whichever of the current infant and child interviews was recorded
    ''' later, then tests that interview's BFActionCd against a fixed set of codes.
    ''' IsBreastfeedingChild and IsBreastfeedingInfant reach this parameterless form through Me. It
    ''' returns False when there is no interview at all, or when the chosen interview has no code.
    ''' </summary>
    Private ReadOnly Property IsBreastfeedingInfantOrChild() As Boolean
        Get
            Dim blnIsBreastfeeding As Boolean

            Dim interviewInfant As cInterviewInfant = Me.CurrentInterviewInfant
            Dim interviewChild As cInterviewChild = Me.CurrentInterviewChild

            Dim blnIsChild As Boolean
            Dim blnIsInfant As Boolean

            ' The comparison is strict, so when both interviews share the same RecordedDt the
            ' child interview wins. For example, an infant interview and a child interview
            ' recorded at the same moment leave blnIsInfant False and blnIsChild True.
            If interviewInfant IsNot Nothing AndAlso interviewChild IsNot Nothing Then
                If interviewInfant.RecordedDt > interviewChild.RecordedDt Then
                    blnIsInfant = True
                Else
                    blnIsChild = True
                End If
            ElseIf interviewInfant IsNot Nothing Then
                blnIsInfant = True
            ElseIf interviewChild IsNot Nothing Then
                blnIsChild = True
            End If

            ' Only the interview picked above is examined; a matching code on the other, older
            ' interview is ignored. Codes are trimmed first, so a padded value such as "EXCL "
            ' still matches, but the comparison is case-sensitive.
            If blnIsChild AndAlso interviewChild IsNot Nothing AndAlso interviewChild.BFActionCd IsNot Nothing Then
                Select Case interviewChild.BFActionCd.Trim
                    Case "BFC", "COMP", "EXCL", "PART", "PRIM"
                        blnIsBreastfeeding = True
                End Select
            ElseIf blnIsInfant AndAlso interviewInfant IsNot Nothing AndAlso interviewInfant.BFActionCd IsNot Nothing Then
                Select Case interviewInfant.BFActionCd.Trim
                    Case "BFC", "COMP", "EXCL", "PART", "PRIM"
                        blnIsBreastfeeding = True
                End Select
            End If

            Return blnIsBreastfeeding
        End Get
    End Property

    ''' <summary>
    ''' Same selection and code test as the private form, but works on interviews the caller
    ''' supplies rather than on CurrentInterviewInfant and CurrentInterviewChild. Either argument
    ''' may be Nothing. The interview that gets selected must carry a BFActionCd, because that code
    ''' is trimmed with no Nothing check.
    ''' </summary>
    Public ReadOnly Property IsBreastfeedingInfantOrChild(ByVal interviewInfant As cInterviewInfant, ByVal interviewChild As cInterviewChild) As Boolean
        Get
        Dim blnIsBreastfeeding As Boolean = False

        Dim blnIsChild As Boolean = False
        Dim blnIsInfant As Boolean = False

        If Not IsNothing(interviewInfant) AndAlso Not IsNothing(interviewChild) Then
            If interviewInfant.RecordedDt > interviewChild.RecordedDt Then
                blnIsInfant = True
            Else
                blnIsChild = True
            End If
        ElseIf Not IsNothing(interviewInfant) Then
            blnIsInfant = True
        ElseIf Not IsNothing(interviewChild) Then
            blnIsChild = True
        End If

            If blnIsChild Then
                Select Case interviewChild.BFActionCd.Trim
                    Case "BFC", "COMP", "EXCL", "PART", "PRIM"
                        blnIsBreastfeeding = True
                End Select
            ElseIf blnIsInfant Then
                Select Case interviewInfant.BFActionCd.Trim
                    Case "BFC", "COMP", "EXCL", "PART", "PRIM"
                        blnIsBreastfeeding = True
                End Select
            End If

            Return blnIsBreastfeeding


        End Get
    End Property

    ''' <summary>
    ''' Narrower form of the breastfeeding test that counts only the codes "EXCL" and "PRIM". The
    ''' later-recorded interview is chosen in the same way, with ties going to the child interview.
    ''' The chosen interview must have a BFActionCd.
    ''' </summary>
    Public ReadOnly Property IsExclusivelyBreastfeedingInfantOrChild() As Boolean
        Get
            Dim blnIsExclusivelyBreastfeeding As Boolean = False

        Dim interviewInfant As cInterviewInfant = Me.CurrentInterviewInfant
        Dim interviewChild As cInterviewChild = Me.CurrentInterviewChild

        Dim blnIsChild As Boolean = False
        Dim blnIsInfant As Boolean = False

        If Not IsNothing(interviewInfant) AndAlso Not IsNothing(interviewChild) Then
            If interviewInfant.RecordedDt > interviewChild.RecordedDt Then
                blnIsInfant = True
            Else
                blnIsChild = True
            End If
        ElseIf Not IsNothing(interviewInfant) Then
            blnIsInfant = True
        ElseIf Not IsNothing(interviewChild) Then
            blnIsChild = True
        End If

        ' A code that the broader check accepts, such as "PART", yields False here. A result of
        ' True here therefore also implies True from IsBreastfeedingInfantOrChild for the same
        ' interviews.
        If blnIsChild Then
            Select Case interviewChild.BFActionCd.Trim
                Case "EXCL", "PRIM"
                    blnIsExclusivelyBreastfeeding = True
            End Select
        ElseIf blnIsInfant Then
            Select Case interviewInfant.BFActionCd.Trim
                Case "EXCL", "PRIM"
                    blnIsExclusivelyBreastfeeding = True
            End Select
        End If

        Return blnIsExclusivelyBreastfeeding
        End Get
    End Property

#Region "Boolean flag properties - these properties must have a name beginning with 'Is..' since F&E code utilizes that notation"

    ''' <summary>
    ''' Needs both participant type "C" and a breastfeeding code on the later-recorded interview.
    ''' That interview can be the infant one even when the participant type is "C".
    ''' </summary>
    Public ReadOnly Property IsBreastfeedingChild() As Boolean
        Get
            If Me.IsChild AndAlso Me.IsBreastfeedingInfantOrChild Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Mirror of IsBreastfeedingChild: it requires participant type "I" together with the same
    ''' interview-based breastfeeding test.
    ''' </summary>
    Public ReadOnly Property IsBreastfeedingInfant() As Boolean
        Get
            If Me.IsInfant AndAlso Me.IsBreastfeedingInfantOrChild Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' Is Participant a Child (Latest overridden Participant Type must be "C")
    ''' </summary>
    ''' <value>True indicates Participant Type = "C"</value>
    ''' <remarks>Overridden Participant Type evaluated</remarks>
    Public ReadOnly Property IsChild() As Boolean
        Get
            Dim blnIsChild As Boolean = False

            Dim participantType As cParticipantType = Me.CurrentParticipantType

            If Not participantType Is Nothing Then
                If Not String.IsNullOrEmpty(participantType.ParticipantTypeCD) Then
                    ' Trimming and upper-casing let stored values such as " c" or "C " match. Any
                    ' other code, including "I", leaves the result False.
                    Select Case participantType.ParticipantTypeCD.Trim.ToUpper()
                        Case "C"
                            blnIsChild = True
                        Case Else
                            'do nothing
                    End Select
                End If
            End If

            Return blnIsChild

        End Get

    End Property

    ''' <summary>
    ''' Is Participant an Infant (Latest overridden Participant Type must be "I")
    ''' </summary>
    ''' <value>True indicates Participant Type = "I"</value>
    ''' <remarks>Overridden Participant Type evaluated</remarks>
    Public ReadOnly Property IsInfant() As Boolean
        Get
            Dim blnIsInfant As Boolean = False

            Dim participantType As cParticipantType = Me.CurrentParticipantType

            If Not participantType Is Nothing Then
                If Not String.IsNullOrEmpty(participantType.ParticipantTypeCD) Then
                    Select Case participantType.ParticipantTypeCD.Trim.ToUpper()
                        Case "I"
                            blnIsInfant = True
                        Case Else
                            'do nothing
                    End Select
                End If
            End If

            Return blnIsInfant

        End Get

    End Property

    ''' <summary>
    ''' Is Participant either an Infant (Latest overridden Participant Type = "I") or a Child (Latest overridden Participant Type = "C")
    ''' </summary>
    ''' <value>True indicates latest overridden Participant Type of either "I" or "C"</value>
    ''' <remarks>Overridden Participant Type evaluated</remarks>
    Public ReadOnly Property IsInfantOrChild() As Boolean
        Get

            Dim blnIsInfantOrChild As Boolean = False
            Dim participantType As cParticipantType = CurrentParticipantType

            If Not participantType Is Nothing Then

                ' Unlike the single-type checks, this one treats a whitespace-only code as missing
                ' before the code is compared with "I" and "C" through WICExtensions.IsEqual.
                If Not String.IsNullOrWhiteSpace(participantType.ParticipantTypeCD) Then

                    If WICExtensions.IsEqual(participantType.ParticipantTypeCD, "I") OrElse WICExtensions.IsEqual(participantType.ParticipantTypeCD, "C") Then
                        blnIsInfantOrChild = True
                    End If

                End If

            End If

            Return blnIsInfantOrChild

        End Get

    End Property


    ''' <summary>
    ''' Returns True only for participant types "I" or "C", when the certification category for
    ''' recorddate is "Infant" or is empty. For any other participant type it returns False without
    ''' looking up the category.
    ''' </summary>
    Public Function GetCertifiedInfant(ByVal recorddate As Date) As Boolean
        Dim certinfant As Boolean = False
        If Me.IsInfant OrElse Me.IsChild Then
            Dim strCertCategory As String = Me.DisplayCertificationCategorybyPartType(recorddate)
            ' With the VB "=" operator, a category of Nothing compares equal to String.Empty, so a
            ' missing category is also treated as an infant certification.
            If strCertCategory = "Infant" OrElse strCertCategory = String.Empty Then
                certinfant = True
            End If
        End If
        Return certinfant
    End Function

    ''' <summary>
    ''' Counterpart of GetCertifiedInfant that accepts only the category "Child". Here an empty or
    ''' missing category returns False, so the two functions never both return True for the same
    ''' date.
    ''' </summary>
    Public Function GetCertifiedChild(ByVal recorddate As Date) As Boolean
        Dim certchild As Boolean = False
        If Me.IsInfant OrElse Me.IsChild Then
            Dim strCertCategory As String = Me.DisplayCertificationCategorybyPartType(recorddate)
            If strCertCategory = "Child" Then
                certchild = True
            End If
        End If
        Return certchild
    End Function

    ''' <summary>
    ''' Same as the 'IsInfant' property.  Is Participant an Infant (Latest overridden Participant Type as of asOfDate
    ''' OR current participant type if no ratified type is as of date) must be "I")
    ''' </summary>
    ''' <value>True indicates Participant Type = "I"</value>
    ''' <remarks>Overridden Participant Type evaluated</remarks>
    Public Function IsParticipantInfant(ByVal asOfDate As Date?) As Boolean
        Dim blnIsInfant As Boolean = False

        Dim participantType As cParticipantType

        ' With a date, the type is whatever GetLatestParticipantType returns for that date.
        ' Without a date, it falls back to CurrentParticipantType, which gives the same answer as
        ' IsInfant.
        If asOfDate.HasValue Then
            participantType = Me.GetLatestParticipantType(asOfDate.Value)
        Else
            participantType = CurrentParticipantType
        End If

        If Not participantType Is Nothing Then
            If Not String.IsNullOrEmpty(participantType.ParticipantTypeCD) Then
                Select Case participantType.ParticipantTypeCD.Trim.ToUpper()
                    Case "I"
                        blnIsInfant = True
                    Case Else
                        'do nothing
                End Select
            End If
        End If

        Return blnIsInfant

    End Function

    ''' <summary>
    ''' Is Participant Breastfeeding (Latest Overridden Participant Type must be "B")
    ''' </summary>
    ''' <value>True indicates Participant Type = "B"</value>
    ''' <remarks>Overridden Participant Type evaluated</remarks>
    Public ReadOnly Property IsBreastfeeding() As Boolean
        Get
            Dim blnIsBreastfeeding As Boolean = False

            Dim participantType As cParticipantType = Me.CurrentParticipantType

            If Not participantType Is Nothing Then
                If Not String.IsNullOrEmpty(participantType.ParticipantTypeCD) Then
                    Select Case participantType.ParticipantTypeCD.Trim.ToUpper()
                        Case "B"
                            blnIsBreastfeeding = True
                        Case Else
                            'do nothing
                    End Select
                End If
            End If

            Return blnIsBreastfeeding

        End Get

    End Property

    ''' <summary>
    ''' Is Participant Breastfeeding (Overridden Participant Type as of asOfDate must be "B")
    ''' OR current participant type if no ratified type is as of date)
    ''' </summary>
    ''' <value>True indicates Participant Type = "B"</value>
    ''' <remarks>Overridden Participant Type evaluated</remarks>
    Public Function IsParticipantBreastfeeding(asOfDate As Date?) As Boolean
        Dim blnIsBreastfeeding As Boolean = False

        Dim participantType As cParticipantType

        ' Uses the same as-of selection as IsParticipantInfant, but tests for type "B".
        If asOfDate.HasValue Then
            participantType = Me.GetLatestParticipantType(asOfDate.Value)
        Else
            participantType = CurrentParticipantType
        End If

        If Not participantType Is Nothing Then
            If Not String.IsNullOrEmpty(participantType.ParticipantTypeCD) Then
                Select Case participantType.ParticipantTypeCD.Trim.ToUpper()
                    Case "B"
                        blnIsBreastfeeding = True
                    Case Else
                        'do nothing
                End Select
            End If
        End If

        Return blnIsBreastfeeding

    End Function

    ''' <summary>
    ''' Is Participant "Not Breastfeeding" (Latest Overridden Participant Type must be "N")
    ''' </summary>
    ''' <value>True indicates Participant Type = "N"</value>
    ''' <remarks>Overridden Participant Type evaluated</remarks>
    Public ReadOnly Property IsNotBreastfeeding() As Boolean
        Get
            Dim blnIsNotBreastfeeding As Boolean = False

            Dim participantType As cParticipantType = Me.CurrentParticipantType


            If participantType IsNot Nothing Then
                If Not String.IsNullOrEmpty(participantType.ParticipantTypeCD) Then
                    Select Case participantType.ParticipantTypeCD.Trim.ToUpper()
                        Case "N"
                            blnIsNotBreastfeeding = True
                        Case Else
                            'do nothing
                    End Select
                End If
            End If
            Return blnIsNotBreastfeeding
        End Get
    End Property

    ''' <summary>
    ''' Is Participant Pregnant (Latest overridden Participant Type must be "P")
    ''' </summary>
    ''' <value>True indicates Participant Type = "P"</value>
    ''' <remarks>Overridden Participant Type evaluated</remarks>
    Public ReadOnly Property IsPregnant() As Boolean
        Get
            Dim blnIsPregnant As Boolean = False

            Dim participantType As cParticipantType = Me.CurrentParticipantType

            If Not participantType Is Nothing Then
                If Not String.IsNullOrEmpty(participantType.ParticipantTypeCD) Then
                    Select Case participantType.ParticipantTypeCD.Trim.ToUpper()
                        Case "P"
                            blnIsPregnant = True
                        Case Else
                            'do nothing
                    End Select
                End If
            End If

            Return blnIsPregnant
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Each PartHeader indicator shows its base flag only while the participant is neither deceased
    ''' nor marked no longer with family. Once either termination takes effect, every one of these
    ''' indicators turns False, whatever the underlying flag says.
    ''' </summary>
    Public ReadOnly Property PartHeaderFMInd As Boolean
        Get

            Return Me.IsFarmersMarketEligible AndAlso Not Me.IsDeceased AndAlso Not Me.IsNoLongerWithFamily

        End Get
    End Property

    Public ReadOnly Property PartHeaderFosterInd As Boolean
        Get

            Return Me.IsFosterChild AndAlso Not Me.IsDeceased AndAlso Not Me.IsNoLongerWithFamily

        End Get
    End Property

    Public ReadOnly Property PartHeaderHighRiskInd As Boolean
        Get

            Return Me.IsHighRisk AndAlso Not Me.IsDeceased AndAlso Not Me.IsNoLongerWithFamily

        End Get
    End Property

    Public ReadOnly Property PartHeaderSpecialNeedsInd As Boolean
        Get

            Return Me.HasSpecialNeeds AndAlso Not Me.IsDeceased AndAlso Not Me.IsNoLongerWithFamily

        End Get
    End Property

    Public ReadOnly Property PartHeaderInterpreterInd As Boolean
        Get

            Return Me.IsInterpreterNeeded AndAlso Not Me.IsDeceased AndAlso Not Me.IsNoLongerWithFamily

        End Get
    End Property

    Public ReadOnly Property PartHeaderBreastPumpInd As Boolean
        Get

            Return Me.HasBreastPump AndAlso Not Me.IsDeceased AndAlso Not Me.IsNoLongerWithFamily

        End Get
    End Property

    Public ReadOnly Property PartHeaderBloodWorkInd As Boolean
        Get

            Return Me.HasBloodWorkDue AndAlso Not Me.IsDeceased AndAlso Not Me.IsNoLongerWithFamily

        End Get
    End Property

    Public ReadOnly Property PartHeaderMiscarriageInd As Boolean
        Get

            Return Me.IsMiscarried AndAlso Not Me.IsDeceased AndAlso Not Me.IsNoLongerWithFamily

        End Get
    End Property

    ''' <summary>
    ''' Only the single most current certification termination is examined; earlier terminations are
    ''' ignored. All date comparisons use the date part and today's local date.
    ''' </summary>
    Public ReadOnly Property IsDeceased As Boolean
        Get
            Dim blnIsDeceased As Boolean = False

            Dim mostCurrentCertTerm As cCertificationTermination = MostCurrentCertificationTermination

            If mostCurrentCertTerm IsNot Nothing Then

                ' A reinstatement dated today or earlier cancels the termination. A future
                ' ReinstateDt does not cancel it, so a termination effective today with
                ' reinstatement tomorrow still reads as deceased today.
                If mostCurrentCertTerm.ReinstateDt.HasValue AndAlso (mostCurrentCertTerm.ReinstateDt.Value.Date.CompareTo(DateTime.Now.Date) <= 0) Then

                    'a Death Cert Term that is reinstated is no longer deceased

                    'Do nothing

                Else

                    If Not String.IsNullOrEmpty(mostCurrentCertTerm.CertTermReasonCd) AndAlso WICExtensions.IsEqual(mostCurrentCertTerm.CertTermReasonCd, "D") Then

                        ' The termination must carry reason code "D" and be effective on or before
                        ' today. A termination with a future EffectiveDt returns False until that
                        ' day arrives.
                        If mostCurrentCertTerm.EffectiveDt.Date <= DateTime.Now.Date Then
                            blnIsDeceased = True

                        End If

                    End If

                End If

            End If

            Return blnIsDeceased
        End Get
    End Property


    ''' <summary>
    ''' Same rules as IsDeceased, applied to reason code "NOFM". Reinstatement on or before today
    ''' cancels it, and the effective date must not be in the future.
    ''' </summary>
    Public ReadOnly Property IsNoLongerWithFamily As Boolean
        Get

            Dim blnIsNoLongerWithFamily As Boolean = False

            Dim mostCurrentCertTerm As cCertificationTermination = MostCurrentCertificationTermination

            If mostCurrentCertTerm IsNot Nothing Then

                If mostCurrentCertTerm.ReinstateDt.HasValue AndAlso (mostCurrentCertTerm.ReinstateDt.Value.Date.CompareTo(DateTime.Now.Date) <= 0) Then

                    'a No longer with family Cert Term that is reinstated no longer applies

                    'Do nothing

                Else

                    If Not String.IsNullOrEmpty(mostCurrentCertTerm.CertTermReasonCd) AndAlso WICExtensions.IsEqual(mostCurrentCertTerm.CertTermReasonCd, "NOFM") Then

                        If mostCurrentCertTerm.EffectiveDt.Date <= DateTime.Now.Date Then

                            blnIsNoLongerWithFamily = True

                        End If

                    End If

                End If

            End If

            Return blnIsNoLongerWithFamily

        End Get
    End Property

    ''' <summary>
    ''' Computes whole years between theDate and asOfDate, working from a calendar month count
    ''' rather than a day count. If asOfDate is earlier than theDate, the month count is negative
    ''' and the result is negative as well.
    ''' </summary>
    Public Function CalculateAgeInYears(ByVal theDate As Date, ByVal asOfDate As Date) As Integer

        Dim monthBirthDay As Integer
        Dim monthAsOfDate As Integer
        Dim dayBirthDay As Long
        Dim dayAsOfDate As Long
        Dim numberOfMonths As Integer
        Dim numberOfYears As Integer

        dayBirthDay = DatePart(DateInterval.Day, theDate)
        dayAsOfDate = DatePart(DateInterval.Day, asOfDate)
        monthBirthDay = DatePart(DateInterval.Month, theDate)
        monthAsOfDate = DatePart(DateInterval.Month, asOfDate)

        ' DateDiff in months counts month boundaries crossed and ignores the day of the month. For
        ' example, the 15th of June to the 10th of June five calendar years later gives 60 months,
        ' and 60 divided by 12 floors to 5.
        numberOfMonths = DateDiff(DateInterval.Month, theDate, asOfDate)
        numberOfYears = Math.Floor(CDec(numberOfMonths / 12))

        ' The correction applies only when both dates fall in the same calendar month. In the
        ' example above, 10 is less than 15, so 5 becomes 4. When the months differ, the month
        ' count already accounts for the days; the 15th of June to the 20th of May five years
        ' later gives 59 months, which floors to 4.
        If (monthBirthDay = monthAsOfDate) AndAlso (dayAsOfDate < dayBirthDay) Then
            numberOfYears = numberOfYears - 1
        End If

        Return numberOfYears

    End Function

    ''' <summary>
    ''' Determines if Participant is Overaged.  Overaged occurs when Participant Type is either a Child or an Infant and Participant is 5 years of age 
    ''' and the Participant is currently not Certified or Waiting to be certified.
    ''' </summary>
    Public ReadOnly Property IsOveraged() As Boolean
        Get
            Dim blnIsOverage As Boolean = False

            If BirthDtDate.HasValue Then

                Dim overage As DateTime = DateTime.Now

                ' The fifth birthday must fall strictly before today, so the flag is False on the
                ' fifth birthday itself and True from the next day. It also requires participant
                ' type "I" or "C" and a most recent status that is not "A". Without a birth date
                ' the result is False.
                If (System.DateTime.Compare((BirthDtDate.Value.AddYears(5)).Date, (overage).Date) < 0) _
                    AndAlso ((Me.IsChild = True) Or (Me.IsInfant = True)) AndAlso (Me.IsActiveStatus = False) Then

                    blnIsOverage = True
                End If
            End If

            Return blnIsOverage
        End Get
    End Property

    Public ReadOnly Property IsOveraged(ByVal asOfDate As Date) As Boolean
        Get
            Dim blnIsOverage As Boolean = False

            If BirthDtDate.HasValue Then

                ' Uses CalculateAgeInYears with a minimum of 5, so this form is already True on
                ' the fifth birthday when that day is asOfDate. The type and status conditions are
                ' the same as in the parameterless form, and both are read as of now rather than
                ' as of asOfDate.
                If (CalculateAgeInYears(BirthDtDate.Value, asOfDate) >= 5) _
                    AndAlso ((Me.IsChild = True) Or (Me.IsInfant = True)) AndAlso (Me.IsActiveStatus = False) Then

                    blnIsOverage = True
                End If
            End If

            Return blnIsOverage
        End Get
    End Property


    ''' <summary>
    ''' Determine if Participant Category display is hidden. Hidden Participants are Overaged, Deceased or No longer With Family. 
    ''' </summary>
    <Obsolete("This function is deprecated as of TALMEBEX Release 6.6, use the 'IsHiddenCategory' in the 'cFamilyMember' object instead.")>
    Public ReadOnly Property IsHiddenCategory() As Boolean
        Get
            Dim isHidden As Boolean = False

            ' DateSerial with day 0 yields the last day of the previous month. The overage test is
            ' therefore evaluated as of the end of last month, not as of today.
            isHidden = Me.IsOveraged(DateSerial(Today.Year, Today.Month, 0)) OrElse Me.IsNoLongerWithFamily OrElse Me.IsDeceased


            Return isHidden
        End Get
    End Property

    ''' <summary>
    ''' Matches only SexCd "M" after trimming and upper-casing. A missing or empty code gives False
    ''' here and in IsFemale alike.
    ''' </summary>
    Public ReadOnly Property IsMale() As Boolean
        Get
            Dim blnIsMale As Boolean = False

            If Not String.IsNullOrEmpty(SexCd) Then
                If SexCd.Trim.ToUpper() = "M" Then
                    blnIsMale = True
                End If
            End If

            Return blnIsMale
        End Get
    End Property

    Public ReadOnly Property IsFemale() As Boolean
        Get
            Dim blnIsFemale As Boolean = False

            If Not String.IsNullOrEmpty(SexCd) Then
                If SexCd.Trim.ToUpper() = "F" Then
                    blnIsFemale = True
                End If
            End If

            Return blnIsFemale
        End Get
    End Property

    ''' <summary>
    ''' Each status flag reads MostRecentParticipantStatus and compares its trimmed, upper-cased
    ''' WICStatusCd with a single letter. A missing status or an empty code makes every one of these
    ''' flags False, so none of them ever treats a participant as active by default.
    ''' </summary>
    Public ReadOnly Property IsWaitlistStatus() As Boolean
        Get
            Dim participantStatus As cParticipantStatus = MostRecentParticipantStatus
            Return If((participantStatus IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(participantStatus.WICStatusCd)) AndAlso participantStatus.WICStatusCd.Trim().ToUpper() = "W", True, False)
        End Get
    End Property

    Public ReadOnly Property IsActiveStatus() As Boolean
        Get
            Dim participantStatus As cParticipantStatus = MostRecentParticipantStatus
            Return If((participantStatus IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(participantStatus.WICStatusCd)) AndAlso participantStatus.WICStatusCd.Trim().ToUpper() = "A", True, False)
        End Get
    End Property

    Public ReadOnly Property IsPendingStatus() As Boolean
        Get
            Dim participantStatus As cParticipantStatus = MostRecentParticipantStatus
            Return If((participantStatus IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(participantStatus.WICStatusCd)) AndAlso participantStatus.WICStatusCd.Trim().ToUpper() = "P", True, False)
        End Get
    End Property

    Public ReadOnly Property IsDisqualifiedStatus() As Boolean
        Get
            Dim participantStatus As cParticipantStatus = MostRecentParticipantStatus
            Return If((participantStatus IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(participantStatus.WICStatusCd)) AndAlso participantStatus.WICStatusCd.Trim().ToUpper() = "D", True, False)
        End Get
    End Property

    Public ReadOnly Property IsIneligibleStatus() As Boolean
        Get
            Dim participantStatus As cParticipantStatus = MostRecentParticipantStatus
            Return If((participantStatus IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(participantStatus.WICStatusCd)) AndAlso participantStatus.WICStatusCd.Trim().ToUpper() = "I", True, False)
        End Get
    End Property

    Public ReadOnly Property IsTerminatedStatus() As Boolean
        Get
            Dim participantStatus As cParticipantStatus = MostRecentParticipantStatus
            Return If((participantStatus IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(participantStatus.WICStatusCd)) AndAlso participantStatus.WICStatusCd.Trim().ToUpper() = "T", True, False)
        End Get
    End Property

    ''' <summary>
    ''' Tests CurrentApplication for application type "VOC". It returns False when there is no
    ''' current application or its type code is empty.
    ''' </summary>
    Public ReadOnly Property IsVOCApplicationType() As Boolean
        Get
            Dim blnIsVoc As Boolean = False

            Dim currentApp As cApplication = CurrentApplication

            If Not currentApp Is Nothing Then
                If Not String.IsNullOrEmpty(currentApp.ApplicationTypeCd) Then
                    Select Case currentApp.ApplicationTypeCd.Trim.ToUpper()
                        Case "VOC"
                            blnIsVoc = True
                        Case Else
                            'do nothing
                    End Select
                End If
            End If

            Return blnIsVoc
        End Get
    End Property

#Region "Computed (non-persisted) Properties"

    Public Property DisplayCategory() As String
        Get
            Return _displaycategory
        End Get
        Set(ByVal value As String)
            _displaycategory = value
        End Set
    End Property

    ''' <summary>
    ''' The getter rebuilds the list on every read from all certifications across cApplicationList,
    ''' newest StartLocalDate first. Any list assigned through the setter is therefore replaced at
    ''' the next read.
    ''' </summary>
    Public Property SortedCertificationList() As ClientList(Of cCertification)
        Get
            _allcertifications = New ClientList(Of cCertification)
            For Each application As cApplication In Me.cApplicationList
                For Each cert As cCertification In application.cCertificationList
                    _allcertifications.Add(cert)
                Next
            Next

            If _allcertifications.Count > 0 Then
                _allcertifications.SortList("StartLocalDate", ListSortDirection.Descending)
            End If
            Return _allcertifications
        End Get
        Set(ByVal value As ClientList(Of cCertification))
            _allcertifications = value
        End Set
    End Property

    Public ReadOnly Property SortedPregnancyList() As ClientList(Of cPregnancy)
        Get
            ' Declared as Object, so the Add and SortList calls are bound at run time. The result
            ' holds every pregnancy ordered oldest EffectiveDt first, and is a new list on each
            ' read.
            Dim newPregnancyList As Object = New ClientList(Of cPregnancy)
            For Each pregnancy As cPregnancy In cPregnancyList
                newPregnancyList.Add(pregnancy)
            Next
            If newPregnancyList.Count > 0 Then
                newPregnancyList.SortList("EffectiveDt", ListSortDirection.Ascending)
            End If
            Return newPregnancyList
        End Get
    End Property

    ''' <summary>
    ''' Maps the nullable backing flag to the padded strings "YES " and "NO  ", both four characters
    ''' wide, and maps an unset flag to an empty string.
    ''' </summary>
    Public Property IsHispanic() As String
        Get
            Dim strHispanic As String = "NO  "
            If _HispanicIn.HasValue Then
                If _HispanicIn Then
                    strHispanic = "YES "
                End If
            Else
                strHispanic = String.Empty
            End If
            Return strHispanic
        End Get
        Set(ByVal value As String)
            ' An empty string, or Nothing, which VB compares equal to String.Empty, clears the
            ' flag. Any other value sets it True only when it is exactly "YES " with the trailing
            ' space, so "YES" or "yes " store False.
            If value = String.Empty Then
                _HispanicIn = Nothing
            Else
                _HispanicIn = (value = "YES ")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Same pattern as IsVOCApplicationType, checking CurrentApplication for type "PREC".
    ''' </summary>
    Public ReadOnly Property IsPreCertifiedApplicationType() As Boolean
        Get
            Dim blnIsPreCert As Boolean = False

            Dim currentApp As cApplication = CurrentApplication

            If Not currentApp Is Nothing Then
                If Not String.IsNullOrEmpty(currentApp.ApplicationTypeCd) Then
                    Select Case currentApp.ApplicationTypeCd.Trim.ToUpper()
                        Case "PREC"
                            blnIsPreCert = True
                        Case Else
                            'do nothing
                    End Select
                End If
            End If

            Return blnIsPreCert
        End Get
    End Property

    Public ReadOnly Property IsProvisionalApplicationType() As Boolean
        Get
            Dim blnIsAppTypeCode As Boolean = False

            Dim currentApp As cApplication = CurrentApplication

            If Not currentApp Is Nothing Then
                If Not String.IsNullOrEmpty(currentApp.ApplicationTypeCd) Then
                    Select Case currentApp.ApplicationTypeCd.Trim.ToUpper()
                        Case "PROV"
                            blnIsAppTypeCode = True
                        Case Else
                            'do nothing
                    End Select
                End If
            End If

            Return blnIsAppTypeCode
        End Get
    End Property

    ''' <summary>
    ''' Uses the application returned by ApplicationAsOf for asOfDate instead of the current one. It
    ''' returns False when no application exists for that date.
    ''' </summary>
    Public ReadOnly Property IsProvisionalAppAsOf(ByVal asOfDate As DateTime) As Boolean
        Get
            Dim blnIsMergeType As Boolean = False

            Dim currentApp As cApplication = ApplicationAsOf(asOfDate)

            If Not currentApp Is Nothing Then
                If Not String.IsNullOrEmpty(currentApp.ApplicationTypeCd) Then
                    Select Case currentApp.ApplicationTypeCd.Trim.ToUpper()
                        Case "PROV"
                            blnIsMergeType = True
                        Case Else
                            'do nothing
                    End Select
                End If
            End If

            Return blnIsMergeType
        End Get
    End Property

    Public ReadOnly Property IsEndorser() As Boolean
        Get
            Return Me._familyMember IsNot Nothing AndAlso Me._familyMember.IsEndorser
        End Get
    End Property

    Public ReadOnly Property IsAdditionalEndorser() As Boolean
        Get
            Return Me._familyMember IsNot Nothing AndAlso Me._familyMember.IsAdditionalEndorser
        End Get
    End Property

    ''' <summary>
    ''' Needs the family member to be an additional endorser and to hold at least one entry in its
    ''' own cParticipantList.
    ''' </summary>
    Public ReadOnly Property IsAdditionalEndorserAndParticipant() As Boolean
        Get
            Return Me.IsAdditionalEndorser AndAlso Me._familyMember IsNot Nothing AndAlso Me._familyMember.cParticipantList.Count > 0
        End Get
    End Property


#Region "New Identifier Properties added in September release"

    ''' <summary>
    ''' Returns the stored indicator directly, unlike IsHighRisk, which works from the current risk
    ''' header.
    ''' </summary>
    Public ReadOnly Property IsFarmersMarketEligible() As Boolean
        Get
            Return Me._FMEligibleIn
        End Get
    End Property

    Public ReadOnly Property IsFosterChild() As Boolean
        Get
            Return Me._FosterChildIn
        End Get
    End Property

    ''' <summary>
    ''' High risk counts only while it is flagged and not yet resolved on the current risk header.
    ''' Without a risk header the result is False.
    ''' </summary>
    Public ReadOnly Property IsHighRisk() As Boolean
        Get
            Dim blnIsHighRisk As Boolean = False
            Dim currentRisk As cRiskHeader = Me.CurrentRiskHeader
            If currentRisk IsNot Nothing Then
                If currentRisk.HighRiskIn AndAlso Not currentRisk.HRResolvedIn Then
                    blnIsHighRisk = True
                End If
            End If
            Return blnIsHighRisk
        End Get
    End Property

    ''' <summary>
    ''' Same test as IsHighRisk, returned as "Yes" or "No" for display.
    ''' </summary>
    Public ReadOnly Property IsHighRiskYesNo() As String
        Get
            Dim strIsHighRisk As String = "No"
            Dim currentRisk As cRiskHeader = Me.CurrentRiskHeader
            If currentRisk IsNot Nothing Then
                If currentRisk.HighRiskIn AndAlso Not currentRisk.HRResolvedIn Then
                    strIsHighRisk = "Yes"
                End If
            End If
            Return strIsHighRisk
        End Get
    End Property

    ''' <summary>
    ''' A SpecialNeeds text made up only of whitespace counts as having no special needs.
    ''' </summary>
    Public ReadOnly Property HasSpecialNeeds() As Boolean
        Get
            Return Me._familyMember IsNot Nothing AndAlso Me._familyMember.SpecialNeeds IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me._familyMember.SpecialNeeds.Trim())
        End Get
    End Property

    ''' <summary>
    ''' An unset miscarriage indicator reads as False.
    ''' </summary>
    Public ReadOnly Property IsMiscarried() As Boolean
        Get
            Dim blnIsMiscarried As Boolean = False
            If Me._MiscarriageIn.HasValue Then
                blnIsMiscarried = Me._MiscarriageIn.Value
            End If

            Return blnIsMiscarried
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string for participant types "C" and "I". For any other type it returns
    ''' "Yes" only when the indicator is set and True, and "No" otherwise, including when the
    ''' indicator is unset. This member assumes a current participant type with a non-Nothing code
    ''' exists.
    ''' </summary>
    Public ReadOnly Property MiscarriedValue As String
        Get
            Dim strMiscarriedValue As String = String.Empty
            If Not Me.CurrentParticipantType.ParticipantTypeCD.Trim().ToUpper() = "C" AndAlso Not Me.CurrentParticipantType.ParticipantTypeCD.Trim().ToUpper() = "I" Then
                If Me._MiscarriageIn.HasValue AndAlso Me._MiscarriageIn.Value Then
                    strMiscarriedValue = "Yes"
                Else
                    strMiscarriedValue = "No"
                End If
            Else
                strMiscarriedValue = String.Empty
            End If
            Return strMiscarriedValue
        End Get
    End Property

    ''' <summary>
    ''' Returns the Participant last name from Family Member.
    ''' </summary>
    Public ReadOnly Property LastName() As String
        Get

            Dim lastNameToReturn As String

            If Not IsNothing(_familyMember) Then
                lastNameToReturn = _familyMember.LastName
            Else
                lastNameToReturn = String.Empty
            End If

            Return lastNameToReturn

        End Get
    End Property

    ''' <summary>
    ''' Returns the Participant first name from Family Member.
    ''' </summary>
    Public ReadOnly Property FirstName() As String
        Get
            Dim firstNameToReturn As String

            If Not IsNothing(_familyMember) Then
                firstNameToReturn = _familyMember.FirstName
            Else
                firstNameToReturn = String.Empty
            End If

            Return firstNameToReturn

        End Get
    End Property

    ''' <summary>
    ''' Returns the Participant middle name from Family Member.
    ''' </summary>
    Public ReadOnly Property MiddleName() As String
        Get

            Dim middleNameToReturn As String

            If Not IsNothing(_familyMember) Then
                middleNameToReturn = _familyMember.MiddleName
            Else
                middleNameToReturn = String.Empty
            End If

            Return middleNameToReturn
        End Get
    End Property

    ''' <summary>
    ''' Starts from an empty string, but passes the family member's value through unchanged, which
    ''' may itself be Nothing.
    ''' </summary>
    Public ReadOnly Property LastNameSuffix() As String
        Get

            Dim suffixToReturn As String = String.Empty
            If Not IsNothing(_familyMember) Then
                suffixToReturn = _familyMember.LastNameSuffix
            End If

            Return suffixToReturn
        End Get
    End Property


    ''' <summary>
    ''' Returns the Participant full name, in the format "first name, middle name, last name, last name suffix" separated by spaces.  Middle name is optional.  Last Name Suffix is optional.
    ''' </summary>
    Public ReadOnly Property FullNameFirstNameFirst() As String

        Get
            ' Joins the non-blank parts with single spaces, trimming each part. The result is
            ' Nothing when every part is blank. When the first name is blank the result starts
            ' with a space; for example, a middle name "A" and last name "B" give " A B".
            Dim participantFullName As String = Nothing

            If Not String.IsNullOrWhiteSpace(FirstName) Then
                participantFullName = FirstName.Trim()
            End If

            If Not String.IsNullOrWhiteSpace(MiddleName) Then
                participantFullName = participantFullName & " " & MiddleName.Trim()
            End If

            If Not String.IsNullOrWhiteSpace(LastName) Then
                participantFullName = participantFullName & " " & LastName.Trim()
            End If

            If Not String.IsNullOrWhiteSpace(LastNameSuffix) Then
                participantFullName = participantFullName & " " & LastNameSuffix.Trim()
            End If

            Return participantFullName
        End Get

    End Property

    ''' <summary>
    ''' Returns the Participant full name, in the format "last name, last name suffix, first name middle name".  Middle name is optional.
    ''' </summary>
    Public ReadOnly Property FullNameLastNameFirst() As String

        Get
            ' Builds "Last, Suffix, First Middle" and omits each empty part. With no first name,
            ' the result ends in ", ". Parts are checked with IsNullOrEmpty, so a whitespace-only
            ' part trims to empty but keeps its separator.
            Dim participantFullName As String = Nothing

            If Not String.IsNullOrEmpty(LastName) Then
                participantFullName = LastName.Trim() & ", "
            End If

            If Not String.IsNullOrEmpty(LastNameSuffix) Then
                participantFullName = participantFullName & LastNameSuffix.Trim() & ", "
            End If


            If Not String.IsNullOrEmpty(FirstName) Then
                participantFullName += FirstName.Trim()
            End If

            If Not String.IsNullOrEmpty(MiddleName) Then
                participantFullName += " " & MiddleName.Trim()
            End If

            Return participantFullName

        End Get

    End Property

    ''' <summary>
    ''' Delegates to the family member, which must be set for this property to return a value.
    ''' </summary>
    Public ReadOnly Property AgeInYears() As Integer
        Get
            Return _familyMember.AgeInYears
        End Get
    End Property

    Public ReadOnly Property AgeInYears(ByVal theDate As DateTime) As Integer
        Get
            Return _familyMember.CalculateAgeInYears(theDate)
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other AgeInYears overloads, this one does not touch the family member; it uses
    ''' this class's CalculateAgeInYears.
    ''' </summary>
    Public ReadOnly Property AgeInYears(ByVal theDate As DateTime, ByVal asOfDate As DateTime) As Integer
        Get
            Return CalculateAgeInYears(theDate:=theDate, asOfDate:=asOfDate)
        End Get
    End Property

    ''' <summary>
    ''' Returns the age (in months) of the Person as of the specified date.
    ''' </summary>
    Public ReadOnly Property AgeInMonths(ByVal theDate As DateTime, ByVal asOfDate As Date) As Integer

        Get
            Return CalculateAgeInMonths(theDate, asOfDate)

        End Get

    End Property


    ''' <summary>
    ''' Returns the age (in months) of the Person as of the specified date.
    ''' </summary>
    Public ReadOnly Property AgeInMonths(ByVal theDate As DateTime) As Integer

        Get
            Return CalculateAgeInMonths(theDate)

        End Get

    End Property

    ''' <summary>
    ''' Returns 0 when the birth date is missing, so a missing birth date and a newborn look the
    ''' same here.
    ''' </summary>
    Public ReadOnly Property AgeInMonths() As Integer
        Get
            Dim ageInMonthsToReturn As Integer

            If BirthDtDate.HasValue Then
                ageInMonthsToReturn = CalculateAgeInMonths(BirthDtDate.Value)
            End If

            Return ageInMonthsToReturn
        End Get
    End Property


    ''' <summary>
    ''' Returns the Participant's age in weeks as of the current date.
    ''' </summary>
    Public ReadOnly Property AgeInWeeks() As Integer
        Get
            Return _familyMember.AgeInWeeks
        End Get
    End Property

    ''' <summary>
    ''' Returns whatever the family member's dated AgeInWeeks gives, typed as Object rather than
    ''' Integer.
    ''' </summary>
    Public ReadOnly Property AgeInWeeks(ByVal asOfDate As DateTime) As Object
        Get
            Return _familyMember.AgeInWeeks(asOfDate)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Prefixes the full name with 100000 minus the age in days. For example, an age of 365 days
    ''' gives "99635 " followed by the name. For ages from 1 to 90000 days the prefix has five
    ''' digits, so an ascending string sort lists older participants first and breaks ties by name.
    ''' </summary>
    Public ReadOnly Property SortParticipantData As String
        Get
            Return (100000 - Me.AgeInDays).ToString & " " & Me.FullNameFirstNameFirst
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when there is no birth date; otherwise it delegates to CalculateAgeInDays.
    ''' </summary>
    Public ReadOnly Property AgeInDays() As Integer
        Get
            Dim ageInDaysToReturn As Integer

            If BirthDtDate.HasValue Then
                ageInDaysToReturn = CalculateAgeInDays(BirthDtDate.Value)
            End If

            Return ageInDaysToReturn
        End Get
    End Property

#End Region

End Class
