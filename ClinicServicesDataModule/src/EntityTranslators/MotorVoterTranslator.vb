Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators


Namespace EntityTranslators

''' <summary>
''' Maps voter-registration answers between the client entity and the service object. It stamps
''' creator and modifier and keeps original values.
''' </summary>
Public Class MotorVoterTranslator
    Inherits EntityMapperTranslator(Of cMotorVoter, MotorVoter)

#Region " Private Fields "

    Private _stfpId As Guid
    Private _users As Dictionary(Of Guid, String)

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the MotorVoterTranslator class, configured for service -> business conversion
    ''' </summary>
    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the MotorVoterTranslator class, configured for business -> service conversion
    ''' </summary>
    Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
        ' An empty staff id or a Nothing user map makes lookups fall back to the login service.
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

        ' Nothing for a Guid is Guid.Empty, so either test means no id was given. The login
        ' service is queried on each such call.
        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            currentStfpId = CType(New LoginController.Services.LoginService(), LoginController.Interface.Services.ILoginService).GetStfpID()
        Else
            currentStfpId = _stfpId

        End If

        Return currentStfpId
    End Function

    Private Function GetUserName(id As Guid) As String
        Dim userName As String = String.Empty

        ' Names are loaded once and reused. A Nothing result is retried on the next call, and a
        ' missing id gives an empty string.
        If _users Is Nothing Then
            Dim logonService As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService()
            _users = logonService.GetUserNames()
        End If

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
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cMotorVoter) As MotorVoter
        Dim voter As New MotorVoter()

        voter.isNew = value.isNew
        voter.isChanged = value.isChanged

        voter.ID = value.ID
        voter.BFam_ID = value.BFam_ID
        voter.RegisteredIn = value.RegisteredIn
        voter.FormCompletedIn = value.FormCompletedIn

        ' Creation stamps are set only for new records, so an existing record's creator is never
        ' overwritten.
        If value.isNew Then
            voter.InsertStfpID = GetStfpID()
        Else
            voter.InsertStfpID = value.InsertStfpID
        End If

        If value.isNew Then
            voter.InsertDt = Date.UtcNow
        Else
            voter.InsertDt = value.InsertDt
        End If

        ' Modify stamps are refreshed for new or changed records. Unchanged records keep their
        ' stored values.
        If value.isChanged Or value.isNew Then
            voter.ModifyStfpID = GetStfpID()
        Else
            voter.ModifyStfpID = value.ModifyStfpID
        End If

        If value.isChanged Or value.isNew Then
            voter.ModifyDt = Date.UtcNow
        Else
            voter.ModifyDt = value.ModifyDt
        End If

        ' If the displayed local RecordedDt still equals the saved value in local time, the saved
        ' value is returned as it came. Otherwise the entered value is sent.
        Dim datetimeOffset As DateTimeOffset = value.RecordedDtAsSaved.ToLocalTime()
        If datetimeOffset.Equals(value.RecordedDt) Then
            voter.RecordedDt = value.RecordedDtAsSaved
        Else
            voter.RecordedDt = value.RecordedDt

        End If

        Return CType(voter, MotorVoter)
    End Function

    ''' <summary>
    ''' Converts the specified service layer business object to the corresponding business entity object
    ''' </summary>
    ''' <param name="service">Provides reference to data provider methods</param>
    ''' <param name="value">The value to be converted</param>
    ''' <returns>The converted object</returns>
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As MotorVoter) As cMotorVoter
        Dim motorVoter As New cMotorVoter()

        'Remove all items from the original values.
        motorVoter.OriginalValues.Clear()

        motorVoter.ID = value.ID
        motorVoter.OriginalValues.Add("ID", value.ID)

        motorVoter.BFam_ID = value.BFam_ID
        motorVoter.OriginalValues.Add("BFam_ID", value.BFam_ID)

        motorVoter.RegisteredIn = value.RegisteredIn
        motorVoter.OriginalValues.Add("RegisteredIn", value.RegisteredIn)

        motorVoter.FormCompletedIn = value.FormCompletedIn
        motorVoter.OriginalValues.Add("FormCompletedIn", value.FormCompletedIn)

        motorVoter.InsertStfpID = value.InsertStfpID
        motorVoter.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

        motorVoter.InsertDt = value.InsertDt
        motorVoter.OriginalValues.Add("InsertDt", value.InsertDt)
        motorVoter.LocalInsertDt = value.InsertDt.ToLocalTime

        motorVoter.ModifyStfpID = value.ModifyStfpID
        motorVoter.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
        motorVoter.ModifiedUserName = GetUserName(value.ModifyStfpID)

        motorVoter.ModifyDt = value.ModifyDt
        motorVoter.OriginalValues.Add("ModifyDt", value.ModifyDt)
        ' This is the UTC date, while LocalModifiedDate is the local date. The two can differ by a
        ' day near midnight.
        motorVoter.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
        motorVoter.LocalModifiedDt = value.ModifyDt.ToLocalTime()
        motorVoter.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

        ' RecordedDt is shown in local time, and RecordedDtAsSaved keeps the service value for
        ' BusinessToService. RecordedDtDate is the date part of the local value.
        motorVoter.RecordedDt = value.RecordedDt.ToLocalTime
        motorVoter.RecordedDtAsSaved = value.RecordedDt
        motorVoter.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
        ' Stored in local time to match the displayed RecordedDt when edits are compared.
        motorVoter.OriginalValues.Add("RecordedDt", motorVoter.RecordedDt)

        Return motorVoter
    End Function

#End Region

End Class

End Namespace
