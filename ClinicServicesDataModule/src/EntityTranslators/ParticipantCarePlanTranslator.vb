' Translates participant care plan records both ways between the cParticipantCarePlan entity and
' the ParticipantCarePlan service object, through overrides of EntityMapperTranslator.
' BusinessToService copies the plan text, goals and flags, fills insert and modify audit stamps
' from the isNew and isChanged flags with the staff id from GetStfpID, and picks which recorded
' time to send. ServiceToBusiness copies each field, stores the service values in OriginalValues,
' converts times to local for display, and keeps the unconverted recorded time in
' RecordedDtAsSaved. That saved value is what lets BusinessToService tell whether the user edited
' RecordedDt.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators

Namespace EntityTranslators

Public Class ParticipantCarePlanTranslator
    Inherits EntityMapperTranslator(Of cParticipantCarePlan, ParticipantCarePlan)
#Region " Private Fields "

    ''' <summary>
    ''' Staff id used for audit stamps; Guid.Empty makes GetStfpID fall back to the login service.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Cache of staff names keyed by id; Nothing until supplied by the constructor or loaded by the
    ''' first GetUserName call.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the ParticipantCarePlanTranslator class, configured for service -> business conversion
    ''' </summary>
    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the ParticipantCarePlanTranslator class, configured for business -> service conversion
    ''' </summary>
    Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
        ' A Guid.Empty id or a Nothing map here behaves the same as the parameterless constructor
        ' for that field.
        _stfpId = stfpId
        _users = users
    End Sub

#End Region

#Region " Public Properties "

    Public Overridable Property StfpID As Guid
        Get
            Return _stfpId
        End Get
        Set(value As Guid)
            _stfpId = value
        End Set
    End Property

#End Region

#Region " Private Methods "

    Private Function GetStfpID() As Guid
        Dim currentStfpId As Guid = Guid.Empty

        ' Guid's Nothing is Guid.Empty, so this is one test written twice. The looked-up id is not
        ' written back, so every call repeats the service request.
        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            currentStfpId = CType(New LoginController.Services.LoginService(), LoginController.Interface.Services.ILoginService).GetStfpID()
        Else
            currentStfpId = _stfpId

        End If

        Return currentStfpId
    End Function

    Private Function GetUserName(id As Guid) As String
        Dim userName As String = String.Empty

        ' The map is fetched only once per translator; a Nothing result leaves it empty, so the
        ' next lookup retries.
        If _users Is Nothing Then
            Dim logonService As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService()
            _users = logonService.GetUserNames()
        End If

        ' A missing id yields an empty string, so ModifiedUserName is blank rather than failing.
        If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
            userName = _users(id)
        End If

        Return userName

    End Function

#End Region

#Region "Protected Overrides"
    ''' <summary>
    ''' Converts the specified business entity object to the corresponding service layer business object
    ''' </summary>
    ''' <param name="service">Provides reference to data provider methods</param>
    ''' <param name="value">The value to be converted</param>
    ''' <returns>The converted object</returns>
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cParticipantCarePlan) As ParticipantCarePlan
        Dim carePlan As New ParticipantCarePlan()

        carePlan.isNew = value.isNew
        carePlan.isChanged = value.isChanged

        carePlan.ID = value.ID
        carePlan.Part_ID = value.Part_ID
        carePlan.SSystemSupplied = value.SSystemSupplied
        carePlan.SUserSupplied = value.SUserSupplied
        carePlan.OSystemSupplied = value.OSystemSupplied
        carePlan.OUserSupplied = value.OUserSupplied
        carePlan.ASystemSupplied = value.ASystemSupplied
        carePlan.AUserSupplied = value.AUserSupplied
        carePlan.PUserSupplied = value.PUserSupplied
        carePlan.Goal1 = value.Goal1
        carePlan.Goal2 = value.Goal2
        carePlan.Goal3 = value.Goal3

        ' Only new records get a fresh creator and creation time; for existing ones the service
        ' values are sent back unchanged.
        If value.isNew Then
            carePlan.InsertStfpID = GetStfpID()
        Else
            carePlan.InsertStfpID = value.InsertStfpID
        End If

        If value.isNew Then
            carePlan.InsertDt = Date.UtcNow
        Else
            carePlan.InsertDt = value.InsertDt
        End If

        ' New or changed records get the current staff id and UtcNow as modifier. Example: an
        ' existing plan with isChanged True keeps InsertStfpID and InsertDt but gets new
        ' ModifyStfpID and ModifyDt; with both flags False all four stamps pass through.
        If value.isChanged Or value.isNew Then
            carePlan.ModifyStfpID = GetStfpID()
        Else
            carePlan.ModifyStfpID = value.ModifyStfpID
        End If

        If value.isChanged Or value.isNew Then
            carePlan.ModifyDt = Date.UtcNow
        Else
            carePlan.ModifyDt = value.ModifyDt
        End If

        carePlan.CounselingPoint = value.CounselingPoint
        carePlan.Pamphlet = value.Pamphlet
        carePlan.Referral = value.Referral

        ' RecordedDtAsSaved holds the service value from ServiceToBusiness and RecordedDt its
        ' local conversion. If converting the saved value again still equals RecordedDt, the time
        ' was not edited and the saved value is sent back as it was; otherwise the edited
        ' RecordedDt is sent.
        Dim datetimeOffset As DateTimeOffset = value.RecordedDtAsSaved.ToLocalTime()
        If datetimeOffset.Equals(value.RecordedDt) Then
            carePlan.RecordedDt = value.RecordedDtAsSaved
        Else
            carePlan.RecordedDt = value.RecordedDt
        End If
        carePlan.CEUserSupplied = value.CEUserSupplied
        Return CType(carePlan, ParticipantCarePlan)
    End Function

    ''' <summary>
    ''' Converts the specified service layer business object to the corresponding business entity object
    ''' </summary>
    ''' <param name="service">Provides reference to data provider methods</param>
    ''' <param name="value">The value to be converted</param>
    ''' <returns>The converted object</returns>
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As ParticipantCarePlan) As cParticipantCarePlan
        Dim carePlan As New cParticipantCarePlan()

        'Remove all items from the original values.
        carePlan.OriginalValues.Clear()

        carePlan.ID = value.ID
        ' Each persisted field is added to OriginalValues under its property name with the value
        ' as read from the service; derived display fields are left out.
        carePlan.OriginalValues.Add("ID", value.ID)

        carePlan.Part_ID = value.Part_ID
        carePlan.OriginalValues.Add("Part_ID", value.Part_ID)

        carePlan.SSystemSupplied = value.SSystemSupplied
        carePlan.OriginalValues.Add("SSystemSupplied", value.SSystemSupplied)

        carePlan.SUserSupplied = value.SUserSupplied
        carePlan.OriginalValues.Add("SUserSupplied", value.SUserSupplied)

        carePlan.OSystemSupplied = value.OSystemSupplied
        carePlan.OriginalValues.Add("OSystemSupplied", value.OSystemSupplied)

        carePlan.OUserSupplied = value.OUserSupplied
        carePlan.OriginalValues.Add("OUserSupplied", value.OUserSupplied)

        carePlan.ASystemSupplied = value.ASystemSupplied
        carePlan.OriginalValues.Add("ASystemSupplied", value.ASystemSupplied)

        carePlan.AUserSupplied = value.AUserSupplied
        carePlan.OriginalValues.Add("AUserSupplied", value.AUserSupplied)

        carePlan.PUserSupplied = value.PUserSupplied
        carePlan.OriginalValues.Add("PUserSupplied", value.PUserSupplied)

        carePlan.Goal1 = value.Goal1
        carePlan.OriginalValues.Add("Goal1", value.Goal1)

        carePlan.Goal2 = value.Goal2
        carePlan.OriginalValues.Add("Goal2", value.Goal2)

        carePlan.Goal3 = value.Goal3
        carePlan.OriginalValues.Add("Goal3", value.Goal3)

        carePlan.InsertStfpID = value.InsertStfpID
        carePlan.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

        carePlan.InsertDt = value.InsertDt
        carePlan.OriginalValues.Add("InsertDt", value.InsertDt)
        carePlan.LocalInsertDt = value.InsertDt.ToLocalTime()

        carePlan.ModifyStfpID = value.ModifyStfpID
        carePlan.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
        ' Name comes from the cached map; an unknown modifier id gives an empty string.
        carePlan.ModifiedUserName = GetUserName(value.ModifyStfpID)

        carePlan.ModifyDt = value.ModifyDt
        carePlan.OriginalValues.Add("ModifyDt", value.ModifyDt)
        ' ModifiedDate uses ModifyDt unconverted and LocalModifiedDate uses its local conversion,
        ' so the two dates can differ near midnight when the local offset is not zero.
        carePlan.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
        carePlan.LocalModifiedDt = value.ModifyDt.ToLocalTime()
        carePlan.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

        carePlan.CounselingPoint = value.CounselingPoint
        carePlan.OriginalValues.Add("CounselingPoint", value.CounselingPoint)

        carePlan.Pamphlet = value.Pamphlet
        carePlan.OriginalValues.Add("Pamphlet", value.Pamphlet)

        carePlan.Referral = value.Referral
        carePlan.OriginalValues.Add("Referral", value.Referral)

        ' RecordedDt is the local value for display. RecordedDtAsSaved keeps the service value for
        ' the check in BusinessToService. RecordedDtDate is the date part of the local value,
        ' not of the service one.
        carePlan.RecordedDt = value.RecordedDt.ToLocalTime
        carePlan.RecordedDtAsSaved = value.RecordedDt
        carePlan.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
        ' Unlike the other entries, this stores the local RecordedDt, not the service value.
        carePlan.OriginalValues.Add("RecordedDt", carePlan.RecordedDt)

        carePlan.CEUserSupplied = value.CEUserSupplied
        carePlan.OriginalValues.Add("CEUserSupplied", value.CEUserSupplied)

        Return carePlan
    End Function

#End Region

End Class

End Namespace
