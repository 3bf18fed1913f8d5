' Converts a family-member dataset between the client entity and the service entity. Going to the
' service, it stamps a session ID and translates the current and deleted member lists through the
' supplied translator service. Coming back, it wraps the service's messages and both translated
' lists in ClientList objects. The session ID comes from the constructor or property, or from
' LoginService when none was set.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects


Namespace EntityTranslators


    Public Class LightBenefitFamilyDatasetTranslator
        Inherits TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cLightBenefitFamilyDatasetEntity, TALMEBEX.Services.ClinicServices.BusinessObjects.LightBenefitFamilyDatasetEntity)

        ''' <summary>
        ''' Session ID sent with every outgoing dataset; while it is empty, GetSessionID asks
        ''' LoginService instead.
        ''' </summary>
        Private _sessionId As System.Guid

        Public Sub New()
        End Sub

        Public Sub New(ByVal sessionId As Guid)
            _sessionId = sessionId
        End Sub

        Public Overridable Property SessionID() As System.Guid
            Get
                Return Me._sessionId
            End Get
            Set(ByVal value As System.Guid)
                Me._sessionId = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored ID unless it is empty. The looked-up ID is not stored, so each call
        ''' with an empty field creates a new LoginService.
        ''' </summary>
        Private Function GetSessionID() As System.Guid
            Dim tSessionId As Guid = System.Guid.Empty
            If (Me._sessionId.Equals(New Guid()) OrElse Me._sessionId.Equals(System.Guid.Empty)) Then
                Dim loginservice As ILoginService = New LoginController.Services.LoginService()
                tSessionId = loginservice.GetSessionID()
            Else
                tSessionId = _sessionId
            End If

            Return tSessionId
        End Function

        Protected Overrides Function BusinessToService(ByVal service As Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As [Interface].BusinessEntities.cLightBenefitFamilyDatasetEntity) As TALMEBEX.Services.ClinicServices.BusinessObjects.LightBenefitFamilyDatasetEntity

            ' create the service object
            Dim serviceValue As LightBenefitFamilyDatasetEntity = New LightBenefitFamilyDatasetEntity()

            ' set session id
            serviceValue.SessionID = GetSessionID()
            ' Both client lists are read with ToArray, so neither may be Nothing. Only the session
            ' ID and these lists are sent to the service.
            serviceValue.LightFamilyMemberList = service.Translate(Of LightFamilyMember())(value.cLightFamilyMemberList.ToArray())
            serviceValue.LightFamilyMemberDeletedList = service.Translate(Of LightFamilyMember())(value.cLightFamilyMemberDeletedList.ToArray())

            Return serviceValue

        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.LightBenefitFamilyDatasetEntity) As [Interface].BusinessEntities.cLightBenefitFamilyDatasetEntity

            ' create the business object
            Dim businessObject As cLightBenefitFamilyDatasetEntity = New cLightBenefitFamilyDatasetEntity()
            ' Service messages only flow from service to client; BusinessToService does not send
            ' them back.
            businessObject.cServiceMessages = New Infrastructure.Interface.BusinessEntities.ClientList(Of String)(value.ServiceMessages)
            Dim cLightFamilyMemberList As cLightFamilyMember() = service.Translate(Of cLightFamilyMember())(value.LightFamilyMemberList)
            businessObject.cLightFamilyMemberList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cLightFamilyMember)(cLightFamilyMemberList)
            Dim cLightFamilyMemberDeletedList As cLightFamilyMember() = service.Translate(Of cLightFamilyMember())(value.LightFamilyMemberDeletedList)
            businessObject.cLightFamilyMemberDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cLightFamilyMember)(cLightFamilyMemberDeletedList)
            Return businessObject

        End Function

    End Class

End Namespace
