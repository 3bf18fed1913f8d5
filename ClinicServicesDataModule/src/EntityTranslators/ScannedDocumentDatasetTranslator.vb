' Converts a scanned-document dataset between its client and service forms by translating its
' active and deleted document lists through the translator service. Going to the service, the
' dataset is tagged with a session ID: the one set on this translator, or LoginService's current
' session ID when none was set. Coming back, service messages are copied into a client list
' alongside the two translated document lists.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators
	Public Class ScannedDocumentDatasetTranslator
		Inherits EntityMapperTranslator(Of cScannedDocumentDatasetEntity, ScannedDocumentDatasetEntity)

#Region "Private Instance Variables"

        ''' <summary>
        ''' Session ID attached to outgoing datasets; Guid.Empty triggers a LoginService lookup.
        ''' </summary>
        Private _sessionId As Guid

#End Region

#Region "Constructors"

		Public Sub New()
		End Sub

		''' <summary>
		''' Supplying the session ID avoids a LoginService call per translation.
		''' </summary>
		Public Sub New(ByVal sessionId As Guid)
			_sessionId = sessionId
		End Sub

#End Region

#Region "Public Instance Properties"

        Public Overridable Property SessionID() As Guid
            Get
                Return _sessionId
            End Get
            Set(ByVal value As Guid)
                _sessionId = value
            End Set
        End Property

#End Region

#Region "Private Instance Functions"

        ''' <summary>
        ''' Uses the stored session ID unless it is empty, in which case the login service supplies
        ''' it on every call.
        ''' </summary>
        Private Function GetSessionID() As Guid
            Dim result As Guid = Guid.Empty

            If _sessionId.Equals(Nothing) OrElse _
                _sessionId.Equals(Guid.Empty) Then
                result = DirectCast(New LoginService, ILoginService).GetSessionID()
            Else
                result = _sessionId
            End If

            Return result
        End Function

#End Region

#Region "Overriden Instance Methods"

		''' <summary>
		''' Only the session ID and the two document lists are set on the service object; both
		''' client lists must be non-Nothing for ToArray.
		''' </summary>
		Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cScannedDocumentDatasetEntity) As ScannedDocumentDatasetEntity
            Return New ScannedDocumentDatasetEntity() With {
				.SessionID = GetSessionID(), _
				.ScannedDocumentList = service.Translate(Of ScannedDocument())(value.cScannedDocumentList.ToArray()), _
				.ScannedDocumentDeletedList = service.Translate(Of ScannedDocument())(value.cScannedDocumentDeletedList.ToArray())}
		End Function

        ''' <summary>
        ''' Wraps the service messages and both translated arrays in new ClientList instances.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As ScannedDocumentDatasetEntity) As cScannedDocumentDatasetEntity
            Dim result As New cScannedDocumentDatasetEntity With {
                        .cServiceMessages = New ClientList(Of String)(value.ServiceMessages)}
            ' Translate the scanned document list
            Dim contactList() As cScannedDocument = service.Translate(Of cScannedDocument())(value.ScannedDocumentList)

            ' Set the scanned document list on the dataset object to the translated list
            result.cScannedDocumentList = New ClientList(Of cScannedDocument)(contactList)

            ' Translate the deleted scanned document list
            Dim deletedContactList() As cScannedDocument = service.Translate(Of cScannedDocument())(value.ScannedDocumentDeletedList)

            ' Set the deleted scanned document list on the dataset object to the translated list
            result.cScannedDocumentDeletedList = New ClientList(Of cScannedDocument)(deletedContactList)

            ' Return the translated object
            Return result
        End Function

#End Region

    End Class
End Namespace
