' Converts records of removed EU issuances between the editable business entity and the service
' business object, in both directions. Its create, first-use and last-use dates are nullable.
' Loading converts each present date to local time, keeps the stored value in an AsSaved field,
' takes a local date part, and leaves all three Nothing when the date is missing. Saving compares
' each local date with its AsSaved value to decide whether to send the stored value, the edited
' value or Nothing. New records are stamped with a UTC insert time and a staff id from GetStfpID,
' which uses a supplied id or else LoginService.
Imports System.Collections.Generic
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators
''' <summary>
'''  EUIssuanceRemoved Data Entity Translator.
''' </summary>
''' <remarks>This Data Entity Translator is responsible for EUIssuanceRemoved data conversion.</remarks>
Public Class EUIssuanceRemovedTranslator
	Inherits EntityMapperTranslator(Of cEUIssuanceRemoved, EUIssuanceRemoved)

    ''' <summary>
    ''' Staff id used for InsertStfpID on new records; it stays Guid.Empty unless the constructor or
    ''' StfpID sets it.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Optional stfp id, which if provided, will be used to populate insert by values on save, otherwise the logged-in user's stfp id will be used.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Supplying a staff id here spares GetStfpID a LoginService call for each new record.
    ''' </summary>
    Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
        _stfpId = stfpId
        _users = users
    End Sub

    Public Overridable Property StfpID As Guid
        Get
            Return _stfpId
        End Get
        Set(value As Guid)
            _stfpId = value
        End Set
    End Property

    Private Function GetStfpID() As Guid
        Dim stfpId As Guid = Guid.Empty
        ' The empty Guid means no id was supplied, so a new LoginService is asked on every call;
        ' otherwise the supplied id is returned.
        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            Dim login As ILoginService = New LoginService()
            stfpId = login.GetStfpID
        Else
            stfpId = _stfpId
        End If
        Return stfpId
    End Function

    Private _users As Dictionary(Of Guid, String)

    Private Function GetUserName(id As Guid) As String
        Dim name As String = String.Empty

        If _users Is Nothing Then
            Dim login As ILoginService = New LoginService()
            _users = login.GetUserNames
        End If

        If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
            name = _users.Item(id)
        End If

        Return name
    End Function

    ''' <summary>
    ''' Business to Service custom converion of BusinessEntity to BusinessObject
    ''' </summary>
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cEUIssuanceRemoved) As EUIssuanceRemoved
        Dim target As New EUIssuanceRemoved()

        ' These flags also drive the insert stamps below.
        target.isNew = value.isNew
        target.isChanged = value.isChanged

        target.ID = value.ID
        target.IncF_ID = value.IncF_ID
        target.SFI_ID = value.SFI_ID
        target.Part_ID = value.Part_ID
        target.PRx_ID = value.PRx_ID
        ' There are three cases. If both values are present and the stored one converted to local
        ' time equals CreateDt, the date is unedited and the stored value is sent. If only one is
        ' present, or they differ, the entity's CreateDt is sent, so a cleared date sends Nothing
        ' and a newly set date sends the local value entered. If both are Nothing, Nothing is
        ' sent. Example: a stored 14:00 UTC shown at UTC-5 as 09:00 sends 14:00; clearing it sends
        ' Nothing.
        If value.CreateDt.HasValue AndAlso value.CreateDtAsSaved.HasValue AndAlso
            value.CreateDtAsSaved.Value.ToLocalTime.Equals(value.CreateDt.Value) Then
            target.CreateDt = value.CreateDtAsSaved
        ElseIf value.CreateDt.HasValue OrElse value.CreateDtAsSaved.HasValue Then
            target.CreateDt = value.CreateDt
        Else
            target.CreateDt = value.CreateDtAsSaved
        End If
        ' This applies the same three-way choice as CreateDt to the FirstUseDt pair.
        If value.FirstUseDt.HasValue AndAlso value.FirstUseDtAsSaved.HasValue AndAlso
            value.FirstUseDtAsSaved.Value.ToLocalTime.Equals(value.FirstUseDt.Value) Then
            target.FirstUseDt = value.FirstUseDtAsSaved
        ElseIf value.FirstUseDt.HasValue OrElse value.FirstUseDtAsSaved.HasValue Then
            target.FirstUseDt = value.FirstUseDt
        Else
            target.FirstUseDt = value.FirstUseDtAsSaved
        End If
        ' This applies the same three-way choice as CreateDt to the LastUseDt pair.
        If value.LastUseDt.HasValue AndAlso value.LastUseDtAsSaved.HasValue AndAlso
            value.LastUseDtAsSaved.Value.ToLocalTime.Equals(value.LastUseDt.Value) Then
            target.LastUseDt = value.LastUseDtAsSaved
        ElseIf value.LastUseDt.HasValue OrElse value.LastUseDtAsSaved.HasValue Then
            target.LastUseDt = value.LastUseDt
        Else
            target.LastUseDt = value.LastUseDtAsSaved
        End If
        ' Only new records get insert stamps; existing records keep the loaded InsertStfpID and
        ' InsertDt.
        If value.isNew Then
            target.InsertStfpID = GetStfpID()
        Else
            target.InsertStfpID = value.InsertStfpID
        End If
        If value.isNew Then
            ' The time is taken in UTC, the form that loading converts to local time.
            target.InsertDt = DateTime.UtcNow()
        Else
            target.InsertDt = value.InsertDt
        End If

        Return target
    End Function

    ''' <summary>
    ''' Service to Business custom conversion of BusinessObject to BusinessEntity.
    ''' </summary>
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As EUIssuanceRemoved) As cEUIssuanceRemoved

        Dim target As New cEUIssuanceRemoved()

        ' OriginalValues is emptied so that it holds only this load's values, keyed by property
        ' name.
        target.OriginalValues.Clear()

        target.ID = value.ID
        target.OriginalValues.Add("ID", value.ID)
        target.IncF_ID = value.IncF_ID
        target.OriginalValues.Add("IncF_ID", value.IncF_ID)
        target.SFI_ID = value.SFI_ID
        target.OriginalValues.Add("SFI_ID", value.SFI_ID)
        target.Part_ID = value.Part_ID
        target.OriginalValues.Add("Part_ID", value.Part_ID)
        target.PRx_ID = value.PRx_ID
        target.OriginalValues.Add("PRx_ID", value.PRx_ID)
        ' A missing date stays Nothing in all three fields rather than becoming a default
        ' DateTime. When present, the date part comes from the local value, not the stored one.
        If value.CreateDt.HasValue Then
            ' ToLocalTime treats a value whose Kind is Unspecified as UTC.
            target.CreateDt = value.CreateDt.Value.ToLocalTime
            target.CreateDtAsSaved = value.CreateDt
            target.CreateDtDate = value.CreateDt.Value.ToLocalTime.Date()
        Else
            target.CreateDt = value.CreateDt
            target.CreateDtAsSaved = value.CreateDt
            target.CreateDtDate = Nothing
        End If
        ' This records the local value, or Nothing when no date was stored, in the same form the
        ' entity property holds.
        target.OriginalValues.Add("CreateDt", target.CreateDt)
        If value.FirstUseDt.HasValue Then
            target.FirstUseDt = value.FirstUseDt.Value.ToLocalTime
            target.FirstUseDtAsSaved = value.FirstUseDt
            target.FirstUseDtDate = value.FirstUseDt.Value.ToLocalTime.Date()
        Else
            target.FirstUseDt = value.FirstUseDt
            target.FirstUseDtAsSaved = value.FirstUseDt
            target.FirstUseDtDate = Nothing
        End If
        target.OriginalValues.Add("FirstUseDt", target.FirstUseDt)
        If value.LastUseDt.HasValue Then
            target.LastUseDt = value.LastUseDt.Value.ToLocalTime
            target.LastUseDtAsSaved = value.LastUseDt
            target.LastUseDtDate = value.LastUseDt.Value.ToLocalTime.Date()
        Else
            target.LastUseDt = value.LastUseDt
            target.LastUseDtAsSaved = value.LastUseDt
            target.LastUseDtDate = Nothing
        End If
        target.OriginalValues.Add("LastUseDt", target.LastUseDt)
        target.InsertStfpID = value.InsertStfpID
        target.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
        target.InsertDt = value.InsertDt
        target.OriginalValues.Add("InsertDt", value.InsertDt)
        ' InsertDt is not nullable, so it is always converted; LocalInsertDt is the display copy
        ' and InsertDt stays stored for return on save.
        target.LocalInsertDt = value.InsertDt.ToLocalTime

        Return target
    End Function

End Class
End Namespace
