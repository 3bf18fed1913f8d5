Imports Microsoft.VisualBasic
Imports System.Collections
Imports System.Collections.ObjectModel
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface
Imports System.ComponentModel
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports Microsoft.Practices.EnterpriseLibrary.Validation

''' <summary>
''' HasSelfValidation lets the Validation Application Block call the SelfValidation-marked
''' Validate method alongside the attribute validators.
''' </summary>
<Serializable()>
<HasSelfValidation()>
Public Class cPregnancy
    Inherits cWICBusinessObject
    Private val1 As System.DateTime
    Private val2 As System.DateTime
    Private val3 As System.DateTime
    Private _prepregnancybmi As Nullable(Of Decimal)
    Private _weeksgestation As Decimal   ' moved from client
    Private _prepregwtlb As Integer
    Private _wtgain As Integer
    ' temporary to process grid
    Private _filteredList As New ClientList(Of cInfantBorn)

    Private _participantcontroller As cParticipant
    Private _pregnancy As cPregnancy
    Private _effectiveDtString As String
    Private _CBFPCList As New ClientList(Of cBFPCContact)
    Private _pregnancyunderweight As Decimal, _pregnancyoverweight As Decimal, _pregnancyobeseweight As Decimal
    Public Sub New(isNew As Boolean, participantid As Guid)
        MyBase.New()
        ' With isNew False nothing is set, so ID and Part_ID stay Guid.Empty until they are
        ' assigned.
        If isNew Then
            _ID = Guid.NewGuid

            _EffectiveDt = DateTimeOffset.Now
            _ExpectedDeliveryDt = New Nullable(Of DateTimeOffset)
            _LastMenstrualPeriod = New Nullable(Of DateTimeOffset)
            _MultifetalIn = False
            _NoLiveBirthIn = False
            _ActualDeliveryDt = New Nullable(Of DateTimeOffset)

            _InsertDt = DateTime.UtcNow
            _InsertStfpID = Guid.NewGuid
            _ModifyDt = DateTime.UtcNow
            _ModifyStfpID = Guid.NewGuid
            _Part_ID = participantid

            ' The Kg setters ignore Nothing. The WeightGained and PrePregnancy assignments
            ' below are what actually clear the stored pounds.
            Me.WeightGainedKg = Nothing

            Me.PrePregnancyKg = Nothing

            Me.WeightGained = Nothing


            Me.PrePregnancy = Nothing

        End If
    End Sub
    ''' <summary>
    ''' Keeps only the two references. No values are copied from pregnancy, and ID stays
    ''' Guid.Empty.
    ''' </summary>
    Public Sub New(ByVal pregnancy As cPregnancy, ByVal participantController As cParticipant)
        MyBase.New()
        _participantcontroller = participantController ' pointer to participant record

        _pregnancy = pregnancy
    End Sub

    ''' <summary>
    ''' Parses the long list of Pregnancy entries for an EUT for the ONE with the highest value For (recorded date) regardless of when entered into DB for seeding the screen UpdateEffectivity.aspview
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '''
    Public ReadOnly Property CurrentBFPCContact() As cBFPCContact
        Get
            Dim returnItem As cBFPCContact
            Dim maxRecordeDt As Nullable(Of Date)
            maxRecordeDt = Nothing
            returnItem = Nothing

            Dim sortedlist As ClientList(Of cBFPCContact)
            sortedlist = New ClientList(Of cBFPCContact)
            sortedlist.AddRange(Me.cBFPCContactList)
            sortedlist.SortList("RecordedDt", ComponentModel.ListSortDirection.Descending)

            ' Descending sort puts the newest contact first, and maxRecordeDt is fixed at the
            ' start of that contact's day. Once returnItem is set, later items recorded on the
            ' same day do not replace it. So when several contacts fall on the newest day, the
            ' one with the latest time of day is returned. An empty list returns Nothing.
            For Each BFPCContact In sortedlist
                If (maxRecordeDt Is Nothing) Then
                    maxRecordeDt = BFPCContact.RecordedDt.Date
                End If
                If returnItem Is Nothing AndAlso BFPCContact.RecordedDt >= maxRecordeDt Then
                    returnItem = BFPCContact
                    maxRecordeDt = BFPCContact.RecordedDt.Date
                End If
            Next 'BFPCContact

            Return returnItem
        End Get
    End Property
    ''' <summary>
    ''' 280 days is 40 weeks. Throws InvalidOperationException when LastMenstrualPeriod has no
    ''' value. Keeps the stored clock time and drops its offset.
    ''' </summary>
    Public ReadOnly Property ComputeExpDelDate() As Date  ' Add 40 weeks to the mom's LMP date for when the EDD should be
        Get
            val1 = Me._LastMenstrualPeriod.Value.DateTime.AddDays(280.0)
            Return val1
        End Get
    End Property
    ''' <summary>
    ''' Counts back 280 days from the EDD. Throws InvalidOperationException when
    ''' ExpectedDeliveryDt has no value.
    ''' </summary>
    Public ReadOnly Property ComputeLastMenstDate() As Date  'backdate the expected delivery date 40 weeks
        Get
            val1 = Me._ExpectedDeliveryDt.Value.DateTime.AddDays(-280.0)
            Return val1
        End Get
    End Property
    '' need to add the list of babies from this pregnancy to the Pregnancy record
    Public Overridable Property FilteredList() As ClientList(Of cInfantBorn)
        Get
            Return _filteredList
        End Get
        Set(ByVal value As ClientList(Of cInfantBorn))
            _filteredList = value
        End Set
    End Property
    ''' <summary>
    ''' This list is separate from cBFPCContactList. CheckIfSaveNeeded, RemoveUnchanged, CloneMe
    ''' and GetSortedBFPC only work on cBFPCContactList.
    ''' </summary>
    Public Property cBFPCList() As ClientList(Of cBFPCContact)
        Get
            Return _CBFPCList
        End Get
        Set(ByVal value As ClientList(Of cBFPCContact))
            _CBFPCList = value
        End Set
    End Property
    ''' <summary>
    ''' This is a stored value and is not recomputed when the dates change. Callers assign it,
    ''' for example from CalcWksGestation.
    ''' </summary>
    Public Property WeeksGestation() As Decimal
        Get
            Return _weeksgestation
        End Get
        Set(ByVal value As Decimal)
            _weeksgestation = value
        End Set
    End Property
    Public ReadOnly Property WeeksGestationStr() As String
        Get
            Dim returnStr As String = "NA"
            If WeeksGestation > 0 Then
                Dim weeks As Integer = CInt(Math.Truncate(Me.WeeksGestation))
                ' The fractional part holds days as tenths, as written by CalcWksGestation, so
                ' 12.3 shows as "12 3/7". Zero or negative values show "NA".
                Dim days As Integer = CInt((Me.WeeksGestation Mod 1) * 10)
                returnStr = weeks.ToString & " " & days.ToString & "/7"
            End If
            Return returnStr
        End Get
    End Property
    Public Property EffectiveDtString() As String
        Get
            ' A DateTimeOffset never formats to an empty string, so the getter always rebuilds
            ' the text from EffectiveDt. A value given to the setter is replaced on the next
            ' read. The "/" in the format is the current culture's date separator.
            If Me._EffectiveDt.ToString() <> String.Empty Then
                Me._effectiveDtString = Me._EffectiveDt.ToString("MM/dd/yyyy")
            End If
            Return Me._effectiveDtString
        End Get
        Set(ByVal value As String)
            Me._effectiveDtString = value
        End Set
    End Property
    Public Property PrePregnancy() As Nullable(Of Integer)
        Get
            Dim Value As Nullable(Of Integer)
            If Me._PrepregnancyWtLB.HasValue Then
                ' CInt rounds to the nearest integer with ties to even, so 150.5 lb reads as
                ' 150. With no stored weight the result is Nothing.
                Value = CInt(Me._PrepregnancyWtLB)
            End If
            Return Value
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If value.HasValue Then
                Me._PrepregnancyWtLB = CDec(value)
            Else
                Me._PrepregnancyWtLB = Nothing
            End If
        End Set
    End Property
    Public Property PrePregnancyKg() As Nullable(Of Integer)
        Get
            Dim value As Nullable(Of Integer)
            If Me._PrepregnancyWtLB.HasValue Then
                value = CInt(MetricConvertor.ToKGs(Me._PrepregnancyWtLB.Value))
            Else
                value = Nothing
            End If
            Return value
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If value.HasValue Then
                ' Pounds are rounded to a whole number with halves going away from zero, while
                ' the getters' CInt sends halves to even. Nothing leaves the stored weight
                ' unchanged, unlike the PrePregnancy setter.
                Me._PrepregnancyWtLB = Math.Round(MetricConvertor.ToPounds(value.Value), MidpointRounding.AwayFromZero)
            End If
        End Set
    End Property

    Public Property WeightGained() As Nullable(Of Integer)
        Get
            Dim Value As Nullable(Of Integer)
            If Me._WeightGain.HasValue Then
                ' Same rounding as PrePregnancy, so 20.5 lb reads as 20.
                Value = CInt(Me._WeightGain)
            End If
            Return Value
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If value.HasValue Then
                Me._WeightGain = New Decimal(CInt(value))
            Else
                Me._WeightGain = Nothing
            End If
        End Set
    End Property

    Public Property WeightGainedKg() As Nullable(Of Integer)
        Get
            If Me._WeightGain.HasValue Then
                ' Pounds become kilograms with a factor of 0.45, and CInt rounds to the
                ' nearest whole number with ties to even. Example: 25 lb gives 11.25, read as
                ' 11. With no stored gain this reads 0, not Nothing.
                Dim d As Double = CDbl(Me.WeightGain.Value) * 0.45
                _wtgain = CInt(d)
            Else
                _wtgain = 0
            End If
            Return _wtgain
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If value.HasValue Then
                ' Kilograms become pounds with a factor of 2.21, and the fraction is kept.
                ' Example: 5 kg stores 11.05 lb, which the getter reads back as 5. Nothing
                ' leaves the stored gain unchanged.
                Me._WeightGain = New Decimal(CInt(value) * 2.21)
            End If
        End Set
    End Property

    Public Property PrePregnancyBMI() As Nullable(Of Decimal)
        Get
            Return _prepregnancybmi
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _prepregnancybmi = value
        End Set
    End Property
    Public Property ShortDate() As String
        Get
            ' The "/" in the format is the current culture's date separator.
            Dim returnVal As String = EffectiveDt.ToString("MM/dd/yyyy")
            Return returnVal
        End Get
        Set(ByVal value As String)

            Dim validDt As DateTime
            ' The getter's month-first text is read in that order, other text by the current
            ' culture. Unparseable text sets EffectiveDt to DateTimeOffset.MinValue rather than
            ' leaving it unchanged.
            If DateTime.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, validDt) OrElse DateTime.TryParse(value, validDt) Then
                EffectiveDt = validDt
            Else
                EffectiveDt = DateTimeOffset.MinValue
            End If
        End Set

    End Property

    'added to compute weeks and days gestation of pregnancy for the entity
    'needed for codification of food package for this condition
    ''' <summary>
    ''' This method returns the number of weeks Gestation of current pregnancy(internal entity properties seen by controller)(NOTE MAY BE CLONED)
    ''' relative to current date. This algorithm works with either a Pregnancy as part of WICmain screen or UpdateEffectivity screen
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalcWksGestation(Optional infantAssocPregRec As cParticipant = Nothing) As Decimal

        ''computes the number of weeks gestation as of today's date for the current pregnancy record for the mother
        ''the UpdateEffectivity screen uses a cloned pregnancy while the WICmain screen uses the pregnancy property from
        ''the Participant base class
        ''if the LMP is missing, then compute the start of gestation based on the EDD given a 40 week pregnancy
        ''No checks are made for if the baby has been born as both variables should be entered if the baby has been born
        Dim weeksgestation As Decimal = 40.0  'init at this length as default
        Dim daysgestation As Decimal, datediffDays As Decimal
        Dim startGestation As DateTime = DateTime.MinValue, lmpdate As DateTime = DateTime.MinValue
        Dim expectdeldateBaby As DateTime = DateTime.MinValue, expectdeldatePreg As DateTime = DateTime.MinValue
        Dim actualdeliverydate As DateTime = DateTime.MinValue


        ' Delivery and expected dates come from the plain Date properties, while the LMP comes
        ' from the DateTimeOffset property. DateTime.MinValue is treated the same as no value.
        If Me.ActualDeliveryDtDate IsNot Nothing AndAlso Me.ActualDeliveryDtDate <> DateTime.MinValue Then
            actualdeliverydate = Me.ActualDeliveryDtDate
        End If

        If Me.LastMenstrualPeriod IsNot Nothing AndAlso Me.LastMenstrualPeriod <> DateTimeOffset.MinValue Then
            lmpdate = Me.LastMenstrualPeriod.Value.Date
        End If

        ' The optional participant supplies the infant's expected birth date, which takes
        ' precedence over this record's EDD.
        If infantAssocPregRec IsNot Nothing AndAlso infantAssocPregRec.ExpectedBirthDtDate IsNot Nothing AndAlso infantAssocPregRec.ExpectedBirthDtDate <> DateTime.MinValue Then
            expectdeldateBaby = infantAssocPregRec.ExpectedBirthDtDate
        End If

        If Me.ExpectedDeliveryDtDate IsNot Nothing AndAlso Me.ExpectedDeliveryDtDate <> DateTime.MinValue Then
            expectdeldatePreg = Me.ExpectedDeliveryDtDate
        End If


        ' Branch order sets precedence. A recorded LMP wins over either expected date, and the
        ' infant's expected birth date wins over this record's EDD. The two expected-date
        ' branches only run once a delivery date exists. Without a delivery date only the LMP
        ' branch can run, and it counts to today. With neither an LMP nor a delivery date,
        ' datediffDays stays 0 and the 40.0 default is returned.
        If lmpdate <> DateTime.MinValue AndAlso actualdeliverydate <> DateTime.MinValue Then
            datediffDays = Microsoft.VisualBasic.DateAndTime.DateDiff(DateInterval.Day, lmpdate, actualdeliverydate)
        ElseIf lmpdate = DateTime.MinValue AndAlso expectdeldateBaby <> DateTime.MinValue AndAlso actualdeliverydate <> DateTime.MinValue Then
            ' 280 days is 40 weeks, so the start of gestation is counted back from the
            ' infant's expected birth date.
            lmpdate = expectdeldateBaby.AddDays(-280.0)  'set to expected baby delivery date less 40 weeks
            datediffDays = Microsoft.VisualBasic.DateAndTime.DateDiff(DateInterval.Day, lmpdate, actualdeliverydate)
        ElseIf lmpdate = DateTime.MinValue AndAlso expectdeldatePreg <> DateTime.MinValue AndAlso actualdeliverydate <> DateTime.MinValue Then
            lmpdate = expectdeldatePreg.AddDays(-280.0)  'set to expected preg delivery date less 40 weeks
            datediffDays = Microsoft.VisualBasic.DateAndTime.DateDiff(DateInterval.Day, lmpdate, actualdeliverydate)
        ElseIf lmpdate <> DateTime.MinValue Then
            startGestation = lmpdate 'current day in the pregnancy is LMP date
            datediffDays = Microsoft.VisualBasic.DateAndTime.DateDiff(DateInterval.Day, startGestation, Today.Date)
        End If
        ' every 7 days of gestation equals 1 week gestation
        If datediffDays > 0 Then
            ' The result holds whole weeks before the point and leftover days as tenths, which
            ' WeeksGestationStr reads back. Example: 275 days gives 39 weeks with 2 days left,
            ' so 39.2. Zero or negative spans, such as an LMP after today, skip this block and
            ' keep the 40.0 default.
            weeksgestation = CDec(Decimal.Truncate(datediffDays / 7))
            daysgestation = CDec((datediffDays - weeksgestation * 7) * 0.1D)
            weeksgestation += daysgestation
            ' The cap compares the encoded value, so 46.1 through 46.6 also become 46.0.
            If weeksgestation > 46.0 Then
                weeksgestation = 46.0 ' there is a max of the gestation period for pregnacy
            End If
        End If
        Return weeksgestation
    End Function

    ''' <summary>
    ''' This method takes in the necessary data to compute the high and low ranges of healthy weight gain during and throughout this pregnancy (singleton or multiple)
    ''' as the function of age as weeks. Some zeros data points are added here to end the graph prior to graph termination to differentiate from other EUT lines on the graph
    ''' This range is pegged to the top of the Jack 3 table during codification in another module
    ''' </summary>
    ''' <param name="participant">Pregnant mom at the time of this pregnancy</param>
    ''' <returns></returns>
    ''' <remarks>Note, the other ranges are pegged to the split point of the ranges except for biochem and obesity held largely constant 
    ''' for the whole gestational period.</remarks>
    Public Function GetRangeSource(ByVal participant As cParticipant, ByVal pregnancyUnderWeightBMI As Decimal,
    ByVal pregnancyOverWeightBMI As Decimal, ByVal pregnancyObeseBMI As Decimal,
    ByVal wtGainUnderWeightSingle As MinMaxPair(Of Decimal), ByVal wtGainNormalSingle As MinMaxPair(Of Decimal),
    ByVal wtGainNormalMulti As MinMaxPair(Of Decimal), ByVal wtGainOverWeightSingle As MinMaxPair(Of Decimal),
    ByVal wtGainOverWeightMulti As MinMaxPair(Of Decimal), ByVal wtGainObeseSingle As MinMaxPair(Of Decimal),
    ByVal wtGainObeseMulti As MinMaxPair(Of Decimal)) As Hashtable
        ' The returned table holds "low" and "high", each a SortedList from gestational week
        ' to weight gain at weeks 2, 13 and 40. With no BMI the table is empty, so callers
        ' must handle missing keys. Bands are: below the underweight cut-off; from it up to
        ' the overweight cut-off inclusive; above that up to the obese cut-off inclusive; and
        ' above the obese cut-off.
        Dim babyageData As New Hashtable ' contains the high and low values for one baby's lifetime 
        Dim lowweightageData As New SortedList  'contains the high and low data range vs time
        Dim highweightageData As New SortedList
        ''Compute the BMI as of the date invoked on the screen for this pregnancy
        Dim bmi As Nullable(Of Decimal) = participant.PregnancyBMIAfterpregnancy(Me)

        If bmi IsNot Nothing AndAlso bmi.HasValue Then
            ' under weight pregnant client 
            If bmi < pregnancyUnderWeightBMI Then
                ' The underweight band uses the single-fetus pair whether or not MultifetalIn
                ' is set, since no multiple pair is passed for this band.
                lowweightageData.Add(2.0F, 0.0F) '2 week gestation data
                ' at low end of 1st trimstar at week 13 of gestation
                lowweightageData.Add(13.0F, 2.0F)
                ' at low end of pregnancy as per specification
                lowweightageData.Add(40.0F, CSng(wtGainUnderWeightSingle.MinValue))
                babyageData.Add("low", lowweightageData)
                ' under weight pregnant client  weight gain as kg with respect to age as weeks
                highweightageData.Add(2.0F, 0.0F) '2 week gestation data
                ' at high end of 1st trimstar at week 13 of gestation
                highweightageData.Add(13.0F, 6.5F)
                ' at high end of pregnancy as per specification
                highweightageData.Add(40.0F, CSng(wtGainUnderWeightSingle.MaxValue))
                babyageData.Add("high", highweightageData)

            ElseIf bmi >= pregnancyUnderWeightBMI AndAlso bmi <= pregnancyOverWeightBMI Then ' normal weight pregnant client
                ' normal weight pregnant client  weight gain as kg with respect to age as weeks
                lowweightageData.Add(2.0F, 0.0F) '2 week gestation data
                ' at low end of 1st trimstar at week 13 of gestation
                lowweightageData.Add(13.0F, 2.0F)

                ' at low end of pregnancy as per specification
                If _MultifetalIn Then
                    lowweightageData.Add(40.0F, CSng(wtGainNormalMulti.MinValue))
                Else
                    lowweightageData.Add(40.0F, CSng(wtGainNormalSingle.MinValue))
                End If

                babyageData.Add("low", lowweightageData)

                ' now compute the highrange for this pregnant client

                highweightageData.Add(2.0F, 0.0F) '2 week gestation data
                ' at high end of 1st trimstar at week 13 of gestation
                highweightageData.Add(13.0F, 6.5F)

                ' at high end of pregnancy as per specification
                If _MultifetalIn Then
                    highweightageData.Add(40.0F, CSng(wtGainNormalMulti.MaxValue))
                Else
                    highweightageData.Add(40.0F, CSng(wtGainNormalSingle.MaxValue))
                End If

                babyageData.Add("high", highweightageData)


            ElseIf bmi > pregnancyOverWeightBMI AndAlso bmi <= pregnancyObeseBMI Then    ' overweight pregnant client


                ' overweight pregnant client  weight gain as kg with respect to age as weeks
                lowweightageData.Add(2.0F, 0.0F) '2 week gestation data
                ' at low end of 1st trimstar at week 13 of gestation
                lowweightageData.Add(13.0F, 2.0F)

                ' at low end of pregnancy as per specification
                If _MultifetalIn Then
                    lowweightageData.Add(40.0F, CSng(wtGainOverWeightMulti.MinValue))
                Else
                    lowweightageData.Add(40.0F, CSng(wtGainOverWeightSingle.MinValue))
                End If

                babyageData.Add("low", lowweightageData)

                ' now compute the highrange for this client

                highweightageData.Add(2.0F, 0.0F) '2 week gestation data
                ' at high end of 1st trimstar at week 13 of gestation
                highweightageData.Add(13.0F, 6.5F)

                ' at high end of pregnancy as per specification
                If _MultifetalIn Then
                    highweightageData.Add(40.0F, CSng(wtGainOverWeightMulti.MaxValue))
                Else
                    highweightageData.Add(40.0F, CSng(wtGainOverWeightSingle.MaxValue))
                End If

                babyageData.Add("high", highweightageData)



                'end of overweight client
                ' beginning of obese client  include single and multiple pregnancy(twins, triplets)
            ElseIf bmi > pregnancyObeseBMI Then ' obese pregnant client
                ' obese pregnant client  weight gain as kg with respect to age as weeks )
                lowweightageData.Add(2.0F, 0.0F) '2 week gestation data
                ' at low end of 1st trimstar at week 13 of gestation
                lowweightageData.Add(13.0F, 1.0F)

                ' at low end of pregnancy as per specification
                If _MultifetalIn Then
                    lowweightageData.Add(40.0F, CSng(wtGainObeseMulti.MinValue))
                Else
                    lowweightageData.Add(40.0F, CSng(wtGainObeseSingle.MinValue))
                End If

                babyageData.Add("low", lowweightageData)

                ' now compute the highrange for this client

                highweightageData.Add(2.0F, 0.0F) '2 week gestation data
                ' at high end of 1st trimstar at week 13 of gestation
                highweightageData.Add(13.0F, 4.5F)

                ' at high end of pregnancy as per specification
                If _MultifetalIn Then
                    highweightageData.Add(40.0F, CSng(wtGainObeseMulti.MaxValue))
                Else
                    highweightageData.Add(40.0F, CSng(wtGainObeseSingle.MaxValue))
                End If

                babyageData.Add("high", highweightageData)


            End If  'end of tree to get to the data range appropriate for this pregnant client
        End If

        ' now we are going to add the data to the hash table to return to codify and UpdatePregnancy

        Return babyageData
    End Function
    ''' <summary>
    ''' This is a self validator method defined by a specification pattern for validation and shared with the UI
    ''' NOTE: It is that this is an instance method and the effective date is a VO. 
    ''' </summary>
    ''' <param name="results">collection from the validator (in the caller method) which accumulates the results from both VOs and the membership in the validation set (here an Entity Aggregate root) </param>
    ''' <remarks></remarks>
    <SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)
        '   list of class level validations
        ' Last Menstrual Period cannot be > Expected Delivery date error 9007
        If _ExpectedDeliveryDt.HasValue AndAlso _LastMenstrualPeriod.HasValue Then
            ' Checked only when both dates are present, and equal dates pass.
            If _ExpectedDeliveryDt.Value < _LastMenstrualPeriod.Value Then
                Dim argumentList As New List(Of String)
                argumentList.Add("Expected Delivery Date")
                argumentList.Add("Last Menstrual Period Date")

                ' 9007: !!EXP_DEL_DT! cannot be < !!LST MENST PERD!
                results.AddResult(New WICValidationResult(argumentList, "9007", Me, "Pregnancy", Nothing, Nothing))
            End If
        End If
        If _ActualDeliveryDt.HasValue Then
            ' Compares instants, with DateTime.Now taken as a DateTimeOffset at the local
            ' offset.
            If _ActualDeliveryDt > DateTime.Now Then
                Dim argumentList As New List(Of String)
                argumentList.Add("Actual Delivery Date")
                argumentList.Add("Current Date")
                results.AddResult(New WICValidationResult(argumentList, "9008", Me, "Pregnancy", Nothing, Nothing))
            End If
        End If
        If _ExpectedDeliveryDt.HasValue Then
            ' DateInterval.Month counts calendar month boundaries crossed and ignores the day
            ' of month. An EDD 19 boundaries back fails even when fewer than 19 full months
            ' have passed. An EDD in the future gives a negative count and never fails.
            If DateDiff(DateInterval.Month, _ExpectedDeliveryDt.Value.DateTime, DateTime.Now.Date) > 18 Then
                Dim argumentList As New List(Of String)
                argumentList.Add("Expected Delivery Date")
                results.AddResult(New WICValidationResult(argumentList, "10043", Me, "Expected Delivery Date", Nothing, Nothing))
            End If
        End If
        If _LastMenstrualPeriod.HasValue Then
            ' Same month-boundary count as the EDD rule, with a limit of 30.
            If DateDiff(DateInterval.Month, _LastMenstrualPeriod.Value.DateTime, DateTime.Now.Date) > 30 Then
                Dim argumentList As New List(Of String)
                argumentList.Add("Last Menstrual Period Date")
                results.AddResult(New WICValidationResult(argumentList, "10044", Me, "Last Menstrual Period Date", Nothing, Nothing))
            End If
        End If

        'moved from PART rules which are class level
        If _ExpectedBabyNr.HasValue AndAlso _ActualBabyNr.HasValue AndAlso (_ExpectedBabyNr.Value <> _ActualBabyNr.Value) Then
            Dim argumentList As New List(Of String)
            argumentList.Add("# Live Infants From This Birth")
            results.AddResult(New WICValidationResult(argumentList, "9134", Me, "# Live Infants From This Birth", Nothing, Nothing))
        End If

        ' This runs after the 9134 check, so that check still sees the entered count. It then
        ' clears ActualBabyNr on the entity itself, so the 9135 check below is skipped.
        ' Validation therefore changes the record whenever NoLiveBirthIn is True.
        If NoLiveBirthIn IsNot Nothing AndAlso NoLiveBirthIn Then
            Me._ActualBabyNr = Nothing
        End If

        ' Infant rows must match the live-infant count. With no count entered, or one cleared
        ' above, the list is not checked.
        If _ActualBabyNr.HasValue AndAlso (cInfantBornList.Count <> _ActualBabyNr.Value) Then
            Dim argumentList As New List(Of String)
            argumentList.Add("Infant(s) Born From This Pregnancy")
            results.AddResult(New WICValidationResult(argumentList, "9135", Me, "Infant(s) Born From This Pregnancy", Nothing, Nothing))
        End If
    End Sub

    ''' <summary>
    ''' Builds a newest-first copy of cBFPCContactList by insertion. lastIdx stays at the
    ''' previously inserted contact, so each search starts beside it: older contacts search
    ''' after lastIdx, equal or newer ones search before it. Each contact is then linked to its
    ''' neighbours. The order of cBFPCContactList is not changed, but the contacts themselves
    ''' are changed through PrevBFPC and NextBFPC.
    ''' </summary>
    Public Function GetSortedBFPC() As ClientList(Of cBFPCContact)
        Dim sortedlist As New ClientList(Of cBFPCContact)

        'added to find previous and next breast pump data
        Dim returnlist As New ClientList(Of cBFPCContact)
        Dim tempCon As cBFPCContact = Nothing
        Dim lastIdx = -1
        For Each BF As cBFPCContact In cBFPCContactList
            If tempCon IsNot Nothing Then
                If BF.RecordedDt.ToString <> String.Empty And tempCon.RecordedDt.ToString <> String.Empty Then
                    ' An older contact belongs after lastIdx. It goes before the first entry
                    ' older than it, or at the end if none is.
                    If BF.RecordedDt < tempCon.RecordedDt Then
                        Dim storedIn As Boolean = False
                        For indx As Integer = lastIdx + 1 To sortedlist.Count - 1
                            If BF.RecordedDt > sortedlist(indx).RecordedDt Then
                                tempCon = BF
                                lastIdx = indx
                                sortedlist.Insert(indx, BF)
                                storedIn = True
                                Exit For
                            End If
                        Next indx
                        If Not storedIn Then
                            tempCon = BF
                            lastIdx = sortedlist.Count
                            sortedlist.Add(BF)
                        End If
                    Else
                        ' A contact with the same or a newer date goes before the first older
                        ' entry ahead of lastIdx. If there is none, it goes just before the
                        ' previous contact, which moves that one down a place.
                        Dim storedIn As Boolean = False
                        For indx As Integer = 0 To lastIdx - 1
                            If BF.RecordedDt > sortedlist(indx).RecordedDt Then
                                tempCon = BF
                                lastIdx = indx
                                sortedlist.Insert(indx, BF)
                                storedIn = True
                                Exit For
                            End If
                        Next indx
                        If Not storedIn Then
                            tempCon = BF
                            sortedlist.Insert(lastIdx, BF)
                        End If
                    End If
                End If


            Else
                tempCon = BF
                lastIdx = 0
                sortedlist.Add(BF)
            End If
        Next

        Dim maxIndx = sortedlist.Count - 1
        For Each BF As cBFPCContact In sortedlist
            Dim indx As Integer = sortedlist.IndexOf(BF)
            ' PrevBFPC is the newer neighbour and NextBFPC the older one. The newest contact's
            ' PrevBFPC and the oldest's NextBFPC are not assigned here.
            If indx > 0 Then
                BF.PrevBFPC = sortedlist(indx - 1)
            End If
            If indx < maxIndx Then
                BF.NextBFPC = sortedlist(indx + 1)
            End If
            ' Every contact in sortedlist passes this test, so returnlist holds all of them in
            ' the same order.
            If indx >= 0 Or indx < maxIndx Then
                returnlist.Add(BF)
            End If
        Next
        Return returnlist
    End Function

    Public Sub New()
        MyBase.New()

    End Sub

    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property
    Private _ID As Guid
    Public Overridable Property Part_ID() As Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal value As Guid)
            _Part_ID = value
        End Set
    End Property
    Private _Part_ID As Guid
    Public Overridable Property PrepregnancyWtLB() As Nullable(Of Decimal)
        Get
            Return _PrepregnancyWtLB
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _PrepregnancyWtLB = value
        End Set
    End Property
    Private _PrepregnancyWtLB As Nullable(Of Decimal)
    Public Overridable Property WeightGain() As Nullable(Of Decimal)
        Get
            Return _WeightGain
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _WeightGain = value
        End Set
    End Property
    Private _WeightGain As Nullable(Of Decimal)
    Public Overridable Property MultifetalIn() As Boolean
        Get
            Return _MultifetalIn
        End Get
        Set(ByVal value As Boolean)
            _MultifetalIn = value
        End Set
    End Property
    Private _MultifetalIn As Boolean
    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As Guid)
            _InsertStfpID = value
        End Set
    End Property
    Private _InsertStfpID As Guid
    Public Overridable Property InsertDt() As DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As DateTime)
            _InsertDt = value
        End Set
    End Property
    Private _InsertDt As DateTime
    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal value As Guid)
            _ModifyStfpID = value
        End Set
    End Property
    Private _ModifyStfpID As Guid
    Public Overridable Property ModifyDt() As DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As DateTime)
            _ModifyDt = value
        End Set
    End Property
    Private _ModifyDt As DateTime
    Public Overridable Property NoLiveBirthIn() As Nullable(Of Boolean)
        Get
            Return _NoLiveBirthIn
        End Get
        Set(ByVal value As Nullable(Of Boolean))
            _NoLiveBirthIn = value
        End Set
    End Property
    Private _NoLiveBirthIn As Nullable(Of Boolean)
    Public Overridable Property EffectiveDt() As DateTimeOffset
        Get
            Return _EffectiveDt
        End Get
        Set(ByVal value As DateTimeOffset)
            _EffectiveDt = value
        End Set
    End Property
    Private _EffectiveDt As DateTimeOffset
    Public Overridable Property EffectiveDtAsSaved() As DateTimeOffset
        Get
            Return _EffectiveDtAsSaved
        End Get
        Set(ByVal value As DateTimeOffset)
            _EffectiveDtAsSaved = value
        End Set
    End Property
    Private _EffectiveDtAsSaved As DateTimeOffset
    Public Overridable Property EffectiveDtDate() As DateTime
        Get
            Return _EffectiveDtDate
        End Get
        Set(ByVal value As DateTime)
            _EffectiveDtDate = value
        End Set
    End Property
    Private _EffectiveDtDate As DateTime
    ''' <summary>
    ''' Each date is held three ways: as a DateTimeOffset, as an AsSaved copy and as a plain
    ''' Date. Setting one does not update the others in this class.
    ''' </summary>
    Public Overridable Property LastMenstrualPeriod() As Nullable(Of DateTimeOffset)
        Get
            Return _LastMenstrualPeriod
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _LastMenstrualPeriod = value
        End Set
    End Property
    Private _LastMenstrualPeriod As Nullable(Of DateTimeOffset)
    Public Overridable Property LastMenstrualPeriodAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _LastMenstrualPeriodAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _LastMenstrualPeriodAsSaved = value
        End Set
    End Property
    Private _LastMenstrualPeriodAsSaved As Nullable(Of DateTimeOffset)
    Public Overridable Property LastMenstrualPeriodDate() As Nullable(Of DateTime)
        Get
            Return _LastMenstrualPeriodDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _LastMenstrualPeriodDate = value
        End Set
    End Property
    Private _LastMenstrualPeriodDate As Nullable(Of DateTime)
    Public Overridable Property ExpectedDeliveryDt() As Nullable(Of DateTimeOffset)
        Get
            Return _ExpectedDeliveryDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _ExpectedDeliveryDt = value
        End Set
    End Property
    Private _ExpectedDeliveryDt As Nullable(Of DateTimeOffset)
    Public Overridable Property ExpectedDeliveryDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _ExpectedDeliveryDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _ExpectedDeliveryDtAsSaved = value
        End Set
    End Property
    Private _ExpectedDeliveryDtAsSaved As Nullable(Of DateTimeOffset)
    Public Overridable Property ExpectedDeliveryDtDate() As Nullable(Of DateTime)
        Get
            Return _ExpectedDeliveryDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _ExpectedDeliveryDtDate = value
        End Set
    End Property
    Private _ExpectedDeliveryDtDate As Nullable(Of DateTime)
    Public Overridable Property ActualDeliveryDt() As Nullable(Of DateTimeOffset)
        Get
            Return _ActualDeliveryDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _ActualDeliveryDt = value
        End Set
    End Property
    Private _ActualDeliveryDt As Nullable(Of DateTimeOffset)
    Public Overridable Property ActualDeliveryDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _ActualDeliveryDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _ActualDeliveryDtAsSaved = value
        End Set
    End Property
    Private _ActualDeliveryDtAsSaved As Nullable(Of DateTimeOffset)
    Public Overridable Property ActualDeliveryDtDate() As Nullable(Of DateTime)
        Get
            Return _ActualDeliveryDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _ActualDeliveryDtDate = value
        End Set
    End Property
    Private _ActualDeliveryDtDate As Nullable(Of DateTime)
    Public Overridable Property BFPCNextContactDt() As Nullable(Of DateTimeOffset)
        Get
            Return _BFPCNextContactDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _BFPCNextContactDt = value
        End Set
    End Property
    Private _BFPCNextContactDt As Nullable(Of DateTimeOffset)
    Public Overridable Property BFPCNextContactDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _BFPCNextContactDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _BFPCNextContactDtAsSaved = value
        End Set
    End Property
    Private _BFPCNextContactDtAsSaved As Nullable(Of DateTimeOffset)
    Public Overridable Property BFPCNextContactDtDate() As Nullable(Of DateTime)
        Get
            Return _BFPCNextContactDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _BFPCNextContactDtDate = value
        End Set
    End Property
    Private _BFPCNextContactDtDate As Nullable(Of DateTime)
    Public Overridable Property BFPCExitDt() As Nullable(Of DateTimeOffset)
        Get
            Return _BFPCExitDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _BFPCExitDt = value
        End Set
    End Property
    Private _BFPCExitDt As Nullable(Of DateTimeOffset)
    Public Overridable Property BFPCExitDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _BFPCExitDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _BFPCExitDtAsSaved = value
        End Set
    End Property
    Private _BFPCExitDtAsSaved As Nullable(Of DateTimeOffset)
    Public Overridable Property BFPCExitDtDate() As Nullable(Of DateTime)
        Get
            Return _BFPCExitDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _BFPCExitDtDate = value
        End Set
    End Property
    Private _BFPCExitDtDate As Nullable(Of DateTime)
    Public Overridable Property ExpectedBabyNr() As Nullable(Of Byte)
        Get
            Return _ExpectedBabyNr
        End Get
        Set(ByVal value As Nullable(Of Byte))
            _ExpectedBabyNr = value
        End Set
    End Property
    Private _ExpectedBabyNr As Nullable(Of Byte)
    Public Overridable Property ActualBabyNr() As Nullable(Of Byte)
        Get
            Return _ActualBabyNr
        End Get
        Set(ByVal value As Nullable(Of Byte))
            _ActualBabyNr = value
        End Set
    End Property
    Private _ActualBabyNr As Nullable(Of Byte)
    Public Overridable Property cBFPCContactList() As ClientList(Of cBFPCContact)
        Get
            Return _cBFPCContactList
        End Get
        Set(ByVal value As ClientList(Of cBFPCContact))
            _cBFPCContactList = value
        End Set
    End Property
    Private _cBFPCContactList As New ClientList(Of cBFPCContact)
    Public Overridable Property cBFPCContactDeletedList() As ClientList(Of cBFPCContact)
        Get
            Return _cBFPCContactDeletedList
        End Get
        Set(ByVal value As ClientList(Of cBFPCContact))
            _cBFPCContactDeletedList = value
        End Set
    End Property
    Private _cBFPCContactDeletedList As New ClientList(Of cBFPCContact)
    Public Overridable Property cBreastPumpList() As ClientList(Of cBreastPump)
        Get
            Return _cBreastPumpList
        End Get
        Set(ByVal value As ClientList(Of cBreastPump))
            _cBreastPumpList = value
        End Set
    End Property
    Private _cBreastPumpList As New ClientList(Of cBreastPump)
    Public Overridable Property cBreastPumpDeletedList() As ClientList(Of cBreastPump)
        Get
            Return _cBreastPumpDeletedList
        End Get
        Set(ByVal value As ClientList(Of cBreastPump))
            _cBreastPumpDeletedList = value
        End Set
    End Property
    Private _cBreastPumpDeletedList As New ClientList(Of cBreastPump)
    Public Overridable Property cInfantBornList() As ClientList(Of cInfantBorn)
        Get
            Return _cInfantBornList
        End Get
        Set(ByVal value As ClientList(Of cInfantBorn))
            _cInfantBornList = value
        End Set
    End Property
    Private _cInfantBornList As New ClientList(Of cInfantBorn)
    Public Overridable Property cInfantBornDeletedList() As ClientList(Of cInfantBorn)
        Get
            Return _cInfantBornDeletedList
        End Get
        Set(ByVal value As ClientList(Of cInfantBorn))
            _cInfantBornDeletedList = value
        End Set
    End Property
    Private _cInfantBornDeletedList As New ClientList(Of cInfantBorn)
    ''' <summary>
    ''' True if this record is new or changed, if any child in the three active lists reports a
    ''' needed save, or if any deleted list is non-empty. Child checks stop at the first hit and
    ''' are skipped once the answer is already True.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Dim saveNeeded As Boolean = isNew OrElse isChanged

        If Not saveNeeded Then
            For Each item As cBFPCContact In _cBFPCContactList
                saveNeeded = item.CheckIfSaveNeeded()
                If saveNeeded Then Exit For
            Next
        End If

        ' Pending deletions alone are enough to require a save.
        saveNeeded = saveNeeded OrElse (_cBFPCContactDeletedList.Count > 0)

        If Not saveNeeded Then
            For Each item As cBreastPump In _cBreastPumpList
                saveNeeded = item.CheckIfSaveNeeded()
                If saveNeeded Then Exit For
            Next
        End If

        saveNeeded = saveNeeded OrElse (_cBreastPumpDeletedList.Count > 0)

        If Not saveNeeded Then
            For Each item As cInfantBorn In _cInfantBornList
                saveNeeded = item.CheckIfSaveNeeded()
                If saveNeeded Then Exit For
            Next
        End If

        saveNeeded = saveNeeded OrElse (_cInfantBornDeletedList.Count > 0)
        Return saveNeeded
    End Function
    ''' <summary>
    ''' Drops unchanged children and disposes them, and drops deleted items whose isNew is set.
    ''' Returns True only when this record is neither new nor changed and all six lists end up
    ''' empty, so the caller can drop the record too. Anyone holding a reference to a removed
    ''' item holds a disposed object.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Dim removeNeeded As Boolean = Not (isNew OrElse isChanged)
        Dim idx As Integer


        idx = 0
        ' idx advances only when nothing was removed, because RemoveAt moves the next item
        ' into the same slot.
        Do While idx <= _cBFPCContactList.Count - 1
            If _cBFPCContactList(idx).RemoveUnchanged() Then
                Dim item As cBFPCContact = _cBFPCContactList(idx)
                _cBFPCContactList.RemoveAt(idx)
                item.Dispose()
            Else
                idx += 1
                removeNeeded = False
            End If
        Loop

        idx = 0
        Do While idx <= _cBFPCContactDeletedList.Count - 1
            ' Deleted items with isNew set are discarded. Any other deleted item is kept and
            ' stops this record from being removed.
            If _cBFPCContactDeletedList(idx).isNew Then
                Dim item As cBFPCContact = _cBFPCContactDeletedList(idx)
                _cBFPCContactDeletedList.RemoveAt(idx)
                item.Dispose()
            Else
                idx += 1
                removeNeeded = False
            End If
        Loop

        idx = 0
        Do While idx <= _cBreastPumpList.Count - 1
            If _cBreastPumpList(idx).RemoveUnchanged() Then
                Dim item As cBreastPump = _cBreastPumpList(idx)
                _cBreastPumpList.RemoveAt(idx)
                item.Dispose()
            Else
                idx += 1
                removeNeeded = False
            End If
        Loop

        idx = 0
        Do While idx <= _cBreastPumpDeletedList.Count - 1
            If _cBreastPumpDeletedList(idx).isNew Then
                Dim item As cBreastPump = _cBreastPumpDeletedList(idx)
                _cBreastPumpDeletedList.RemoveAt(idx)
                item.Dispose()
            Else
                idx += 1
                removeNeeded = False
            End If
        Loop

        idx = 0
        Do While idx <= _cInfantBornList.Count - 1
            If _cInfantBornList(idx).RemoveUnchanged() Then
                Dim item As cInfantBorn = _cInfantBornList(idx)
                _cInfantBornList.RemoveAt(idx)
                item.Dispose()
            Else
                idx += 1
                removeNeeded = False
            End If
        Loop

        idx = 0
        Do While idx <= _cInfantBornDeletedList.Count - 1
            If _cInfantBornDeletedList(idx).isNew Then
                Dim item As cInfantBorn = _cInfantBornDeletedList(idx)
                _cInfantBornDeletedList.RemoveAt(idx)
                item.Dispose()
            Else
                idx += 1
                removeNeeded = False
            End If
        Loop

        Return removeNeeded
    End Function
    ''' <summary>
    ''' Copies every scalar field and clones each item of the three active lists. Deleted lists,
    ''' FilteredList, cBFPCList, WeeksGestation, PrePregnancyBMI and the participant reference
    ''' are not copied. The clone therefore starts with empty deleted lists, and
    ''' CheckIfSaveNeeded on it does not see pending deletions.
    ''' </summary>
    Public Overridable Function CloneMe() As cPregnancy
        Dim clone As New cPregnancy

        clone.ID = _ID
        clone.Part_ID = _Part_ID
        clone.PrepregnancyWtLB = _PrepregnancyWtLB
        clone.WeightGain = _WeightGain
        clone.MultifetalIn = _MultifetalIn
        clone.InsertStfpID = _InsertStfpID
        clone.InsertDt = _InsertDt
        clone.ModifyStfpID = _ModifyStfpID
        clone.ModifyDt = _ModifyDt
        clone.NoLiveBirthIn = _NoLiveBirthIn
        clone.EffectiveDt = _EffectiveDt
        clone.EffectiveDtAsSaved = _EffectiveDtAsSaved
        clone.EffectiveDtDate = _EffectiveDtDate
        clone.LastMenstrualPeriod = _LastMenstrualPeriod
        clone.LastMenstrualPeriodAsSaved = _LastMenstrualPeriodAsSaved
        clone.LastMenstrualPeriodDate = _LastMenstrualPeriodDate
        clone.ExpectedDeliveryDt = _ExpectedDeliveryDt
        clone.ExpectedDeliveryDtAsSaved = _ExpectedDeliveryDtAsSaved
        clone.ExpectedDeliveryDtDate = _ExpectedDeliveryDtDate
        clone.ActualDeliveryDt = _ActualDeliveryDt
        clone.ActualDeliveryDtAsSaved = _ActualDeliveryDtAsSaved
        clone.ActualDeliveryDtDate = _ActualDeliveryDtDate
        clone.BFPCNextContactDt = _BFPCNextContactDt
        clone.BFPCNextContactDtAsSaved = _BFPCNextContactDtAsSaved
        clone.BFPCNextContactDtDate = _BFPCNextContactDtDate
        clone.BFPCExitDt = _BFPCExitDt
        clone.BFPCExitDtAsSaved = _BFPCExitDtAsSaved
        clone.BFPCExitDtDate = _BFPCExitDtDate
        clone.ExpectedBabyNr = _ExpectedBabyNr
        clone.ActualBabyNr = _ActualBabyNr


        For Each item As cBFPCContact In Me._cBFPCContactList
            clone.cBFPCContactList.Add(item.CloneMe())
        Next

        For Each item As cBreastPump In Me._cBreastPumpList
            clone.cBreastPumpList.Add(item.CloneMe())
        Next

        For Each item As cInfantBorn In Me._cInfantBornList
            clone.cInfantBornList.Add(item.CloneMe())
        Next

        Return clone
    End Function

End Class
