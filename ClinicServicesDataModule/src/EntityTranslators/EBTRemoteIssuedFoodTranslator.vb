' Converts EBT remote issued food records between the editable business entity and the service
' business object, in both directions. ServiceToBusiness turns stored dates into local time for
' display, keeps each stored date in an AsSaved field, and records the loaded values in
' OriginalValues. BusinessToService later uses those AsSaved fields to send an unedited date back
' exactly as it was stored. For new records it also stamps the insert time in UTC and an insert
' staff id from GetStfpID. GetStfpID prefers an id given to the constructor or to StfpID, and
' otherwise asks LoginService.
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
'''  EBTRemoteIssuedFood Data Entity Translator.
''' </summary>
''' <remarks>This Data Entity Translator is responsible for EBTRemoteIssuedFood data conversion.</remarks>
Public Class EBTRemoteIssuedFoodTranslator
	Inherits EntityMapperTranslator(Of cEBTRemoteIssuedFood, EBTRemoteIssuedFood)

    ''' <summary>
    ''' Staff id used to stamp InsertStfpID on new records; it stays Guid.Empty, the Guid default,
    ''' unless the constructor or StfpID sets it.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Optional stfp id, which if provided, will be used to populate insert by values on save, otherwise the logged-in user's stfp id will be used.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Supplying a staff id here means GetStfpID does not need to create a LoginService for each
    ''' new record.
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
        ' When no usable id was supplied, meaning the empty Guid, a new LoginService is asked on
        ' every call; otherwise the supplied id is returned unchanged.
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
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cEBTRemoteIssuedFood) As EBTRemoteIssuedFood
        Dim target As New EBTRemoteIssuedFood()

        ' These flags also drive the stamping below: a new record gets a fresh insert id and time,
        ' while an existing one keeps what it was loaded with.
        target.isNew = value.isNew
        target.isChanged = value.isChanged

        target.ID = value.ID
        target.EBTRI_ID = value.EBTRI_ID
        target.RecordTypeCd = value.RecordTypeCd
        target.Quantity = value.Quantity
        target.PCon_ID = value.PCon_ID
        target.DirectShipIn = value.DirectShipIn
        ' Only new records are stamped, so saving an existing record again never changes its
        ' recorded inserting staff id or insert time.
        If value.isNew Then
            target.InsertStfpID = GetStfpID()
        Else
            target.InsertStfpID = value.InsertStfpID
        End If
        If value.isNew Then
            ' The time is taken in UTC, the same form that ServiceToBusiness later converts to
            ' local time with ToLocalTime.
            target.InsertDt = DateTime.UtcNow()
        Else
            target.InsertDt = value.InsertDt
        End If
        ' FirstUseDt holds local time and FirstUseDtAsSaved holds the stored value; if converting
        ' the stored value still gives the current one, the date was not edited and the stored
        ' value is sent back. Example: a stored 14:00 UTC shown at UTC-5 as 09:00 compares equal,
        ' so 14:00 is sent; a date edited to 10:00 differs, so 10:00 is sent as entered.
        ' DateTime.Equals compares ticks only, not Kind.
        If value.FirstUseDtAsSaved.ToLocalTime.Equals(value.FirstUseDt) Then
            target.FirstUseDt = value.FirstUseDtAsSaved
        Else
            target.FirstUseDt = value.FirstUseDt
        End If
        ' This applies the same unedited-date test as FirstUseDt, using the LastUseDt pair.
        If value.LastUseDtAsSaved.ToLocalTime.Equals(value.LastUseDt) Then
            target.LastUseDt = value.LastUseDtAsSaved
        Else
            target.LastUseDt = value.LastUseDt
        End If

        Return target
    End Function

    ''' <summary>
    ''' Service to Business custom conversion of BusinessObject to BusinessEntity.
    ''' </summary>
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As EBTRemoteIssuedFood) As cEBTRemoteIssuedFood

        Dim target As New cEBTRemoteIssuedFood()

        ' OriginalValues is emptied first so that it holds only this load's values, each keyed by
        ' its property name.
        target.OriginalValues.Clear()

        target.ID = value.ID
        target.OriginalValues.Add("ID", value.ID)
        target.EBTRI_ID = value.EBTRI_ID
        target.OriginalValues.Add("EBTRI_ID", value.EBTRI_ID)
        target.RecordTypeCd = value.RecordTypeCd
        target.OriginalValues.Add("RecordTypeCd", value.RecordTypeCd)
        target.Quantity = value.Quantity
        target.OriginalValues.Add("Quantity", value.Quantity)
        target.PCon_ID = value.PCon_ID
        target.OriginalValues.Add("PCon_ID", value.PCon_ID)
        target.DirectShipIn = value.DirectShipIn
        target.OriginalValues.Add("DirectShipIn", value.DirectShipIn)
        target.InsertStfpID = value.InsertStfpID
        target.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
        target.InsertDt = value.InsertDt
        target.OriginalValues.Add("InsertDt", value.InsertDt)
        ' LocalInsertDt is the display copy, while InsertDt keeps the stored value so that
        ' BusinessToService can return it unchanged for existing records.
        target.LocalInsertDt = value.InsertDt.ToLocalTime
        ' ToLocalTime treats a value whose Kind is Unspecified as UTC.
        target.FirstUseDt = value.FirstUseDt.ToLocalTime
        target.FirstUseDtAsSaved = value.FirstUseDt
        ' This is the date part of the local value, not the stored one, so it matches the day of
        ' FirstUseDt.
        target.FirstUseDtDate = value.FirstUseDt.ToLocalTime.Date()
        ' The local FirstUseDt is recorded here, which is the same form the entity property holds,
        ' not the stored value.
        target.OriginalValues.Add("FirstUseDt", target.FirstUseDt)
        ' This uses the same split into local value, stored AsSaved value and local date as
        ' FirstUseDt, which BusinessToService relies on to detect edits.
        target.LastUseDt = value.LastUseDt.ToLocalTime
        target.LastUseDtAsSaved = value.LastUseDt
        target.LastUseDtDate = value.LastUseDt.ToLocalTime.Date()
        target.OriginalValues.Add("LastUseDt", target.LastUseDt)

        Return target
    End Function

End Class
End Namespace
