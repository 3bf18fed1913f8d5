Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX

Namespace Global.TALMEBEX.ClinicServicesDataModule.Interface
''' <summary>
''' Static class to contain the WorkItem state keys for the Workspace
''' </summary>
''' <remarks></remarks>
Public Class WorkItemStateKeys

    'Appointment which was being edited/created on the Scheduler calendar and needs to be displayed while navigating back to Scheduler screen.
    Public Const SchedulerAppointmentToOpen As String = "SchedulerAppointmentToOpen"

    ' Date which was being viewed on the Scheduler calendar and needs to be displayed while navigating back to Scheduler screen.
    Public Const SchedulerDateToOpen As String = "SchedulerDateToOpen"

    ' Clinic which was selected on the Scheduler calendar and needs to be displayed while navigating back to Scheduler screen.
    Public Const SchedulerClinicToOpen As String = "SchedulerClinicToOpen"

End Class



End Namespace
