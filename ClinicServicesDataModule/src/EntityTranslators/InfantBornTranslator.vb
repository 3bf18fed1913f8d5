' Converts an infant birth record between the client entity cInfantBorn and the service object
' BO.InfantBorn, copying the ID, pregnancy link, full name and insert stamps. Outgoing new records
' are stamped with the current staff id and the UTC time; incoming records fill OriginalValues and
' a local copy of the insert time.
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports BO = TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.LoginController

Namespace EntityTranslators
Public Class InfantBornTranslator
    Inherits EntityMapperTranslator(Of cInfantBorn, BO.InfantBorn)

    Private _stfpID As Guid
    Private _users As Dictionary(Of Guid, String)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Passing a staff id and name map avoids login-service lookups; the parameterless constructor
    ''' leaves the id empty and the map Nothing.
    ''' </summary>
    Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
        Me._stfpID = stfpId
        Me._users = users
    End Sub

    Public Overridable Property StfpID() As System.Guid
        Get
            Return Me._stfpID
        End Get
        Set(ByVal value As System.Guid)
            Me._stfpID = value
        End Set
    End Property

    Private Function GetStfpID() As Guid
        Dim value As Guid = Guid.Empty


        ' Nothing and Guid.Empty are the same Guid, so LoginService is asked only when no id was
        ' set, and again on every such call because the answer is not kept.
        If (_stfpID.Equals(Nothing) OrElse _stfpID.Equals(Guid.Empty)) Then
            '9/4/2014 TW-3045 Use the controller instead of the context object
            Dim LoginService As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService
            value = LoginService.GetStfpID
        Else
            value = _stfpID
        End If

        Return value
    End Function

    ''' <summary>
    ''' Get user name for modified date
    ''' </summary>
    Private Function GetUserName(ByVal id As Guid) As String
        Dim value As String = String.Empty
        ' The name map is loaded on first use and cached in the field for later lookups; an
        ' unknown id gives an empty string.
        If (_users Is Nothing) Then
            Dim LoginService As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService
            _users = LoginService.GetUserNames()
        End If

        If (_users IsNot Nothing) AndAlso (_users.ContainsKey(id)) Then
            value = _users.Item(id)
        End If

        Return value
    End Function

    Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, _
                                                   ByVal value As cInfantBorn) As BO.InfantBorn
        Dim dt As New BO.InfantBorn

        dt.isNew = value.isNew
        dt.isChanged = value.isChanged

        dt.ID = value.ID
        dt.Preg_ID = value.Preg_ID

        dt.InfantFullName = value.InfantFullName

        ' Only new records get fresh insert stamps; existing records send back the stamps they
        ' were loaded with. This translator sets no modify stamps.
        If value.isNew Then
            dt.InsertStfpID = GetStfpID()
        Else
            dt.InsertStfpID = value.InsertStfpID
        End If


        If value.isNew Then
            dt.InsertDt = Date.UtcNow
        Else
            dt.InsertDt = value.InsertDt
        End If

        Return dt
    End Function

    Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, _
                                                   ByVal value As BO.InfantBorn) As cInfantBorn

        Dim dt As New cInfantBorn

        ' OriginalValues is cleared and then holds each loaded value keyed by property name.
        dt.OriginalValues.Clear()
        dt.ID = value.ID
        dt.OriginalValues.Add("ID", value.ID)
        dt.Preg_ID = value.Preg_ID
        dt.OriginalValues.Add("Preg_ID", value.Preg_ID)

        dt.InfantFullName = value.InfantFullName
        dt.OriginalValues.Add("InfantFullName", value.InfantFullName)

        dt.InsertStfpID = value.InsertStfpID
        dt.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
        dt.InsertDt = value.InsertDt
        dt.OriginalValues.Add("InsertDt", value.InsertDt)

        ' InsertDt stays as received so it can go back unchanged; LocalInsertDt holds its
        ' local-time form.
        dt.LocalInsertDt = value.InsertDt.ToLocalTime

        Return dt
    End Function


End Class
End Namespace
