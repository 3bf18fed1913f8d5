' Converts a single SRxContents record between the client entity cSRxContents and the service
' object SRxContents, in both directions. Going out, the identity and link fields are copied, and
' the isNew flag decides the audit fields: a new record gets the current user and the current
' time, while an existing one keeps the values it was loaded with. Coming back, each field is
' copied and also recorded in OriginalValues under its property name, and the UTC insert time is
' converted for local display.
Option Strict On

Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators

    Public Class SRxContentsTranslator
        Inherits EntityMapperTranslator(Of cSRxContents, SRxContents)

        ''' <summary>
        ''' Map from user id to display name. It is either passed to the constructor or filled from
        ''' LoginService.GetUserNames the first time GetUserName runs, and then kept.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

#Region " Public Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Lets the caller supply the current user id and the name map up front, so translation
        ''' does not have to create a LoginService for them.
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
        ''' Uses StfpID when it is not Guid.Empty, otherwise asks a new LoginService. That answer is
        ''' not stored, so every new record translated with an empty StfpID makes the lookup again.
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
        ''' An id that is not in the map, or a map that is still Nothing after the service call,
        ''' yields an empty string.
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

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cSRxContents) As SRxContents
            Dim result As New SRxContents
            result.isNew = value.IsNew
            result.isChanged = value.isChanged

            '  ID
            result.ID = value.ID
            '  SRx_ID
            result.SRx_ID = value.SRx_ID
            '  SFI_ID
            result.SFI_ID = value.SFI_ID
            '  FISeqNr
            result.FISeqNr = value.FISeqNr
            '  InsertStfpID
            If value.IsNew Then
                ' Only new records are stamped with the current user; saving an edited record
                ' leaves its recorded inserter unchanged.
                result.InsertStfpID = GetStfpID()
            Else
                result.InsertStfpID = value.InsertStfpID
            End If
            '  InsertDt
            If value.IsNew Then
                ' Stored as UTC; ServiceToBusiness converts it back for LocalInsertDt, so 14:00
                ' UTC shows as 09:00 on a machine at UTC-5.
                result.InsertDt = DateTime.UtcNow
            Else
                result.InsertDt = value.InsertDt
            End If

            Return result
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As SRxContents) As cSRxContents
            Dim result As New cSRxContents
            ' Emptied first so OriginalValues holds only the values loaded by this call.
            result.OriginalValues.Clear()
            '  ID
            result.ID = value.ID
            result.OriginalValues.Add("ID", value.ID)
            '  SRx_ID
            result.SRx_ID = value.SRx_ID
            result.OriginalValues.Add("SRx_ID", value.SRx_ID)
            '  SFI_ID
            result.SFI_ID = value.SFI_ID
            result.OriginalValues.Add("SFI_ID", value.SFI_ID)
            '  FISeqNr
            result.FISeqNr = value.FISeqNr
            result.OriginalValues.Add("FISeqNr", value.FISeqNr)
            '  InsertStfpID
            result.InsertStfpID = value.InsertStfpID
            result.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            '  InsertDt
            result.InsertDt = value.InsertDt
            result.OriginalValues.Add("InsertDt", value.InsertDt)

            result.LocalInsertDt = value.InsertDt.ToLocalTime

            Return result
        End Function

#End Region

    End Class

End Namespace
