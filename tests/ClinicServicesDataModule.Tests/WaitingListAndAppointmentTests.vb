Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Shell

''' <summary>
''' Waiting list updates, BFPC assignments and appointments reach the server and a reload shows them.
''' </summary>
Public Class WaitingListAndAppointmentTests

    ''' <summary>
    ''' Family ids sent as BFam_ID for families 1001 and 1002.
    ''' </summary>
    Private Shared ReadOnly Family1001 As New Guid("bf000000-0000-0000-0000-000000001001")
    Private Shared ReadOnly Family1002 As New Guid("bf000000-0000-0000-0000-000000001002")

    ''' <summary>
    ''' Each call starts a new root WorkItem, so a test's service shares no screen state with other
    ''' tests.
    ''' </summary>
    Private Shared Function Service() As IClinicServicesDataModuleService
        Dim rootWorkItem As WorkItem = Program.CreateRootWorkItem()
        Return rootWorkItem.Services.Get(Of IClinicServicesDataModuleService)(True)
    End Function

    Private Shared Function Participant(ByVal service As IClinicServicesDataModuleService, ByVal ffMemberId As Integer) As cParticipant
        ' First throws when the member is not among the current participants.
        Return service.BenefitFamily.CurrentParticipants.First(Function(p) p.FamilyMember.FFMemberID = ffMemberId)
    End Function

    <Fact>
    Public Sub WaitingListUpdatePutsParticipantsOnTheListAndTakesThemOff()
        Dim clinicServices = Service()
        clinicServices.GetBenefitFamily(1001)
        Dim ana = Participant(clinicServices, 100101)
        Dim diego = Participant(clinicServices, 100103)
        ' Both adds travel to the server in one call, and the reload that follows reads back what
        ' was stored.
        clinicServices.WaitingListUpdate(New List(Of cWaitingListUpdateParticipant) From {
            New cWaitingListUpdateParticipant With {.Part_ID = ana.ID, .Action = "Add"},
            New cWaitingListUpdateParticipant With {.Part_ID = diego.ID, .Action = "Add"}})

        clinicServices.GetBenefitFamily(1001)
        Assert.Single(Participant(clinicServices, 100101).cParticipantWaitlistList)
        ' Ana, added first, gets expected priority 1, and Sofia, who was not sent, stays off the
        ' list.
        Assert.Equal(1, Participant(clinicServices, 100101).cParticipantWaitlistList(0).ExpectedPriorityNr)
        Assert.Single(Participant(clinicServices, 100103).cParticipantWaitlistList)
        Assert.Empty(Participant(clinicServices, 100102).cParticipantWaitlistList)

        ' Cancel removes Ana only, and Diego's entry stays.
        clinicServices.WaitingListUpdate(New List(Of cWaitingListUpdateParticipant) From {
            New cWaitingListUpdateParticipant With {.Part_ID = ana.ID, .Action = "Cancel"}})
        clinicServices.GetBenefitFamily(1001)
        Assert.Empty(Participant(clinicServices, 100101).cParticipantWaitlistList)
        Assert.Single(Participant(clinicServices, 100103).cParticipantWaitlistList)
    End Sub

    <Fact>
    Public Sub BFPCAssignmentAssignsAndUnassignsFamilies()
        Dim clinicServices = Service()
        Dim bfpc As New Guid("11111111-0000-0000-0000-000000000002")
        clinicServices.BFPCAssignment(New List(Of cBFPCAssignment) From {
            New cBFPCAssignment With {.BFam_ID = Family1001, .BFPC_ID = bfpc},
            New cBFPCAssignment With {.BFam_ID = Family1002, .BFPC_ID = bfpc}})

        clinicServices.GetBenefitFamily(1001)
        Assert.Equal(bfpc, clinicServices.BenefitFamily.BFPC_ID)
        clinicServices.GetBenefitFamily(1002)
        Assert.Equal(bfpc, clinicServices.BenefitFamily.BFPC_ID)

        ' A Nothing BFPC_ID unassigns family 1002.
        clinicServices.BFPCAssignment(New List(Of cBFPCAssignment) From {New cBFPCAssignment With {.BFam_ID = Family1002, .BFPC_ID = Nothing}})
        clinicServices.GetBenefitFamily(1002)
        Assert.Null(clinicServices.BenefitFamily.BFPC_ID)
    End Sub

    <Fact>
    Public Sub TodaysAppointmentBecomesSeenOnlyForItsFamily()
        Dim clinicServices = Service()
        clinicServices.GetBenefitFamily(1001)
        Assert.Equal(2, clinicServices.Appointments.Count)
        ' Codes are trimmed before comparing, so any padding does not matter; today's appointment
        ' starts at "1".
        Assert.Equal("1", clinicServices.Appointments.First(Function(a) a.StartTime.Date = Date.Today).AppointmentStatusCd.Trim())

        ' Family 1001 is updated with a staff id and family 1002 with none.
        clinicServices.UpdateAppointmentForTodayToSeen(Family1001, New Guid("11111111-0000-0000-0000-000000000001"))
        clinicServices.UpdateAppointmentForTodayToSeen(Family1002, Nothing)

        clinicServices.GetBenefitFamily(1001)
        Dim today = clinicServices.Appointments.First(Function(a) a.StartTime.Date = Date.Today)
        ' Both the appointment and each of its participants now read "2", while family 1002's only
        ' appointment stays at "0".
        Assert.Equal("2", today.AppointmentStatusCd.Trim())
        Assert.All(today.cAppointmentParticipantList, Sub(p) Assert.Equal("2", p.AppointmentStatusCd.Trim()))
        clinicServices.GetBenefitFamily(1002)
        Assert.Equal("0", clinicServices.Appointments.Single().AppointmentStatusCd.Trim())
    End Sub

    ''' <summary>
    ''' The current appointment history is the latest appointment before today; one from today on is left out.
    ''' </summary>
    <Fact>
    Public Sub TheCurrentAppointmentHistoryIsTheLatestOneBeforeToday()
        Dim clinicServices = Service()
        clinicServices.GetBenefitFamily(1001)
        Dim history = clinicServices.BenefitFamily.cAppointmentHistoryReadOnlyList
        ' The fixture holds history both before today and from today on, so the choice below is a
        ' real one.
        Assert.Contains(history, Function(h) h.StartTime < Date.Today)
        Assert.Contains(history, Function(h) h.StartTime >= Date.Today)

        Dim current As cAppointmentHistoryReadOnly = clinicServices.BenefitFamily.CurrentAppointmentHistory

        Assert.NotNull(current)
        ' The one picked lies before today and is the "CERT" appointment.
        Assert.True(current.StartTime < Date.Today)
        Assert.Equal("CERT", current.AppointmentParticipantAppointmentTypeCd.Trim())
    End Sub

End Class
