' Derives a participant's "current" records and the date window in which blood work is next due.
' Each Current property picks one record from one of the participant's child lists, usually the
' one with the latest recorded date, with insert date breaking ties, and returns Nothing when
' nothing qualifies. Height and weight come from CurrentAnthro, and the participant status
' properties depend on how an application is selected. The blood work window branches on category,
' age in months, status, the latest blood work and certification appointments, and formats a
' "start - end" string in the caller's format. No property caches; every read rescans or re-sorts
' the lists.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Partial Public Class cParticipant
	Inherits cWICBusinessObject

#Region " Public Readonly  Properties "
#Region " Derived Data "

    ''' <summary>
    ''' Returns Nothing whenever no branch below reaches a Return, so callers must handle an absent
    ''' range. The dateFormat argument is passed unchanged to every ToString call, so both ends of
    ''' the range share one format.
    ''' </summary>
    Public ReadOnly Property BloodWorkDueDateRangeFormatted(ByVal dateFormat As String) As String
        Get
            ' Set only when the latest pregnancy has a delivery less than 42 days before today,
            ' and read only by the breastfeeding and not-breastfeeding branch.
            Dim IsPostPartumLonger As Boolean = False
            Dim ParticipantAgeInMonths As Integer = Me.AgeInMonths

            Dim latestPreg As cPregnancy = Nothing
            Dim latestUpdateDt As Date? = Nothing

            ' Finds the pregnancy with the latest EffectiveDt. The first item seeds the comparison
            ' and then passes the >= test itself, so a non-empty list always yields a pregnancy.
            For Each preg As cPregnancy In cPregnancyList
                If Not latestUpdateDt.HasValue Then
                    latestUpdateDt = preg.EffectiveDt.DateTime
                End If
                ' Because the test is >=, a later list item with an equal EffectiveDt replaces an
                ' earlier one.
                If preg.EffectiveDt >= latestUpdateDt.Value Then
                    latestPreg = preg
                    latestUpdateDt = preg.EffectiveDt.DateTime
                End If
            Next

            If latestPreg IsNot Nothing Then
                ' Example: a delivery 41 days ago sets the flag, but one 42 days ago does not.
                ' DateDiff counts calendar-day boundaries against the date part of the delivery.
                If latestPreg.ActualDeliveryDt IsNot Nothing AndAlso _
                  DateDiff(DateInterval.Day, latestPreg.ActualDeliveryDt.Value.Date, Date.Now) < 42 Then
                    IsPostPartumLonger = True
                End If
            End If

            ' Select Case True runs only the first category whose flag is set, so a participant
            ' flagged as both infant and child is handled as an infant.
            Select Case True
                Case Me.IsInfant
                    ' The infant branch searches blood work from the birth date, while the child
                    ' branch searches from twelve months before today.
                    Dim tBloodWork As cBloodWork = Me.LatestBloodWorkForBWRange(Me.BirthDtDate)

                    ' Under 7 months, an active, certified infant's range is based on existing
                    ' blood work or on the first appointment after month 7. Otherwise the range is
                    ' based on the latest certification appointment, and only when the status is
                    ' pending.
                    If ParticipantAgeInMonths < 7 Then
                        Dim ApptHistoryReadOnlyObj As cAppointmentHistoryReadOnly
                        If Me.IsActiveStatus AndAlso Me.CurrentCertification IsNot Nothing Then
                            If tBloodWork IsNot Nothing Then
                                If Me.BirthDtDate IsNot Nothing Then
                                    ' Example: blood work collected at 3 months of age gives a
                                    ' range from 9 months after birth to 18 months after birth.
                                    Return tBloodWork.CollectionDt.Value.AddMonths(6).ToString(dateFormat) & " - " & Me.BirthDtDate.Value.AddMonths(18).ToString(dateFormat)
                                End If
                            Else
                                If Me.BirthDtDate IsNot Nothing Then
                                    ' With no blood work yet, the window opens at the first
                                    ' appointment after the infant turns 7 months and lasts 90
                                    ' days.
                                    ApptHistoryReadOnlyObj = Me.FirstAppointmentAfterDate(DateAdd(DateInterval.Month, 7, Me.BirthDtDate.Value))
                                    If ApptHistoryReadOnlyObj IsNot Nothing Then
                                        Return ApptHistoryReadOnlyObj.StartTime.ToString(dateFormat) & " - " & ApptHistoryReadOnlyObj.StartTime.AddDays(90).ToString(dateFormat)
                                    End If
                                End If
                            End If
                        Else
                            ApptHistoryReadOnlyObj = Me.MostRecentCertOrRecertAppointment()
                            If Me.IsPendingStatus AndAlso ApptHistoryReadOnlyObj IsNot Nothing Then
                                Return ApptHistoryReadOnlyObj.StartTime.ToString(dateFormat) & " - " & ApptHistoryReadOnlyObj.StartTime.AddDays(90).ToString(dateFormat)
                            End If
                        End If

                    Else ' 7 <= months < 12
                        ' From 7 months on, the range is fixed at 9 to 12 months of age. It needs
                        ' active certification, or pending status plus a certification
                        ' appointment.
                        If Me.IsActiveStatus AndAlso Me.CurrentCertification IsNot Nothing AndAlso Me.BirthDtDate IsNot Nothing Then
                            Return Me.BirthDtDate.Value.AddMonths(9).ToString(dateFormat) & " - " & Me.BirthDtDate.Value.AddMonths(12).ToString(dateFormat)
                        Else
                            Dim ApptHistoryReadOnlyObj As cAppointmentHistoryReadOnly = Me.MostRecentCertOrRecertAppointment()
                            If Me.IsPendingStatus AndAlso ApptHistoryReadOnlyObj IsNot Nothing AndAlso Me.BirthDtDate IsNot Nothing Then
                                Return Me.BirthDtDate.Value.AddMonths(9).ToString(dateFormat) & " - " & Me.BirthDtDate.Value.AddMonths(12).ToString(dateFormat)
                            End If
                        End If
                    End If

                Case Me.IsChild
                    Dim tBloodWork As cBloodWork = Me.LatestBloodWorkForBWRange(Date.Now.AddMonths(-12))
                    ' A child with no blood work in the searched period falls to the
                    ' certification-appointment window at the end of this branch.
                    If tBloodWork IsNot Nothing Then
                        Select Case True
                            Case ParticipantAgeInMonths >= 24 AndAlso ParticipantAgeInMonths <= 60
                                ' Any one of these tests moves the next draw to 9–12 months after
                                ' collection: a normal hemoglobin reading, a risk flag, or a
                                ' hemoglobin threshold tied to AgeOnDate at collection. The
                                ' thresholds are 10.5 for values 2 to 2.5 and 10.8 for values 2.5
                                ' to 4. Otherwise the draw is due 6–9 months after collection.
                                If Me.BloodWorkTakenHemoglobinNormal(tBloodWork) OrElse _
                                   tBloodWork.HasRisk OrElse _
                                   (Me.AgeOnDate(tBloodWork.CollectionDt) >= 2 AndAlso Me.AgeOnDate(tBloodWork.CollectionDt) <= 2.5 AndAlso
                                    ((tBloodWork.Hemoglobin IsNot Nothing AndAlso tBloodWork.Hemoglobin >= 10.5) OrElse tBloodWork.HasRisk)) OrElse _
                                   (Me.AgeOnDate(tBloodWork.CollectionDt) >= 2.5 AndAlso Me.AgeOnDate(tBloodWork.CollectionDt) <= 4 AndAlso
                                    ((tBloodWork.Hemoglobin IsNot Nothing AndAlso tBloodWork.Hemoglobin >= 10.8) OrElse tBloodWork.HasRisk)) Then
                                    Return tBloodWork.CollectionDt.Value.AddMonths(9).ToString(dateFormat) & " - " + tBloodWork.CollectionDt.Value.AddMonths(12).ToString(dateFormat)
                                End If
                                Return tBloodWork.CollectionDt.Value.AddMonths(6).ToString(dateFormat) & " - " + tBloodWork.CollectionDt.Value.AddMonths(9).ToString(dateFormat)

                            Case Else
                                ' Covers children outside 24–60 months. Blood work collected on a
                                ' date strictly after six months before today is treated as
                                ' recent.
                                If tBloodWork.CollectionDt IsNot Nothing AndAlso tBloodWork.CollectionDt.Value.Date > Date.Now.AddMonths(-6).Date Then
                                    Select Case ParticipantAgeInMonths
                                        ' From 12 to 18 months the range is fixed at 15–18 months
                                        ' of age, whatever the collection date. Ages outside 12–23
                                        ' fall through the inner Select to Nothing.
                                        Case 12 To 18
                                            If Me.BirthDtDate IsNot Nothing Then
                                                Return Me.BirthDtDate.Value.AddMonths(15).ToString(dateFormat) + " - " + Me.BirthDtDate.Value.AddMonths(18).ToString(dateFormat)
                                            End If
                                        Case 19 To 23
                                            Return tBloodWork.CollectionDt.Value.AddMonths(6).ToString(dateFormat) + " - " + tBloodWork.CollectionDt.Value.AddMonths(9).ToString(dateFormat)
                                    End Select
                                Else
                                    ' Older blood work, or a missing collection date, gives a
                                    ' range only for children aged 12–23 months, using the
                                    ' certification appointment window.
                                    If ParticipantAgeInMonths >= 12 AndAlso ParticipantAgeInMonths <= 23 Then
                                        Dim certAppt As cAppointmentHistoryReadOnly = Me.MostRecentCertOrRecertAppointment()
                                        If certAppt IsNot Nothing Then
                                            Return certAppt.StartTime.ToString(dateFormat) & " - " & certAppt.StartTime.AddDays(90).ToString(dateFormat)
                                        End If
                                    End If
                                End If
                        End Select
                    Else
                        Dim certAppt As cAppointmentHistoryReadOnly = Me.MostRecentCertOrRecertAppointment()
                        If certAppt IsNot Nothing Then
                            Return certAppt.StartTime.ToString(dateFormat) & " - " & certAppt.StartTime.AddDays(90).ToString(dateFormat)
                        End If
                    End If

                Case Me.IsPregnant
                    ' Pregnant participants always get the 90 days starting at the latest
                    ' certification or recertification appointment, when one exists.
                    Dim certAppt As cAppointmentHistoryReadOnly = Me.MostRecentCertOrRecertAppointment()
                    If certAppt IsNot Nothing Then
                        Return certAppt.StartTime.ToString(dateFormat) & " - " & certAppt.StartTime.AddDays(90).ToString(dateFormat)
                    End If

                Case Me.IsBreastfeeding, _
                    Me.IsNotBreastfeeding
                    Dim tBloodWork As cBloodWork = Me.LatestBloodWorkForBWRange
                    Dim certAppt As cAppointmentHistoryReadOnly = Me.MostRecentCertOrRecertAppointment()
                    ' Qualifying blood work must have a collection date on or after the current
                    ' participant type was recorded and a hematocrit or hemoglobin value. In that
                    ' case no range is produced, and the property returns Nothing.
                    If tBloodWork IsNot Nothing AndAlso _
                        tBloodWork.CollectionDt IsNot Nothing AndAlso _
                        tBloodWork.CollectionDt.Value.Date >= Me.CurrentParticipantType.RecordedDt.Date AndAlso _
                        (tBloodWork.Hematocrit IsNot Nothing OrElse tBloodWork.Hemoglobin IsNot Nothing) Then
                        'Nothing to do if having the criteria in postpartum part type, but no CPLAN is due

                    Else
                        ' A most recent participant status is required here, and only its presence
                        ' is checked.
                        If certAppt IsNot Nothing AndAlso Me.MostRecentParticipantStatus IsNot Nothing Then
                            If IsPostPartumLonger Then
                                ' Example: delivery 10 days ago makes the window open at day 42
                                ' after delivery, 32 days from today, and close 90 days after the
                                ' appointment.
                                Return latestPreg.ActualDeliveryDt.Value.AddDays(42).ToString(dateFormat) & " - " & certAppt.StartTime.AddDays(90).ToString(dateFormat)
                            Else
                                Return certAppt.StartTime.ToString(dateFormat) & " - " & certAppt.StartTime.AddDays(90).ToString(dateFormat)
                            End If
                        End If
                    End If

            End Select

            ' Reached when no branch matched or a branch lacked the dates it needs.
            Return Nothing
        End Get
    End Property


#End Region

    ''' <summary>
    ''' Latest record by RecordedDt, with the later InsertDt winning ties, or Nothing for an empty
    ''' list. The referral, care plan and risk header properties below use the same ordering.
    ''' </summary>
    Public ReadOnly Property CurrentParticipantType() As cParticipantType
        Get
            Return Me.cParticipantTypeList.OrderByDescending(Function(partType) partType.RecordedDt) _
                                          .ThenByDescending(Function(partType) partType.InsertDt) _
                                          .Select(Function(partType) partType).FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property CurrentParticipantReferral() As cParticipantReferral
        Get
            Return Me.cParticipantReferralList.OrderByDescending(Function(ref) ref.RecordedDt) _
                                              .ThenByDescending(Function(ref) ref.InsertDt) _
                                              .Select(Function(ref) ref).FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property CurrentParticipantCarePlan() As cParticipantCarePlan
        Get
            Return Me.cParticipantCarePlanList.OrderByDescending(Function(careplan) careplan.RecordedDt) _
                                              .ThenByDescending(Function(careplan) careplan.InsertDt) _
                                              .Select(Function(careplan) careplan).FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property CurrentRiskHeader() As cRiskHeader
        Get
            Return Me.cRiskHeaderList.OrderByDescending(Function(risk) risk.RecordedDt) _
                                     .ThenByDescending(Function(risk) risk.InsertDt) _
                                     .Select(Function(risk) risk).FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property CurrentAnthro() As cAnthro
        Get
            Dim tAnthro As cAnthro = Nothing
            ' Sorts a copy, so the participant's own cAnthroList keeps its order.
            Dim NewAnthroList As New ClientList(Of cAnthro)

            NewAnthroList.AddRange(cAnthroList)

            NewAnthroList.SortList("RecordedDt", System.ComponentModel.ListSortDirection.Descending)  'This should place the largest record date on top.  This also ensures a preference to replace record if the recorded dates are equal.

            ' Each record is compared on its CollectedDt when present and otherwise on its
            ' RecordedDt, so the winner can differ from the first sorted item. Example: record A,
            ' collected day 5 and recorded day 7, sorts first. Record B, with no collection date
            ' and recorded day 6, then compares its day 6 against A's day 5 and replaces A.
            For Each anthroItem As cAnthro In NewAnthroList
                If tAnthro Is Nothing Then
                    tAnthro = anthroItem
                Else
                    Dim itemDate As DateTimeOffset
                    Dim tAnthroDate As DateTimeOffset
                    ' Each side falls back independently, so a collected date on one record can be
                    ' compared with a recorded date on the other.
                    Select Case True
                        Case anthroItem.CollectedDt.HasValue And tAnthro.CollectedDt.HasValue
                            itemDate = anthroItem.CollectedDt.Value
                            tAnthroDate = tAnthro.CollectedDt.Value
                        Case anthroItem.CollectedDt.HasValue
                            itemDate = anthroItem.CollectedDt.Value
                            tAnthroDate = tAnthro.RecordedDt
                        Case tAnthro.CollectedDt.HasValue
                            itemDate = anthroItem.RecordedDt
                            tAnthroDate = tAnthro.CollectedDt.Value
                        Case Else
                            itemDate = anthroItem.RecordedDt
                            tAnthroDate = tAnthro.RecordedDt
                    End Select

                    If itemDate > tAnthroDate Then
                        tAnthro = anthroItem
                    ElseIf itemDate = tAnthroDate Then
                        ' On equal effective dates the later InsertDt wins. If InsertDt is also
                        ' equal, the record met first in sorted order stays.
                        If anthroItem.InsertDt > tAnthro.InsertDt Then
                            tAnthro = anthroItem
                        End If
                    End If
                End If
            Next
            Return tAnthro
        End Get
    End Property

    Public ReadOnly Property CurrentNonBirthAnthro() As cAnthro
        Get
            Dim tAnthro As cAnthro = Nothing
            Dim NewAnthroList As New ClientList(Of cAnthro)
            NewAnthroList.AddRange(cAnthroList)
            NewAnthroList.SortList("RecordedDt", System.ComponentModel.ListSortDirection.Descending)  'This should place the largest record date on top.  This also ensures a preference to replace record if the recorded dates are equal.

            For Each anthroItem As cAnthro In NewAnthroList
                ' Birth measurements are skipped, so a participant with only birth measurements
                ' gets Nothing.
                If Not anthroItem.BirthMeasureIn Then
                    If tAnthro Is Nothing Then
                        tAnthro = anthroItem
                    Else
                        ' Unlike CurrentAnthro, only calendar dates are compared here. Two
                        ' measurements on the same day are therefore settled by InsertDt, whatever
                        ' the time of day.
                        Dim itemDate As Date
                        Dim tAnthroDate As Date
                        Select Case True
                            Case anthroItem.CollectedDt.HasValue And tAnthro.CollectedDt.HasValue
                                itemDate = anthroItem.CollectedDt.Value.Date
                                tAnthroDate = tAnthro.CollectedDt.Value.Date
                            Case anthroItem.CollectedDt.HasValue
                                itemDate = anthroItem.CollectedDt.Value.Date
                                tAnthroDate = tAnthro.RecordedDt.Date
                            Case tAnthro.CollectedDt.HasValue
                                itemDate = anthroItem.RecordedDt.Date
                                tAnthroDate = tAnthro.CollectedDt.Value.Date
                            Case Else
                                itemDate = anthroItem.RecordedDt.Date
                                tAnthroDate = tAnthro.RecordedDt.Date
                        End Select

                        If itemDate > tAnthroDate Then
                            tAnthro = anthroItem
                        ElseIf itemDate = tAnthroDate Then
                            If anthroItem.InsertDt > tAnthro.InsertDt Then
                                tAnthro = anthroItem
                            End If
                        End If
                    End If
                End If
            Next
            Return tAnthro
        End Get
    End Property

    Public ReadOnly Property CurrentHeight() As Decimal?
        Get
            Dim tAnthro As cAnthro = Me.CurrentAnthro
            ' The result is assigned through the property name, so Nothing is returned when there
            ' is no current anthro record or its height is empty.
            CurrentHeight = Nothing
            If tAnthro IsNot Nothing Then
                CurrentHeight = tAnthro.HeightInches
            End If
        End Get
    End Property

    Public ReadOnly Property CurrentHeightFormatted() As String
        Get
            Dim tHeight As String = Nothing
            Dim height As Decimal? = Me.CurrentHeight
            If height IsNot Nothing Then
                ' Uses the default ToString of the decimal, for example 30.5 gives "30.5 inches".
                ' Nothing is returned when there is no height.
                tHeight = height.ToString & " inches"
            End If
            Return tHeight
        End Get
    End Property

    Public ReadOnly Property CurrentWeight() As Decimal?
        Get
            Dim tAnthro As cAnthro = Me.CurrentAnthro
            CurrentWeight = Nothing
            If tAnthro IsNot Nothing Then
                CurrentWeight = tAnthro.WeightLBS
            End If
        End Get
    End Property

    Public ReadOnly Property CurrentWeightFormatted() As String
        Get
            Dim tWeight As String = Nothing
            Dim weight As Decimal? = Me.CurrentWeight
            If weight IsNot Nothing Then
                ' Formatted like the height, for example 12.25 gives "12.25 pounds". Nothing is
                ' returned when there is no weight.
                tWeight = weight.ToString & " pounds"
            End If
            Return tWeight
        End Get
    End Property

    Public ReadOnly Property CurrentBirthAnthro() As cAnthro
        Get
            ' Returns the first birth measurement in list order, with no sorting by date.
            For Each anthroItem As cAnthro In Me.cAnthroList
                If anthroItem.BirthMeasureIn Then
                    Return anthroItem
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property CurrentParticipantStatus() As cParticipantStatus
        Get
            Dim tPartStatus As cParticipantStatus = Nothing
            ' Statuses are taken only from the application chosen by CurrentApplication. With no
            ' such application the result is Nothing.
            Dim currentApp As cApplication = Me.CurrentApplication
            Dim tList As New ClientList(Of cParticipantStatus)

            If currentApp IsNot Nothing Then
                If currentApp.cParticipantStatusList.Count > 0 Then
                    For Each PS As cParticipantStatus In currentApp.cParticipantStatusList
                        ' Statuses recorded on a later calendar date than today are excluded, so a
                        ' future-dated status does not become current until its day.
                        If PS.RecordedDt.Date <= Date.Now.Date Then
                            tList.Add(PS)
                        End If
                    Next
                End If
                ' Of the remaining statuses, the latest RecordedDt wins and then the latest
                ' InsertDt. An empty filtered list gives Nothing.
                tPartStatus = tList.OrderByDescending(Function(status) status.RecordedDt) _
                                     .ThenByDescending(Function(status) status.InsertDt) _
                                     .Select(Function(status) status).FirstOrDefault
            End If

            Return tPartStatus

        End Get
    End Property

    Public ReadOnly Property MostRecentParticipantStatus() As cParticipantStatus
        Get
            Dim tPartStatus As cParticipantStatus = Nothing
            ' Same filtering and ordering as CurrentParticipantStatus, but drawn from
            ' LatestApplicationRec instead of CurrentApplication.
            Dim LastApp As cApplication = Me.LatestApplicationRec

            If LastApp IsNot Nothing Then
                Dim tList As New ClientList(Of cParticipantStatus)
                For Each PS As cParticipantStatus In LastApp.cParticipantStatusList
                    If PS.RecordedDt.Date <= Date.Now.Date Then
                        tList.Add(PS)
                    End If
                Next

                tPartStatus = tList.OrderByDescending(Function(status) status.RecordedDt) _
                                     .ThenByDescending(Function(status) status.InsertDt) _
                                     .Select(Function(status) status).FirstOrDefault
            End If

            Return tPartStatus
        End Get

    End Property

    Public ReadOnly Property CurrentApplication() As cApplication
        Get
            'to get the latest application dt record with multiple participant status
            Dim tList As New ClientList(Of cApplication)
            ' Only applications accepted by the CurrentApplications predicate are considered.
            tList.AddRange(Me.cApplicationList.FindAll(AddressOf CurrentApplications))
            ' Of the accepted applications, the latest ApplicationDt wins, then the latest
            ' InsertDt. The result is Nothing when none are accepted.
            Return tList.OrderByDescending(Function(app) app.ApplicationDt) _
                        .ThenByDescending(Function(app) app.InsertDt) _
                        .Select(Function(app) app).FirstOrDefault()
        End Get
    End Property


#End Region

End Class
