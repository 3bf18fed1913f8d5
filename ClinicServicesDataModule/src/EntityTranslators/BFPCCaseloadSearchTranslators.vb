' Converts caseload search records, assignment records and the dataset that carries them between
' client-side entities and the clinic service's business objects, with one translator class per
' pair. The dataset translator stamps a session id on the way out. It hands both of its record
' lists to the translator service for record-by-record conversion. Going to the client, each
' caseload record gets an OriginalValues snapshot, and each date is split into a local display
' value, the value as received and a date part. Going back, those saved values decide which date
' is sent. Session and staff ids fall back to the login service when none was set.
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.LoginController.Interface
Imports TALMEBEX.LoginController.Interface.Services
Imports System.Linq
Imports TALMEBEX.Infrastructure.Library

Namespace EntityTranslators


''' <summary>
''' Maps an assignment between client and service forms by copying its two ids each way; no other
''' fields or state travel with it.
''' </summary>
Public Class BFPCAssignmentTranslator
    Inherits TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of [Interface].BusinessEntities.cBFPCAssignment, TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCAssignment)

    ''' <summary>
    ''' Session id given at construction or through SessionID; Guid.Empty means none was given.
    ''' </summary>
    Private _sessionId As Guid
    Public Sub New()

    End Sub
    Public Sub New(ByVal sessionId As Guid)
        Me._sessionId = sessionId
    End Sub


    Public Overridable Property SessionID() As Guid
        Get
            Return Me._sessionId
        End Get
        Set(ByVal value As Guid)
            Me._sessionId = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored session id or, when it is Guid.Empty, asks a newly created LoginService
    ''' for the current one, so an unset id costs one service call per use.
    ''' </summary>
    Private Function GetSessionID() As Guid

        Dim SessID As Guid = Guid.Empty
        If Me._sessionId.Equals(Nothing) OrElse Me._sessionId.Equals(Guid.Empty) Then
            Dim svc As ILoginService = New LoginController.Services.LoginService
            SessID = svc.GetSessionID()
        Else
            SessID = Me._sessionId
        End If
        Return SessID

    End Function

    ''' <summary>
    ''' Only BFam_ID and BFPC_ID are carried, and neither is a nested entity, so the translator
    ''' service argument goes unused in both directions.
    ''' </summary>
    Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As [Interface].BusinessEntities.cBFPCAssignment) As TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCAssignment

        Dim newValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCAssignment

        newValue.BFam_ID = value.BFam_ID
        newValue.BFPC_ID = value.BFPC_ID

        Return newValue
    End Function

    Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCAssignment) As [Interface].BusinessEntities.cBFPCAssignment

        Dim newValue As New [Interface].BusinessEntities.cBFPCAssignment

        newValue.BFam_ID = value.BFam_ID
        newValue.BFPC_ID = value.BFPC_ID

        Return newValue
    End Function

End Class
''' <summary>
''' Translates the container that carries a current list and a deleted list of caseload search
''' records, plus the service's messages on the way back.
''' </summary>
Public Class BFPCCaseloadSearchDatasetTranslator
    Inherits TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of cBFPCCaseloadSearchDatasetEntity, TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCCaseloadSearchDatasetEntity)

    Private _sessionId As Guid
    Public Sub New()

    End Sub
    Public Sub New(ByVal sessionId As Guid)
        Me._sessionId = sessionId
    End Sub


    Public Overridable Property SessionID() As Guid
        Get
            Return Me._sessionId
        End Get
        Set(ByVal value As Guid)
            Me._sessionId = value
        End Set
    End Property

    ''' <summary>
    ''' Same fallback as in the assignment translator: Guid.Empty in _sessionId means the id comes
    ''' from a new LoginService call.
    ''' </summary>
    Private Function GetSessionID() As Guid

        Dim SessID As Guid = Guid.Empty
        If Me._sessionId.Equals(Nothing) OrElse Me._sessionId.Equals(Guid.Empty) Then
            Dim svc As ILoginService = New LoginController.Services.LoginService
            SessID = svc.GetSessionID()
        Else
            SessID = Me._sessionId
        End If
        Return SessID

    End Function

    Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cBFPCCaseloadSearchDatasetEntity) As TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCCaseloadSearchDatasetEntity

        Dim newValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCCaseloadSearchDatasetEntity

        ' Every outgoing dataset carries a session id, taken from the stored value or looked up
        ' when that is empty, so callers need not set one on the entity.
        newValue.SessionID = Me.GetSessionID

        ' Both lists go to the translator service as arrays for conversion record by record; the
        ' current and deleted lists stay separate in the result.
        newValue.BFPCCaseloadSearchList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCCaseloadSearch())(value.cBFPCCaseloadSearchList.ToArray)
        newValue.BFPCCaseloadSearchDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCCaseloadSearch())(value.cBFPCCaseloadSearchDeletedList.ToArray)

        Return newValue
    End Function

    Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCCaseloadSearchDatasetEntity) As cBFPCCaseloadSearchDatasetEntity

        Dim newValue As New cBFPCCaseloadSearchDatasetEntity
        ' The service's messages are copied into a ClientList so the client keeps whatever notes
        ' came back with the data.
        newValue.cServiceMessages = New ClientList(Of String)(value.ServiceMessages)

        ' Each service array is translated back record by record and then wrapped in a ClientList;
        ' deleted records stay in their own list, so they remain distinguishable after the round
        ' trip.
        Dim cBFPCCaseloadSearchList() As cBFPCCaseLoadSearch = service.Translate(Of cBFPCCaseLoadSearch())(value.BFPCCaseloadSearchList)
        newValue.cBFPCCaseloadSearchList = New ClientList(Of cBFPCCaseLoadSearch)(cBFPCCaseloadSearchList)

        Dim cBFPCCaseloadSearchDeletedList() As cBFPCCaseLoadSearch = service.Translate(Of cBFPCCaseLoadSearch())(value.BFPCCaseloadSearchDeletedList)
        newValue.cBFPCCaseloadSearchDeletedList = New ClientList(Of cBFPCCaseLoadSearch)(cBFPCCaseloadSearchDeletedList)

        Return newValue
    End Function

End Class
''' <summary>
''' Converts single caseload search records. Outbound, it copies the change flags and fields and
''' picks between the edited and the as-received value for each of the three dates. Inbound, it
''' converts dates to local time and records an OriginalValues snapshot.
''' </summary>
Public Class BFPCCaseloadSearchTranslator
    Inherits TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of cBFPCCaseLoadSearch, TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCCaseloadSearch)

    ''' <summary>
    ''' Staff id and user-name lookup supplied at construction; when left empty, each is loaded from
    ''' the login service on demand.
    ''' </summary>
    Private _stfpId As Guid
    Private _users As Dictionary(Of Guid, String)

    Public Sub New()

    End Sub
    Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
        Me._stfpId = stfpId
        Me._users = users
    End Sub


    Public Overridable Property StfpID() As Guid
        Get
            Return Me._stfpId
        End Get
        Set(ByVal value As Guid)
            Me._stfpId = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored staff id, or asks a new LoginService for it when the stored value is
    ''' Guid.Empty.
    ''' </summary>
    Private Function GetStfpID() As Guid

        Dim SessID As Guid = Guid.Empty
        If Me._stfpId.Equals(Nothing) OrElse Me._stfpId.Equals(Guid.Empty) Then
            Dim svc As ILoginService = New LoginController.Services.LoginService
            SessID = svc.GetStfpID()
        Else
            SessID = Me._stfpId
        End If
        Return SessID

    End Function

    ''' <summary>
    ''' Looks up a display name by id. If no dictionary was passed in, the first call fetches one
    ''' from the login service and keeps it in _users for later calls. An unknown id, or a service
    ''' that returns Nothing, yields String.Empty.
    ''' </summary>
    Private Function GetUserName(ByVal id As Guid) As String

        Dim Name As String = String.Empty
        If Me._users Is Nothing Then
            Dim svcU As ILoginService
            svcU = New LoginController.Services.LoginService
            Me._users = svcU.GetUserNames()
        End If


        If Not Me._users Is Nothing AndAlso Me._users.ContainsKey(id) Then
            Name = Me._users.Item(id)
        End If

        Return Name

    End Function

    Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cBFPCCaseLoadSearch) As TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCCaseloadSearch

        Dim newValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCCaseloadSearch

        ' The client's new and changed flags are copied first and unaltered, so the service
        ' receives the client's own record state.
        newValue.isNew = value.isNew
        newValue.isChanged = value.isChanged

        newValue.lastnamesuffix = value.lastnamesuffix
        ' Sends the date exactly as received when the user left it alone: if the as-received
        ' value, converted to local time, still equals the displayed value, the as-received value
        ' goes back. Example: received 02:00 UTC, shown as 21:00 the day before at UTC-5; if EDD
        ' still holds that 21:00, the original 02:00 value is sent. If both are empty, Nothing is
        ' sent. In any other case, such as an edited, cleared or newly entered date, EDD is sent
        ' as it stands.
        If value.EDD.HasValue AndAlso value.EDDAsSaved.HasValue AndAlso value.EDDAsSaved.Value.ToLocalTime.Equals(value.EDD.Value) Then
            newValue.EDD = value.EDDAsSaved
        ElseIf Not value.EDD.HasValue AndAlso Not value.EDDAsSaved.HasValue Then
            newValue.EDD = value.EDDAsSaved
        Else
            newValue.EDD = value.EDD
        End If
        ' Same choice as for EDD: the as-received exit date goes back unless the user changed,
        ' cleared or first entered it.
        If value.BFPCExitDt.HasValue AndAlso value.BFPCExitDtAsSaved.HasValue AndAlso value.BFPCExitDtAsSaved.Value.ToLocalTime.Equals(value.BFPCExitDt.Value) Then
            newValue.BFPCExitDt = value.BFPCExitDtAsSaved
        ElseIf Not value.BFPCExitDt.HasValue AndAlso Not value.BFPCExitDtAsSaved.HasValue Then
            newValue.BFPCExitDt = value.BFPCExitDtAsSaved
        Else
            newValue.BFPCExitDt = value.BFPCExitDt
        End If
        newValue.FFFamilyID = value.FFFamilyID
        newValue.homephoneareacd = value.homephoneareacd
        newValue.homephonenr = value.homephonenr
        newValue.streetaddrline1 = value.streetaddrline1
        newValue.apartment = value.apartment
        newValue.POBox = value.POBox
        newValue.Zipcode = value.Zipcode
        newValue.Zipplus4 = value.Zipplus4
        newValue.Birthdt = value.Birthdt
        newValue.donotcallin = value.donotcallin
        newValue.FFclinicId = value.FFclinicId
        newValue.FFLocalAgencyID = value.FFLocalAgencyID
        newValue.Firstname = value.Firstname
        newValue.Lastname = value.Lastname
        newValue.Middlename = value.Middlename
        newValue.FFmemberID = value.FFmemberID
        newValue.Firstname1 = value.Firstname1
        newValue.Lastname1 = value.Lastname1
        newValue.BFinterestin = value.BFinterestin
        newValue.BFPreviousin = value.BFPreviousin
        newValue.BFPCInterestin = value.BFPCInterestin
        newValue.Participanttypecd = value.Participanttypecd
        ' Same rule again, here for the next contact date.
        If value.BFPCNextcontactDt.HasValue AndAlso value.BFPCNextcontactDtAsSaved.HasValue AndAlso value.BFPCNextcontactDtAsSaved.Value.ToLocalTime.Equals(value.BFPCNextcontactDt.Value) Then
            newValue.BFPCNextcontactDt = value.BFPCNextcontactDtAsSaved
        ElseIf Not value.BFPCNextcontactDt.HasValue AndAlso Not value.BFPCNextcontactDtAsSaved.HasValue Then
            newValue.BFPCNextcontactDt = value.BFPCNextcontactDtAsSaved
        Else
            newValue.BFPCNextcontactDt = value.BFPCNextcontactDt
        End If
        newValue.wicstatuscd = value.wicstatuscd
        newValue.streetaddrline2 = value.streetaddrline2
        newValue.Spokenlanguagecd = value.Spokenlanguagecd
        newValue.InvestigatorCd = value.InvestigatorCd
        ' Only these fields are sent; the Date parts and OriginalValues built on the way in stay
        ' on the client and are not copied.
        newValue.BFam_ID = value.BFam_ID

        Return newValue
    End Function

    Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.BFPCCaseloadSearch) As cBFPCCaseLoadSearch

        Dim newValue As New cBFPCCaseLoadSearch

        ' The snapshot is cleared before filling, so it holds only this record's values, each
        ' under the property name it belongs to.
        newValue.OriginalValues.Clear()
        
        newValue.lastnamesuffix = value.lastnamesuffix
        newValue.OriginalValues.Add("lastnamesuffix", value.lastnamesuffix)
        If value.EDD.HasValue Then
            ' Each date gets three values: local time for display, the untouched service value for
            ' sending back, and a date part taken from the local value, so it names the day shown.
            ' For example, a saved 02:00 shows as 21:00 the day before at UTC-5, and EDDDate
            ' holds that day before.
            newValue.EDD = value.EDD.Value.ToLocalTime
            newValue.EDDAsSaved = value.EDD
            newValue.EDDDate = value.EDD.Value.ToLocalTime.Date
        Else
            newValue.EDD = value.EDD
            newValue.EDDAsSaved = value.EDD
            newValue.EDDDate = Nothing
        End If
        ' The snapshot stores the local-time value that EDD now holds, not the as-received one, so
        ' the original matches the displayed value.
        newValue.OriginalValues.Add("EDD", newValue.EDD)
        ' The exit date follows the EDD pattern: a local value, the as-received value and a local
        ' date part, or all three empty when the service sent none.
        If value.BFPCExitDt.HasValue Then
            newValue.BFPCExitDt = value.BFPCExitDt.Value.ToLocalTime
            newValue.BFPCExitDtAsSaved = value.BFPCExitDt
            newValue.BFPCExitDtDate = value.BFPCExitDt.Value.ToLocalTime.Date
        Else
            newValue.BFPCExitDt = value.BFPCExitDt
            newValue.BFPCExitDtAsSaved = value.BFPCExitDt
            newValue.BFPCExitDtDate = Nothing
        End If
        newValue.OriginalValues.Add("BFPCExitDt", newValue.BFPCExitDt)
        newValue.FFFamilyID = value.FFFamilyID
        newValue.OriginalValues.Add("FFFamilyID", value.FFFamilyID)
        newValue.homephoneareacd = value.homephoneareacd
        newValue.OriginalValues.Add("homephoneareacd", value.homephoneareacd)
        newValue.homephonenr = value.homephonenr
        newValue.OriginalValues.Add("homephonenr", value.homephonenr)
        newValue.streetaddrline1 = value.streetaddrline1
        newValue.OriginalValues.Add("streetaddrline1", value.streetaddrline1)
        newValue.apartment = value.apartment
        newValue.OriginalValues.Add("apartment", value.apartment)
        newValue.POBox = value.POBox
        newValue.OriginalValues.Add("POBox", value.POBox)
        newValue.Zipcode = value.Zipcode
        newValue.OriginalValues.Add("Zipcode", value.Zipcode)
        newValue.Zipplus4 = value.Zipplus4
        newValue.OriginalValues.Add("Zipplus4", value.Zipplus4)
        newValue.Birthdt = value.Birthdt
        newValue.OriginalValues.Add("Birthdt", value.Birthdt)
        newValue.donotcallin = value.donotcallin
        newValue.OriginalValues.Add("donotcallin", value.donotcallin)
        newValue.FFclinicId = value.FFclinicId
        newValue.OriginalValues.Add("FFclinicId", value.FFclinicId)
        newValue.FFLocalAgencyID = value.FFLocalAgencyID
        newValue.OriginalValues.Add("FFLocalAgencyID", value.FFLocalAgencyID)
        newValue.Firstname = value.Firstname
        newValue.OriginalValues.Add("Firstname", value.Firstname)
        newValue.Lastname = value.Lastname
        newValue.OriginalValues.Add("Lastname", value.Lastname)
        newValue.Middlename = value.Middlename
        newValue.OriginalValues.Add("Middlename", value.Middlename)
        newValue.FFmemberID = value.FFmemberID
        newValue.OriginalValues.Add("FFmemberID", value.FFmemberID)
        newValue.Firstname1 = value.Firstname1
        newValue.OriginalValues.Add("Firstname1", value.Firstname1)
        newValue.Lastname1 = value.Lastname1
        newValue.OriginalValues.Add("Lastname1", value.Lastname1)
        newValue.BFinterestin = value.BFinterestin
        newValue.OriginalValues.Add("BFinterestin", value.BFinterestin)
        newValue.BFPreviousin = value.BFPreviousin
        newValue.OriginalValues.Add("BFPreviousin", value.BFPreviousin)
        newValue.BFPCInterestin = value.BFPCInterestin
        newValue.OriginalValues.Add("BFPCInterestin", value.BFPCInterestin)
        newValue.Participanttypecd = value.Participanttypecd
        newValue.OriginalValues.Add("Participanttypecd", value.Participanttypecd)
        ' The next contact date gets the same three-way split, and its snapshot likewise stores
        ' the local value.
        If value.BFPCNextcontactDt.HasValue Then
            newValue.BFPCNextcontactDt = value.BFPCNextcontactDt.Value.ToLocalTime
            newValue.BFPCNextcontactDtAsSaved = value.BFPCNextcontactDt
            newValue.BFPCNextcontactDtDate = value.BFPCNextcontactDt.Value.ToLocalTime.Date
        Else
            newValue.BFPCNextcontactDt = value.BFPCNextcontactDt
            newValue.BFPCNextcontactDtAsSaved = value.BFPCNextcontactDt
            newValue.BFPCNextcontactDtDate = Nothing
        End If
        newValue.OriginalValues.Add("BFPCNextcontactDt", newValue.BFPCNextcontactDt)
        newValue.wicstatuscd = value.wicstatuscd
        newValue.OriginalValues.Add("wicstatuscd", value.wicstatuscd)
        newValue.streetaddrline2 = value.streetaddrline2
        newValue.OriginalValues.Add("streetaddrline2", value.streetaddrline2)
        newValue.Spokenlanguagecd = value.Spokenlanguagecd
        newValue.OriginalValues.Add("Spokenlanguagecd", value.Spokenlanguagecd)
        newValue.InvestigatorCd = value.InvestigatorCd
        newValue.OriginalValues.Add("InvestigatorCd", value.InvestigatorCd)
        newValue.BFam_ID = value.BFam_ID
        newValue.OriginalValues.Add("BFam_ID", value.BFam_ID)


        Return newValue
    End Function

End Class
End Namespace
