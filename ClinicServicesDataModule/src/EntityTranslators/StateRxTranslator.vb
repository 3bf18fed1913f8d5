' Converts a StateRx record and its child SRxContents lists between the client entity cStateRx and
' the service object StateRx. Going out, the id is copied, the insert user and time are stamped
' only when the record is new, and both child lists are sent as arrays through the translator
' service. Coming back, the id and audit fields are recorded in OriginalValues and the insert time
' is converted to local time. The translated child arrays are then wrapped in new ClientLists,
' with live and deleted contents kept apart.
Option Strict On

Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators

    Public Class StateRxTranslator
        Inherits EntityMapperTranslator(Of cStateRx, StateRx)

        ''' <summary>
        ''' Map from user id to display name. It comes from the constructor or is loaded from
        ''' LoginService.GetUserNames on the first GetUserName call, then reused.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

#Region " Public Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Supplies the user id and name map directly, so no LoginService is created for them
        ''' during translation.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            Me.New()
            _stfpId = stfpId
            _users = users
        End Sub

#End Region

#Region " Public Properties "

        Private _stfpId As Guid
        Public Overridable Property StfpID As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Falls back to a new LoginService when StfpID is Guid.Empty; the answer is not stored, so
        ''' the call is repeated for every new record.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim idResult As Guid = Guid.Empty

            If Me._stfpId.Equals(Nothing) Or Me._stfpId.Equals(Guid.Empty) Then
                Dim loginService As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService
                idResult = loginService.GetStfpID
            Else
                idResult = Me._stfpId
            End If

            Return idResult
        End Function

        ''' <summary>
        ''' Yields an empty string for an unknown id or when no map is available.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim result As String = String.Empty

            If _users Is Nothing Then
                Dim loginservice As ILoginService = New LoginService
                _users = loginservice.GetUserNames
            End If

            If Not _users Is Nothing AndAlso _users.ContainsKey(id) Then
                result = _users.Item(id)
            End If

            Return result
        End Function

#End Region

#Region " Translator "

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cStateRx) As StateRx
            Dim result As New StateRx
            result.isNew = value.IsNew
            result.isChanged = value.isChanged

            '  GUID
            result.ID = value.ID
            '  InsertStfpID
            If value.IsNew Then
                ' Existing records keep their loaded inserter, so saving an edit does not reassign
                ' who created them.
                result.InsertStfpID = GetStfpID()
            Else
                result.InsertStfpID = value.InsertStfpID
            End If
            '  InsertDt
            If value.IsNew Then
                ' Stamped in UTC, the same form in which ServiceToBusiness expects InsertDt.
                result.InsertDt = DateTime.UtcNow
            Else
                result.InsertDt = value.InsertDt
            End If

            ' The child elements are cSRxContents and SRxContents, the same pair
            ' SRxContentsTranslator maps. The client lists become arrays before the translator
            ' service converts them.
            result.SRxContentsList = service.Translate(Of SRxContents())(value.cSRxContentsList.ToArray)
            ' Deleted contents are translated separately, so they stay distinct from the live
            ' list.
            result.SRxContentsDeletedList = service.Translate(Of SRxContents())(value.cSRxContentsDeletedList.ToArray)

            Return result
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As StateRx) As cStateRx
            Dim result As New cStateRx
            ' Cleared so OriginalValues contains only the values loaded by this call.
            result.OriginalValues.Clear()
            '  GUID
            result.ID = value.ID
            result.OriginalValues.Add("ID", value.ID)
            '  InsertStfpID
            result.InsertStfpID = value.InsertStfpID
            result.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            '  InsertDt
            result.InsertDt = value.InsertDt
            result.OriginalValues.Add("InsertDt", value.InsertDt)

            ' Local view of the stored UTC insert time, for display.
            result.LocalInsertDt = value.InsertDt.ToLocalTime

            Dim translatedContentsList As cSRxContents() = service.Translate(Of cSRxContents())(value.SRxContentsList)
            ' Each call builds a fresh ClientList from the translated array.
            result.cSRxContentsList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cSRxContents)(translatedContentsList)

            Dim translatedContentsDeletedList As cSRxContents() = service.Translate(Of cSRxContents())(value.SRxContentsDeletedList)
            ' The deleted contents get their own new ClientList, separate from the live contents.
            result.cSRxContentsDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cSRxContents)(translatedContentsDeletedList)

            Return result
        End Function

#End Region

    End Class

End Namespace
