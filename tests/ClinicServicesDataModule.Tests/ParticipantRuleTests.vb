Imports Microsoft.Practices.CompositeUI
Imports Newtonsoft.Json.Linq
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Shell

''' <summary>
''' Premature determination on a birth anthro, the member eligibility check and the
''' participant demographics for the health information exchange.
''' </summary>
Public Class ParticipantRuleTests

    ''' <summary>
    ''' Runs for each test instance; no family is loaded until a test calls GetBenefitFamily.
    ''' </summary>
    Private ReadOnly _service As IClinicServicesDataModuleService = Program.CreateRootWorkItem().Services.Get(Of IClinicServicesDataModuleService)(True)

    Private Function Member(ByVal ffMemberId As Integer) As cParticipant
        ' Only current participants are searched, so First throws for a hidden member.
        Return _service.BenefitFamily.CurrentParticipants.First(Function(p) p.FamilyMember.FFMemberID = ffMemberId)
    End Function

    ''' <summary>
    ''' Family 1001 with Ana's pregnancy record corrected to a last menstrual period 36 weeks before Sofia's delivery.
    ''' </summary>
    Private Function SofiaWithPregnancyOf36Weeks() As cParticipant
        _service.GetBenefitFamily(1001)
        Dim pregnancy As cPregnancy = Member(100101).cPregnancyList(0)
        ' 252 days is 36 weeks × 7, counted back from the actual delivery date.
        pregnancy.LastMenstrualPeriod = New DateTimeOffset(pregnancy.ActualDeliveryDtDate.Value.AddDays(-252))
        Return Member(100102)
    End Function

#Region " Premature determination "

    <Fact>
    Public Sub DeterminePrematureRecalculatesTheBirthAnthroFromThePregnancyWhenTheBirthDateChanges()
        Dim sofia As cParticipant = SofiaWithPregnancyOf36Weeks()
        ' Both the participant's and the member's birth dates move, so the change is noticed and
        ' the gestation is recalculated from the pregnancy record, giving 36 weeks.
        sofia.BirthDt = sofia.BirthDt.Value.AddDays(-1)
        sofia.FamilyMember.BirthDtDate = sofia.BirthDt.Value.Date

        _service.DeterminePremature(sofia)

        Dim birthAnthro As cAnthro = sofia.BirthAnthro
        Assert.Equal(36D, birthAnthro.WeeksGestationNr.Value)
        Assert.True(birthAnthro.PrematureIn)
        Assert.True(birthAnthro.PrematureIn142a)
        Assert.False(birthAnthro.PrematureIn142b)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub UnchangedBirthDatesKeepTheStoredGestation(ByVal withAnthro As Boolean)
        Dim sofia As cParticipant = SofiaWithPregnancyOf36Weeks()
        Dim birthAnthro As cAnthro = sofia.BirthAnthro

        ' With no birth date changed, the stored 39.3 weeks stays, whether the anthro is passed in
        ' or taken from the participant.
        If withAnthro Then
            _service.DeterminePremature(sofia, birthAnthro)
        Else
            _service.DeterminePremature(sofia)
        End If

        Assert.Equal(39.3D, birthAnthro.WeeksGestationNr.GetValueOrDefault())
        Assert.False(birthAnthro.PrematureIn142a)
        Assert.False(birthAnthro.PrematureIn142b)
    End Sub

    <Fact>
    Public Sub NewBirthAnthroTakesTheGestationFromTheExpectedBirthDate()
        _service.GetBenefitFamily(1001)
        Dim sofia As cParticipant = Member(100102)
        ' A birth 21 days, or 3 weeks, before the expected date gives 37 weeks, which sets
        ' PrematureIn142b only.
        sofia.ExpectedBirthDt = sofia.BirthDt.Value.AddDays(21)
        sofia.ExpectedBirthDtDate = sofia.BirthDtDate.Value.AddDays(21)
        Dim birthAnthro As New cAnthro With {.BirthMeasureIn = True, .CollectedDt = sofia.BirthDtDate.Value}

        _service.DeterminePremature(sofia, birthAnthro)

        Assert.Equal(37D, birthAnthro.WeeksGestationNr.Value)
        Assert.False(birthAnthro.PrematureIn)
        Assert.False(birthAnthro.PrematureIn142a)
        Assert.True(birthAnthro.PrematureIn142b)

        ' Once the anthro is not a birth measure, the premature flag and the gestation are cleared
        ' to Nothing.
        birthAnthro.BirthMeasureIn = False
        _service.DeterminePremature(sofia, birthAnthro)

        Assert.Null(birthAnthro.PrematureIn)
        Assert.Null(birthAnthro.WeeksGestationNr)
    End Sub

#End Region

#Region " Member eligibility check "

    <Fact>
    Public Sub CheckMemberEligibilityWritesAWaitingStatusForTheMembersParticipant()
        _service.GetBenefitFamily(1002)
        Dim mai As cParticipant = Member(100203)
        Dim applications As Integer = mai.cApplicationList.Count

        _service.CheckMemberEligibility(mai.FamilyMember)
        ' A new, empty member adds no application and does not throw, so the count rises by
        ' exactly one.
        _service.CheckMemberEligibility(New cFamilyMember())

        Assert.Equal(applications + 1, mai.cApplicationList.Count)
        ' The new application's latest status is "W".
        Assert.Equal("W", mai.cApplicationList.Last().cParticipantStatusList.Last().WICStatusCd)
    End Sub

#End Region

#Region " HIE demographics "

    <Fact>
    Public Sub DemographicsForHIEDescribeTheCurrentParticipantAndThePhysicalAddress()
        _service.GetBenefitFamily(1001)
        ' The current participant decides whose demographics are built.
        _service.CurrentParticipant = Member(100102)

        Dim demographics As JObject = JObject.Parse(_service.PrepareParticipantDemograhicsForHIE())

        Assert.Equal(100102, CInt(demographics("ParticipantID")))
        Assert.Equal("Sofia", CStr(demographics("FirstName")))
        Assert.Equal("Garcia", CStr(demographics("LastName")))
        Assert.Equal(Member(100102).BirthDtDate.Value, CDate(demographics("BirthDt")).Date)
        Assert.Equal("559", CStr(demographics("AreaCode")))
        Assert.Equal("1420 Olive Ave", CStr(demographics("Address1")))
        ' An empty Address2 comes out as "", not null.
        Assert.Equal("", CStr(demographics("Address2")))
        Assert.Equal("Fresno", CStr(demographics("City")))
        Assert.Equal("93728", CStr(demographics("Zip")))
    End Sub

    <Fact>
    Public Sub DemographicsForHIEAreEmptyWithoutAFamilyOrAPhysicalAddress()
        ' With no family loaded the result is "", not Nothing.
        Assert.Equal("", _service.PrepareParticipantDemograhicsForHIE())

        _service.GetBenefitFamily(1002)
        ' Without any family address there is no physical address, so the result is "" again.
        _service.BenefitFamily.cFamilyAddressList.Clear()

        Assert.Equal("", _service.PrepareParticipantDemograhicsForHIE())
    End Sub

#End Region

#Region " Breastfeeding peer counselor contacts "

    ''' <summary>
    ''' The current and most recent peer counselor contact of a pregnancy is the newest one of the
    ''' latest day, not the earliest contact of that day.
    ''' </summary>
    <Fact>
    Public Sub TheCurrentPeerCounselorContactIsTheNewestOfTheLatestDay()
        _service.GetBenefitFamily(1002)
        Dim linh As cParticipant = Member(100201)
        Dim pregnancy As cPregnancy = linh.CurrentPregnancy
        Dim latestDay As Date = Date.Today.AddDays(-1)
        ' Added out of order: 9:00 and 15:00 on the latest day, and 18:00 on the day before.
        For Each recorded As Date In {latestDay.AddHours(9), latestDay.AddHours(15), latestDay.AddHours(-6)}
            pregnancy.cBFPCContactList.Add(New cBFPCContact(True) With {.Preg_ID = pregnancy.ID, .RecordedDt = New DateTimeOffset(recorded), .ContactDt = New DateTimeOffset(recorded)})
        Next

        ' Both properties pick the 15:00 contact, the newest one of the latest day.
        Assert.Equal(New DateTimeOffset(latestDay.AddHours(15)), linh.CurrentBFPCContact.RecordedDt)
        Assert.Equal(New DateTimeOffset(latestDay.AddHours(15)), linh.MostRecentBFPCContact.RecordedDt)
    End Sub

#End Region

End Class
