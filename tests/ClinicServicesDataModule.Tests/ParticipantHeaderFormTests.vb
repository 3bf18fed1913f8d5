Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Shell

''' <summary>
''' The participant header navigator form, built through the WorkItem as the Shell builds it, and its rules.
''' </summary>
Public Class ParticipantHeaderFormTests

    ''' <summary>
    ''' Set in the constructor; xUnit builds a new instance for each test, so every test starts from
    ''' a freshly loaded family 1001.
    ''' </summary>
    Private _service As IClinicServicesDataModuleService
    Private _rootWorkItem As WorkItem

    Public Sub New()
        _rootWorkItem = Program.CreateRootWorkItem()
        _service = _rootWorkItem.Services.Get(Of IClinicServicesDataModuleService)(True)
        _service.GetBenefitFamily(1001)
    End Sub

    Private Function Participant(ffMemberId As Integer) As cParticipant
        ' This list includes deceased and overaged members, so a test can reach members the
        ' navigator hides.
        Return _service.BenefitFamily.CurrentParticipantsIncludingDeceasedAndOveraged.First(Function(p) p.FamilyMember.FFMemberID = ffMemberId)
    End Function

    Private Function OpenForm() As BaseClass_ParticipantHeader_Navigator_Form
        ' Show and DoEvents let the load handlers fill the navigator and the labels before
        ' anything is asserted.
        Dim form As BaseClass_ParticipantHeader_Navigator_Form = _rootWorkItem.Items.AddNew(Of BaseClass_ParticipantHeader_Navigator_Form)()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Shown(form As Form, name As String) As Control
        ' Searches nested controls; indexing the result throws if the name is missing.
        Return form.Controls.Find(name, True)(0)
    End Function

    Private Shared Function NavigatorNames(form As Form) As String
        Dim combo = DirectCast(Shown(form, "cboNavigator"), ComboBox)
        ' Uses the combo's displayed text joined with "|", so the names and their order are
        ' compared in one string. An empty combo gives "".
        Return String.Join("|", combo.Items.Cast(Of Object)().Select(Function(item) combo.GetItemText(item)))
    End Function

    ''' <summary>
    ''' A seed date as the server stand-in moves it to today.
    ''' </summary>
    Private Shared Function Seed(value As Date) As Date
        ' Shifts the date by the days from 2025-01-15 to today. For example, if today is
        ' 2025-01-25, 12/8/1997 becomes 12/18/1997.
        Return value.AddDays((Date.Today - New Date(2025, 1, 15)).TotalDays)
    End Function

    <Fact>
    Public Sub HeaderShowsTheCurrentParticipantAndTheNavigatorSetsTheServicesCurrentParticipant()
        Dim sofia As cParticipant = Participant(100102)
        ' Two infant interviews for member 100102, 40 and 10 days ago, with the codes "EXCL" and
        ' "PART".
        For Each interview In {New With {.Days = 40, .Cd = "EXCL"}, New With {.Days = 10, .Cd = "PART"}}
            Dim infantInterview As New cInterviewInfant(True, sofia.ID)
            infantInterview.RecordedDt = New DateTimeOffset(Date.Today.AddDays(-interview.Days))
            infantInterview.BFActionCd = interview.Cd
            sofia.cInterviewInfantList.Add(infantInterview)
        Next

        Using form = OpenForm()
            ' The navigator lists the participants by name, not in member number order (100101,
            ' 100103, 100102).
            Assert.Equal("Ana Garcia|Diego Garcia|Sofia Garcia", NavigatorNames(form))
            Assert.Equal("Ana Garcia", Shown(form, "cboNavigator").Text)
            ' Opening the form selects the first participant and writes it to the service as its
            ' current participant.
            Assert.Same(Participant(100101), _service.CurrentParticipant)
            Assert.Equal("Breastfeeding (Female)", Shown(form, "lblCategoryData").Text)
            Assert.Equal(Seed(#12/8/1997#).ToString("MM/dd/yyyy"), Shown(form, "lblDOBData").Text)
            Assert.Equal("(27 y)", Shown(form, "lblAgeData").Text)
            Assert.Equal("Active", Shown(form, "lblWICStatusData").Text)
            ' The certification end shows only the month and the year.
            Assert.Equal(Seed(#9/7/2025#).ToString("MM/yyyy"), Shown(form, "lblCertEndData").Text)
            Assert.Equal({True, True, False, False}, {"lblFMInd", "lblInterpreterInd", "lblHighRiskInd", "lblBloodWorkInd"}.Select(Function(name) Shown(form, name).Visible))
            Assert.False(Shown(form, "lblBFDescriptionData").Visible)

            form.NavigatorControl.btnNext.PerformClick()
            Assert.Same(Participant(100103), _service.CurrentParticipant)
            Assert.Equal("Child (Male)", Shown(form, "lblCategoryData").Text)
            Assert.True(Shown(form, "lblBloodWorkInd").Visible)

            ' Choosing in the combo has the same effect as the buttons: it sets the service's
            ' current participant.
            DirectCast(Shown(form, "cboNavigator"), ComboBox).SelectedIndex = 2
            Assert.Same(sofia, _service.CurrentParticipant)
            Assert.Equal("Infant (Female)", Shown(form, "lblCategoryData").Text)
            Assert.Equal("Partially Breastfeeding", Shown(form, "lblBFDescriptionData").Text)
            ' Newest first, each line the date followed by the description of its code, joined
            ' with NewLine.
            Assert.Equal(Date.Today.AddDays(-10).ToString("MM/dd/yyyy") & " Partially Breastfeeding" & Environment.NewLine &
                         Date.Today.AddDays(-40).ToString("MM/dd/yyyy") & " Exclusively Breastfeeding", form.Last4BFDecriptions)

            form.NavigatorControl.btnPrevious.PerformClick()
            Assert.Same(Participant(100103), _service.CurrentParticipant)
            Assert.Equal("Diego Garcia", Shown(form, "cboNavigator").Text)
        End Using
    End Sub

    <Theory>
    <InlineData(False, 100102, "Ana Garcia|Sofia Garcia", "Sofia Garcia")>
    <InlineData(False, 100103, "Ana Garcia|Sofia Garcia", "Ana Garcia")>
    <InlineData(True, 100103, "Ana Garcia|Diego Garcia|Sofia Garcia", "Diego Garcia")>
    Public Sub ShowingOverAgeAndDeceasedChoosesTheListAndTheFormOpensOnTheServicesCurrentParticipantInIt(showOverAgeAndDeceased As Boolean, currentFFMemberId As Integer, names As String, opensOn As String)
        ' "D" hides member 100103 unless over-age and deceased members are shown. When the current
        ' participant is hidden, the form opens on the first one listed and writes that
        ' participant back to the service.
        Participant(100103).FamilyMember.HideReasonCd = "D"
        _service.ShowingOverAgeAndDeceased = showOverAgeAndDeceased
        _service.CurrentParticipant = Participant(currentFFMemberId)

        Using form = OpenForm()
            Assert.Equal(names, NavigatorNames(form))
            Assert.Equal(opensOn, form.CurrentParticipant.FullNameFirstNameFirst)
            Assert.Same(form.CurrentParticipant, _service.CurrentParticipant)
        End Using
    End Sub

    <Fact>
    Public Sub WithNoParticipantToShowTheNavigatorIsEmptyAndAddIsTurnedOff()
        For Each member As cFamilyMember In _service.BenefitFamily.cFamilyMemberList
            ' "NOFM" on every member leaves no participant to show.
            member.HideReasonCd = "NOFM"
        Next
        Dim form As BaseClass_ParticipantHeader_Navigator_Form = _rootWorkItem.Items.AddNew(Of BaseClass_ParticipantHeader_Navigator_Form)()
        ' Add is enabled before Show, so the assertions prove that showing the form turns it off.
        form.NavigatorControl.NavigatorAddIsEnabled = True

        Using form
            form.Show()
            Application.DoEvents()
            Assert.Equal("", NavigatorNames(form))
            Assert.False(form.NavigatorControl.NavigatorAddIsEnabled)
            Assert.Null(_service.CurrentParticipant)
        End Using
    End Sub

    <Theory>
    <InlineData(-1, "Red")>
    <InlineData(0, "Black")>
    Public Sub BreastPumpIndicatorTurnsRedOnlyOnceItsDueBackDateHasPassed(dueInDays As Integer, color As String)
        Dim ana As cParticipant = Participant(100101)
        ' Due yesterday (-1) gives Red, due today (0) gives Black: the colour changes only once
        ' the due date has passed.
        Dim issued As New cSerializedInventoryItemHistory() With {.ID = Guid.NewGuid(), .DueDt = New DateTimeOffset(Date.Today.AddDays(dueInDays))}
        ana.cSerializedInventoryItemHistoryList.Add(issued)
        ' The pump is tied to the history record by SIIHIssued_ID.
        ana.cPregnancyList(0).cBreastPumpList.Add(New cBreastPump() With {.SIIHIssued_ID = issued.ID})

        Using form = OpenForm()
            Assert.True(Shown(form, "lblBreastPumpInd").Visible)
            Assert.Equal(color, Shown(form, "lblBreastPumpInd").ForeColor.Name)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateParticipantHeaderShowsAnEditOfTheCurrentParticipant()
        Using form = OpenForm()
            Assert.True(Shown(form, "lblInterpreterInd").Visible)
            ' The header does not refresh on its own. UpdateParticipantHeader reads the current
            ' participant again.
            _service.CurrentParticipant.IsInterpreterNeeded = False

            form.UpdateParticipantHeader()
            Assert.False(Shown(form, "lblInterpreterInd").Visible)
        End Using
    End Sub

End Class
