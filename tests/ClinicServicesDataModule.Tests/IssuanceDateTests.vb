Imports System.IO
Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Shell
Imports TALMEBEX.SystemParameterController.Services

''' <summary>
''' Issuance dates on a calendar cycle and on the family's floating-day cycle.
''' </summary>
Public Class IssuanceDateTests

    ''' <summary>
    ''' A world whose system parameters are the shipped ones with one line's value changed.
    ''' </summary>
    Friend Shared Function CreateRootWorkItemWith(ByVal parameterName As String, ByVal characterValue As String) As WorkItem
        ' Works on a temporary copy, so the shipped parameter file itself is never rewritten.
        Dim copy As String = Path.GetTempFileName()
        ' Matching the name plus a tab keeps a longer parameter name that begins with the same
        ' text from being replaced. The new line is name, value and four empty tab-separated
        ' columns.
        File.WriteAllLines(copy, File.ReadAllLines(SystemParameterService.DataFilePath).Select(
            Function(line) If(line.StartsWith(parameterName & ControlChars.Tab), parameterName & ControlChars.Tab & characterValue & ControlChars.Tab & ControlChars.Tab & ControlChars.Tab & ControlChars.Tab, line)))
        SystemParameterService.DataFilePath = copy
        Try
            Return Program.CreateRootWorkItem()
        Finally
            ' Reset in Finally, so the shared path goes back to Nothing even when creating the
            ' work item throws.
            SystemParameterService.DataFilePath = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gives every issuance of the loaded family the first use date given, so its floating day is that date's day.
    ''' </summary>
    Private Shared Sub SetFirstUseDates(ByVal service As IClinicServicesDataModuleService, ByVal firstUse As Date)
        For Each participant In service.BenefitFamily.CurrentParticipants
            ' Both the food instrument list and the EBT issuance list get the same date, so the
            ' floating day is the same whichever list it is read from.
            participant.cFIList.ForEach(Sub(fi) fi.FirstUseDt = New DateTimeOffset(firstUse))
            participant.cParticipantEBTIssuanceList.ForEach(Sub(issuance) issuance.FirstUseDt = New DateTimeOffset(firstUse))
        Next
    End Sub

    <Fact>
    Public Sub CalendarCycleRunsThroughThePackageMonth()
        Dim service = Program.CreateRootWorkItem().Services.Get(Of IClinicServicesDataModuleService)(True)
        service.GetBenefitFamily(1001)
        Dim firstUse, lastUse As Date

        ' On the calendar cycle, 2/10/2024 gives the whole of February, which ends on the 29th in
        ' this leap year.
        service.DetermineIssuanceDates(#2/10/2024#, firstUse, lastUse)

        Assert.Equal(#2/1/2024#, firstUse)
        Assert.Equal(#2/29/2024#, lastUse)
    End Sub

    ''' <summary>
    ''' With a first use of 1/15, package 3/20 falls after the 15th and gets 3/15 to 4/14, while
    ''' package 3/10 falls before it and gets 2/15 to 3/14. With a first use of 1/31 the day becomes
    ''' 28, giving 1/28 to 2/27.
    ''' </summary>
    <Theory>
    <InlineData("2025-01-15", "2025-03-20", "2025-03-15", "2025-04-14")>
    <InlineData("2025-01-15", "2025-03-10", "2025-02-15", "2025-03-14")>
    <InlineData("2025-01-31", "2025-02-10", "2025-01-28", "2025-02-27")>
    Public Sub FloatingCycleStartsOnTheFamilysFloatingDay(ByVal firstUseOfAnIssuance As String, ByVal packageDate As String, ByVal expectedFirstUse As String, ByVal expectedLastUse As String)
        Dim service = CreateRootWorkItemWith("FI.FoodIssuanceCycle", "Floating").Services.Get(Of IClinicServicesDataModuleService)(True)
        service.GetBenefitFamily(1001)
        SetFirstUseDates(service, Date.Parse(firstUseOfAnIssuance))
        Dim firstUse, lastUse As Date

        service.DetermineIssuanceDates(Date.Parse(packageDate), firstUse, lastUse)

        Assert.Equal(Date.Parse(expectedFirstUse), firstUse)
        Assert.Equal(Date.Parse(expectedLastUse), lastUse)
    End Sub

    <Fact>
    Public Sub FloatingCycleOfAFamilyNeverIssuedStartsOnTodaysDayOrTheMonthsLast()
        Dim service = CreateRootWorkItemWith("FI.FoodIssuanceCycle", "Floating").Services.Get(Of IClinicServicesDataModuleService)(True)
        service.GetBenefitFamily(1001)
        ' Clearing both lists leaves the family without any first use date, so there is no
        ' floating day to take.
        For Each participant In service.BenefitFamily.CurrentParticipants
            participant.cFIList.Clear()
            participant.cParticipantEBTIssuanceList.Clear()
        Next
        Dim firstUse, lastUse As Date

        service.DetermineIssuanceDates(#2/5/2025#, firstUse, lastUse)

        ' Today's day, capped at 28 for February 2025. For example, on the 30th the cycle runs
        ' from 2/28 to 3/27.
        Assert.Equal(New Date(2025, 2, Math.Min(Date.Today.Day, 28)), firstUse)
        Assert.Equal(firstUse.AddDays(27), lastUse)
    End Sub

End Class
