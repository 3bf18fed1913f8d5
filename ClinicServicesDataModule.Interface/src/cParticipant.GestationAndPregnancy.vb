Option Strict On
Option Explicit On

Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Partial Public Class cParticipant
    Inherits TALMEBEX.Infrastructure.[Interface].BusinessEntities.cWICBusinessObject

#Region "Implementation"

#Region "WksOfGestation Methods"
    ''' <summary>
    ''' Calculates the weeks of gestation based on an optional pregnancy object if provided or based
    ''' on the participant object (child LMP and ExpectedBirth date). If neither Pregnancy object can be
    ''' found then a default of 40 will be returned.  Counts if only a couple days delivery date.
    ''' </summary>
    ''' <param name="pregnancy"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' The formula for WksOfGestation is = LMP - DeliveryDt 
    ''' </remarks>
    Public Function CalcWksGestBasedOnPregRecord(Optional ByVal pregnancy As cPregnancy = Nothing) As Decimal

        'Get the Delivery and LMP Dates
        Dim deliveryDate As Date = Nothing
        ' A Date left unset holds Date.MinValue, and the checks below read that as "no date". A
        ' stored DateTime.MinValue is also treated as missing.
        Dim lmpDate As Date = Nothing
        Dim birthDate As Date = Nothing
        Dim expectedBirthDate As Date = Nothing

        'Get the Date from the participant object.
        If Me.ExpectedBirthDtDate IsNot Nothing AndAlso Me.ExpectedBirthDtDate <> DateTime.MinValue Then
            expectedBirthDate = Me.ExpectedBirthDtDate.Value
        End If
        If Me.BirthDtDate IsNot Nothing AndAlso Me.BirthDtDate <> DateTime.MinValue Then
            birthDate = Me.BirthDtDate.Value
        End If

        'Use the preg object if provided
        If pregnancy IsNot Nothing Then
            'Assume birth date is infant birth date.
            If pregnancy.ActualDeliveryDtDate IsNot Nothing AndAlso pregnancy.ActualDeliveryDtDate <> DateTime.MinValue Then
                deliveryDate = pregnancy.ActualDeliveryDtDate.Value
            End If

            ' Ticket #17771 - If the LMP is null in CalcWksGestBasedOnPregRecord() then WIC will try to calculate Weeks Gestation off the child 
            If pregnancy.LastMenstrualPeriod IsNot Nothing AndAlso pregnancy.LastMenstrualPeriod <> DateTimeOffset.MinValue Then
                lmpDate = pregnancy.LastMenstrualPeriod.Value.Date
            End If
        End If

        ' Three sources are tried in order. First, LMP to actual delivery. Second, when the LMP is
        ' missing, expected birth minus 280 days to actual delivery. Third, when there is neither
        ' an LMP nor a delivery date, expected birth minus 280 days to the participant's birth
        ' date. With no pregnancy argument only the third can apply. An LMP with no delivery date
        ' matches no branch, so the default is returned.
        Dim elapsedDays As Decimal = Nothing

        'Check LMP and DeliveryDt to see if a valid date.
        If lmpDate <> DateTime.MinValue AndAlso deliveryDate <> DateTime.MinValue Then
            'Compute the date range
            elapsedDays = DateDiff(DateInterval.Day, lmpDate, deliveryDate)

        ElseIf lmpDate = DateTime.MinValue AndAlso expectedBirthDate <> DateTime.MinValue AndAlso
            deliveryDate <> DateTime.MinValue Then

            'Compute based on delivery date and expected date. 40 weeks generally.
            lmpDate = expectedBirthDate.AddDays(-280)

            'Compute the date range
            elapsedDays = DateDiff(DateInterval.Day, lmpDate, deliveryDate)

        ElseIf lmpDate = DateTime.MinValue AndAlso deliveryDate = DateTime.MinValue AndAlso
                birthDate <> DateTime.MinValue AndAlso expectedBirthDate <> DateTime.MinValue Then
            ' Example: expected birth Mar 1 and birth Feb 15 give an LMP 280 days before Mar 1,
            ' which is 266 elapsed days, or 38.0.
            lmpDate = expectedBirthDate.AddDays(-280)
            'Birth date
            elapsedDays = DateDiff(DateInterval.Day, lmpDate, birthDate)
        End If

        ' Zero or negative elapsed days keep this default. That covers no usable dates, and a
        ' delivery or birth on or before the LMP.
        Dim WksOfGestation As Decimal = 40  'default

        'Now determine if a valid value was returned based on delivery.  
        If elapsedDays > 0 Then
            ' elapsedDays only ever holds a whole day count from DateDiff, so converting it to
            ' Int64 loses nothing.
            WksOfGestation = CalculateWeeksGestation(Convert.ToInt64(elapsedDays))
        End If

        Return WksOfGestation


    End Function
    ''' <summary>
    ''' Implements the WKS GEST (Pregnancies.WKS_GEST) Calculation which is (([PREGNANCIES.LMP])-[CHILDREN.BIRTH_DT])/7 Rounded to next whole number
    ''' </summary>
    ''' <returns>The WKS_GEST Calculation</returns>
    ''' <remarks>Assume that LMP is less than Current Date in order to return a valid WKS_GEST value.</remarks>
    Private Function CalculateWeeksGestation(ByVal gestationDays As Long) As Decimal
        'Compute the weeks
        Dim wksOfGestationWholeWeeks As Decimal
        ' \ on a Long truncates toward zero, so 270 \ 7 = 38.
        wksOfGestationWholeWeeks = gestationDays \ 7     'Whole weeks integer division gets warning of lost precision, therefore using \ operator instead

        'The remainder of 1 day is only considered 1/7 of a week
        Dim remainder As Decimal
        ' Leftover days go into the first decimal place as a day count, not as a fraction of a
        ' week. 270 days is 38 weeks 4 days and returns 38.4, not 38.57. The decimal part
        ' therefore runs only .0 to .6. For negative input Mod is negative as well, so -10 days
        ' gives -1 + -0.3 = -1.3.
        remainder = (gestationDays Mod 7) * 0.1D
        Dim WksOfGestation As Decimal = wksOfGestationWholeWeeks + remainder

        'There maybe 46 weeks in the pregnancy but because of rounding to one decimal place this could indicate
        'up to 46.4.  This should not be exceeded therefore constrain it to 46 as a max number.
        If WksOfGestation > 46 Then
            ' Example: 330 days would be 47.1. Anything from 46.1 up returns 46.
            WksOfGestation = 46
        End If

        Return WksOfGestation

    End Function

    ''' <summary>
    ''' Implements the WKS GEST (Pregnancies.WKS_GEST) Calculation which is ((LMP)-[CHILDREN.BIRTH_DT])/7 (Rounded down to next number)
    ''' </summary>
    ''' <returns>The WKS_GEST Calculation</returns>
    ''' <remarks>Assume that LMP is less than Current Date in order to return a valid WKS_GEST value.</remarks>
    Private Function ComputeWeeksGestation(ByVal startDate As Date, ByVal endDate As Date) As Decimal
        ' The result is 280 minus the days from startDate to endDate. Jan 1 to Jan 15 is 14 days,
        ' so 280 - 14 = 266, which is 38.0. More than 280 elapsed days gives a negative result.
        Dim elapsedDays As Long = DateDiff(DateInterval.Day, startDate, endDate)
        'compute the number of days between the startDate and endDate. The remainder of days is what we want
        Dim oddDays As Long = 280 - elapsedDays
        Return CalculateWeeksGestation(oddDays)
    End Function
    ''' <summary>
    ''' Implements the WKS GEST (Pregnancies.WKS_GEST) Calculation which is (([PREGNANCIES.LMP])-[Today.Date])/7 (Rounded down to next number)
    ''' </summary>
    ''' <returns>The WKS_GEST Calculation</returns>
    ''' <remarks>Assume that LMP is less than Current Date in order to return a valid WKS_GEST value.</remarks>
    Private Function WeeksGestationPregnancy(ByVal lmp As Date) As Decimal
        ' This depends on the machine's current date, so the same LMP gives a different value on a
        ' later day.
        Return WeeksGestationPregnancy(lmp, Today.Date)
    End Function
    ''' <summary>
    ''' Implements the WKS GEST (Pregnancies.WKS_GEST) Calculation which is (([PREGNANCIES.LMP])-[Today.Date])/7 (Rounded down to next number).
    ''' </summary>
    ''' <returns>The WKS_GEST Calculation</returns>
    ''' <remarks>Assume that LMP is less than Current Date in order to return a valid WKS_GEST value.</remarks>
    Private Function WeeksGestationPregnancy(ByVal lmp As Date, ByVal baseDate As Date) As Decimal

        'Compute the weeks
        Dim gestationDays As Long = DateDiff(DateInterval.Day, lmp, baseDate)

        ' An LMP after baseDate gives negative days and a negative week value, with no clamp at
        ' zero.
        Return CalculateWeeksGestation(gestationDays)

    End Function
#End Region

#Region "RX Methods"
    ''' <summary>
    ''' This method will find the latest RX record for the sorting and filtering conditions to be used
    ''' on the AddNewSecondaryEdit page when the user enters a RX end date.  The record will be from the 
    ''' maximum EffectiveRxDt date from that set of records.  This logic is needed for removing the RX end date
    ''' when doing a future appointment for the next day.  
    ''' ex 1: VENDOR_NO NOT 999, This is a future appt, This is an UPDATE not WIC DATA, RXTYPE = FORMULA
    ''' </summary>
    ''' <param name="startDate"></param>
    ''' <param name="endDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetParticipantRx(ByVal startDate As Date, ByVal endDate As Date) As cParticipantRX

        Dim matchedRx As cParticipantRX = Nothing
        Dim tempParticipantRxList As New ClientList(Of cParticipantRX)
        tempParticipantRxList.AddRange(cParticipantRXList) 'build out the temp list from the participantrx list
        ' The sort runs on a list built here, not on cParticipantRXList itself. Sorting descending
        ' by EffectiveBegDt means the first record kept already has the latest begin date.
        tempParticipantRxList.SortList("EffectiveBegDt", System.ComponentModel.ListSortDirection.Descending)
        For Each returnedParticipantRx As cParticipantRX In tempParticipantRxList
            'PARTICIPANT_RX.EFFECTIVE_BEG_DT less than the start date which is the interview start date of the DF
            'Example:VENDOR_NO NOT 999, This is a future appt, This is an UPDATE not WIC DATA, RXTYPE = FORMULA
            If returnedParticipantRx.EffectiveBegDt.Date < endDate.Date Then 'End Date is the DF start date.
                'PARTICIPANT_RX.EFFECTIVE_END_DT greater to the interview start date of the DF
                If returnedParticipantRx.EffectiveEndDt IsNot Nothing Then
                    ' Both bounds are exclusive. The record must begin before endDate's day and,
                    ' if it has an end date, end after startDate's day. A record ending exactly on
                    ' startDate's day is skipped here but kept by GetParticipantRxInclusive. A
                    ' missing end date counts as open-ended.
                    If returnedParticipantRx.EffectiveEndDt.Value.Date <= startDate.Date Then 'Start Date is the DF end date.
                        Continue For
                    End If
                End If
                If matchedRx Is Nothing Then
                    matchedRx = returnedParticipantRx
                Else
                    ' Because of the descending sort, only a record with an equal begin date
                    ' replaces the match. Among equal begin dates the last one in sort order wins.
                    If returnedParticipantRx.EffectiveBegDt >= matchedRx.EffectiveBegDt Then
                        matchedRx = returnedParticipantRx
                    End If
                End If
            End If
        Next

        Return matchedRx

    End Function

    ''' <summary>
    ''' This method will find the latest RX 
    ''' </summary>
    ''' <param name="startDate"></param>
    ''' <param name="endDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetParticipantRxInclusive(ByVal startDate As Date, ByVal endDate As Date) As cParticipantRX

        Dim matchedRx As cParticipantRX = Nothing
        Dim tempParticipantRxList As New ClientList(Of cParticipantRX)
        tempParticipantRxList.AddRange(cParticipantRXList) 'build out the temp list from the participantrx list
        ' Same selection as GetParticipantRx, but with inclusive bounds.
        tempParticipantRxList.SortList("EffectiveBegDt", System.ComponentModel.ListSortDirection.Descending)
        For Each returnedParticipantRx As cParticipantRX In tempParticipantRxList
            'PARTICIPANT_RX.EFFECTIVE_BEG_DT less than the start date which is the interview start date of the DF
            'Example:VENDOR_NO NOT 999, This is a future appt, This is an UPDATE not WIC DATA, RXTYPE = FORMULA
            If returnedParticipantRx.EffectiveBegDt.Date <= endDate.Date Then 'End Date is the DF start date.
                'PARTICIPANT_RX.EFFECTIVE_END_DT greater to the interview start date of the DF
                If returnedParticipantRx.EffectiveEndDt IsNot Nothing Then
                    ' The record must begin on or before endDate's day and, if it has an end date,
                    ' end on or after startDate's day. A missing end date counts as open-ended.
                    If returnedParticipantRx.EffectiveEndDt.Value.Date < startDate.Date Then 'Start Date is the DF end date.
                        Continue For
                    End If
                End If
                If matchedRx Is Nothing Then
                    matchedRx = returnedParticipantRx
                Else
                    If returnedParticipantRx.EffectiveBegDt >= matchedRx.EffectiveBegDt Then
                        matchedRx = returnedParticipantRx
                    End If
                End If
            End If
        Next

        Return matchedRx

    End Function
    ''' <summary>
    ''' This code was originally written  as part of MR 2967; however, subsequently additional functionality was
    ''' added to support a MR to remove a pre-existing primary FORMULA can be added. This happens when the user enters a 
    ''' VENDOR_NO NOT 999, This is a future appt, This is an UPDATE not WIC DATA, RXTYPE = FORMULA and We 
    ''' automatically end the existing primary formula when the end date of the FORMULA is the same as the start date 
    ''' of the DF.  The primary change is that the date comparison in BR13-02 to find an existing 
    ''' RX has &lt;= and &gt;=  Added yet another method to 
    ''' handle this special case
    ''' </summary>
    ''' <param name="startDate"></param>
    ''' <param name="endDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetParticipantRxWithin(ByVal startDate As Date, ByVal endDate As Date) As cParticipantRX

        Dim matchedRx As cParticipantRX = Nothing
        Dim tempParticipantRxList As New ClientList(Of cParticipantRX)
        tempParticipantRxList.AddRange(cParticipantRXList) 'build out the temp list from the participantrx list
        tempParticipantRxList.SortList("EffectiveBegDt", System.ComponentModel.ListSortDirection.Descending)
        ' The range test uses EffectiveBegDtAsSaved, while the ranking below uses EffectiveBegDt.
        ' The end date is ignored here. Only a saved begin date between startDate and endDate,
        ' inclusive by day, qualifies.
        For Each returnedParticipantRx As cParticipantRX In tempParticipantRxList
            'PARTICIPANT_RX.EFFECTIVE_BEG_DT less than the start date which is the interview start date of the DF
            'Example:VENDOR_NO NOT 999, This is a future appt, This is an UPDATE not WIC DATA, RXTYPE = FORMULA
            If returnedParticipantRx.EffectiveBegDtAsSaved.Date <= endDate.Date Then 'End Date is the DF start date.
                'PARTICIPANT_RX.EFFECTIVE_END_DT greater to the interview start date of the DF
                If returnedParticipantRx.EffectiveBegDtAsSaved.Date >= startDate.Date Then 'Start Date is the DF end date.
                    If matchedRx Is Nothing Then
                        matchedRx = returnedParticipantRx
                    Else
                        ' A later begin date wins. On equal begin dates the later InsertDt wins,
                        ' and on equal InsertDt the later record in sort order wins.
                        If returnedParticipantRx.EffectiveBegDt > matchedRx.EffectiveBegDt Then
                            matchedRx = returnedParticipantRx
                        ElseIf returnedParticipantRx.EffectiveBegDt = matchedRx.EffectiveBegDt AndAlso
                                returnedParticipantRx.InsertDt >= matchedRx.InsertDt Then
                            matchedRx = returnedParticipantRx
                        End If
                    End If
                End If
            End If
        Next

        Return matchedRx

    End Function
#End Region

#Region "Previous Pregnancy Methods"

    ''' <summary>
    ''' Returns the PREVIOUS_PGC IND on CHILDREN when the days are less then 280 days determine 
    ''' if the youngest child is the current pregnancy or a previous pregnancy
    ''' </summary>
    ''' <param name="asOfDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPreviousPregnancy(ByVal asOfDate As Date, ByVal isPregnancy As Boolean) As cPregnancy

        Dim matchedPregnancy As cPregnancy = Nothing
        Dim matchedEvent As Date? = Nothing
        Dim tempPregnancyList As New ClientList(Of cPregnancy)
        tempPregnancyList.AddRange(cPregnancyList) 'build out the temp list from the Pregnancy list
        tempPregnancyList.SortList("EffectiveDt", System.ComponentModel.ListSortDirection.Descending)
        For Each returnedPregnancy As cPregnancy In tempPregnancyList
            ' When isPregnancy is True, a record is dated by its LMP if it has one and otherwise
            ' by ActualDeliveryDt. Both kinds compete in one ranking, so an LMP can outrank
            ' another record's delivery date. When it is False, only delivery dates count and
            ' records without one are ignored. In both modes the latest date on or before
            ' asOfDate's day wins, with ties going to the later InsertDt.
            If isPregnancy Then
                'If the LMP is not null, check it.
                If returnedPregnancy.LastMenstrualPeriod IsNot Nothing Then
                    'Check to see if the returned pregnancy has been enddated before we retrieved it.
                    'ClinicServicesDM.GetPregnancyList
                    'BR06-01_Delete Pregnancy Records
                    If returnedPregnancy.LastMenstrualPeriod.Value.Date <= asOfDate.Date Then

                        If matchedEvent Is Nothing Then
                            matchedEvent = returnedPregnancy.LastMenstrualPeriod.Value.DateTime
                            matchedPregnancy = returnedPregnancy
                        ElseIf returnedPregnancy.LastMenstrualPeriod.Value.Date > matchedEvent Then
                            matchedPregnancy = returnedPregnancy
                            matchedEvent = returnedPregnancy.LastMenstrualPeriod.Value.DateTime
                        ElseIf returnedPregnancy.LastMenstrualPeriod.Value.Date = matchedEvent AndAlso
                            returnedPregnancy.InsertDt >= matchedPregnancy.InsertDt Then
                            matchedPregnancy = returnedPregnancy
                        End If
                    End If
                ElseIf returnedPregnancy.ActualDeliveryDt IsNot Nothing Then
                    'Check to see if the returned pregnancy has been enddated before we retrieved it.
                    'ClinicServicesDM.GetPregnancyList
                    'BR06-01_Delete Pregnancy Records
                    If returnedPregnancy.ActualDeliveryDt.Value.Date <= asOfDate.Date Then
                        If matchedEvent Is Nothing Then
                            matchedEvent = returnedPregnancy.ActualDeliveryDt.Value.DateTime
                            matchedPregnancy = returnedPregnancy
                        ElseIf returnedPregnancy.ActualDeliveryDt.Value.Date > matchedEvent Then
                            matchedPregnancy = returnedPregnancy
                            matchedEvent = returnedPregnancy.ActualDeliveryDt.Value.DateTime
                        ElseIf returnedPregnancy.ActualDeliveryDt.Value.Date = matchedEvent AndAlso
                            returnedPregnancy.InsertDt >= matchedPregnancy.InsertDt Then
                            matchedPregnancy = returnedPregnancy
                        End If
                    End If
                End If

            Else 'It is not a pregnancy then we need to get the 
                If returnedPregnancy.ActualDeliveryDt IsNot Nothing Then
                    'Check to see if the returned pregnancy has been enddated before we retrieved it.
                    'ClinicServicesDM.GetPregnancyList
                    'BR06-01_Delete Pregnancy Records
                    If returnedPregnancy.ActualDeliveryDt.Value.Date <= asOfDate.Date Then
                        If matchedEvent Is Nothing Then
                            matchedEvent = returnedPregnancy.ActualDeliveryDt.Value.DateTime
                            matchedPregnancy = returnedPregnancy
                        ElseIf returnedPregnancy.ActualDeliveryDt.Value.Date > matchedEvent Then
                            matchedPregnancy = returnedPregnancy
                            matchedEvent = returnedPregnancy.ActualDeliveryDt.Value.DateTime
                        ElseIf returnedPregnancy.ActualDeliveryDt.Value.Date = matchedEvent AndAlso
                            returnedPregnancy.InsertDt >= matchedPregnancy.InsertDt Then
                            matchedPregnancy = returnedPregnancy
                        End If
                    End If
                End If
            End If
        Next

        Return matchedPregnancy

    End Function


    ''' <summary>
    ''' Returns the pregnancy with the earliest date on or after asOfDate's day when inclusive is
    ''' True, or strictly after it when False. The date is the LMP, or EffectiveDt when there is no
    ''' LMP. Returns Nothing when no record qualifies.
    ''' </summary>
    Public Function GetFirstPregancyUsingLMP(ByVal asOfDate As Date, ByVal inclusive As Boolean) As cPregnancy

        Dim matchedPregnancy As cPregnancy = Nothing
        Dim matchedEvent As Date? = Nothing
        ' cPregnancyList is walked in its own order with no sort, so which record wins an exact
        ' tie depends on that order.
        For Each returnedPregnancy As cPregnancy In cPregnancyList

            Dim pregnancyDate As Date = DateTime.MinValue
            If returnedPregnancy.LastMenstrualPeriod IsNot Nothing Then
                pregnancyDate = returnedPregnancy.LastMenstrualPeriod.Value.DateTime
            Else
                pregnancyDate = returnedPregnancy.EffectiveDt.DateTime
            End If

            Dim filterOut As Boolean = False
            If inclusive Then
                filterOut = pregnancyDate.Date >= asOfDate.Date
            Else
                filterOut = pregnancyDate.Date > asOfDate.Date
            End If

            ' True here means the record is kept as a candidate.
            If filterOut Then
                'Check to see if the returned pregnancy has been enddated before we retrieved it.
                If matchedEvent Is Nothing Then
                    matchedPregnancy = returnedPregnancy
                    matchedEvent = pregnancyDate
                Else
                    If pregnancyDate < matchedEvent Then
                        matchedPregnancy = returnedPregnancy
                        matchedEvent = pregnancyDate
                    ElseIf pregnancyDate = matchedEvent AndAlso returnedPregnancy.InsertDt <= matchedPregnancy.InsertDt Then
                        matchedPregnancy = returnedPregnancy
                    End If
                End If
            End If

        Next

        Return matchedPregnancy

    End Function

    ''' <summary>
    ''' Retrieves the first pregnancy date using LMP or EffectiveDt in PREGNANCY table
    ''' </summary>
    ''' <param name="asOfDate"></param>
    ''' <param name="inclusive"></param>
    ''' <returns>Pregnancy data for the first pregnancy date</returns>
    ''' <remarks></remarks>
    Public Function GetFirstPregancyUsingLMP(ByVal asOfDate As Date, ByVal afterDate As Date, ByVal inclusive As Boolean) As cPregnancy

        ' Among the records that pass, the earliest LMP wins, using EffectiveDt when the LMP is
        ' missing. Ties go to the earliest InsertDt. Nothing is returned when none pass.
        Dim filteredPregnancies As IEnumerable(Of cPregnancy)
        ' Records with no LMP are tested against the range by their EffectiveDt instead.
        ' inclusive affects only the lower bound, and afterDate is always
        ' inclusive. The inclusive lower bound takes asOfDate's day; otherwise the dates are
        ' compared as passed, including any time of day.
        If inclusive Then
            filteredPregnancies = From preg As cPregnancy In cPregnancyList
                                  Where If(preg.LastMenstrualPeriod IsNot Nothing, preg.LastMenstrualPeriod.Value.Date, preg.EffectiveDt.Date) >= asOfDate.Date AndAlso
                                      If(preg.LastMenstrualPeriod IsNot Nothing, preg.LastMenstrualPeriod.Value.Date, preg.EffectiveDt.Date) <= afterDate
        Else
            filteredPregnancies = From preg As cPregnancy In cPregnancyList
                                  Where If(preg.LastMenstrualPeriod IsNot Nothing, preg.LastMenstrualPeriod.Value.Date, preg.EffectiveDt.Date) > asOfDate AndAlso
                                      If(preg.LastMenstrualPeriod IsNot Nothing, preg.LastMenstrualPeriod.Value.Date, preg.EffectiveDt.Date) <= afterDate
        End If

        'Change #21145 - Ordering the linq query by date and insertdt and selecting the first in the list.
        Dim firstPregnancy As cPregnancy = (From preg As cPregnancy In filteredPregnancies
                        Order By IIf(preg.LastMenstrualPeriod.HasValue, preg.LastMenstrualPeriod, preg.EffectiveDt), preg.InsertDt
                        Select preg).FirstOrDefault

        Return firstPregnancy

    End Function

    ''' <summary>
    ''' The result depends on the participant type in effect at cutOffDate. Code P uses pregnancies
    ''' covering that type's date. B or N uses delivered pregnancies that follow a P. Any other
    ''' code, or no type, returns Nothing.
    ''' </summary>
    Public Function GetPregnancyUsingLMP(ByVal cutOffDate As Date) As cPregnancy

        Dim matchedPregnancy As cPregnancy = Nothing
        Dim matchedEvent As Date? = Nothing

        Dim latestParticipantType As cParticipantType = Me.GetLatestParticipantType(cutOffDate)

        Dim successorParticipantType As cParticipantType = Nothing
        'BR131-102 -> BR38-02 Get participant type
        'ADDRESSES PREGNANT PARTICIPANT CHANGING TO a postpartum participant CATEGORY
        'Delivery Date as within 42 days after 
        'ADDRESSES PREGNANT PARTICIPANT changing TO postpartum d participant category DUE TO BF

        'no delivery date and 42 days after
        If latestParticipantType IsNot Nothing Then

            ' The code is trimmed and uppercased before comparing, so " p" also matches.
            If latestParticipantType.ParticipantTypeCD.Trim.ToUpper.Equals("P") Then

                For Each returnedPregnancy As cPregnancy In cPregnancyList

                    Dim LMP As Date = DateTime.MinValue
                    Dim EDD As Date = DateTime.MinValue

                    If returnedPregnancy.LastMenstrualPeriod IsNot Nothing Then

                        ' Only records with both an LMP and an EDD count. The LMP-to-EDD window
                        ' must contain the day the type was recorded. The latest LMP wins, and
                        ' ties go to the later InsertDt.
                        If returnedPregnancy.ExpectedDeliveryDt IsNot Nothing Then

                            LMP = returnedPregnancy.LastMenstrualPeriod.Value.Date
                            EDD = returnedPregnancy.ExpectedDeliveryDt.Value.Date

                            'THE LAST MENSTRUAL PERIOD SHOULD BE LESS THAN OR EQUAL TO THE PARTICIPANT TYPE
                            If LMP <= latestParticipantType.RecordedDt.Date AndAlso
                                EDD >= latestParticipantType.RecordedDt.Date Then

                                If matchedEvent Is Nothing Then
                                    matchedEvent = LMP
                                    matchedPregnancy = returnedPregnancy
                                ElseIf LMP > matchedEvent Then
                                    matchedPregnancy = returnedPregnancy
                                    matchedEvent = LMP
                                ElseIf LMP = matchedEvent Then
                                    If returnedPregnancy.InsertDt >= matchedPregnancy.InsertDt Then
                                        matchedPregnancy = returnedPregnancy
                                    End If
                                End If


                            End If 'End LMP <= the recorded dt and EDD>=the recoredddt

                        End If 'End EDD IsNot Nothing

                    End If

                Next 'end loop certified

            ElseIf latestParticipantType.ParticipantTypeCD.Trim.ToUpper.Equals("B") OrElse
                    latestParticipantType.ParticipantTypeCD.Trim.ToUpper.Equals("N") Then

                ' This is the type in effect the day before the B or N type was recorded.
                ' Delivered pregnancies are matched below only if that earlier type was P.
                successorParticipantType = GetLatestParticipantType(latestParticipantType.RecordedDt.DateTime.AddDays(-1))

                If successorParticipantType IsNot Nothing AndAlso successorParticipantType.ParticipantTypeCD.Trim.ToUpper.Equals("P") Then

                    For Each returnedPregnancy As cPregnancy In cPregnancyList

                        Dim LMP As Date = DateTime.MinValue
                        Dim EDD As Date = DateTime.MinValue
                        Dim deliveryDt As Date = DateTime.MinValue

                        If returnedPregnancy.ActualDeliveryDt IsNot Nothing Then

                            deliveryDt = returnedPregnancy.ActualDeliveryDt.Value.DateTime

                            If returnedPregnancy.LastMenstrualPeriod IsNot Nothing Then

                                ' A record needs a delivery date, an LMP and an EDD. The earlier P
                                ' type's date must fall in LMP to EDD. The latest type's date must
                                ' fall in LMP to EDD plus 42 days. Example: an EDD of Mar 1
                                ' accepts a latest-type date up to Apr 12. The latest delivery
                                ' date wins, and ties go to the later InsertDt.
                                If returnedPregnancy.ExpectedDeliveryDt IsNot Nothing Then

                                    LMP = returnedPregnancy.LastMenstrualPeriod.Value.Date
                                    EDD = returnedPregnancy.ExpectedDeliveryDt.Value.Date

                                    'For CERTIFIED PARTICIPANT PERIOD
                                    If LMP <= successorParticipantType.RecordedDt.Date AndAlso
                                        EDD >= successorParticipantType.RecordedDt.Date Then

                                        'THE LAST MENSTRUAL PERIOD SHOULD BE LESS THAN OR EQUAL TO THE PARTICIPANT TYPE
                                        If LMP <= latestParticipantType.RecordedDt.Date AndAlso
                                            EDD.Date.AddDays(42) >= latestParticipantType.RecordedDt.Date Then
                                            If matchedEvent Is Nothing Then
                                                matchedEvent = deliveryDt
                                                matchedPregnancy = returnedPregnancy
                                            ElseIf deliveryDt.Date > matchedEvent.Value.Date Then
                                                matchedPregnancy = returnedPregnancy
                                                matchedEvent = deliveryDt
                                            ElseIf deliveryDt.Date = matchedEvent.Value.Date Then
                                                If returnedPregnancy.InsertDt >= matchedPregnancy.InsertDt Then
                                                    matchedPregnancy = returnedPregnancy
                                                End If
                                            End If
                                        End If
                                    End If

                                End If

                            End If

                        End If
                    Next
                End If

                'Checking for intermediate applicant
                If matchedPregnancy Is Nothing Then
                    ' This fallback also runs when the earlier type is not P or is missing. It
                    ' accepts a pregnancy delivered on or before the latest type's date whose
                    ' EffectiveDt is on or after that date. matchedEvent is still Nothing here
                    ' because it is only set together with matchedPregnancy.
                    For Each returnedPregnancy As cPregnancy In cPregnancyList
                        Dim deliveryDt As Date = DateTime.MinValue
                        If returnedPregnancy.ActualDeliveryDt IsNot Nothing Then
                            deliveryDt = returnedPregnancy.ActualDeliveryDt.Value.Date
                            If deliveryDt <= latestParticipantType.RecordedDt.Date AndAlso
                                returnedPregnancy.EffectiveDt.Date >= latestParticipantType.RecordedDt.Date Then
                                If matchedEvent Is Nothing Then
                                    matchedEvent = deliveryDt
                                    matchedPregnancy = returnedPregnancy
                                ElseIf deliveryDt > matchedEvent Then
                                    matchedPregnancy = returnedPregnancy
                                    matchedEvent = deliveryDt
                                ElseIf deliveryDt = matchedEvent Then
                                    If returnedPregnancy.InsertDt >= matchedPregnancy.InsertDt Then
                                        matchedPregnancy = returnedPregnancy
                                    End If
                                End If
                            End If
                        End If
                    Next

                End If
            End If 'End latest participant type is "P"
        End If 'End latest participant type Isnot nothing

        Return matchedPregnancy

    End Function

    ''' <summary>
    ''' Returns the pregnancy with the latest EffectiveDt on or before cutOffDate's day, or Nothing.
    ''' The filter works by day but the ranking uses the full value. Same-day records are therefore
    ''' ordered by time of day first, then by the later InsertDt.
    ''' </summary>
    Public Function GetPregnancy(ByVal cutOffDate As Date) As cPregnancy

        Dim matchedPregnancy As cPregnancy = Nothing
        Dim matchedEvent As Date? = Nothing

        Dim tempPregnancyList As New ClientList(Of cPregnancy)
        tempPregnancyList.AddRange(cPregnancyList) 'build out the temp list from the Pregnancy list
        ' The sort runs on a list built here, and descending order makes the first kept record the
        ' latest one.
        tempPregnancyList.SortList("EffectiveDt", System.ComponentModel.ListSortDirection.Descending)
        For Each currPregnancy As cPregnancy In tempPregnancyList

            'EffectiveDt <= ApplicationStateManager.CurrentDateTime.Date
            If currPregnancy.EffectiveDt.Date <= cutOffDate.Date Then

                If matchedEvent Is Nothing Then
                    matchedEvent = currPregnancy.EffectiveDt.DateTime
                    matchedPregnancy = currPregnancy
                ElseIf currPregnancy.EffectiveDt > matchedEvent.Value Then
                    matchedPregnancy = currPregnancy
                    matchedEvent = currPregnancy.EffectiveDt.DateTime

                ElseIf currPregnancy.EffectiveDt = matchedEvent.Value AndAlso
                    currPregnancy.InsertDt >= matchedPregnancy.InsertDt Then
                    matchedPregnancy = currPregnancy
                End If
            End If
        Next

        Return matchedPregnancy

    End Function

#End Region


    ''' <summary>
    ''' Returns the Latest valid interview record (child or infant) based on the infant evnts passed
    ''' to be weaned or not.
    ''' </summary>
    ''' <param name="asOfDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLatestInterviewForInfant(ByVal asOfDate As Date, ByVal filterOutFromBFRecs As Boolean) As InterviewEvaluation

        ' Infant and child interviews compete in one ranking by full RecordedDt date and time,
        ' with ties going to the later InsertDt. Only interviews recorded on or before asOfDate's
        ' day count. Nothing is returned when there are none.
        Dim matchedInterview As InterviewEvaluation = Nothing
        Dim matchedEvent As Date = DateTime.MinValue
        Dim matchedParentInsertEvent As Date = DateTime.MinValue

        'MR 2429   We need to filter out the WLKUP records that are created through the BF process. 
        'BF Records with end dates that are populated with a BF date in WLKUP
        'BF flag 'Y' or utilizing the BF date in the future appointment process.  In other words, all the data from the 
        'WLKUP and the appropriate INFNT_BF records is brought over to WLKUP and INFNT_BF is end dated, but there 
        'is also a WLKUP record for the same date as the INFNT_BF record that contains the same data (such as PMT_AMT, 
        'NUTR_RISK, FREE_FOOD_PKG).  These need to be filtered out of all process.
        'Future events in BF are handled this way as well  I.E.  if BF record is end dated 01/01/2012  The Future 
        'START DATE and End Date will be the same.  This interview should be filtered out of all process. for translating 
        'the record BF to INTERVIEW : the user enters infant interview data without the BF interview assuming it is 
        'applicable to both infant and the child but in reality it is only applicable to the infant and therefore we automate 
        'putting the interview data into the child file (WIAIP.WLKUP file.) this automates the process so we do not have to enter 
        'all of the infant interview data twice.
        Dim tempInterviewList As New ClientList(Of cInterviewInfant)
        Dim tempParentInterviewList As New ClientList(Of cInterviewChild)

        If filterOutFromBFRecs Then
            ' A FromBF of Nothing counts as False, so those interviews are kept.
            tempInterviewList.AddRange(From interview As cInterviewInfant In cInterviewInfantList Where If(interview.FromBF, False) = False)
            tempParentInterviewList.AddRange(From interview As cInterviewChild In cInterviewChildList Where If(interview.FromBF, False) = False)
        Else
            tempInterviewList.AddRange(cInterviewInfantList)
            tempParentInterviewList.AddRange(cInterviewChildList)
        End If

        For Each currInterview As cInterviewInfant In tempInterviewList
            'cutoffdt >= interview.recorded_dt
            If currInterview.RecordedDt.Date <= asOfDate.Date Then

                If matchedInterview Is Nothing Then
                    matchedInterview = currInterview
                    matchedEvent = currInterview.RecordedDt.DateTime
                    matchedParentInsertEvent = currInterview.InsertDt
                Else
                    If matchedEvent < currInterview.RecordedDt.DateTime Then
                        matchedInterview = currInterview
                        matchedEvent = currInterview.RecordedDt.DateTime
                        matchedParentInsertEvent = currInterview.InsertDt
                    ElseIf matchedEvent = currInterview.RecordedDt.DateTime AndAlso
                        matchedParentInsertEvent <= currInterview.InsertDt Then
                        matchedInterview = currInterview
                        matchedEvent = currInterview.RecordedDt.DateTime
                        matchedParentInsertEvent = currInterview.InsertDt
                    End If
                End If
            End If
        Next

        ' The child loop runs second and compares with <=. A child interview with the same
        ' RecordedDt and InsertDt as the best infant interview therefore replaces it.
        For Each currInterview As cInterviewChild In tempParentInterviewList
            If currInterview.RecordedDt.Date <= asOfDate.Date Then

                If matchedInterview Is Nothing Then
                    matchedInterview = currInterview
                    matchedEvent = currInterview.RecordedDt.DateTime
                    matchedParentInsertEvent = currInterview.InsertDt
                Else
                    If matchedEvent < currInterview.RecordedDt.DateTime Then
                        matchedInterview = currInterview
                        matchedEvent = currInterview.RecordedDt.DateTime
                        matchedParentInsertEvent = currInterview.InsertDt
                    ElseIf matchedEvent = currInterview.RecordedDt.DateTime AndAlso
                        matchedParentInsertEvent <= currInterview.InsertDt Then
                        matchedInterview = currInterview
                        matchedEvent = currInterview.RecordedDt.DateTime
                        matchedParentInsertEvent = currInterview.InsertDt
                    End If
                End If
            End If
        Next

        Return matchedInterview

    End Function

    ''' <summary>
    ''' Returns the Latest valid interview record (child or infant)
    ''' </summary>
    ''' <param name="asOfDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLatestInterviewForInfant(ByVal asOfDate As Date) As InterviewEvaluation

        ' Passing False keeps interviews created through the BF process.
        Return GetLatestInterviewForInfant(asOfDate, False)

    End Function

#End Region

End Class
