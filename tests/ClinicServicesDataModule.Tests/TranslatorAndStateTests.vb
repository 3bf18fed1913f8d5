Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Shell

''' <summary>
''' The family translators handed to callers, the screen state kept in the root WorkItem
''' and the status shown through the StatusUpdate topic.
''' </summary>
Public Class TranslatorAndStateTests

    ''' <summary>
    ''' Records the status messages published to the StatusUpdate topic.
    ''' </summary>
    Public Class StatusRecorder
        ''' <summary>
        ''' Message texts in publication order.
        ''' </summary>
        Public ReadOnly Messages As New List(Of String)

        <EventSubscription("StatusUpdate")>
        Public Sub OnStatusUpdate(ByVal sender As Object, ByVal e As TALMEBEX.Infrastructure.Interface.EventArgs(Of String))
            Messages.Add(e.Data)
        End Sub
    End Class

    ''' <summary>
    ''' Each test gets a new class instance and therefore a new root WorkItem, so no state or
    ''' registered translator carries over between tests.
    ''' </summary>
    Private ReadOnly _rootWorkItem As WorkItem = Program.CreateRootWorkItem()
    ''' <summary>
    ''' Passing True makes Get throw when the service is not registered instead of returning
    ''' Nothing.
    ''' </summary>
    Private ReadOnly _service As IClinicServicesDataModuleService = _rootWorkItem.Services.Get(Of IClinicServicesDataModuleService)(True)

    <Fact>
    Public Sub CallersTranslateAFamilyWithTheRegisteredTranslatorsUntilTheyAreRemoved()
        Dim translator As IEntityTranslatorService = _rootWorkItem.Services.Get(Of IEntityTranslatorService)(True)
        ' Loading a family first fills BenefitFamilyDatasetEntity, which the translations below
        ' start from.
        _service.GetBenefitFamily(1001)

        ' The returned list is what RemoveBenefitFamilyTranslators takes back, so it has to be
        ' kept.
        Dim translators As List(Of IEntityTranslator) = _service.RegisterBenefitFamilyEntityTranslators()
        Dim serverFamily As BenefitFamilyDatasetEntity = translator.Translate(Of BenefitFamilyDatasetEntity)(_service.BenefitFamilyDatasetEntity)
        ' Translates client to server and back again, so both directions are checked.
        Dim clientFamily As cBenefitFamilyDatasetEntity = translator.Translate(Of cBenefitFamilyDatasetEntity)(serverFamily)
        _service.RemoveBenefitFamilyTranslators(translators)

        Assert.Equal(1001, serverFamily.BenefitFamilyList.Single().FFFamilyID)
        Assert.Equal({"Ana", "Diego", "Sofia"}, serverFamily.BenefitFamilyList(0).FamilyMemberList.Select(Function(m) m.FirstName).OrderBy(Function(n) n).ToArray())
        Assert.Equal(3, clientFamily.cBenefitFamilyList.Single().cFamilyMemberList.Count)
        ' With the translators removed, the same translation throws InvalidOperationException.
        Assert.Throws(Of InvalidOperationException)(Function() translator.Translate(Of BenefitFamilyDatasetEntity)(_service.BenefitFamilyDatasetEntity))
    End Sub

    ''' <summary>
    ''' Loading a family for EBT card operations removes the family translators it registered again.
    ''' </summary>
    <Fact>
    Public Sub LoadingAFamilyForEBTCardOperationsRemovesItsTranslators()
        Dim translator As IEntityTranslatorService = _rootWorkItem.Services.Get(Of IEntityTranslatorService)(True)

        ' Registering and removing the translators happens inside this call, as the throw below
        ' shows.
        Dim family As cBenefitFamilyDatasetEntity = _service.GetBenefitFamilyForEBTCardOperations(1002)

        Assert.Equal(1002, family.cBenefitFamilyList.Single().FFFamilyID)
        Assert.Throws(Of InvalidOperationException)(Function() translator.Translate(Of BenefitFamilyDatasetEntity)(family))
    End Sub

    ''' <summary>
    ''' Retrieving participants removes the family translators again, also when the server answers with a message.
    ''' </summary>
    <Fact>
    Public Sub RetrievingAMemberAlreadyInTheFamilyRemovesTheTranslators()
        Dim translator As IEntityTranslatorService = _rootWorkItem.Services.Get(Of IEntityTranslatorService)(True)
        _service.GetBenefitFamily(1001)

        ' Diego, member 100103, already belongs to family 1001, so the member count stays at 3.
        _service.RetrieveParticipants("100103", New Guid("11111111-0000-0000-0000-000000000001"))

        Assert.Equal(3, _service.BenefitFamily.cFamilyMemberList.Count)
        Assert.Throws(Of InvalidOperationException)(Function() translator.Translate(Of BenefitFamilyDatasetEntity)(_service.BenefitFamilyDatasetEntity))
    End Sub

    ''' <summary>
    ''' Gives two different values of the given type for which = 0 and which = 1, so the second
    ''' assert cannot pass on a value left over from the first: integers 1000 and 1001, False and
    ''' True, a fresh Guid, the first or second enum member, and otherwise a new default instance.
    ''' </summary>
    Private Shared Function Sample(ByVal type As Type, ByVal which As Integer) As Object
        ' Nullable types are unwrapped to their underlying type, and every other type is used as
        ' it is.
        Dim valueType As Type = If(Nullable.GetUnderlyingType(type), type)
        If valueType Is GetType(Integer) Then Return 1000 + which
        If valueType Is GetType(Boolean) Then Return which = 1
        If valueType Is GetType(Guid) Then Return Guid.NewGuid()
        ' For which = 1 this needs an enum with at least two members.
        If valueType.IsEnum Then Return [Enum].GetValues(valueType).GetValue(which)
        Return Activator.CreateInstance(valueType)
    End Function

    <Theory>
    <InlineData("SelectedSearchResultFFFamilyId", "SelectedSearchResultFFFamilyId")>
    <InlineData("CurrentFamilyClinicID", "CurrentFamilyClinicId")>
    <InlineData("CurrentAddress", "CurrentAddress")>
    <InlineData("CurrentFamilyMember", "CurrentFamilyMember")>
    <InlineData("CurrentFamilyReferral", "CurrentFamilyReferral")>
    <InlineData("CurrentParticipantIdentity", "CurrentParticipantIdentity")>
    <InlineData("CurrentIncomeFamily", "CurrentIncomeFamily")>
    <InlineData("CurrentIncomeDetermination", "CurrentIncomeDetermination")>
    <InlineData("CurrentParticipantReferral", "CurrentParticipantReferral")>
    <InlineData("CurrentParticipant", "CurrentParticipant")>
    <InlineData("ShowingOverAgeAndDeceased", "ShowOverAgeAndDeceased")>
    <InlineData("CurrentVisitSummaries", "CurrentVisitSummaries")>
    <InlineData("CurrentEligibilityCheckType", "EligibilityCheckType")>
    <InlineData("EligibilityCheckIncomeFamily", "EligibilityCheckIncomeFamily")>
    <InlineData("EligibilityCheckActionTaken", "EligibilityCheckActionTaken")>
    <InlineData("EligibilityCheckIsEligible", "EligibilityCheckIsEligible")>
    <InlineData("CurrentParticipantRx", "CurrentParticipantRx")>
    <InlineData("CurrentCarePlanParticipantPrint", "CurrentCarePlanParticipantPrint")>
    Public Sub ScreenStateIsKeptInTheRootWorkItemState(ByVal propertyName As String, ByVal stateKey As String)
        ' The state key can differ from the property name, as the clinic id and over-age rows
        ' show, so each row gives both.
        Dim screenState As Reflection.PropertyInfo = GetType(IClinicServicesDataModuleService).GetProperty(propertyName)
        Dim setThroughService As Object = Sample(screenState.PropertyType, 1)
        Dim setInState As Object = Sample(screenState.PropertyType, 0)

        ' Checks both directions: a set through the service lands in the state, and a value put
        ' into the state is read back through the service.
        screenState.SetValue(_service, setThroughService)
        Assert.Equal(setThroughService, _rootWorkItem.State(stateKey))

        _rootWorkItem.State(stateKey) = setInState
        Assert.Equal(setInState, screenState.GetValue(_service))
    End Sub

    <Fact>
    Public Sub DisplayStatusPublishesTheMessageToStatusUpdate()
        ' AddNew builds the recorder into the WorkItem, which wires its StatusUpdate subscription.
        Dim recorder As StatusRecorder = _rootWorkItem.Items.AddNew(Of StatusRecorder)()

        _service.DisplayStatus("Saving family 1001")

        Assert.Equal({"Saving family 1001"}, recorder.Messages)
    End Sub

End Class
