Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

''' <summary>
''' Validation.Validate on the entities of a loaded family runs their SelfValidation rules and
''' returns the WICValidationResults those rules add.
''' </summary>
Public Class SelfValidationTests

    ''' <summary>
    ''' Casts every result to WICValidationResult, so a result of any other type would throw here
    ''' instead of being skipped.
    ''' </summary>
    Private Shared Function Results(ByVal entity As Object) As List(Of WICValidationResult)
        Return Validation.Validate(entity).Cast(Of WICValidationResult)().ToList()
    End Function

    <Fact>
    Public Sub LoadedMembersAreValidUntilARequiredNameIsLeftEmpty()
        Dim service = LoadedFamily.Load(1001)
        ' All loaded members validate cleanly first, so the single failure that follows comes from
        ' the edited name.
        Assert.All(service.BenefitFamily.cFamilyMemberList, Sub(m) Assert.True(Validation.Validate(m).IsValid))
        Dim diego As cFamilyMember = LoadedFamily.Member(service, 100103)

        ' A name of only spaces counts as empty for the required-name rule.
        diego.FirstName = "  "

        Dim failure As WICValidationResult = Assert.Single(Results(diego))
        Assert.Equal("9001", failure.MessageCode)
        ' The arguments carry the field's display label, while the key names the rule.
        Assert.Equal({"First Name"}, failure.MessageArguments)
        Assert.Equal("Name", failure.Key)
        Assert.Same(diego, failure.Target)
    End Sub

    <Fact>
    Public Sub ABirthDateAfterTodayIsRejected()
        Dim service = LoadedFamily.Load(1001)
        Dim sofia As cFamilyMember = LoadedFamily.Member(service, 100102)

        sofia.BirthDtDate = Date.Today.AddDays(1)

        ' A birth date of tomorrow yields 9024 and nothing else.
        Assert.Equal({"9024"}, Results(sofia).Select(Function(r) r.MessageCode))
    End Sub

    <Theory>
    <InlineData("participant type", "Participant Category")>
    <InlineData("participant status", "WIC Status")>
    <InlineData("income source", "Sources")>
    <InlineData("bloodwork date", "Blood Work Date")>
    Public Sub ALoadedRecordWithARequiredFieldLeftEmptyGives9001(record As String, field As String)
        Dim service = LoadedFamily.Load(1001)
        Dim diego As cParticipant = LoadedFamily.Participant(service, 100103)
        Dim entity As Object = Nothing
        ' First picks a loaded record and shows it starts without failures, so the later 9001
        ' comes only from the field emptied in the second Select Case.
        Select Case record
            Case "participant type"
                entity = diego.CurrentParticipantType
            Case "participant status"
                entity = diego.CurrentParticipantStatus
            Case "income source"
                entity = service.BenefitFamily.cIncomeFamilyList(0).cIncomeDetermList(0).cIncomeDetermDetailList(0)
            Case "bloodwork date"
                entity = diego.CurrentBloodWork
        End Select
        Assert.Empty(Results(entity))

        Select Case record
            Case "participant type"
                ' Each row empties its field in a different way (a single space, an empty string
                ' or Nothing), and each one still counts as missing.
                diego.CurrentParticipantType.ParticipantTypeCD = " "
            Case "participant status"
                diego.CurrentParticipantStatus.WICStatusCd = String.Empty
            Case "income source"
                DirectCast(entity, cIncomeDetermDetail).IncomeSourceCd = Nothing
            Case "bloodwork date"
                diego.CurrentBloodWork.CollectionDt = Nothing
        End Select

        Dim failure As WICValidationResult = Assert.Single(Results(entity))
        Assert.Equal("9001", failure.MessageCode)
        Assert.Equal({field}, failure.MessageArguments)
    End Sub

    <Theory>
    <InlineData(25.0, Nothing)>
    <InlineData(25.1, "Hemoglobin")>
    <InlineData(3.0, Nothing)>
    <InlineData(2.9, "Hemoglobin")>
    Public Sub ABloodValueOutsideTheErrorLimitsIsRejected(hemoglobin As Decimal, failingField As String)
        ' The hemoglobin error limits are 3.0 and 25.0, both inclusive: 25.0 and 3.0 pass, while
        ' 25.1 and 2.9 fail.
        Dim bloodWork As cBloodWork = LoadedFamily.Participant(LoadedFamily.Load(1002), 100201).CurrentBloodWork

        bloodWork.Hemoglobin = hemoglobin

        If failingField Is Nothing Then
            Assert.Empty(Results(bloodWork))
        Else
            Dim failure As WICValidationResult = Assert.Single(Results(bloodWork))
            Assert.Equal("9013", failure.MessageCode)
            ' The 9013 arguments are the field label, then the low and high limits as text with
            ' one decimal.
            Assert.Equal({failingField, "3.0", "25.0"}, failure.MessageArguments)
        End If
    End Sub

    <Fact>
    Public Sub AnInterviewsOverrideRunsItsRulesOnceWithTheBaseRules()
        Dim sofia As cParticipant = LoadedFamily.Participant(LoadedFamily.Load(1001), 100102)
        Dim interview As cInterviewInfant = sofia.cBreastfeedingList(0).ConvertToInterview(Of cInterviewInfant)()
        ' Gives the interview the infant's own age in weeks, against which the formula week below
        ' is checked.
        interview.AgeInWeeks = CShort(sofia.AgeInWeeks)

        ' Only the missing provider fails; that it fails just once shows the base rules are not
        ' run twice.
        Dim failure As WICValidationResult = Assert.Single(Results(interview))
        Assert.Equal("9001", failure.MessageCode)
        Assert.Equal({"Health Care Provider"}, failure.MessageArguments)

        ' A formula week one past the infant's age adds 9562, listed after the required-field
        ' 9001.
        interview.FormulaIntroducedWeekNr = CByte(sofia.AgeInWeeks + 1)

        Assert.Equal({"9001", "9562"}, Results(interview).Select(Function(r) r.MessageCode))

        ' Filling in the provider and moving the formula back to week 2 clears both failures.
        interview.HealthCareProvider = "Valley Pediatrics"
        interview.FormulaIntroducedWeekNr = 2

        Assert.Empty(Results(interview))
    End Sub

End Class
