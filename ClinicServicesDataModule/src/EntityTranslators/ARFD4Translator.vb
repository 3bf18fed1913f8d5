' Converts an ARFD4 record between the client entity cARFD4 and its service object, in both
' directions. ServiceToBusiness turns the stored send date into local time and keeps the stored
' value beside it. It also records every field in OriginalValues. BusinessToService reverses this,
' sending the stored date back untouched when the local copy still matches it. Insert stamps are
' filled only for new records, using the staff id given to the constructor or, when none was set,
' the id from the login service.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators
    ''' <summary>
    ''' Maps an EBT card ARFD4 record (its status and the file it was sent in) both ways. Like the
    ''' participant race it carries only insert stamps, with no modify fields.
    ''' </summary>
    Public Class ARFD4Translator
        Inherits EntityMapperTranslator(Of cARFD4, TALMEBEX.Services.ClinicServices.BusinessObjects.ARFD4)

        ''' <summary>
        ''' Staff id written into the insert stamp of new records; while it is unset, GetStfpID asks
        ''' the login service instead.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Map from staff id to user name; while it is Nothing, GetUserName loads it once from the
        ''' login service and keeps it.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Lets a caller supply the staff id and name map up front, so GetStfpID and GetUserName
        ''' use them instead of creating a LoginService.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub

        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

        Private Function GetStfpID() As Guid
            Dim currentStfpID As Guid = Guid.Empty
            ' New Guid() and Guid.Empty are the same value, so this is a single test for an unset
            ' id; in that case a new LoginService is created on every call and its answer is not
            ' stored.
            If _stfpId.Equals(New Guid()) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginController.Services.LoginService()
                currentStfpID = loginService.GetStfpID()
            Else
                currentStfpID = _stfpId
            End If
            Return currentStfpID
        End Function

        ''' <summary>
        ''' Returns the name for an id, loading the whole map on first use; an id missing from the
        ''' map, or a map the service did not return, gives an empty string.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim name As String = String.Empty
            If _users Is Nothing Then
                Dim loginService As ILoginService = New LoginController.Services.LoginService()
                _users = loginService.GetUserNames()
            End If

            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                name = _users(id)
            End If
            Return name
        End Function

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cARFD4) As TALMEBEX.Services.ClinicServices.BusinessObjects.ARFD4
            Dim ret As New TALMEBEX.Services.ClinicServices.BusinessObjects.ARFD4()
            ret.isNew = value.isNew
            ret.isChanged = value.isChanged

            ret.ID = value.ID
            ret.EBTC_ID = value.EBTC_ID
            ret.StatusCd = value.StatusCd
            ret.SendFileNm = value.SendFileNm
            ' The saved value goes back with its original offset unless the local copy was edited.
            If value.SendDt.HasValue AndAlso value.SendDtAsSaved.HasValue Then
                ' Both dates must exist to be compared. Example: a value stored as 14:00 UTC on a
                ' machine five hours behind is shown as 09:00. If SendDt is still 09:00, the
                ' stored value goes back; if the user changed it to 10:00, the edited value goes
                ' instead.
                If value.SendDtAsSaved.Value.ToLocalTime().Equals(value.SendDt.Value) Then
                    ret.SendDt = value.SendDtAsSaved
                Else
                    ret.SendDt = value.SendDt
                End If
            Else
                ' A date newly entered, cleared or never stored has nothing to compare against, so
                ' SendDt is sent as it stands.
                ret.SendDt = value.SendDt
            End If
            ' Only a new record gets the current staff id and UTC time; an existing record keeps
            ' the insert stamps it was loaded with, so saving never changes who created it or
            ' when.
            If value.isNew Then
                ret.InsertStfpID = GetStfpID()
            Else
                ret.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                ret.InsertDt = DateTime.UtcNow
            Else
                ret.InsertDt = value.InsertDt
            End If
            Return ret
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.ARFD4) As cARFD4
            Dim ret As New cARFD4()
            ' The dictionary is emptied first so that it holds exactly the keys added below, one
            ' per field.
            ret.OriginalValues.Clear()
            ret.ID = value.ID
            ret.OriginalValues.Add("ID", value.ID)
            ret.EBTC_ID = value.EBTC_ID
            ret.OriginalValues.Add("EBTC_ID", value.EBTC_ID)
            ret.StatusCd = value.StatusCd
            ret.OriginalValues.Add("StatusCd", value.StatusCd)
            ret.SendFileNm = value.SendFileNm
            ret.OriginalValues.Add("SendFileNm", value.SendFileNm)
            ' Shown and edited in local time; the saved value is kept for the way back.
            If value.SendDt.HasValue Then
                ' SendDtDate keeps only the local calendar day, so near midnight it can differ
                ' from the day of the stored value.
                ret.SendDt = value.SendDt.Value.ToLocalTime()
                ret.SendDtAsSaved = value.SendDt
                ret.SendDtDate = value.SendDt.Value.ToLocalTime.Date
            Else
                ret.SendDt = value.SendDt
                ret.SendDtAsSaved = value.SendDt
                ' With no send date all three fields stay empty, and BusinessToService later
                ' passes SendDt through unchanged.
                ret.SendDtDate = Nothing
            End If
            ' The local value is recorded rather than the stored one, so the snapshot matches the
            ' field as the user sees and edits it.
            ret.OriginalValues.Add("SendDt", ret.SendDt)
            ret.InsertStfpID = value.InsertStfpID
            ret.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            ret.InsertDt = value.InsertDt
            ret.OriginalValues.Add("InsertDt", value.InsertDt)
            ' LocalInsertDt is for display; InsertDt keeps the stored value that BusinessToService
            ' returns for existing records.
            ret.LocalInsertDt = value.InsertDt.ToLocalTime()
            Return ret
        End Function
    End Class
End Namespace
