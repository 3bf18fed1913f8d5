Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities

''' <summary>
''' Records, in order, the data module's event topics published while a test runs.
''' </summary>
Public Class TopicRecorder

    ''' <summary>
    ''' Topic names in arrival order, one entry per publication, including the save message alert.
    ''' </summary>
    Public ReadOnly Raised As New List(Of String)
    ''' <summary>
    ''' The text of each save message alert, in the same order.
    ''' </summary>
    Public ReadOnly SaveMessages As New List(Of String)
    ''' <summary>
    ''' UpdateEBA keeps only the Guid from Data2 and adds nothing to Raised.
    ''' </summary>
    Public ReadOnly UpdatedIncomeFamilies As New List(Of Guid)

    ''' <summary>
    ''' Like every subscription here, this only receives events once the recorder is built into a
    ''' WorkItem, for example through Items.AddNew.
    ''' </summary>
    <EventSubscription("BeforeProcess")>
    Public Sub OnBeforeProcess(sender As Object, e As EventArgs)
        Raised.Add("BeforeProcess")
    End Sub

    <EventSubscription("AfterProcess")>
    Public Sub OnAfterProcess(sender As Object, e As EventArgs)
        Raised.Add("AfterProcess")
    End Sub

    <EventSubscription("BenefitFamilyDatasetEntityLoaded")>
    Public Sub OnLoaded(sender As Object, e As EventArgs)
        Raised.Add("BenefitFamilyDatasetEntityLoaded")
    End Sub

    <EventSubscription("BenefitFamilyDatasetEntityRefreshed")>
    Public Sub OnRefreshed(sender As Object, e As EventArgs)
        Raised.Add("BenefitFamilyDatasetEntityRefreshed")
    End Sub

    <EventSubscription("BenefitFamilyDatasetEntityCleared")>
    Public Sub OnCleared(sender As Object, e As EventArgs)
        Raised.Add("BenefitFamilyDatasetEntityCleared")
    End Sub

    <EventSubscription("RefreshFamily")>
    Public Sub OnRefreshFamily(sender As Object, e As EventArgs)
        Raised.Add("RefreshFamily")
    End Sub

    <EventSubscription("ClinicServicesSaveMessageAlert")>
    Public Sub OnSaveMessage(sender As Object, e As TALMEBEX.Infrastructure.Interface.EventArgs(Of String))
        Raised.Add("ClinicServicesSaveMessageAlert")
        SaveMessages.Add(e.Data)
    End Sub

    <EventSubscription("UpdateEBA")>
    Public Sub OnUpdateEBA(sender As Object, e As TALMEBEX.Infrastructure.Interface.EventArgs(Of cBenefitFamily, Guid))
        UpdatedIncomeFamilies.Add(e.Data2)
    End Sub

End Class
