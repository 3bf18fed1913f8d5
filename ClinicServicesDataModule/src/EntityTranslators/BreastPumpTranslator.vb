' Converts breast pump records between the client entity cBreastPump and the service object
' BreastPump in both directions. Outbound, it stamps the insert and modify audit fields with a
' staff ID and the UTC time, guided by the isNew and isChanged flags. Inbound, it converts times
' to local time, records original values and looks up the modifying user's name. The staff ID and
' user names come from the constructor or, when absent, from a new LoginService. The nested
' BFSupply lists are translated by the translator service.
Option Strict On

Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services
Namespace EntityTranslators
Public Class BreastPumpTranslator
    Inherits EntityMapperTranslator(Of [Interface].BusinessEntities.cBreastPump, TALMEBEX.Services.ClinicServices.BusinessObjects.BreastPump)

    ''' <summary>
    ''' Stays Guid.Empty with the parameterless constructor, which makes GetStfpID ask the login
    ''' service instead.
    ''' </summary>
    Private _stfpId As Guid
    Public Sub New()

    End Sub

    Public Sub New(ByVal stfpId As Guid, _
                   ByVal users As Dictionary(Of Guid, String))
        MyBase.New()
        _stfpId = stfpId
        _users = users
    End Sub

    ''' <summary>
    ''' When Nothing, GetUserName fills this from the login service on first use and keeps it for
    ''' the life of this translator.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)


    Public Overridable Property StfpID() As Guid
        Get
            Return _stfpId
        End Get
        Set(ByVal value As Guid)
            _stfpId = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the configured staff ID or, when it is Guid.Empty, the one a newly created
    ''' LoginService reports; with no ID set, each call creates a new service.
    ''' </summary>
    Private Function GetStfpID() As Guid
        Dim retVal As Guid = Guid.Empty

        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            retVal = DirectCast(New LoginController.Services.LoginService, LoginController.Interface.Services.ILoginService).GetStfpID
        Else
            retVal = _stfpId
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Returns an empty string when the ID is not in the map or the map could not be loaded.
    ''' </summary>
    Private Function GetUserName(ByVal id As Guid) As String
        Dim retVal As String = String.Empty

        If _users Is Nothing Then
            Dim srvc As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService
            _users = srvc.GetUserNames
        End If
        If (_users IsNot Nothing) AndAlso (_users.ContainsKey(id)) Then
            retVal = _users(id)
        End If
        Return retVal
    End Function

    Protected Overrides Function BusinessToService(ByVal service As Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As [Interface].BusinessEntities.cBreastPump) As TALMEBEX.Services.ClinicServices.BusinessObjects.BreastPump
        Dim retVal As New TALMEBEX.Services.ClinicServices.BusinessObjects.BreastPump
        retVal.isNew = value.isNew
        retVal.isChanged = value.isChanged
        retVal.ID = value.ID
        retVal.Preg_ID = value.Preg_ID

        'In order to provide an offset value to aid in sending through WCF 
        'but not lose the local time on the client side set the
        'local time to the datetimeoffset of the client when saving.
        Dim localTime As DateTimeOffset = value.RecordedDtAsSaved
        localTime = localTime.ToLocalTime
        ' Example: a value saved as 10:00 +02:00 shows on a client at -05:00 as 03:00 -05:00; if
        ' the entity still holds that local value, the original value with its offset is sent
        ' back, otherwise the edited RecordedDt is sent.
        If localTime.Equals(value.RecordedDt) Then
            retVal.RecordedDt = value.RecordedDtAsSaved
        Else
            retVal.RecordedDt = value.RecordedDt
        End If
        retVal.SIIHIssued_ID = value.SIIHIssued_ID
        retVal.IssueReasonCd = value.IssueReasonCd
        retVal.SI_ID = value.SI_ID
        retVal.SIIHDisposition_ID = value.SIIHDisposition_ID
        retVal.ProofofIdentityCd = value.ProofofIdentityCd
        retVal.Contact1 = value.Contact1
        retVal.Contact2 = value.Contact2
        retVal.Contact3 = value.Contact3

        ' Existing records keep the insert values read from the service, so updates preserve the
        ' original creator and time.
        If value.isNew Then
            retVal.InsertStfpID = GetStfpID()
        Else
            retVal.InsertStfpID = value.InsertStfpID
        End If
        If value.isNew Then
            retVal.InsertDt = Date.UtcNow
        Else
            retVal.InsertDt = value.InsertDt
        End If
        ' New or changed records get a fresh modifier and time; unchanged records send back their
        ' stored ones.
        If (value.isChanged = True) Or (value.isNew = True) Then
            retVal.ModifyStfpID = GetStfpID()
        Else
            retVal.ModifyStfpID = value.ModifyStfpID
        End If
        If (value.isChanged = True) Or (value.isNew = True) Then
            retVal.ModifyDt = Date.UtcNow
        Else
            retVal.ModifyDt = value.ModifyDt
        End If
        ' Both child lists must be non-Nothing because ToArray is called on them.
        retVal.BFSupplyList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.BFSupply())(value.cBFSupplyList.ToArray)
        retVal.BFSupplyDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.BFSupply())(value.cBFSupplyDeletedList.ToArray)

        Return retVal
    End Function

    ''' <summary>
    ''' Each loaded value is also recorded in OriginalValues so later edits can be compared against
    ''' it.
    ''' </summary>
    Protected Overrides Function ServiceToBusiness(ByVal service As Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.BreastPump) As [Interface].BusinessEntities.cBreastPump
        Dim retVal As New [Interface].BusinessEntities.cBreastPump
        retVal.OriginalValues.Clear()

        retVal.ID = value.ID
        retVal.OriginalValues.Add("ID", value.ID)
        retVal.Preg_ID = value.Preg_ID
        retVal.OriginalValues.Add("Preg_ID", value.Preg_ID)

        retVal.RecordedDt = value.RecordedDt.ToLocalTime
        retVal.RecordedDtAsSaved = value.RecordedDt
        ' The date part is taken in local time, not in the saved offset.
        retVal.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
        ' Unlike the other fields, the original RecordedDt is stored after conversion to local
        ' time, matching what the entity holds.
        retVal.OriginalValues.Add("RecordedDt", retVal.RecordedDt)
        retVal.SIIHIssued_ID = value.SIIHIssued_ID
        retVal.OriginalValues.Add("SIIHIssued_ID", value.SIIHIssued_ID)
        retVal.IssueReasonCd = value.IssueReasonCd
        retVal.OriginalValues.Add("IssueReasonCd", value.IssueReasonCd)
        retVal.SI_ID = value.SI_ID
        retVal.OriginalValues.Add("SI_ID", value.SI_ID)
        retVal.SIIHDisposition_ID = value.SIIHDisposition_ID
        retVal.OriginalValues.Add("SIIHDisposition_ID", value.SIIHDisposition_ID)
        retVal.ProofofIdentityCd = value.ProofofIdentityCd
        retVal.OriginalValues.Add("ProofofIdentityCd", value.ProofofIdentityCd)
        retVal.Contact1 = value.Contact1
        retVal.OriginalValues.Add("Contact1", value.Contact1)
        retVal.Contact2 = value.Contact2
        retVal.OriginalValues.Add("Contact2", value.Contact2)
        retVal.Contact3 = value.Contact3
        retVal.OriginalValues.Add("Contact3", value.Contact3)

        retVal.InsertStfpID = value.InsertStfpID
        retVal.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
        retVal.InsertDt = value.InsertDt
        retVal.OriginalValues.Add("InsertDt", value.InsertDt)
        retVal.LocalInsertDt = value.InsertDt.ToLocalTime
        retVal.ModifyStfpID = value.ModifyStfpID
        retVal.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
        retVal.ModifiedUserName = GetUserName(value.ModifyStfpID)
        retVal.ModifyDt = value.ModifyDt
        retVal.OriginalValues.Add("ModifyDt", value.ModifyDt)

        ' ModifiedDate uses the value as received while LocalModifiedDate uses local time, so near
        ' midnight the two dates can differ by a day.
        retVal.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
        retVal.LocalModifiedDt = value.ModifyDt.ToLocalTime
        retVal.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

        Dim BFSupplyList As [Interface].BusinessEntities.cBFSupply() = Nothing
        ' Each list is translated by the translator service and wrapped in a ClientList, mirroring
        ' the two lists sent outbound.
        BFSupplyList = service.Translate(Of [Interface].BusinessEntities.cBFSupply())(value.BFSupplyList)
        retVal.cBFSupplyList = New Infrastructure.Interface.BusinessEntities.ClientList(Of [Interface].BusinessEntities.cBFSupply)(BFSupplyList)
        Dim BFSupplyDeletedList As [Interface].BusinessEntities.cBFSupply() = Nothing
        BFSupplyDeletedList = service.Translate(Of [Interface].BusinessEntities.cBFSupply())(value.BFSupplyDeletedList)
        retVal.cBFSupplyDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of [Interface].BusinessEntities.cBFSupply)(BFSupplyDeletedList)


        Return retVal
    End Function
End Class
End Namespace
