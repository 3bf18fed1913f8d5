' Converts a manual FI data set, made of four lists of product containers and FI entries, current
' and deleted, between the client entity and the service entity. Each direction hands the lists to
' the translator service, which converts them with the translators it holds for ProductContainer
' and FI arrays. Outgoing sets are tagged with a session ID taken from the instance or, when
' unset, from the login service. Incoming arrays are wrapped in ClientList collections.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators

Public Class ManualFIDataSetTranslator
    Inherits EntityMapperTranslator(Of cManualFIDataSetEntity, ManualFIDataSetEntity)

#Region "Constructors"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Supplying a session ID lets GetSessionID skip the login service.
    ''' </summary>
    Public Sub New(ByVal sessionId As Guid)
        _sessionId = sessionId
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Session ID tagged onto outgoing data sets; Guid.Empty means unset.
    ''' </summary>
    Private _sessionId As Guid
    Public Overridable Property SessionID() As Guid
        Get
            Return _sessionId
        End Get
        Set(ByVal value As Guid)
            _sessionId = value
        End Set
    End Property

    'If the sessionId is not specified use the current user's sessionId
    Private Function GetSessionID() As Guid
        Dim retID As Guid = Guid.Empty
        ' An unset ID falls back to the current user's session from a new LoginService, and since
        ' the result is not stored back, each call asks again.
        If _sessionId.Equals(Nothing) OrElse _sessionId.Equals(Guid.Empty) Then

            Dim svc As ILoginService = New LoginService
            retID = svc.GetSessionID()
        Else
            retID = _sessionId
        End If
        Return retID
    End Function
#End Region

#Region "Translator"
    Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cManualFIDataSetEntity) As ManualFIDataSetEntity
        Dim retEntity As New ManualFIDataSetEntity

        ' Set before the lists, so every outgoing data set carries a session even when all its
        ' lists are empty.
        retEntity.SessionID = GetSessionID()

        ' Deleted items stay in lists separate from current ones, and the four lists map one to
        ' one in both directions.
        retEntity.ProductContainerList = service.Translate(Of ProductContainer())(value.cProductContainerList.ToArray)
        retEntity.ProductContainerDeletedList = service.Translate(Of ProductContainer())(value.cProductContainerDeletedList.ToArray)
        retEntity.FIList = service.Translate(Of FI())(value.cFIList.ToArray)
        retEntity.FIDeletedList = service.Translate(Of FI())(value.cFIDeletedList.ToArray)
        Return retEntity
    End Function

    Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As ManualFIDataSetEntity) As cManualFIDataSetEntity
        Dim retEntity As New cManualFIDataSetEntity

        'create the ClientLists by first converting to array then loading to
        ' the appropriate collection property in our data entoty
        Dim retArray() As cProductContainer = service.Translate(Of cProductContainer())(value.ProductContainerList)
        ' Each ClientList is built from its translated array; the session ID is not copied back
        ' into the client entity.
        retEntity.cProductContainerList = New ClientList(Of cProductContainer)(retArray)

        Dim retDeletedArray() As cProductContainer = service.Translate(Of cProductContainer())(value.ProductContainerDeletedList)
        retEntity.cProductContainerDeletedList = New ClientList(Of cProductContainer)(retDeletedArray)

        Dim retFIArray() As cFI = service.Translate(Of cFI())(value.FIList)
        retEntity.cFIList = New ClientList(Of cFI)(retFIArray)

        Dim retFIDeletedArray() As cFI = service.Translate(Of cFI())(value.FIDeletedList)
        retEntity.cFIDeletedList = New ClientList(Of cFI)(retFIDeletedArray)
        Return retEntity
    End Function
#End Region

End Class
End Namespace
