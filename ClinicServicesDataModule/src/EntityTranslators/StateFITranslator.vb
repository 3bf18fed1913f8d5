' Converts a StateFI record and its child SFIContents lists between the client entity cStateFI and
' the service object StateFI. Going out, the id and reporting number are copied, the audit fields
' are stamped only for new records, and both child lists are passed to the translator service as
' arrays of SFIContents. Coming back, scalar fields are copied and recorded in OriginalValues. The
' translated child arrays are then wrapped in new ClientList instances, one for live contents and
' one for deleted contents.
Option Strict On

Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators

    Public Class StateFITranslator
        Inherits EntityMapperTranslator(Of cStateFI, StateFI)

        ''' <summary>
        ''' Display names keyed by user id. The map comes from the constructor, or is fetched once
        ''' from LoginService.GetUserNames by GetUserName and kept afterwards.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

#Region " Public Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Passing the user id and name map here avoids the LoginService calls that GetStfpID and
        ''' GetUserName would otherwise make.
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
        ''' A non-empty StfpID wins; otherwise a new LoginService supplies the id, and because
        ''' nothing is cached, each new record repeats that call.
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
        ''' Missing ids, and a map that is still Nothing after the service call, both give an empty
        ''' string.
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

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cStateFI) As StateFI
            Dim result As New StateFI
            result.isNew = value.IsNew
            result.isChanged = value.isChanged

            '  GUID
            result.ID = value.ID
            '  ReportingFINr
            result.ReportingFINr = value.ReportingFINr
            '  InsertStfpID
            If value.IsNew Then
                ' Only new records get the current user; existing ones keep the inserter they were
                ' loaded with.
                result.InsertStfpID = GetStfpID()
            Else
                result.InsertStfpID = value.InsertStfpID
            End If
            '  InsertDt
            If value.IsNew Then
                ' Insert time is stamped in UTC; LocalInsertDt is derived from it on the way back.
                result.InsertDt = DateTime.UtcNow
            Else
                result.InsertDt = value.InsertDt
            End If

            ' The client lists are turned into arrays and handed to the translator service, which
            ' converts them to the service element type.
            result.SFIContentsList = service.Translate(Of SFIContents())(value.cSFIContentsList.ToArray)
            ' Deleted children travel in their own array, separate from the live contents.
            result.SFIContentsDeletedList = service.Translate(Of SFIContents())(value.cSFIContentsDeletedList.ToArray)

            Return result
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As StateFI) As cStateFI
            Dim result As New cStateFI
            ' Reset before recording, so OriginalValues reflects only this load.
            result.OriginalValues.Clear()
            '  GUID
            result.ID = value.ID
            result.OriginalValues.Add("ID", value.ID)
            '  ReportingFINr
            result.ReportingFINr = value.ReportingFINr
            result.OriginalValues.Add("ReportingFINr", value.ReportingFINr)
            '  InsertStfpID
            result.InsertStfpID = value.InsertStfpID
            result.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            '  InsertDt
            result.InsertDt = value.InsertDt
            result.OriginalValues.Add("InsertDt", value.InsertDt)

            ' Converted from the stored UTC time, so 14:00 UTC shows as 09:00 at UTC-5.
            result.LocalInsertDt = value.InsertDt.ToLocalTime

            Dim translatedContentsList As cSFIContents() = service.Translate(Of cSFIContents())(value.SFIContentsList)
            ' The translated array becomes a new ClientList, replacing whatever list the new
            ' entity held.
            result.cSFIContentsList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cSFIContents)(translatedContentsList)

            Dim translatedContentsDeletedList As cSFIContents() = service.Translate(Of cSFIContents())(value.SFIContentsDeletedList)
            ' Deleted contents are rebuilt in the same way, kept apart from the live list.
            result.cSFIContentsDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cSFIContents)(translatedContentsDeletedList)

            Return result
        End Function

#End Region

    End Class

End Namespace
