' Converts certification snapshot data sets between the client entity and the service object.
' Outbound, it sends a session ID together with the current and deleted snapshot lists. The
' session ID comes from the constructor or, when it is empty, from a new LoginService. Inbound,
' the service messages and both snapshot lists are copied into ClientList collections, with each
' snapshot translated by the translator service passed in.
Option Strict On

Imports TALMEBEX.Infrastructure.Library.EntityTranslators

Namespace EntityTranslators
Public Class CertificationSnapshotDataSetTranslator
    Inherits EntityMapperTranslator(Of [Interface].BusinessEntities.cCertificationSnapshotDataSetEntity, TALMEBEX.Services.ClinicServices.BusinessObjects.CertificationSnapshotDataSetEntity)

    ''' <summary>
    ''' Stays Guid.Empty with the parameterless constructor, which makes GetSessionID fall back to
    ''' the login service.
    ''' </summary>
    Private _sessionId As Guid
    Public Sub New()

    End Sub

    Public Sub New(ByVal sessionId As Guid)
        MyBase.New()
        _sessionId = sessionId
    End Sub

    Public Overridable Property SessionID() As Guid
        Get
            Return _sessionId
        End Get
        Set(ByVal value As Guid)
            _sessionId = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the configured session ID or, when it is Guid.Empty, the one reported by a
    ''' LoginService created on each call.
    ''' </summary>
    Private Function GetSessionID() As Guid
        Dim retVal As Guid = Guid.Empty
        If _sessionId.Equals(Nothing) OrElse _sessionId.Equals(Guid.Empty) Then
            retVal = DirectCast(New LoginController.Services.LoginService, LoginController.Interface.Services.ILoginService).GetSessionID
        Else
            retVal = _sessionId
        End If
        Return retVal
    End Function

    Protected Overrides Function BusinessToService(ByVal service As Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As [Interface].BusinessEntities.cCertificationSnapshotDataSetEntity) As TALMEBEX.Services.ClinicServices.BusinessObjects.CertificationSnapshotDataSetEntity
        ' Only the session ID and the two lists are sent; both lists must be non-Nothing since
        ' ToArray is called on them.
        Return New TALMEBEX.Services.ClinicServices.BusinessObjects.CertificationSnapshotDataSetEntity With {
            .SessionID = GetSessionID(),
            .CertificationSnapshotList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.CertificationSnapshot())(value.cCertificationSnapshotList.ToArray()),
            .CertificationSnapshotDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.CertificationSnapshot())(value.cCertificationSnapshotDeletedList.ToArray())
            }

    End Function

    Protected Overrides Function ServiceToBusiness(ByVal service As Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.CertificationSnapshotDataSetEntity) As [Interface].BusinessEntities.cCertificationSnapshotDataSetEntity
        ' The session ID is not copied back to the client entity; only the messages and the lists
        ' come inbound.
        Dim retVal As New [Interface].BusinessEntities.cCertificationSnapshotDataSetEntity With {
                .cServiceMessages = New Infrastructure.Interface.BusinessEntities.ClientList(Of String)(value.ServiceMessages)
            }

        Dim CertificationSnapshotList As [Interface].BusinessEntities.cCertificationSnapshot() = Nothing
        ' The deleted list below follows the same path: translate the array, then wrap it in a
        ' ClientList.
        CertificationSnapshotList = service.Translate(Of [Interface].BusinessEntities.cCertificationSnapshot())(value.CertificationSnapshotList)

        retVal.cCertificationSnapshotList = New Infrastructure.Interface.BusinessEntities.ClientList(Of [Interface].BusinessEntities.cCertificationSnapshot)(CertificationSnapshotList)


        Dim CertificationSnapshotDeletedList As [Interface].BusinessEntities.cCertificationSnapshot() = Nothing
        CertificationSnapshotDeletedList = service.Translate(Of [Interface].BusinessEntities.cCertificationSnapshot())(value.CertificationSnapshotDeletedList)
        retVal.cCertificationSnapshotDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of [Interface].BusinessEntities.cCertificationSnapshot)(CertificationSnapshotDeletedList)
        Return retVal
    End Function

End Class
End Namespace
