' Converts EBT undistributed food records between the editable business entity and the service
' business object, in both directions. Loading turns stored dates into local time, keeps the
' stored first-use date in FirstUseDtAsSaved, records loaded values in OriginalValues and fills
' ModifiedUserName from a staff-id-to-name map. Saving sends an unedited first-use date back
' exactly as stored. It stamps insert time and staff for new records, and modify time and staff
' for new or changed ones. Staff ids come from GetStfpID and names from GetUserName; each uses the
' values given to the constructor, or else LoginService.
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
'''  EBTUndistributedFood Data Entity Translator.
''' </summary>
''' <remarks>This Data Entity Translator is responsible for EBTUndistributedFood data conversion.</remarks>
Public Class EBTUndistributedFoodTranslator
	Inherits EntityMapperTranslator(Of cEBTUndistributedFood, EBTUndistributedFood)

    ''' <summary>
    ''' Staff id used for the insert and modify stamps; it stays Guid.Empty unless the constructor
    ''' or StfpID sets it.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Optional stfp id, which if provided, will be used to populate insert and modify by values on save, otherwise the logged-in user's stfp id will be used.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Supplying both values here means neither GetStfpID nor GetUserName has to ask LoginService;
    ''' passing Nothing for users makes GetUserName load them on first use.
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
        ' When the id is the empty Guid, a new LoginService is asked on every call; otherwise the
        ' supplied id is returned.
        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            Dim login As ILoginService = New LoginService()
            stfpId = login.GetStfpID
        Else
            stfpId = _stfpId
        End If
        Return stfpId
    End Function

    ''' <summary>
    ''' Maps staff id to user name; it is filled by the constructor or by the first GetUserName
    ''' call, then reused for every later record this instance converts.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)

    ''' <summary>
    ''' Returns an empty string, never Nothing, when the map could not be loaded or has no entry for
    ''' the id.
    ''' </summary>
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
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cEBTUndistributedFood) As EBTUndistributedFood
        Dim target As New EBTUndistributedFood()

        target.isNew = value.isNew
        target.isChanged = value.isChanged

        target.ID = value.ID
        target.IncF_ID = value.IncF_ID
        target.PCon_ID = value.PCon_ID
        target.Quantity = value.Quantity
        ' If the stored value converted to local time still equals the local FirstUseDt, the date
        ' was not edited and the stored value is sent back. Example: a stored 14:00 UTC shown at
        ' UTC-5 as 09:00 compares equal, so 14:00 is sent; a date edited to 10:00 is sent as
        ' 10:00.
        If value.FirstUseDtAsSaved.ToLocalTime.Equals(value.FirstUseDt) Then
            target.FirstUseDt = value.FirstUseDtAsSaved
        Else
            target.FirstUseDt = value.FirstUseDt
        End If
        ' Insert stamps are set only for new records; existing records keep the loaded InsertDt
        ' and InsertStfpID.
        If value.isNew Then
            target.InsertDt = DateTime.UtcNow()
        Else
            target.InsertDt = value.InsertDt
        End If
        If value.isNew Then
            target.InsertStfpID = GetStfpID()
        Else
            target.InsertStfpID = value.InsertStfpID
        End If
        ' Unlike the insert stamps, the modify stamps are also refreshed for changed records; a
        ' record that is neither new nor changed keeps its loaded ModifyDt and ModifyStfpID.
        If value.isChanged Or value.isNew Then
            target.ModifyDt = DateTime.UtcNow()
        Else
            target.ModifyDt = value.ModifyDt
        End If
        If value.isChanged Or value.isNew Then
            target.ModifyStfpID = GetStfpID()
        Else
            target.ModifyStfpID = value.ModifyStfpID
        End If
        target.ReturnedQty = value.ReturnedQty

        Return target
    End Function

    ''' <summary>
    ''' Service to Business custom conversion of BusinessObject to BusinessEntity.
    ''' </summary>
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As EBTUndistributedFood) As cEBTUndistributedFood

        Dim target As New cEBTUndistributedFood()

        ' OriginalValues is emptied first so that it holds only this load's values, keyed by
        ' property name.
        target.OriginalValues.Clear()

        target.ID = value.ID
        target.OriginalValues.Add("ID", value.ID)
        target.IncF_ID = value.IncF_ID
        target.OriginalValues.Add("IncF_ID", value.IncF_ID)
        target.PCon_ID = value.PCon_ID
        target.OriginalValues.Add("PCon_ID", value.PCon_ID)
        target.Quantity = value.Quantity
        target.OriginalValues.Add("Quantity", value.Quantity)
        ' ToLocalTime treats a value whose Kind is Unspecified as UTC.
        target.FirstUseDt = value.FirstUseDt.ToLocalTime
        target.FirstUseDtAsSaved = value.FirstUseDt
        ' This is the date part of the local value, not the stored one, so it matches the day of
        ' FirstUseDt.
        target.FirstUseDtDate = value.FirstUseDt.ToLocalTime.Date()
        ' The local FirstUseDt is recorded here, in the same form the entity property holds.
        target.OriginalValues.Add("FirstUseDt", target.FirstUseDt)
        target.InsertDt = value.InsertDt
        target.OriginalValues.Add("InsertDt", value.InsertDt)
        ' InsertDt stays in its stored form so that it can be returned unchanged on save, while
        ' LocalInsertDt is the display copy.
        target.LocalInsertDt = value.InsertDt.ToLocalTime
        target.InsertStfpID = value.InsertStfpID
        target.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
        target.ModifyDt = value.ModifyDt
        target.OriginalValues.Add("ModifyDt", value.ModifyDt)
        ' ModifiedDate formats the stored value and LocalModifiedDate the local one, so near
        ' midnight the two can show different days; the / in the format is the current culture's
        ' date separator.
        target.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
        target.LocalModifiedDt = value.ModifyDt.ToLocalTime
        target.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
        target.ModifyStfpID = value.ModifyStfpID
        target.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
        ' The first GetUserName call may load the whole map from LoginService, and an unknown id
        ' gives an empty name.
        target.ModifiedUserName = GetUserName(value.ModifyStfpID)
        target.ReturnedQty = value.ReturnedQty
        target.OriginalValues.Add("ReturnedQty", value.ReturnedQty)

        Return target
    End Function

End Class
End Namespace
