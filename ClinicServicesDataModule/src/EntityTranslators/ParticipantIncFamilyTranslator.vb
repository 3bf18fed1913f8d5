' Converts a record holding a Part_ID and an IncF_ID between the client-side cParticipantIncFamily
' and the service ParticipantIncFamily, in both directions, through the EntityMapperTranslator
' overrides. Besides the ids it carries only audit fields. BusinessToService stamps the insert and
' modify values from the current staff id and the UTC clock, according to isNew and isChanged.
' ServiceToBusiness records the starting values in OriginalValues and adds local-time and display
' copies. The staff id and user names come from the constructor or, failing that, from a
' LoginService.
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports mb = TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Services.Base
Imports LoginServices = TALMEBEX.LoginController.Services
Imports loginInterface = TALMEBEX.LoginController.Interface.Services


Namespace EntityTranslators

    ''' <summary>
    ''' Translates cParticipantIncFamily objects to ParticipantIncFamily objects.
    ''' </summary>
    Public Class ParticipantIncFamilyTranslator
        Inherits EntityMapperTranslator(Of cParticipantIncFamily, mb.ParticipantIncFamily)

        ''' <summary>
        ''' Staff id used for the audit stamps; Guid.Empty makes GetStfpID ask the login service.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Staff id to user name map used for ModifiedUserName; it is loaded on first use when
        ''' Nothing.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' With both fields unset, the id and names are fetched from the login service when needed.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Supplying both values means translation needs no login-service calls for them.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

#Region "Properties"

        ''' <summary>
        ''' A non-empty value is stamped by later BusinessToService calls; Guid.Empty restores the
        ''' login-service lookup.
        ''' </summary>
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' The fallback lookup is not stored, so it repeats on every call while no id is set.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim id As Guid = Guid.Empty
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginSvc As loginInterface.ILoginService = New LoginServices.LoginService()
                id = loginSvc.GetStfpID()
            Else
                id = _stfpId
            End If
            Return id
        End Function

        ''' <summary>
        ''' An id missing from the map gives an empty string. If the service cannot supply a map,
        ''' _users stays Nothing and the next call retries.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim userName As String = String.Empty
            If _users Is Nothing Then
                Dim loginSvc As loginInterface.ILoginService = New LoginServices.LoginService()
                _users = loginSvc.GetUserNames()
            End If
            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                userName = _users(id)
            End If
            Return userName
        End Function

#End Region

#Region "Overrides"

        ''' <summary>
        ''' Maps only the ids and the audit fields; the audit values depend on the isNew and
        ''' isChanged flags.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cParticipantIncFamily) As mb.ParticipantIncFamily
            Dim participantIncFamilyBO As New mb.ParticipantIncFamily
            participantIncFamilyBO.isNew = value.isNew
            participantIncFamilyBO.isChanged = value.isChanged
            participantIncFamilyBO.ID = value.ID
            participantIncFamilyBO.Part_ID = value.Part_ID
            participantIncFamilyBO.IncF_ID = value.IncF_ID
            ' New records take the current staff id and UTC time as creator; existing ones keep
            ' the values they were loaded with.
            If value.isNew Then
                participantIncFamilyBO.InsertStfpID = GetStfpID()
            Else
                participantIncFamilyBO.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                participantIncFamilyBO.InsertDt = DateTime.UtcNow
            Else
                participantIncFamilyBO.InsertDt = value.InsertDt
            End If
            ' New or changed records are stamped as modified now by the current staff; unchanged
            ' ones keep their stored modifier and time.
            If value.isChanged Or value.isNew Then
                participantIncFamilyBO.ModifyStfpID = GetStfpID()
            Else
                participantIncFamilyBO.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                participantIncFamilyBO.ModifyDt = DateTime.UtcNow
            Else
                participantIncFamilyBO.ModifyDt = value.ModifyDt
            End If
            Return participantIncFamilyBO
        End Function

        ''' <summary>
        ''' OriginalValues is cleared first so it holds only the starting values recorded below.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As mb.ParticipantIncFamily) As cParticipantIncFamily
            Dim participantIncFamilyDO As New cParticipantIncFamily
            participantIncFamilyDO.OriginalValues.Clear()

            participantIncFamilyDO.ID = value.ID
            participantIncFamilyDO.OriginalValues.Add("ID", value.ID)
            participantIncFamilyDO.Part_ID = value.Part_ID
            participantIncFamilyDO.OriginalValues.Add("Part_ID", value.Part_ID)
            participantIncFamilyDO.IncF_ID = value.IncF_ID
            participantIncFamilyDO.OriginalValues.Add("IncF_ID", value.IncF_ID)
            participantIncFamilyDO.InsertStfpID = value.InsertStfpID
            participantIncFamilyDO.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            participantIncFamilyDO.InsertDt = value.InsertDt
            participantIncFamilyDO.OriginalValues.Add("InsertDt", value.InsertDt)
            ' The local insert copy is for display and is not recorded in OriginalValues.
            participantIncFamilyDO.LocalInsertDt = value.InsertDt.ToLocalTime()
            participantIncFamilyDO.ModifyStfpID = value.ModifyStfpID
            participantIncFamilyDO.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Empty when the modifying id is not in the user map.
            participantIncFamilyDO.ModifiedUserName = GetUserName(value.ModifyStfpID)
            participantIncFamilyDO.ModifyDt = value.ModifyDt
            participantIncFamilyDO.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' The first string shows the day of the unconverted value and the second the local
            ' day; 03:00 at +00:00 is 22:00 of the previous day at -05:00, so the two can differ.
            participantIncFamilyDO.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            participantIncFamilyDO.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            participantIncFamilyDO.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")
            Return participantIncFamilyDO
        End Function

#End Region

    End Class
End Namespace
