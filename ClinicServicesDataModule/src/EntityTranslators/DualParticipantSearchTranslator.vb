' Maps a single dual-participant search row between the client type cDualParticipantSearch and the
' service type DualParticipantSearch, field by field. The outbound direction also carries the
' isNew and isChanged flags. The inbound direction leaves those flags unset and instead records
' each loaded value in the client entity's OriginalValues under its property name. The
' staff-profile ID and the user-name map can be supplied through the constructor; otherwise their
' helpers fetch them from the login service when called.
Imports System.Collections.Generic
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
Public Class DualParticipantSearchTranslator
    Inherits EntityMapperTranslator(Of cDualParticipantSearch, DualParticipantSearch)
#Region "Properties"
    Private _stfpId As Guid
    ''' <summary>
    ''' Guid-to-name map; it is Nothing until given to the constructor or first loaded by
    ''' GetUserName, and after that it is reused for later lookups.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)
    Public Overridable Property StfpID() As Guid
        Get
            Return _stfpId
        End Get
        Set(value As Guid)
            _stfpId = value
        End Set
    End Property
#End Region
#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
        MyClass.New()
        _stfpId = stfpId
        _users = users
    End Sub
#End Region
#Region "Private Methods"
    ''' <summary>
    ''' Uses the stored ID when set; with Guid.Empty it asks a new LoginService on each call and
    ''' does not store the result.
    ''' </summary>
    Private Function GetStfpID() As Guid
        Dim sid As Guid = Guid.Empty
        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            Dim ls As ILoginService = New LoginService
            sid = ls.GetStfpID()
        Else
            sid = _stfpId
        End If
        Return sid
    End Function
    ''' <summary>
    ''' When no map was supplied, loads the whole name map from the login service on first use, then
    ''' looks up the ID. An unknown ID, or a load that returns Nothing, gives String.Empty rather
    ''' than an error.
    ''' </summary>
    Private Function GetUserName(ByVal id As Guid) As String
        Dim userName As String = String.Empty
        If _users Is Nothing Then
            Dim msc As LoginController.Interface.Services.ILoginService
            msc = New LoginController.Services.LoginService
            _users = msc.GetUserNames()
        End If
        If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
            userName = _users.Item(id)
        End If
        Return userName
    End Function
#End Region
#Region "cDualParticipantSearch and DualParticipantSearch Translator"
    'Translate from BusinessEntity to Service Entity
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cDualParticipantSearch) As DualParticipantSearch
        ' Copies twelve data fields plus the isNew and isChanged flags; the service argument goes
        ' unused because every field is a direct copy.
        Dim entityToBe = New DualParticipantSearch()
        entityToBe.isNew = value.isNew
        entityToBe.isChanged = value.isChanged
        entityToBe.ParticipantTypeCd = value.ParticipantTypeCd
        entityToBe.FamilyID = value.FamilyID
        entityToBe.FFFamilyID = value.FFFamilyID
        entityToBe.FamilyMemberID = value.FamilyMemberID
        entityToBe.FFMemberID = value.FFMemberID
        entityToBe.FirstName = value.FirstName
        entityToBe.MiddleName = value.MiddleName
        entityToBe.LastName = value.LastName
        entityToBe.LastNameSuffix = value.LastNameSuffix
        entityToBe.EndorserName = value.EndorserName
        entityToBe.BirthDt = value.BirthDt
        entityToBe.WICStatusCd = value.WICStatusCd
        Return entityToBe
    End Function
    'Translate from Service Entity to BusinessEntity 
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As DualParticipantSearch) As cDualParticipantSearch
        Dim entityToBe As cDualParticipantSearch
        entityToBe = New cDualParticipantSearch()
        ' Clearing first leaves OriginalValues holding exactly the twelve values set below, each
        ' keyed by the property name spelled as a string. A renamed property therefore needs its
        ' key updated here too.
        entityToBe.OriginalValues.Clear()
        entityToBe.ParticipantTypeCd= value.ParticipantTypeCd
        entityToBe.OriginalValues.Add("ParticipantTypeCd", value.ParticipantTypeCd)
        entityToBe.FamilyID= value.FamilyID
        entityToBe.OriginalValues.Add("FamilyID", value.FamilyID)
        entityToBe.FFFamilyID= value.FFFamilyID
        entityToBe.OriginalValues.Add("FFFamilyID", value.FFFamilyID)
        entityToBe.FamilyMemberID= value.FamilyMemberID
        entityToBe.OriginalValues.Add("FamilyMemberID", value.FamilyMemberID)
        entityToBe.FFMemberID= value.FFMemberID
        entityToBe.OriginalValues.Add("FFMemberID", value.FFMemberID)
        entityToBe.FirstName= value.FirstName
        entityToBe.OriginalValues.Add("FirstName", value.FirstName)
        entityToBe.MiddleName= value.MiddleName
        entityToBe.OriginalValues.Add("MiddleName", value.MiddleName)
        entityToBe.LastName= value.LastName
        entityToBe.OriginalValues.Add("LastName", value.LastName)
        entityToBe.LastNameSuffix= value.LastNameSuffix
        entityToBe.OriginalValues.Add("LastNameSuffix", value.LastNameSuffix)
        entityToBe.EndorserName= value.EndorserName
        entityToBe.OriginalValues.Add("EndorserName", value.EndorserName)
        entityToBe.BirthDt= value.BirthDt
        entityToBe.OriginalValues.Add("BirthDt", value.BirthDt)
        entityToBe.WICStatusCd= value.WICStatusCd
        entityToBe.OriginalValues.Add("WICStatusCd", value.WICStatusCd)
        Return entityToBe
    End Function
#End Region
End Class
End Namespace
