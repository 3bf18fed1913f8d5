Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators

Namespace EntityTranslators

''' <summary>
''' Maps counselling point records between the client entity and the service object. Only creation
''' stamps are carried; this record has no modify stamps.
''' </summary>
Public Class ParticipantCounselingPointTranslator
    Inherits EntityMapperTranslator(Of cParticipantCounselingPoint, ParticipantCounselingPoint)
#Region " Private Fields "

    Private _stfpId As Guid
    Private _users As Dictionary(Of Guid, String)

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the ParticipantCounselingPointTranslator class, configured for service -> business conversion
    ''' </summary>
    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the ParticipantCounselingPointTranslator class, configured for business -> service conversion
    ''' </summary>
    Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
        ' An empty staff id or a Nothing user map here makes the lookups below fall back to the
        ' login service.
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

        ' For a Guid, Nothing equals Guid.Empty, so both tests mean no id was supplied. The login
        ' service is then asked on every call, and the answer is not cached.
        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            currentStfpId = CType(New LoginController.Services.LoginService(), LoginController.Interface.Services.ILoginService).GetStfpID()
        Else
            currentStfpId = _stfpId

        End If

        Return currentStfpId
    End Function

    Private Function GetUserName(id As Guid) As String
        Dim userName As String = String.Empty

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
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cParticipantCounselingPoint) As ParticipantCounselingPoint
        Dim countyLocation As New ParticipantCounselingPoint()

        countyLocation.isNew = value.isNew
        countyLocation.isChanged = value.isChanged

        countyLocation.ID = value.ID
        countyLocation.CNE_ID = value.CNE_ID
        countyLocation.NECP_ID = value.NECP_ID

        ' Only new records get the current staff id. Existing ones keep their stored creator, so
        ' an edit never reassigns it.
        If value.isNew Then
            countyLocation.InsertStfpID = GetStfpID()
        Else
            countyLocation.InsertStfpID = value.InsertStfpID
        End If

        If value.isNew Then
            ' Stamped in UTC. Readers convert with ToLocalTime, so 14:00 UTC shows as 09:00 on a
            ' machine at UTC-5.
            countyLocation.InsertDt = Date.UtcNow
        Else
            countyLocation.InsertDt = value.InsertDt
        End If
        Return CType(countyLocation, ParticipantCounselingPoint)
    End Function

    ''' <summary>
    ''' Converts the specified service layer business object to the corresponding business entity object
    ''' </summary>
    ''' <param name="service">Provides reference to data provider methods</param>
    ''' <param name="value">The value to be converted</param>
    ''' <returns>The converted object</returns>
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As ParticipantCounselingPoint) As cParticipantCounselingPoint
        Dim counselingPoint As New cParticipantCounselingPoint()

        'Remove all items from the original values.
        counselingPoint.OriginalValues.Clear()

        counselingPoint.ID = value.ID
        counselingPoint.OriginalValues.Add("ID", value.ID)

        counselingPoint.CNE_ID = value.CNE_ID
        counselingPoint.OriginalValues.Add("CNE_ID", value.CNE_ID)


        counselingPoint.NECP_ID = value.NECP_ID
        counselingPoint.OriginalValues.Add("NECP_ID", value.NECP_ID)

        counselingPoint.InsertStfpID = value.InsertStfpID
        counselingPoint.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

        counselingPoint.InsertDt = value.InsertDt
        counselingPoint.OriginalValues.Add("InsertDt", value.InsertDt)
        counselingPoint.LocalInsertDt = value.InsertDt.ToLocalTime()

        Return counselingPoint
    End Function

#End Region

End Class

End Namespace
