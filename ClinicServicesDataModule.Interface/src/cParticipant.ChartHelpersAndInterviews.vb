' Computes a participant's age in whole months or years from a birth date and decides whether
' applications, sanctions and prescriptions are in effect on a day. It also collects the months in
' which checks were first used and links growth measurements into date-ordered chains for
' charting. CreateInterviewQuestions turns each interview record into an InterviewEvaluation with
' its category, definition file, risk relationship, sections and latest modifier, adds it to
' InterviewList, and then sorts that list newest first. AgeOnDate relies on the public
' CalculateAgeInMonths. ApplicationsAsOf reads the shared _asOfDate field, so that field must be
' set before the predicate is applied.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports TALMEBEX.GrowthDataController.[Interface].Services
Imports TALMEBEX.GrowthDataController.[Interface].BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.[Interface].BusinessEntities.Custom
Imports Microsoft.Practices.EnterpriseLibrary.Validation

Partial Public Class cParticipant
    Inherits cWICBusinessObject
#Region "WDF Chart Helper code"
    ''' <summary>
    ''' This function is used to calculate the age in months received from the database (used by the WDF)
    ''' </summary>
    Private Function CalculateAgeInMonths(ByVal theDate As Date) As Integer
        ' Today is read once, so every comparison below uses the same day.
        Dim nowDate As Date
        Dim ageInMonths As Integer
        nowDate = Date.Today

        ' A Date equal to Nothing is the default Date value, and it is treated here as no birth
        ' date, which gives an age of zero.
        If theDate <> Nothing Then
            ' DateDiff with Month counts calendar month boundaries crossed and ignores the day of
            ' the month, so January 31 to February 1 gives 1. The adjustment below corrects this
            ' to whole elapsed months.
            Dim dateDiffInMonths As Long = DateDiff(DateInterval.Month, theDate, nowDate)

            ' The clamp keeps Convert.ToInt32 from throwing OverflowException on a Long above the
            ' Integer range.
            If dateDiffInMonths < Integer.MaxValue Then
                ageInMonths = Convert.ToInt32(dateDiffInMonths)
            Else
                ageInMonths = Integer.MaxValue
            End If

            ' Example: born March 15, today May 10. DateDiff gives 2. March 15 plus 2 months is
            ' May 15, which is later than May 10, so the result drops to 1 full month.
            If nowDate.Date >= theDate.Date Then
                'Now is greater than or equal to our DOB
                If nowDate.Date < theDate.Date.AddMonths(ageInMonths) Then
                    ageInMonths = ageInMonths - 1
                End If
            Else
                'Now is less the DOB 
                If theDate.Date.AddMonths(ageInMonths) < nowDate.Date Then
                    ageInMonths = ageInMonths + 1
                End If
            End If
        Else
            'The Date of birth is null
            ageInMonths = 0

        End If
        Return ageInMonths
    End Function

    ''' <summary>
    ''' Uses the same algorithm as the private overload, but measures to asOf instead of today. A
    ''' theDate with no value returns 0. AddMonths clamps to the month end: born January 31 with
    ''' asOf February 28 in a non-leap year gives DateDiff 1, and January 31 plus 1 month is
    ''' February 28, which is not later than asOf, so the result stays 1.
    ''' </summary>
    Public Function CalculateAgeInMonths(ByVal theDate As Nullable(Of Date), ByVal asOf As Date) As Integer
        Dim ageInMonths As Integer = 0
        If theDate.HasValue Then
            Dim dateDiffInMonths As Long = DateDiff(DateInterval.Month, theDate.Value, asOf)

            If dateDiffInMonths < Integer.MaxValue Then
                ageInMonths = Convert.ToInt32(dateDiffInMonths)
            Else
                ageInMonths = Integer.MaxValue
            End If

            ' Only the calendar dates are compared, so the time of day on either value never
            ' changes the result.
            If asOf.Date >= theDate.Value.Date Then
                'Now is greater than or equal to our DOB
                If asOf.Date < theDate.Value.Date.AddMonths(ageInMonths) Then
                    ageInMonths = ageInMonths - 1
                End If
            Else
                'Now is less the DOB 
                If theDate.Value.Date.AddMonths(ageInMonths) < asOf.Date Then
                    ageInMonths = ageInMonths + 1
                End If
            End If
        End If
        Return ageInMonths
    End Function

    ''' <summary>
    ''' Builds a Hashtable that maps each FirstMonthUse value to the first-use date of a check used
    ''' on or after theDate. Voided checks are ignored. Because of AndAlso, theDate.Value is
    ''' evaluated only for checks that have a FirstUseDt.
    ''' </summary>
    Public Function AnyChecksAfterDate(ByVal theDate As Nullable(Of Date)) As Hashtable
        Dim checkMonths As New Hashtable
        For Each checkItem As cFI In cFIList
            ' theDate must hold a value, since .Value throws InvalidOperationException otherwise;
            ' a check with no FirstUseDt is skipped. Only calendar days are compared, so a check
            ' used at any time on theDate qualifies.
            If checkItem.FirstUseDt.HasValue AndAlso checkItem.FirstUseDt.Value.Date >= theDate.Value.Date Then
                ' Hashtable.Add throws ArgumentException on a duplicate key, so the Contains test
                ' matters. It also means the first qualifying check in cFIList order decides the
                ' date stored for a month.
                If Not checkItem.VoidDt.HasValue AndAlso Not checkMonths.Contains(checkItem.FirstMonthUse) Then
                    checkMonths.Add(checkItem.FirstMonthUse, checkItem.FirstUseDt.Value)
                End If
            End If
        Next
        Return checkMonths
    End Function

    ''' <summary>
    ''' Age in years on the given date, whole months as the fraction: 2 years 6 months gives 2.5.
    ''' </summary>
    Public Function AgeOnDate(ByVal asOfDate As DateTimeOffset?) As Decimal
        ' asOfDate.Value throws InvalidOperationException when asOfDate has no value. Only the
        ' date part of the offset is used. Dividing by 12D keeps the fraction, so 29 months gives
        ' about 2.4167, not 2.5. A missing birth date gives 0.
        Return CalculateAgeInMonths(Me.BirthDtDate, asOfDate.Value.Date) / 12D
    End Function

    ''' <summary>
    ''' Returns whole years from a month count rather than from the full dates. Example: born June
    ''' 20, 2010, asOf June 10, 2015. DateDiff gives 60 months, which is 5 years, but the birthday
    ''' has not yet arrived in that month, so the result is 4. With asOf July 1, 2015 the result is
    ''' 61 months, which floors to 5. A theDate with no value returns 0.
    ''' </summary>
    Public Function CalculateAgeInYears(ByVal theDate As Nullable(Of Date), ByVal asOf As Date) As Integer
        Dim ageInYears As Integer = 0
        If theDate.HasValue Then
            Dim ageInMonths, years As Integer
            Dim birthDay As Long = DatePart(DateInterval.Day, theDate.Value)
            Dim asOfDay As Long = DatePart(DateInterval.Day, asOf)
            Dim birthMonth As Integer = DatePart(DateInterval.Month, theDate.Value)
            Dim asOfMonth As Integer = DatePart(DateInterval.Month, asOf)
            ageInMonths = CInt(DateDiff(DateInterval.Month, theDate.Value, asOf))
            ' In VB, / on two Integers yields a Double. Floor drops the fraction before
            ' Convert.ToInt32, which would otherwise round to even, turning 5.5 into 6. For a
            ' future birth date Floor rounds down, so -1 month gives -1 year.
            years = Convert.ToInt32(Math.Floor(CDec(ageInMonths / 12)))
            ' DateDiff ignores days, so only in the birth month can the month count reach a
            ' multiple of 12 before the birthday. That case alone needs the day check.
            If birthMonth = asOfMonth AndAlso asOfDay < birthDay Then
                years = years - 1
            End If
            ageInYears = years
        End If
        Return ageInYears
    End Function

    ''' <summary>
    ''' Predicate for applications in effect today. It needs a start day on or before today and
    ''' either no end date or an end day after today, so an application ending today is not current.
    ''' </summary>
    Private Function CurrentApplications(ByVal application As cApplication) As Boolean
        Dim isCurrent As Boolean = False
        Dim nowDate As Date = Date.Now
        If Not application.ApplicationEndDt.HasValue OrElse application.ApplicationEndDt.Value.Date > nowDate.Date Then
            If application.ApplicationDt.Date <= nowDate.Date Then
                isCurrent = True
            End If
        End If
        Return isCurrent
    End Function

    ''' <summary>
    ''' Applies the same rule as CurrentApplications, but against _asOfDate. The one-argument
    ''' predicate shape leaves no room for a date parameter, so the date comes from the field.
    ''' </summary>
    Private Function ApplicationsAsOf(ByVal application As cApplication) As Boolean
        Dim isCurrent As Boolean = False
        Dim asOf As Date = _asOfDate
        If Not application.ApplicationEndDt.HasValue OrElse application.ApplicationEndDt.Value.Date > asOf.Date Then
            If application.ApplicationDt.Date <= asOf.Date Then
                isCurrent = True
            End If
        End If
        Return isCurrent
    End Function

    ''' <summary>
    ''' A sanction ending today still counts, unlike an application. StartDt.Date is midnight, so
    ''' comparing it with the current moment accepts a sanction that starts today.
    ''' </summary>
    Private Function CurrentParticipantSanctions(ByVal sanction As cParticipantSanction) As Boolean
        Dim isCurrent As Boolean = False
        Dim nowDate As Date = Date.Now
        If sanction.EndDt.Date >= nowDate.Date Then
            If sanction.StartDt.Date <= nowDate Then
                isCurrent = True
            End If
        End If
        Return isCurrent
    End Function

    ''' <summary>
    ''' Compares full date-time values rather than days, so a prescription whose EffectiveEndDt is
    ''' 9:00 today stops being current after 9:00. One with no end date stays current once it has
    ''' begun.
    ''' </summary>
    Private Function CurrentParticipantRXs(ByVal participantRX As cParticipantRX) As Boolean
        Dim isCurrent As Boolean = False
        Dim nowDate As Date = Date.Now
        If Not participantRX.EffectiveEndDt.HasValue OrElse participantRX.EffectiveEndDt.Value > nowDate Then
            If participantRX.EffectiveBegDt <= nowDate Then
                isCurrent = True
            End If
        End If
        Return isCurrent
    End Function

    ''' <summary>
    ''' Creates the growth chart objects
    ''' </summary>
    Public Sub CreateGrowthChartObjects(ByVal growthDataService As IGrowthDataService, ByVal anthro As cAnthro)
        ' When the service returns Nothing, no chart objects are built. Otherwise the list and
        ' anthro go to the overload that takes a growth data list.
        Dim theGrowthDataList As ClientList(Of cGrowthData) = growthDataService.GetGrowthData
        If theGrowthDataList IsNot Nothing Then
            CreateGrowthChartObjects(theGrowthDataList, anthro)
        End If
    End Sub
    ''' <summary>
    ''' Returns a sorted list of cAnthro objects ordered on the CollectedDt with a previous, next anthro
    ''' </summary>
    ''' <remarks>Provides the functionality for making linked list of cAnthro objects sorted and number in ascending order.</remarks>
    Private Function GetSortedAnthro() As ClientList(Of cAnthro)
        Dim sortedAnthros As New ClientList(Of cAnthro)
        Dim originalAnthros As New ClientList(Of cAnthro)

        ' The query is deferred and runs at AddRange. Enumerable ordering is stable, so
        ' measurements with equal CollectedDt keep their order from cAnthroList.
        Dim orderedList As IEnumerable(Of cAnthro) = From thisAnthro In Me.cAnthroList Order By thisAnthro.CollectedDt
        sortedAnthros.AddRange(orderedList)

        'Sets our prevAnthro and nextAnthro objects
        Dim previousAnthro As cAnthro = Nothing
        ' Links the items in date order. Each item's PrevAnthro is the item before it, and the
        ' first gets Nothing. Each earlier item's NextAnthro is set when the following item is
        ' reached.
        For Each Anthro As cAnthro In sortedAnthros
            Dim currentAnthro As cAnthro = Anthro
            If previousAnthro IsNot Nothing Then
                previousAnthro.NextAnthro = currentAnthro
            End If
            currentAnthro.PrevAnthro = previousAnthro
            previousAnthro = currentAnthro
        Next

        Return sortedAnthros
    End Function
#End Region


    ''' <summary>
    ''' Populates the interview list from the participant's interviews
    ''' </summary>
    Public Sub CreateInterviewQuestions()
        ' Passing False selects Child.xml and Infant.xml for child and infant interviews.
        CreateInterviewQuestions(False)
    End Sub
    ''' <summary>
    ''' Populates the interview list from the participant's interviews
    ''' </summary>
    Public Sub CreateInterviewQuestions(ByVal IsBreastFeedingPanelActive As Boolean)
        ' These three locals track which edit is the most recent, holding the user, the Date used
        ' for comparison and the formatted date string.
        Dim transModifiedUser As String = String.Empty
        Dim transModifyDt As Date = Nothing
        Dim transModifyDate As String = String.Empty
        ' The latest-edit values below are reset for each interview. For every category,
        ' DefaultSectionName is the first entry added to
        ' SectionList.
        For Each interviewPPBF In cInterviewPPBFList
            Dim ppbfIE As InterviewEvaluation = interviewPPBF
            ppbfIE.RecordId = interviewPPBF.ID
            ppbfIE.RecordDtDate = interviewPPBF.RecordedDt.DateTime
            ppbfIE.RecordDtString = interviewPPBF.ShortDate
            ' Only the code "B" selects the breastfeeding layout. Any other code gets the
            ' non-breastfeeding sections, which lack Breastfeeding Support.
            If interviewPPBF.ParticipantTypeCd.Equals("B") Then
                ppbfIE.Category = "B"
                ppbfIE.XMLFileName = "BFInterview.xml"
                ppbfIE.RelationshipName = "cPPBFInterviewRiskList"
                ppbfIE.DefaultSectionName = "Breastfeeding Support"
                ppbfIE.SectionList.Add("Breastfeeding Support")
                ppbfIE.SectionList.Add("Health/Medical")
                ppbfIE.SectionList.Add("Nutrition Practices")
                ppbfIE.SectionList.Add("Life Style")
                ppbfIE.SectionList.Add("Social Environment")
            Else
                ppbfIE.Category = "N"
                ppbfIE.XMLFileName = "NonBFInterview.xml"
                ppbfIE.RelationshipName = "cPPBFInterviewRiskList"
                ppbfIE.DefaultSectionName = "Health/Medical"
                ppbfIE.SectionList.Add("Health/Medical")
                ppbfIE.SectionList.Add("Nutrition Practices")
                ppbfIE.SectionList.Add("Life Style")
                ppbfIE.SectionList.Add("Social Environment")
            End If
            'Check the ppbf's main date for modified info
            transModifiedUser = String.Empty
            transModifyDt = Nothing
            transModifyDate = String.Empty
            ' A Date set to Nothing is the minimum Date, so any real ModifyDt replaces it. If
            ' ModifyDt is also that minimum, ModifiedUser and ModifiedDt stay empty.
            If interviewPPBF.ModifyDt > transModifyDt Then
                transModifyDt = interviewPPBF.ModifyDt
                transModifiedUser = interviewPPBF.ModifiedUserName
                transModifyDate = interviewPPBF.ModifiedDate
            End If

            'Check the interview risks for modified info
            For Each r As cPPBFInterviewRisk In interviewPPBF.cPPBFInterviewRiskList
                ' The comparison is strict, so on a tie the interview or the earlier risk keeps
                ' its user. For example, an interview and a risk with the same ModifyDt report the
                ' interview's modifier.
                If r.ModifyDt > transModifyDt Then
                    transModifyDt = r.ModifyDt
                    transModifiedUser = r.ModifiedUserName
                    transModifyDate = r.ModifiedDate
                End If
            Next

            ' ModifiedDt receives the winner's formatted ModifiedDate string, not the Date value
            ' used for the comparison.
            ppbfIE.ModifiedDt = transModifyDate
            ppbfIE.ModifiedUser = transModifiedUser
            ' InterviewList is never cleared here, so existing entries remain and are sorted
            ' together with the new ones.
            InterviewList.Add(interviewPPBF)
        Next
        transModifiedUser = String.Empty
        transModifyDt = Nothing
        transModifyDate = String.Empty
        For Each interviewPregnant In cInterviewPregnantList
            Dim pregIE As InterviewEvaluation = interviewPregnant
            pregIE.RecordId = interviewPregnant.ID
            pregIE.RecordDtString = interviewPregnant.ShortDate
            pregIE.RecordDtDate = interviewPregnant.RecordedDt.DateTime
            pregIE.Category = "P"
            pregIE.XMLFileName = "Pregnancy.xml"
            pregIE.RelationshipName = "cPregnantInterviewRiskList"
            pregIE.DefaultSectionName = "Health/Medical"
            pregIE.SectionList.Add("Health/Medical")
            pregIE.SectionList.Add("Nutrition Practices")
            pregIE.SectionList.Add("Life Style")
            pregIE.SectionList.Add("BF Preparation")
            pregIE.SectionList.Add("Social Environment")
            'Check the pregnancy's main date for modified info
            transModifiedUser = String.Empty
            transModifyDt = Nothing
            transModifyDate = String.Empty
            If interviewPregnant.ModifyDt > transModifyDt Then
                transModifyDt = interviewPregnant.ModifyDt
                transModifiedUser = interviewPregnant.ModifiedUserName
                transModifyDate = interviewPregnant.ModifiedDate
            End If

            'Check the interview risks for modified info
            For Each r As cPregnantInterviewRisk In interviewPregnant.cPregnantInterviewRiskList
                If r.ModifyDt > transModifyDt Then
                    transModifyDt = r.ModifyDt
                    transModifiedUser = r.ModifiedUserName
                    transModifyDate = r.ModifiedDate
                End If
            Next

            pregIE.ModifiedDt = transModifyDate
            pregIE.ModifiedUser = transModifiedUser
            InterviewList.Add(interviewPregnant)
        Next
        transModifiedUser = String.Empty
        transModifyDt = Nothing
        transModifyDate = String.Empty
        For Each interviewChild In cInterviewChildList
            ' Child interviews flagged FromBF never reach InterviewList.
            If interviewChild.FromBF Then
                Continue For
            End If
            Dim childIE As InterviewEvaluation = interviewChild
            childIE.RecordId = interviewChild.ID
            childIE.RecordDtDate = interviewChild.RecordedDt.DateTime
            childIE.RecordDtString = interviewChild.ShortDate
            childIE.Category = "C"
            ' The flag changes only the definition file for child and infant interviews.
            ' Postpartum and pregnancy interviews ignore it.
            If IsBreastFeedingPanelActive Then
                childIE.XMLFileName = "ChildBF.xml"
            Else
                childIE.XMLFileName = "Child.xml"
            End If

            childIE.RelationshipName = "cChildInterviewRiskList"
            childIE.DefaultSectionName = "Health/Medical"
            childIE.SectionList.Add("Health/Medical")
            childIE.SectionList.Add("Immunizations")
            childIE.SectionList.Add("Oral Health")
            childIE.SectionList.Add("Life Style")
            childIE.SectionList.Add("Nutrition Practices")
            childIE.SectionList.Add("Social Environment")

            'Check the child interview's main date for modified info
            transModifiedUser = String.Empty
            transModifyDt = Nothing
            transModifyDate = String.Empty
            If interviewChild.ModifyDt > transModifyDt Then
                transModifyDt = interviewChild.ModifyDt
                transModifiedUser = interviewChild.ModifiedUserName
                transModifyDate = interviewChild.ModifiedDate
            End If

            'Check the interview risks for modified info
            For Each r As cChildInterviewRisk In interviewChild.cChildInterviewRiskList
                If r.ModifyDt > transModifyDt Then
                    transModifyDt = r.ModifyDt
                    transModifiedUser = r.ModifiedUserName
                    transModifyDate = r.ModifiedDate
                End If
            Next

            childIE.ModifiedDt = transModifyDate
            childIE.ModifiedUser = transModifiedUser
            ' Child interviews list Immunizations and Oral Health, which the pregnancy and
            ' postpartum layouts do not have.
            InterviewList.Add(interviewChild)
        Next
        transModifiedUser = String.Empty
        transModifyDt = Nothing
        transModifyDate = String.Empty
        For Each interviewInfant In cInterviewInfantList
            ' Infant interviews flagged FromBF are skipped, as child ones are.
            If interviewInfant.FromBF Then
                Continue For
            End If
            Dim InfantIE As InterviewEvaluation = interviewInfant
            InfantIE.RecordId = interviewInfant.ID
            InfantIE.RecordDtDate = interviewInfant.RecordedDt.DateTime
            InfantIE.RecordDtString = interviewInfant.ShortDate
            InfantIE.Category = "I"
            If IsBreastFeedingPanelActive Then
                InfantIE.XMLFileName = "InfantBF.xml"
            Else
                InfantIE.XMLFileName = "Infant.xml"

            End If
            InfantIE.RelationshipName = "cInfantInterviewRiskList"
            ' Nutrition Practices is both the default and the first section, unlike every other
            ' category, where Health/Medical or Breastfeeding Support comes first.
            InfantIE.DefaultSectionName = "Nutrition Practices"
            InfantIE.SectionList.Add("Nutrition Practices")
            InfantIE.SectionList.Add("Health/Medical")
            InfantIE.SectionList.Add("Immunizations")
            InfantIE.SectionList.Add("Oral Health")
            InfantIE.SectionList.Add("Life Style")
            InfantIE.SectionList.Add("Mom's WIC Participation")
            'Check the infant interview's main date for modified info
            transModifiedUser = String.Empty
            transModifyDt = Nothing
            transModifyDate = String.Empty
            If interviewInfant.ModifyDt > transModifyDt Then
                transModifyDt = interviewInfant.ModifyDt
                transModifiedUser = interviewInfant.ModifiedUserName
                transModifyDate = interviewInfant.ModifiedDate
            End If

            'Check the interview risks for modified info
            For Each r As cInfantInterviewRisk In interviewInfant.cInfantInterviewRiskList
                If r.ModifyDt > transModifyDt Then
                    transModifyDt = r.ModifyDt
                    transModifiedUser = r.ModifiedUserName
                    transModifyDate = r.ModifiedDate
                End If
            Next

            InfantIE.ModifiedDt = transModifyDate
            InfantIE.ModifiedUser = transModifiedUser
            InterviewList.Add(interviewInfant)
        Next
        ' Sorting by RecordDtDate descending mixes all four categories, with the most recently
        ' recorded interview first.
        InterviewList.SortList("RecordDtDate", System.ComponentModel.ListSortDirection.Descending)
    End Sub


    ''' <summary>
    ''' Builds a new list from WeightAges by placing each entry relative to the previously placed
    ''' entry's index. Example with days 5, 3, 8, 4: 5 gives [5]. 3 goes in at 0, giving [3,5]. 8 is
    ''' later than 3, and the forward scan finds nothing later, so it is appended, giving [3,5,8]. 4
    ''' is not later than 8, and the scan from the start finds 5, giving [3,4,5,8].
    ''' </summary>
    Private Function GetSortedchartwtage() As ClientList(Of WeightAge)
        Dim sortedchartwtage As New ClientList(Of WeightAge)
        Dim originalchartwtage As New ClientList(Of WeightAge)
        Dim prevchartwtage As WeightAge = Nothing
        Dim prevchartwtageIndex As Integer = -1
        Dim logright As Boolean

        For Each chartwtage In WeightAges

            If Not prevchartwtage Is Nothing Then
                ' After the first entry, any entry whose CollectedDt or the previous entry's
                ' CollectedDt renders as an empty string is not added to the result. The first
                ' entry is always added.
                If chartwtage.CollectedDt.ToString <> String.Empty And prevchartwtage.CollectedDt.ToString <> String.Empty Then

                    logright = (CDate(chartwtage.CollectedDt) > CDate(prevchartwtage.CollectedDt))
                    If logright Then
                        Dim inserted As Boolean = False
                        ' A later entry only needs searching to the right of the previous one. It
                        ' is inserted before the first entry dated after it.
                        For index As Integer = prevchartwtageIndex + 1 To sortedchartwtage.Count - 1
                            If CDate(chartwtage.CollectedDt) < CDate(sortedchartwtage.Item(index).CollectedDt) Then
                                prevchartwtage = chartwtage
                                prevchartwtageIndex = index
                                sortedchartwtage.Insert(index, chartwtage)
                                inserted = True
                                Exit For
                            End If
                        Next
                        If Not inserted Then
                            prevchartwtage = chartwtage
                            ' Count is read before Add, so it equals the index the appended entry
                            ' will occupy.
                            prevchartwtageIndex = sortedchartwtage.Count
                            sortedchartwtage.Add(chartwtage)
                        End If
                    Else

                        Dim inserted As Boolean = False
                        ' An entry dated the same as or earlier than the previous one is searched
                        ' for only to the left of that index.
                        For index As Integer = 0 To prevchartwtageIndex - 1
                            If CDate(chartwtage.CollectedDt) < CDate(sortedchartwtage.Item(index).CollectedDt) Then
                                prevchartwtage = chartwtage
                                prevchartwtageIndex = index
                                sortedchartwtage.Insert(index, chartwtage)
                                inserted = True
                                Exit For
                            End If
                        Next
                        If Not inserted Then
                            prevchartwtage = chartwtage
                            ' When nothing to the left is later, the entry goes in just before the
                            ' previous one. The unchanged index then points at the new entry,
                            ' which matches its new role as the previous entry.
                            sortedchartwtage.Insert(prevchartwtageIndex, chartwtage)
                        End If
                    End If
                End If

            Else
                prevchartwtage = chartwtage
                prevchartwtageIndex = 0
                sortedchartwtage.Add(chartwtage)
            End If
        Next
        Return sortedchartwtage
    End Function

    ''' <summary>
    ''' Builds the height list from HeightAges using the same placement steps and the same handling
    ''' of empty dates as GetSortedchartwtage.
    ''' </summary>
    Private Function GetSortedcharthtage() As ClientList(Of HeightAge)
        Dim sortedcharthtage As New ClientList(Of HeightAge)
        Dim originalcharthtage As New ClientList(Of HeightAge)
        Dim prevcharthtage As HeightAge = Nothing
        Dim prevcharthtageIndex As Integer = -1
        Dim logright As Boolean

        For Each charthtage In HeightAges

            If Not prevcharthtage Is Nothing Then
                If charthtage.CollectedDt.ToString <> String.Empty And prevcharthtage.CollectedDt.ToString <> String.Empty Then

                    ' Decides the search direction: entries dated after the previous one are
                    ' searched for to the right, and all others to the left.
                    logright = (CDate(charthtage.CollectedDt) > CDate(prevcharthtage.CollectedDt))
                    If logright Then
                        Dim inserted As Boolean = False
                        For index As Integer = prevcharthtageIndex + 1 To sortedcharthtage.Count - 1
                            If CDate(charthtage.CollectedDt) < CDate(sortedcharthtage.Item(index).CollectedDt) Then
                                prevcharthtage = charthtage
                                prevcharthtageIndex = index
                                sortedcharthtage.Insert(index, charthtage)
                                inserted = True
                                Exit For
                            End If
                        Next
                        If Not inserted Then
                            prevcharthtage = charthtage
                            ' Count is taken before Add, so the stored index is the appended
                            ' entry's position.
                            prevcharthtageIndex = sortedcharthtage.Count
                            sortedcharthtage.Add(charthtage)
                        End If
                    Else

                        Dim inserted As Boolean = False
                        For index As Integer = 0 To prevcharthtageIndex - 1
                            If CDate(charthtage.CollectedDt) < CDate(sortedcharthtage.Item(index).CollectedDt) Then
                                prevcharthtage = charthtage
                                prevcharthtageIndex = index
                                sortedcharthtage.Insert(index, charthtage)
                                inserted = True
                                Exit For
                            End If
                        Next
                        If Not inserted Then
                            prevcharthtage = charthtage
                            ' The entry is inserted at the previous index, which now refers to the
                            ' new entry.
                            sortedcharthtage.Insert(prevcharthtageIndex, charthtage)
                        End If
                    End If
                End If

            Else
                prevcharthtage = charthtage
                prevcharthtageIndex = 0
                sortedcharthtage.Add(charthtage)
            End If
        Next
        Return sortedcharthtage
    End Function

End Class
