' Converts nutrition-education records in both directions between the client entity and the
' clinic-services object, through the two overrides that the EntityMapperTranslator base calls.
' BusinessToService copies the key fields and fills the four audit columns according to the isNew
' and isChanged flags, taking the acting staff id from GetStfpID. ServiceToBusiness copies every
' field back and records each raw value in OriginalValues under its property name. It then adds
' display values: local times, formatted dates and the modifier's name from GetUserName. The staff
' id and name map live on the instance, so one translator reuses whatever it has loaded.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators

Public Class FCPNutritionEducationTranslator
    Inherits EntityMapperTranslator(Of cFCPNutritionEducation, TALMEBEX.Services.ClinicServices.BusinessObjects.FCPNutritionEducation)

#Region "Instance Variables"
    Private _stfpId As System.Guid
    ''' <summary>
    ''' Maps a staff id to a display name. When it is Nothing, GetUserName fills it from the login
    ''' service on first use.
    ''' </summary>
    Private _users As System.Collections.Generic.Dictionary(Of Guid, String)

#End Region
#Region "Constructors"
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Lets a caller supply the acting staff id and a preloaded name map, so neither has to come
    ''' from the login service.
    ''' </summary>
    Public Sub New(ByVal stfpId As System.Guid, ByVal users As Generic.Dictionary(Of Guid, String))
        Me._stfpId = stfpId
        Me._users = users
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' If property is not set as public then simply assign private property to public property
    ''' </summary>
    Public Overridable Property StfpID() As System.Guid
        Get
            Return Me._stfpId
        End Get
        Set(ByVal value As System.Guid)
            Me._stfpId = value
        End Set
    End Property

    Private Function GetStfpID() As Guid
        Dim value As Guid = Guid.Empty
        ' A Guid of Nothing is Guid.Empty, so only an empty id leads to the lookup. The result is
        ' returned but not stored, so every stamp asks the service again.
        If Me._stfpId.Equals(Nothing) OrElse Me._stfpId.Equals(Guid.Empty) Then
            Dim loginService As ILoginService = New LoginController.Services.LoginService()
            value = loginService.GetStfpID
        Else
            value = Me._stfpId
        End If
        Return value
    End Function

    Private Function GetUserName(id As Guid) As String
        Dim user As String = String.Empty
        ' Loads at most once per instance while the service returns a dictionary. If the service
        ' returns Nothing, the next call tries again.
        If Me._users Is Nothing Then
            Dim loginService As ILoginService = New LoginController.Services.LoginService()
            Me._users = loginService.GetUserNames
        End If
        ' An id absent from the map, such as Guid.Empty, yields an empty string rather than an
        ' error.
        If Me._users IsNot Nothing AndAlso Me._users.ContainsKey(id) Then
            user = Me._users(id)
        End If
        Return user
    End Function
#End Region

#Region "Protected Methods"
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cFCPNutritionEducation) As TALMEBEX.Services.ClinicServices.BusinessObjects.FCPNutritionEducation
        Dim rtnValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.FCPNutritionEducation()
        With value
            rtnValue.isNew = .isNew
            rtnValue.isChanged = .isChanged

            rtnValue.ID = .ID
            rtnValue.FCP_ID = .FCP_ID
            rtnValue.Part_ID = .Part_ID
            rtnValue.ParticipantTypeCd = .ParticipantTypeCd

            'audit columns
            If .isNew Then
                ' New rows are stamped now. Existing rows keep the value that was read, so saving
                ' again does not move the creation time.
                rtnValue.InsertDt = DateTime.UtcNow
            Else
                rtnValue.InsertDt = .InsertDt
            End If
            If .isNew Then
                rtnValue.InsertStfpID = Me.GetStfpID()
            Else
                rtnValue.InsertStfpID = .InsertStfpID
            End If

            ' With isNew False and isChanged True, InsertDt and InsertStfpID are kept while
            ' ModifyStfpID and ModifyDt are restamped. With both flags False, all four columns
            ' pass through unchanged.
            If .isChanged Or .isNew Then
                rtnValue.ModifyStfpID = Me.GetStfpID()
            Else
                rtnValue.ModifyStfpID = .ModifyStfpID
            End If

            If .isChanged Or .isNew Then
                rtnValue.ModifyDt = DateTime.UtcNow
            Else
                rtnValue.ModifyDt = .ModifyDt
            End If
        End With

        Return rtnValue

    End Function

    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.FCPNutritionEducation) As cFCPNutritionEducation
        Dim rtnValue As New cFCPNutritionEducation()
        With rtnValue
            ' Cleared first so that it holds exactly the values read in this call, keyed by
            ' property name.
            .OriginalValues.Clear()

            rtnValue.ID = value.ID
            .OriginalValues.Add("ID", value.ID)
            rtnValue.FCP_ID = value.FCP_ID
            .OriginalValues.Add("FCP_ID", value.FCP_ID)
            rtnValue.Part_ID = value.Part_ID
            .OriginalValues.Add("Part_ID", value.Part_ID)
            rtnValue.ParticipantTypeCd = value.ParticipantTypeCd
            .OriginalValues.Add("ParticipantTypeCd", value.ParticipantTypeCd)

            'audit columns
            .InsertDt = value.InsertDt
            .OriginalValues.Add("InsertDt", value.InsertDt)
            ' ToLocalTime treats an Unspecified Kind as UTC, matching the UtcNow stamps written
            ' outbound.
            .LocalInsertDt = value.InsertDt.ToLocalTime
            .InsertStfpID = value.InsertStfpID
            .OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            .ModifyStfpID = value.ModifyStfpID
            .OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            .ModifiedUserName = Me.GetUserName(value.ModifyStfpID)
            .ModifyDt = value.ModifyDt
            .OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' This formats the stored UTC value, whereas LocalModifiedDate formats local time, so
            ' near midnight the two strings can show different days. The "/" prints the current
            ' culture's date separator.
            .ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            .LocalModifiedDt = value.ModifyDt.ToLocalTime
            .LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
        End With

        Return rtnValue
    End Function

#End Region


End Class

End Namespace
