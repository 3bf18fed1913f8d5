' Converts EBT unique issuance records between the editable business entity and the service
' business object, in both directions. Loading turns the stored first-use and insert dates into
' local copies, keeps the stored first-use date in FirstUseDtAsSaved and records the loaded values
' in OriginalValues. Saving sends an unedited first-use date back exactly as stored. For new
' records it stamps the insert time in UTC and a staff id from GetStfpID, which uses an id given
' to the constructor or to StfpID, else LoginService.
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
'''  EBTUniqueIssuance Data Entity Translator.
''' </summary>
''' <remarks>This Data Entity Translator is responsible for EBTUniqueIssuance data conversion.</remarks>
Public Class EBTUniqueIssuanceTranslator
	Inherits EntityMapperTranslator(Of cEBTUniqueIssuance, EBTUniqueIssuance)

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
    ''' A staff id supplied here spares GetStfpID a LoginService call for each new record.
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
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cEBTUniqueIssuance) As EBTUniqueIssuance
        Dim target As New EBTUniqueIssuance()

        target.isNew = value.isNew
        target.isChanged = value.isChanged

        target.ID = value.ID
        target.EBTI_ID = value.EBTI_ID
        ' If the stored value converted to local time still equals the local FirstUseDt, the date
        ' was not edited and the stored value is sent back. Example: a stored 14:00 UTC shown at
        ' UTC-5 as 09:00 compares equal, so 14:00 is sent; an edit to 10:00 is sent as 10:00.
        If value.FirstUseDtAsSaved.ToLocalTime.Equals(value.FirstUseDt) Then
            target.FirstUseDt = value.FirstUseDtAsSaved
        Else
            target.FirstUseDt = value.FirstUseDt
        End If
        ' Only new records get insert stamps, so saving an existing record again keeps the loaded
        ' staff id and time.
        If value.isNew Then
            target.InsertStfpID = GetStfpID()
        Else
            target.InsertStfpID = value.InsertStfpID
        End If
        ' The time is taken in UTC, the form that loading converts to local time.
        If value.isNew Then
            target.InsertDt = DateTime.UtcNow()
        Else
            target.InsertDt = value.InsertDt
        End If
        target.UniqueIssuanceNR = value.UniqueIssuanceNr

        Return target
    End Function

    ''' <summary>
    ''' Service to Business custom conversion of BusinessObject to BusinessEntity.
    ''' </summary>
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As EBTUniqueIssuance) As cEBTUniqueIssuance

        Dim target As New cEBTUniqueIssuance()

        ' OriginalValues is emptied so that it holds only this load's values, keyed by property
        ' name.
        target.OriginalValues.Clear()

        target.ID = value.ID
        target.OriginalValues.Add("ID", value.ID)
        target.EBTI_ID = value.EBTI_ID
        target.OriginalValues.Add("EBTI_ID", value.EBTI_ID)
        ' ToLocalTime treats a value whose Kind is Unspecified as UTC.
        target.FirstUseDt = value.FirstUseDt.ToLocalTime
        target.FirstUseDtAsSaved = value.FirstUseDt
        ' This is the date part of the local value, not the stored one.
        target.FirstUseDtDate = value.FirstUseDt.ToLocalTime.Date()
        ' The local FirstUseDt is recorded here, the same form the entity property holds.
        target.OriginalValues.Add("FirstUseDt", target.FirstUseDt)
        target.InsertStfpID = value.InsertStfpID
        target.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
        target.InsertDt = value.InsertDt
        target.OriginalValues.Add("InsertDt", value.InsertDt)
        ' LocalInsertDt is the display copy, while InsertDt keeps the stored value for return on
        ' save.
        target.LocalInsertDt = value.InsertDt.ToLocalTime
        target.UniqueIssuanceNr = value.UniqueIssuanceNR
        target.OriginalValues.Add("UniqueIssuanceNr", value.UniqueIssuanceNR)

        Return target
    End Function

End Class
End Namespace
