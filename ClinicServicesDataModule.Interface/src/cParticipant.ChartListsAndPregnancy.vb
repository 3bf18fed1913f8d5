' Derives display and decision values for a participant from the lists it holds: hematocrit and
' hemoglobin checks against a threshold, infant and child views of growth-chart lists, gestation
' weeks and due dates, and picks of the latest pregnancy, anthropometric, bloodwork and contact
' records. The pregnancy members chain together. WeeksGestation, ExpectedDeliveryDate and
' CurrentBFPCContact all go through CurrentPregnancy, which returns Nothing unless IsPregnant is
' true. The infant and child chart views filter the backing lists (_heightAges, _weightAges,
' _bmiAges, _head2PiRAges, _weightHeights) on every read, so those lists must be assigned first.
' The "latest" selectors sort newest first by effective or collection date, then break ties by
' insert date.
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.Infrastructure.Interface.WICExtensions.WICExtensions


Partial Public Class cParticipant
    Inherits TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject

#Region "Properties - Bloodwork"

    ''' <summary>
    ''' Checks the hematocrit of LatestBloodWorkForBWRange against the threshold that BloodNormal
    ''' returns for that record's PacksPerDayCd. The result has three states: Nothing when there is
    ''' no record, no threshold or no measured value; True when the value is at or above the
    ''' threshold; False when it is below. The comparison is inclusive, so a threshold of 33 and a
    ''' value of 33 gives True, while 32.9 gives False.
    ''' </summary>
    Public ReadOnly Property IsLatestBloodWorkBloodTakenHemocritNormal As Boolean?
        Get
            Dim _IsBloodTakenNormal As Boolean? = Nothing
            Dim thisbw As cBloodWork = Me.LatestBloodWorkForBWRange
            If thisbw IsNot Nothing Then
                ' The threshold depends on the record's PacksPerDayCd, so the same reading can
                ' pass for one record and fail for another.
                Dim normvalue As Nullable(Of Decimal) = BloodNormal(thisbw.PacksPerDayCd, "HCT")
                If normvalue.HasValue Then
                    If thisbw.HematocritValue.HasValue Then
                        If thisbw.HematocritValue.Value >= normvalue.Value Then
                            _IsBloodTakenNormal = True
                        Else
                            _IsBloodTakenNormal = False
                        End If
                    End If
                End If
            End If
            Return _IsBloodTakenNormal
        End Get
    End Property

    ''' <summary>
    ''' As the Default property, this runs through indexer syntax on the participant, as in
    ''' participant(someBloodWork). It applies the same inclusive hematocrit test to a
    ''' caller-supplied record instead of a record chosen from the participant's lists, and it
    ''' returns Nothing for a Nothing argument.
    ''' </summary>
    Default Public ReadOnly Property BloodWorkTakenHemocritNormal(ByVal bloodwork As cBloodWork) As Boolean?
        Get
            Dim _IsBloodTakenNormal As Boolean? = Nothing
            Dim thisbw As cBloodWork = bloodwork
            If thisbw IsNot Nothing Then
                Dim normvalue As Nullable(Of Decimal) = BloodNormal(thisbw.PacksPerDayCd, "HCT")
                If normvalue.HasValue Then
                    If thisbw.HematocritValue.HasValue Then
                        If thisbw.HematocritValue.Value >= normvalue.Value Then
                            _IsBloodTakenNormal = True
                        Else
                            _IsBloodTakenNormal = False
                        End If
                    End If
                End If
            End If
            Return _IsBloodTakenNormal
        End Get
    End Property

    ''' <summary>
    ''' This is the hemoglobin counterpart of the latest-range hematocrit check. It uses the "HGB"
    ''' threshold for the record's PacksPerDayCd and has the same three-state result: Nothing, True
    ''' when the value is at or above the threshold, and False when it is below.
    ''' </summary>
    Public ReadOnly Property IsLatestBloodWorkBloodTakenHemoglobinNormal As Boolean?
        Get
            Dim _IsBloodTakenNormal As Boolean? = Nothing
            Dim thisbw As cBloodWork = Me.LatestBloodWorkForBWRange
            If thisbw IsNot Nothing Then
                Dim normvalue As Nullable(Of Decimal) = BloodNormal(thisbw.PacksPerDayCd, "HGB")
                If normvalue.HasValue Then
                    If thisbw.HemoglobinValue.HasValue Then
                        If thisbw.HemoglobinValue.Value >= normvalue.Value Then
                            _IsBloodTakenNormal = True
                        Else
                            _IsBloodTakenNormal = False
                        End If
                    End If
                End If
            End If
            Return _IsBloodTakenNormal
        End Get
    End Property

    ''' <summary>
    ''' Applies the inclusive hemoglobin test to a record passed in by the caller. The argument's
    ''' PacksPerDayCd selects the threshold, and the property returns Nothing when the argument, the
    ''' threshold or the hemoglobin value is missing.
    ''' </summary>
    Public ReadOnly Property BloodWorkTakenHemoglobinNormal(ByVal bloodwork As cBloodWork) As Boolean?
        Get
            Dim _IsBloodTakenNormal As Boolean? = Nothing
            Dim thisbw As cBloodWork = bloodwork
            If thisbw IsNot Nothing Then
                Dim normvalue As Nullable(Of Decimal) = BloodNormal(thisbw.PacksPerDayCd, "HGB")
                If normvalue.HasValue Then
                    If thisbw.HemoglobinValue.HasValue Then
                        If thisbw.HemoglobinValue.Value >= normvalue.Value Then
                            _IsBloodTakenNormal = True
                        Else
                            _IsBloodTakenNormal = False
                        End If
                    End If
                End If
            End If
            Return _IsBloodTakenNormal
        End Get
    End Property

    ''' <summary>
    ''' Runs the same hematocrit test against CurrentBloodWork rather than
    ''' LatestBloodWorkForBWRange. The two can yield different answers when they resolve to
    ''' different records.
    ''' </summary>
    Public ReadOnly Property IsCurrentBloodworkHemocritNormal As Boolean?
        Get
            Dim _IsBloodTakenNormal As Boolean? = Nothing
            Dim thisbw As cBloodWork = Me.CurrentBloodWork
            If thisbw IsNot Nothing Then
                Dim normvalue As Nullable(Of Decimal) = BloodNormal(thisbw.PacksPerDayCd, "HCT")
                If normvalue.HasValue Then
                    If thisbw.HematocritValue.HasValue Then
                        If thisbw.HematocritValue.Value >= normvalue.Value Then
                            _IsBloodTakenNormal = True
                        Else
                            _IsBloodTakenNormal = False
                        End If
                    End If
                End If
            End If
            Return _IsBloodTakenNormal
        End Get
    End Property

    ''' <summary>
    ''' Runs the hemoglobin test against CurrentBloodWork. It returns Nothing when there is no
    ''' record, no threshold or no hemoglobin value.
    ''' </summary>
    Public ReadOnly Property IsCurrentBloodworkHemoglobinNormal As Boolean?
        Get
            Dim _IsBloodTakenNormal As Boolean? = Nothing
            Dim thisbw As cBloodWork = Me.CurrentBloodWork
            If thisbw IsNot Nothing Then
                Dim normvalue As Nullable(Of Decimal) = BloodNormal(thisbw.PacksPerDayCd, "HGB")
                If normvalue.HasValue Then
                    If thisbw.HemoglobinValue.HasValue Then
                        If thisbw.HemoglobinValue.Value >= normvalue.Value Then
                            _IsBloodTakenNormal = True
                        Else
                            _IsBloodTakenNormal = False
                        End If
                    End If
                End If
            End If
            Return _IsBloodTakenNormal
        End Get
    End Property

#End Region

    Public Property IsAdjunctivelyEligible As Boolean
        Get
            Return _isAdjunctivelyEligible
        End Get
        Set(ByVal value As Boolean)
            _isAdjunctivelyEligible = value
        End Set
    End Property

    Public Property ClinicId As Guid
        Get
            Return _clinicId
        End Get
        Set(ByVal value As Guid)
            _clinicId = value
        End Set
    End Property

    Public Property FamilyClinicId As Guid
        Get
            Return _familyClinicId
        End Get
        Set(ByVal value As Guid)
            _familyClinicId = value
        End Set
    End Property

    ''' <summary>
    ''' Wraps Age in parentheses for display; for example, "3 yrs" becomes "(3 yrs)". A Nothing or
    ''' empty Age is returned unchanged rather than as "()".
    ''' </summary>
    Public ReadOnly Property AgeInBraces As String
        Get
            Dim t As String = Age
            If Not String.IsNullOrEmpty(t) Then t = "(" & t & ")"
            Return t
        End Get
    End Property

    Public ReadOnly Property FormattedBirthDt As String
        Get
            Dim strBirthDt As String = String.Empty
            ' An empty string, not Nothing, is returned when there is no birth date.
            If Me.BirthDtDate.HasValue Then
                ' In a custom .NET format string the "/" is the culture's date separator, so
                ' output can differ from MM/dd/yyyy under a non-US culture.
                strBirthDt = Me.BirthDtDate.Value.ToString("MM/dd/yyyy")
            End If
            Return strBirthDt
        End Get
    End Property

    '' <summary>
    '' Collection Property containing Custom Business Objects WeightGainWeek
    '' </summary>
    ''GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property WeightGainWeeks As ClientList(Of Custom.WeightGainWeek)
        Get
            Return _weightGainWeeks
        End Get
        Set(ByVal value As ClientList(Of Custom.WeightGainWeek))
            _weightGainWeeks = value
        End Set
    End Property

    '' <summary>
    '' Collection Property containing Custom Business Objects HeightAge
    '' </summary>
    ''GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property HeightAges As ClientList(Of Custom.HeightAge)
        Get
            Return _heightAges
        End Get
        Set(ByVal value As ClientList(Of Custom.HeightAge))
            _heightAges = value
        End Set
    End Property

    '' <summary>
    '' Collection Property containing Custom Business Objects HeightAge
    '' </summary>
    ''GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property InfHeightAges As ClientList(Of Custom.HeightAge)
        Get
            ' The criteria table keys "infantchart" to True, and FindIntheList uses it to select
            ' the infant subset of _heightAges. Each read recomputes the subset and overwrites
            ' _infHeightAge with the result.
            Dim _useInfantChart As New Hashtable From {{"infantchart", True}}
            _infHeightAge = _heightAges.FindIntheList(_useInfantChart)
            Return _infHeightAge
        End Get
        Set(ByVal value As ClientList(Of Custom.HeightAge))
            _infHeightAge = value
        End Set
    End Property

    '' <summary>
    '' Collection Property containing Custom Business Objects HeightAge
    '' </summary>
    ''GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property ChildHeightAges As ClientList(Of Custom.HeightAge)
        Get
            ' Each read filters _heightAges for child-chart entries and stores the result in
            ' _childHtAge.
            Dim _useChildChart As New Hashtable From {{"childchart", True}}
            _childHtAge = _heightAges.FindIntheList(_useChildChart)
            ' Marks the first entry of the filtered child list with FirstWithinList. The guard
            ' skips this for a Nothing or empty result. The infant views do not set this flag.
            If _childHtAge IsNot Nothing AndAlso _childHtAge.Count > 0 Then
                _childHtAge(0).FirstWithinList = True
            End If
            Return _childHtAge
        End Get
        Set(ByVal value As ClientList(Of Custom.HeightAge))
            _childHtAge = value
        End Set
    End Property

    '' <summary>
    '' Collection Property containing Custom Business Objects WeightAge
    '' </summary>
    ''GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property WeightAges As ClientList(Of Custom.WeightAge)
        Get
            Return _weightAges
        End Get
        Set(ByVal value As ClientList(Of Custom.WeightAge))
            _weightAges = value
        End Set
    End Property

    '' <summary>
    '' Collection Property containing Custom Business Objects WeightAge
    '' </summary>
    ''GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property ChildWeightAges As ClientList(Of Custom.WeightAge)
        Get
            ' Each read filters _weightAges for child-chart entries, stores them in _childWtAge
            ' and flags the first entry as FirstWithinList.
            Dim _useChildChart As New Hashtable From {{"childchart", True}}
            _childWtAge = _weightAges.FindIntheList(_useChildChart)
            If _childWtAge IsNot Nothing AndAlso _childWtAge.Count > 0 Then
                _childWtAge(0).FirstWithinList = True
            End If
            Return _childWtAge
        End Get
        Set(ByVal value As ClientList(Of Custom.WeightAge))
            _childWtAge = value
        End Set
    End Property

    '' <summary>
    '' Collection Property containing Custom Business Objects WeightAge
    '' </summary>
    ''GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property InfantWeightAges As ClientList(Of Custom.WeightAge)
        Get
            ' Each read filters _weightAges for infant-chart entries into _infweightages, without
            ' setting FirstWithinList.
            Dim _useInfantChart As New Hashtable From {{"infantchart", True}}
            _infweightages = _weightAges.FindIntheList(_useInfantChart)
            Return _infweightages
        End Get
        Set(ByVal value As ClientList(Of Custom.WeightAge))
            _infweightages = value
        End Set
    End Property

    '' <summary>
    '' Collection Property containing Custom Business Objects BMIAge
    '' </summary>
    ''GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property BMIAges As ClientList(Of Custom.BMIAge)
        Get
            Return _bmiAges
        End Get
        Set(ByVal value As ClientList(Of Custom.BMIAge))
            _bmiAges = value
        End Set
    End Property

    ''' <summary>
    ''' Collection Property containing Custom Business Objects BMIAge
    ''' </summary>
    'GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property ChildBMIAges As ClientList(Of BMIAge)
        Get
            ' Each read filters _bmiAges for child-chart entries into _childBMI. Unlike the other
            ' child views, it does not set FirstWithinList on the first entry.
            Dim _useChildChart As New Hashtable From {{"childchart", True}}
            _childBMI = _bmiAges.FindIntheList(_useChildChart)
            Return _childBMI
        End Get
        Set(ByVal value As ClientList(Of BMIAge))
            _childBMI = value
        End Set
    End Property

    ''' <summary>
    ''' Collection Property containing Custom Business Objects Head2PiRAge
    ''' </summary>
    ''GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property Head2PiRAges() As ClientList(Of Custom.Head2PiRAge)
        Get
            Return _head2PiRAges
        End Get
        Set(ByVal value As ClientList(Of Custom.Head2PiRAge))
            _head2PiRAges = value
        End Set
    End Property

    ''' <summary>
    ''' Collection Property containing Custom Business Objects Head2PiRAge
    ''' </summary>
    'GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property InfHead2PiRAges As ClientList(Of Custom.Head2PiRAge)
        Get
            ' Each read filters _head2PiRAges for infant-chart entries into _infHeadcirc.
            Dim _useInfantChart As New Hashtable From {{"infantchart", True}}
            _infHeadcirc = _head2PiRAges.FindIntheList(_useInfantChart)
            Return _infHeadcirc
        End Get
        Set(ByVal value As ClientList(Of Custom.Head2PiRAge))
            _infHeadcirc = value
        End Set
    End Property

    ''' <summary>
    ''' Collection Property containing Custom Business Objects WeightHeight
    ''' </summary>
    'GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property Childweighttforstature As ClientList(Of Custom.WeightHeight)
        Get
            ' Filters _weightHeights for child-chart entries into a local list and flags its first
            ' entry. The result is returned without being stored, while the setter writes
            ' _childwtht, the same field that ChildWeightHeights fills on its reads.
            Dim _useChildChart As New Hashtable From {{"childchart", True}}
            Dim returnList As ClientList(Of Custom.WeightHeight) = _weightHeights.FindIntheList(_useChildChart)

            If Not returnList Is Nothing AndAlso returnList.Count > 0 Then
                returnList(0).FirstWithinList = True
            End If
            Return returnList
        End Get
        Set(ByVal value As ClientList(Of Custom.WeightHeight))
            _childwtht = value
        End Set
    End Property

    ''' <summary>
    ''' Collection Property containing Custom Business Objects WeightHeight
    ''' </summary>
    'GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property WeightHeights As ClientList(Of Custom.WeightHeight)
        Get
            Return _weightHeights
        End Get
        Set(ByVal value As ClientList(Of Custom.WeightHeight))
            _weightHeights = value
        End Set
    End Property

    ''' <summary>
    ''' Collection Property containing Custom Business Objects WeightHeight
    ''' </summary>
    'GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property InfWeightHeights As ClientList(Of Custom.WeightHeight)
        Get
            ' Each read filters _weightHeights for infant-chart entries into _infWeightHeight.
            Dim _useInfantChart As New Hashtable From {{"infantchart", True}}
            _infWeightHeight = _weightHeights.FindIntheList(_useInfantChart)
            Return _infWeightHeight
        End Get
        Set(ByVal value As ClientList(Of Custom.WeightHeight))
            _infWeightHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Collection Property containing Custom Business Objects WeightHeight
    ''' </summary>
    'GetOnlyProperty, CollectionType:BusinessCollection, ExcludeForEquality
    Public Property ChildWeightHeights As ClientList(Of Custom.WeightHeight)
        Get
            ' Each read filters _weightHeights for child-chart entries into _childwtht and flags
            ' the first entry as FirstWithinList.
            Dim _useChildChart As New Hashtable From {{"childchart", True}}
            _childwtht = _weightHeights.FindIntheList(_useChildChart)

            If Not _childwtht Is Nothing AndAlso _childwtht.Count > 0 Then
                _childwtht(0).FirstWithinList = True
            End If
            Return _childwtht
        End Get
        Set(ByVal value As ClientList(Of Custom.WeightHeight))
            _childwtht = value
        End Set
    End Property

    'property which is used in the height-weight tab to set the adjusted age
    Public Property AgeAdjusted As String
        Get
            Return _AdjustedAge
        End Get
        Set(value As String)
            _AdjustedAge = value
        End Set
    End Property

    'property which is used in the height-weight tab to set a boolean value
    Public Property AgeAdjustedval As Boolean
        Get
            Return _AdjustedAgeval
        End Get
        Set(value As Boolean)
            _AdjustedAgeval = value
        End Set
    End Property

#Region "FamilyMember Properties"
    Public Property FamilyMember() As cFamilyMember
        Get
            Return _familyMember
        End Get
        Set(ByVal value As cFamilyMember)
            _familyMember = value
        End Set
    End Property


    ''' <summary>
    ''' Returns 0 unless every precondition holds: the participant is pregnant, there is a current
    ''' pregnancy, both its last menstrual period and expected delivery date are set, and
    ''' GetApplication finds an application for that date span. The application must also be open,
    ''' meaning it has no end date or its end date falls after today. Only then is the value
    ''' computed from the last menstrual period by WeeksGestationPregnancy.
    ''' </summary>
    Public ReadOnly Property WeeksGestation As Decimal
        Get
            Dim _weeksGestation As Decimal = 0
            Dim _currentPregnancy As cPregnancy = CurrentPregnancy
            If IsPregnant AndAlso _currentPregnancy IsNot Nothing Then

                If _currentPregnancy.LastMenstrualPeriod.HasValue AndAlso
                    _currentPregnancy.ExpectedDeliveryDt.HasValue Then
                    Dim app As cApplication = CType(GetApplication(_currentPregnancy.LastMenstrualPeriod.Value.DateTime, _currentPregnancy.ExpectedDeliveryDt.Value.DateTime), cApplication)
                    ' An application that ends today counts as closed, because the end date must
                    ' be strictly after today's date for gestation to be reported.
                    If (app IsNot Nothing AndAlso Not app.ApplicationEndDt.HasValue) OrElse (app IsNot Nothing AndAlso app.ApplicationEndDt.HasValue AndAlso app.ApplicationEndDt.Value.Date > Date.Now.Date) Then
                        _weeksGestation = WeeksGestationPregnancy(_currentPregnancy.LastMenstrualPeriod.Value.Date)
                    End If
                End If

            End If
            Return _weeksGestation

        End Get
    End Property

    ''' <summary>
    ''' Unlike WeeksGestation, this needs only the expected delivery date, and it measures from a
    ''' caller-chosen date through ComputeWeeksGestation. It still requires the participant's
    ''' IsPregnant flag rather than anything on the pregnancy passed in. It returns 0 when the flag
    ''' is false, the pregnancy is Nothing or the due date is missing.
    ''' </summary>
    Public Function WeeksGestationForPregnancy(ByVal pregnancy As cPregnancy, ByVal asofDate As Date) As Decimal
        Dim _weeksGestation As Decimal = 0
        If IsPregnant AndAlso pregnancy IsNot Nothing Then

            If pregnancy.ExpectedDeliveryDt.HasValue Then
                _weeksGestation = ComputeWeeksGestation(asofDate, pregnancy.ExpectedDeliveryDt.Value.Date)
            End If

        End If
        Return _weeksGestation

    End Function

    ''' <summary>
    ''' Formats WeeksGestation as whole weeks plus days over seven. It shows NOT_APPLICABLE when the
    ''' status is neither active nor pending, when the participant is not pregnant, or when the
    ''' gestation value is 0.
    ''' </summary>
    Public ReadOnly Property WeeksGestationString As String
        Get
            Dim val As String = String.Empty
            If IsActiveStatus OrElse IsPendingStatus Then
                If IsPregnant AndAlso WeeksGestation > 0 Then
                    ' The fractional digit is read as a day count, so a gestation of 12.3 becomes
                    ' "12 3/7" because 12 whole weeks and 0.3 times 10 gives 3 days.
                    ' WeeksGestation is recomputed on each access here.
                    Dim WeeksComp As Integer = Convert.ToInt32(Math.Truncate(WeeksGestation))
                    Dim DaysComp As Integer = Convert.ToInt32(Decimal.Remainder(WeeksGestation, 1) * 10)
                    val = WeeksComp.ToString() & " " & DaysComp.ToString() & "/7"
                Else
                    val = NOT_APPLICABLE
                End If
            Else
                val = NOT_APPLICABLE
            End If

            Return val
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing unless the participant is pregnant and a current pregnancy exists. The due
    ''' date itself comes from that record through GetDateTime.
    ''' </summary>
    Public ReadOnly Property ExpectedDeliveryDate As DateTime?
        Get
            Dim _currentPregnancy As cPregnancy = CurrentPregnancy
            Dim expectedDeliveryDt As DateTime? = Nothing
            If IsPregnant AndAlso _currentPregnancy IsNot Nothing Then
                expectedDeliveryDt = _currentPregnancy.ExpectedDeliveryDt.GetDateTime()
            End If
            Return expectedDeliveryDt
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when there is no due date, whereas FormattedExpectedDeliveryDate returns an
    ''' empty string in the same case. Callers that test for Nothing need this property.
    ''' </summary>
    Public ReadOnly Property ExpectedDeliveryDateString As String
        Get
            Dim val As String = Nothing
            If Not ExpectedDeliveryDate Is Nothing Then
                val = ExpectedDeliveryDate.Value.ToString("MM/dd/yyyy")
            End If

            Return val
        End Get
    End Property

    Public ReadOnly Property FormattedExpectedDeliveryDate As String
        Get
            Dim ExpectedDeliveryDateStr As String = String.Empty
            If ExpectedDeliveryDate.HasValue Then
                ExpectedDeliveryDateStr = ExpectedDeliveryDate.Value.ToString("MM/dd/yyyy")
            End If
            Return ExpectedDeliveryDateStr
        End Get
    End Property

    '' <summary>
    '' The most current Active or Pending Pregnancy record is returned.
    '' </summary>
    '' <value></value>
    '' <returns></returns>
    Public ReadOnly Property CurrentPregnancy As cPregnancy
        Get
            ' The list is copied before sorting so that cPregnancyList keeps its own order.
            Dim CalculatedPregnancy As cPregnancy = Nothing
            If IsPregnant Then
                Dim CalcPregnList As New ClientList(Of cPregnancy)

                CalcPregnList.AddRange(Me.cPregnancyList)
                CalcPregnList.SortList("EffectiveDt", ComponentModel.ListSortDirection.Descending)
                ' After the descending sort, the first record seeds the pick. A later record
                ' replaces it only when it has a strictly later EffectiveDt, or an equal
                ' EffectiveDt with a later InsertDt. For example, with A (effective Jan 5,
                ' inserted Jan 5) and B (effective Jan 5, inserted Jan 7), the result is B. An
                ' empty list yields Nothing.
                For Each curBFPC As cPregnancy In CalcPregnList
                    If CalculatedPregnancy Is Nothing Then
                        CalculatedPregnancy = curBFPC
                    Else
                        If curBFPC.EffectiveDt.DateTime > CalculatedPregnancy.EffectiveDt.DateTime Then
                            CalculatedPregnancy = curBFPC
                        ElseIf curBFPC.EffectiveDt.DateTime = CalculatedPregnancy.EffectiveDt.DateTime AndAlso curBFPC.InsertDt > CalculatedPregnancy.InsertDt Then
                            CalculatedPregnancy = curBFPC
                        End If
                    End If
                Next
            End If

            Return CalculatedPregnancy
        End Get
    End Property

    '' <summary>
    '' The most current  Pregnancy record (Pregnant, Lactating and BodyMass) is returned.
    '' </summary>
    '' <value></value>
    '' <returns></returns>
    Public ReadOnly Property LatestPregnancyRecord As cPregnancy
        Get
            ' Unlike CurrentPregnancy, this ignores IsPregnant. It orders every pregnancy record
            ' by EffectiveDt and then InsertDt, both descending, takes the first, and returns
            ' Nothing only when the list is empty.
            Dim mostCurrentPregnancy As cPregnancy = Nothing
            Dim tempList As ClientList(Of cPregnancy) = New ClientList(Of cPregnancy)
            If (cPregnancyList).Count > 0 Then

                Dim pregqueryResult = (From item In cPregnancyList Order By item.EffectiveDt Descending, item.InsertDt Descending)
                If pregqueryResult IsNot Nothing Then
                    tempList.AddRange(pregqueryResult)
                    mostCurrentPregnancy = tempList(0)
                End If

            End If
            Return mostCurrentPregnancy
        End Get
    End Property

    '' <summary>
    '' The most current  Pregnancy record (Pregnant, Lactating and BodyMass) is returned.
    '' </summary>
    '' <value></value>
    '' <returns></returns>
    Public ReadOnly Property NextLatestPregnancyRecord As cPregnancy
        Get
            ' Uses the same ordering as LatestPregnancyRecord but returns the second entry, which
            ' is the record just before the latest. It returns Nothing when there are fewer than
            ' two records.
            Dim mostCurrentPregnancy As cPregnancy = Nothing
            Dim tempList As ClientList(Of cPregnancy) = New ClientList(Of cPregnancy)
            If (cPregnancyList).Count > 0 Then

                Dim pregqueryResult = (From item In cPregnancyList Order By item.EffectiveDt Descending, item.InsertDt Descending)
                If pregqueryResult IsNot Nothing Then
                    tempList.AddRange(pregqueryResult)
                    If tempList.Count > 1 Then
                        mostCurrentPregnancy = tempList(1)
                    End If

                End If

            End If
            Return mostCurrentPregnancy
        End Get
    End Property


    ''' <summary>
    ''' Birth measurements (BirthMeasureIn = True) are excluded first. The rest are ordered by
    ''' CollectedDt and then InsertDt, newest first. With takeCurrent True the newest is returned;
    ''' with False the one before it is returned. The property yields Nothing when too few records
    ''' remain after filtering.
    ''' </summary>
    Public ReadOnly Property GetCurrentAnthro(ByVal takeCurrent As Boolean) As cAnthro
        Get
            Dim CurAnthro As cAnthro = Nothing
            Dim CalcAnthroList As New ClientList(Of cAnthro)
            If (cAnthroList).Count > 0 Then
                Dim tempList As List(Of cAnthro) = cAnthroList.FindAll(Function(item As cAnthro) item.BirthMeasureIn = False)
                If tempList IsNot Nothing AndAlso tempList.Count > 0 Then
                    Dim hold As New ClientList(Of cAnthro)(tempList)

                    Dim orderquery = (From item In hold Order By item.CollectedDt Descending, item.InsertDt Descending)
                    If (orderquery IsNot Nothing)
                        CalcAnthroList.AddRange(orderquery)

                        If takeCurrent Then
                            If CalcAnthroList.Count > 0 Then
                                CurAnthro = CalcAnthroList(0)
                            End If

                        Else
                            If CalcAnthroList.Count > 1 Then
                                CurAnthro = CalcAnthroList(1)
                            End If
                        End If
                    End If
                End If
            End If
            Return CurAnthro
        End Get
    End Property


    ''' <summary>
    ''' Only records with BloodWorkTakenIn set are considered. They are ordered by CollectionDt and
    ''' then InsertDt, newest first. takeCurrent True returns the newest and False returns the
    ''' previous one, with Nothing when there are not enough taken records.
    ''' </summary>
    Public ReadOnly Property GetCurrentBloodworkTaken(ByVal takeCurrent As Boolean) As cBloodWork
        Get
            Dim CurBloodwork As cBloodWork = Nothing
            Dim CalcBloodworkList As New ClientList(Of cBloodWork)
            If (cBloodWorkList).Count > 0 Then
                Dim tempList As List(Of cBloodWork) = cBloodWorkList.FindAll(Function(item As cBloodWork) item.BloodWorkTakenIn)
                If tempList IsNot Nothing AndAlso tempList.Count > 0 Then
                    Dim hold As New ClientList(Of cBloodWork)(tempList)

                    Dim orderquery = (From item In hold Order By item.CollectionDt Descending, item.InsertDt Descending)
                    If (orderquery IsNot Nothing)
                        CalcBloodworkList.AddRange(orderquery)

                        If takeCurrent Then
                            If CalcBloodworkList.Count > 0 Then
                                CurBloodwork = CalcBloodworkList(0)
                            End If

                        Else
                            If CalcBloodworkList.Count > 1 Then
                                CurBloodwork = CalcBloodworkList(1)
                            End If
                        End If
                    End If
                End If
            End If
            Return CurBloodwork
        End Get
    End Property


    ''' <summary>
    ''' Returns the most recent Pregnancy record regardless of participant's Pregnancy Status. 
    ''' This is different from the CurrentPregnancy which only returns the most recent record when participant
    ''' status is Active or Pending.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' This is must be used only in Pregnancy History. Elsewhere, CurrentPregnancy must be used instead.
    ''' </remarks>
    Public ReadOnly Property MostRecentPregnancy As cPregnancy
        Get
            ' Scans the list in its stored order, and the first record seeds the running latest
            ' effective date. Because the test is >=, a record with an EffectiveDt equal to the
            ' current best replaces it, so ties go to whichever comes last in the list. An empty
            ' list returns Nothing.
            Dim _currentPregnancy As cPregnancy = Nothing
            Dim _effectiveDt As Nullable(Of Date) = Nothing
            For Each pregnancy As cPregnancy In cPregnancyList
                If Not _effectiveDt.HasValue Then
                    _effectiveDt = pregnancy.EffectiveDt.DateTime
                End If

                If pregnancy.EffectiveDt >= _effectiveDt.Value Then
                    _currentPregnancy = pregnancy
                    _effectiveDt = pregnancy.EffectiveDt.DateTime
                End If
            Next

            Return _currentPregnancy
        End Get
    End Property

    '' <summary>
    '' Current/Most recent BFPCContact Record is returned
    '' </summary>
    '' <value></value>
    '' <returns></returns>
    Public ReadOnly Property CurrentBFPCContact As cBFPCContact
        Get
            ' Works only when the participant is pregnant and CurrentPregnancy exists; otherwise
            ' it returns Nothing. It draws contacts only from that pregnancy's cBFPCContactList.
            Dim CalculatedBFPC As cBFPCContact = Nothing
            Dim CalculatedEffectiveDate As Nullable(Of Date) = Nothing
            Dim _currentPregnancy As cPregnancy = CurrentPregnancy
            If IsPregnant AndAlso _currentPregnancy IsNot Nothing Then

                Dim CalcBFPCList As New ClientList(Of cBFPCContact)

                ' The copy is sorted by RecordedDt descending. Because replacement requires a
                ' strictly later RecordedDt, contacts recorded at the same time resolve to the one
                ' that comes first after the sort.
                CalcBFPCList.AddRange(_currentPregnancy.cBFPCContactList)
                CalcBFPCList.SortList("RecordedDt", ComponentModel.ListSortDirection.Descending)
                For Each curBFPC As cBFPCContact In CalcBFPCList
                    If Not CalculatedEffectiveDate.HasValue Then
                        CalculatedEffectiveDate = curBFPC.RecordedDt.Date
                    End If
                    If CalculatedBFPC Is Nothing OrElse curBFPC.RecordedDt > CalculatedBFPC.RecordedDt Then
                        CalculatedBFPC = curBFPC
                        CalculatedEffectiveDate = curBFPC.RecordedDt.Date
                    End If
                Next
            End If

            Return CalculatedBFPC
        End Get
    End Property

#End Region
End Class
