' Converts an income family record between the client entity cIncomeFamily and the service object
' BO.IncomeFamily, in both directions, through the two EntityMapperTranslator overrides.
' ServiceToBusiness turns each received date into local time, keeps the received value in an
' AsSaved field and records the loaded values in OriginalValues. BusinessToService later sends the
' AsSaved value back for any date whose local form still matches it. Outgoing records get insert
' stamps when new and modify stamps when new or changed, using a staff id from the constructor or
' from LoginService. Current and deleted child lists pass through the same translator service.
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports BO = TALMEBEX.Services.ClinicServices.BusinessObjects

Imports TALMEBEX.LoginController

Namespace EntityTranslators
Public Class IncomeFamilyTranslator
    Inherits EntityMapperTranslator(Of cIncomeFamily, BO.IncomeFamily)

    ''' <summary>
    ''' Staff id used for the insert and modify stamps; Guid.Empty, as the parameterless constructor
    ''' leaves it, makes GetStfpID ask LoginService instead.
    ''' </summary>
    Private _stfpID As Guid
    ''' <summary>
    ''' Map from staff id to user name used to fill ModifiedUserName; when Nothing, GetUserName
    ''' loads it from LoginService and keeps it here.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A caller translating many records can pass a known staff id and a preloaded name map, so no
    ''' login-service lookups are needed per record.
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


        ' For a Guid, Nothing and Guid.Empty are the same value, so LoginService is asked only
        ' when no staff id was set. The answer is not stored back, so every such call creates a
        ' new LoginService and asks again.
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
        ' Loaded on the first lookup and cached in the field, so later calls on the same
        ' translator reuse the map.
        If (_users Is Nothing) Then
            Dim LoginService As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService
            _users = LoginService.GetUserNames()
        End If

        ' An id missing from the map, or a Nothing map from the service, gives an empty name
        ' rather than an error.
        If (_users IsNot Nothing) AndAlso (_users.ContainsKey(id)) Then
            value = _users.Item(id)
        End If

        Return value
    End Function

    Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, _
                                                   ByVal value As cIncomeFamily) As BO.IncomeFamily
        Dim dt As New BO.IncomeFamily

        dt.isNew = value.isNew
        dt.isChanged = value.isChanged

        dt.ID = value.ID
        dt.BFam_ID = value.BFam_ID

        dt.Description = value.Description

        ' Only new records get fresh insert stamps, with the time in UTC; an existing record keeps
        ' the staff id and time it was loaded with.
        If value.isNew Then
            dt.InsertStfpId = GetStfpID()
        Else
            dt.InsertStfpId = value.InsertStfpId
        End If


        If value.isNew Then
            dt.InsertDt = Date.UtcNow
        Else
            dt.InsertDt = value.InsertDt
        End If

        dt.EconomicUnitNr = value.EconomicUnitNr
        dt.CardNr = value.CardNr
        ' An untouched date goes back exactly as saved: a saved 15:00 UTC shown in a UTC-5 zone as
        ' 10:00 and left at 10:00 is sent as 15:00 UTC, but if changed to 11:00, the local 11:00
        ' is sent. A missing value on either side also sends the edited value.
        If value.TransferAvailDtTm.HasValue AndAlso value.TransferAvailDtTmAsSaved.HasValue AndAlso value.TransferAvailDtTmAsSaved.Value.ToLocalTime.Equals(value.TransferAvailDtTm.Value) Then
            dt.TransferAvailDtTm = value.TransferAvailDtTmAsSaved
        Else
            dt.TransferAvailDtTm = value.TransferAvailDtTm
        End If
        If value.TransferFirstUseDt.HasValue AndAlso value.TransferFirstUseDtAsSaved.HasValue AndAlso value.TransferFirstUseDtAsSaved.Value.ToLocalTime.Equals(value.TransferFirstUseDt.Value) Then
            dt.TransferFirstUseDt = value.TransferFirstUseDtAsSaved
        Else
            dt.TransferFirstUseDt = value.TransferFirstUseDt
        End If

        If value.TransferLastUseDt.HasValue AndAlso value.TransferLastUseDtAsSaved.HasValue AndAlso value.TransferLastUseDtAsSaved.Value.ToLocalTime.Equals(value.TransferLastUseDt.Value) Then
            dt.TransferLastUseDt = value.TransferLastUseDtAsSaved
        Else
            dt.TransferLastUseDt = value.TransferLastUseDt
        End If

        '7/17/2014 We want to send the local date to the server 
        If value.EffectiveDtAsSaved.ToLocalTime.Equals(value.EffectiveDt) Then
            ' EffectiveDt is not nullable, so this comparison needs no HasValue checks before
            ' choosing the saved value.
            dt.EffectiveDt = value.EffectiveDtAsSaved
        Else
            dt.EffectiveDt = value.EffectiveDt
        End If


        '12/23/2014 WIC-2238 Check EndDtAsSaved Before comparing
        If value.EndDt.HasValue AndAlso value.EndDtAsSaved.HasValue AndAlso value.EndDtAsSaved.Value.ToLocalTime.Equals(value.EndDt.Value) Then
            dt.EndDt = value.EndDtAsSaved
        Else
            dt.EndDt = value.EndDt
        End If

        ' Modify stamps are refreshed for new as well as changed records, so a new record carries
        ' the same staff id in both stamps; unchanged records keep their loaded modify stamps.
        If (value.isChanged Or value.isNew) Then
            dt.ModifyStfpID = GetStfpID()
        Else
            dt.ModifyStfpID = value.ModifyStfpID
        End If

        If (value.isChanged Or value.isNew) Then
            dt.ModifyDt = Date.UtcNow
        Else
            dt.ModifyDt = value.ModifyDt
        End If

        ' Each current and deleted child list is converted to an array and translated element by
        ' element through the shared service, so removals travel alongside the current rows.
        dt.IncomeDetermList = service.Translate(Of BO.IncomeDeterm())(value.cIncomeDetermList.ToArray)
        dt.IncomeDetermDeletedList = service.Translate(Of BO.IncomeDeterm())(value.cIncomeDetermDeletedList.ToArray)
        dt.EBTCardList = service.Translate(Of BO.EBTCard())(value.cEBTCardList.ToArray)
        dt.EBTCardDeletedList = service.Translate(Of BO.EBTCard())(value.cEBTCardDeletedList.ToArray)

        dt.EUIssuanceRemovedList = service.Translate(Of BO.EUIssuanceRemoved())(value.cEUIssuanceRemovedList.ToArray)
        dt.EUIssuanceRemovedDeletedList = service.Translate(Of BO.EUIssuanceRemoved())(value.cEUIssuanceRemovedDeletedList.ToArray)
        dt.EBTUndistributedFoodList = service.Translate(Of BO.EBTUndistributedFood())(value.cEBTUndistributedFoodList.ToArray)
        dt.EBTUndistributedFoodDeletedList = service.Translate(Of BO.EBTUndistributedFood())(value.cEBTUndistributedFoodDeletedList.ToArray)

        Return dt
    End Function

    Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, _
                                                   ByVal value As BO.IncomeFamily) As cIncomeFamily

        Dim dt As New cIncomeFamily
        Dim cIncomeDetermList, cIncomeDetrmDeletedList As cIncomeDeterm()
        Dim cEBTCardList, cEBTCardDeletedList As cEBTCard()

        Dim cEUIssuanceRemovedList, cEUIssuanceRemovedDeletedList As cEUIssuanceRemoved()
        Dim cEBTUndistributedFoodList, cEBTUndistributedFoodDeletedList As cEBTUndistributedFood()


        ' OriginalValues starts empty and then gets one entry per scalar property, keyed by
        ' property name and holding the value as loaded.
        dt.OriginalValues.Clear()
        dt.ID = value.ID
        dt.OriginalValues.Add("ID", value.ID)
        dt.BFam_ID = value.BFam_ID
        dt.OriginalValues.Add("BFam_ID", value.BFam_ID)
        dt.Description = value.Description
        dt.OriginalValues.Add("Description", value.Description)

        dt.InsertStfpId = value.InsertStfpId
        dt.OriginalValues.Add("InsertStfpId", value.InsertStfpId)
        dt.InsertDt = value.InsertDt
        dt.OriginalValues.Add("InsertDt", value.InsertDt)
        ' InsertDt stays as received so BusinessToService can send it back unchanged;
        ' LocalInsertDt holds its local-time form.
        dt.LocalInsertDt = value.InsertDt.ToLocalTime

        dt.EconomicUnitNr = value.EconomicUnitNr
        dt.OriginalValues.Add("EconomicUnitNr", value.EconomicUnitNr)
        dt.CardNr = value.CardNr
        dt.OriginalValues.Add("CardNr", value.CardNr)

        ' A present date is stored three ways: its local value in the plain field, the saved value
        ' in AsSaved for use by BusinessToService, and its Date part taken from the local value
        ' after conversion. An empty date leaves all three empty.
        If value.TransferAvailDtTm.HasValue Then
            dt.TransferAvailDtTm = value.TransferAvailDtTm.Value.ToLocalTime
            dt.TransferAvailDtTmAsSaved = value.TransferAvailDtTm
            dt.TransferAvailDtTmDate = value.TransferAvailDtTm.Value.ToLocalTime.Date
        Else
            dt.TransferAvailDtTm = value.TransferAvailDtTm
            dt.TransferAvailDtTmAsSaved = value.TransferAvailDtTm
            dt.TransferAvailDtTmDate = Nothing
        End If
        ' The local value, not the received one, is recorded, so this entry matches what the plain
        ' field holds before any edit.
        dt.OriginalValues.Add("TransferAvailDtTm", dt.TransferAvailDtTm)

        If value.TransferFirstUseDt.HasValue Then
            dt.TransferFirstUseDt = value.TransferFirstUseDt.Value.ToLocalTime
            dt.TransferFirstUseDtAsSaved = value.TransferFirstUseDt
            dt.TransferFirstUseDtDate = value.TransferFirstUseDt.Value.ToLocalTime.Date
        Else
            dt.TransferFirstUseDt = value.TransferFirstUseDt
            dt.TransferFirstUseDtAsSaved = value.TransferFirstUseDt
            dt.TransferFirstUseDtDate = Nothing
        End If
        dt.OriginalValues.Add("TransferFirstUseDt", dt.TransferFirstUseDt)

        If value.TransferLastUseDt.HasValue Then
            dt.TransferLastUseDt = value.TransferLastUseDt.Value.ToLocalTime
            dt.TransferLastUseDtAsSaved = value.TransferLastUseDt
            dt.TransferLastUseDtDate = value.TransferLastUseDt.Value.ToLocalTime.Date
        Else
            dt.TransferLastUseDt = value.TransferLastUseDt
            dt.TransferLastUseDtAsSaved = value.TransferLastUseDt
            dt.TransferLastUseDtDate = Nothing
        End If

        dt.OriginalValues.Add("TransferLastUseDt", dt.TransferLastUseDt)

        dt.EffectiveDt = value.EffectiveDt.ToLocalTime
        dt.EffectiveDtAsSaved = value.EffectiveDt
        dt.EffectiveDtDate = value.EffectiveDt.ToLocalTime.Date
        dt.OriginalValues.Add("EffectiveDt", dt.EffectiveDt)
        If value.EndDt.HasValue Then
            dt.EndDt = value.EndDt.Value.ToLocalTime
            dt.EndDtAsSaved = value.EndDt
            dt.EndDtDate = value.EndDt.Value.ToLocalTime.Date
        Else
            dt.EndDt = value.EndDt
            dt.EndDtAsSaved = value.EndDt
            dt.EndDtDate = Nothing
        End If

        dt.OriginalValues.Add("EndDt", dt.EndDt)

        dt.ModifyStfpID = value.ModifyStfpID
        dt.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
        ' The name comes from the cached map via GetUserName; an unknown id leaves it empty.
        dt.ModifiedUserName = GetUserName(value.ModifyStfpID)

        dt.ModifyDt = value.ModifyDt
        dt.OriginalValues.Add("ModifyDt", value.ModifyDt)
        ' ModifiedDate formats the stored value while LocalModifiedDate formats the local one, so
        ' the two strings can differ near midnight: 02:00 UTC on the 5th in a UTC-5 zone is 21:00
        ' on the 4th locally. The "/" in the format is the current culture's date separator.
        dt.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
        dt.LocalModifiedDt = value.ModifyDt.ToLocalTime
        dt.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

        ' Each service array is translated into client entities and wrapped in a ClientList, for
        ' both current and deleted children, mirroring the lists BusinessToService sends.
        cIncomeDetermList = service.Translate(Of cIncomeDeterm())(value.IncomeDetermList)
        dt.cIncomeDetermList = New ClientList(Of cIncomeDeterm)(cIncomeDetermList)

        cIncomeDetrmDeletedList = service.Translate(Of cIncomeDeterm())(value.IncomeDetermDeletedList)
        dt.cIncomeDetermDeletedList = New ClientList(Of cIncomeDeterm)(cIncomeDetrmDeletedList)

        cEBTCardList = service.Translate(Of cEBTCard())(value.EBTCardList)
        dt.cEBTCardList = New ClientList(Of cEBTCard)(cEBTCardList)

        cEBTCardDeletedList = service.Translate(Of cEBTCard())(value.EBTCardDeletedList)
        dt.cEBTCardDeletedList = New ClientList(Of cEBTCard)(cEBTCardDeletedList)

        cEUIssuanceRemovedList = service.Translate(Of cEUIssuanceRemoved())(value.EUIssuanceRemovedList)
        dt.cEUIssuanceRemovedList = New ClientList(Of cEUIssuanceRemoved)(cEUIssuanceRemovedList)

        cEUIssuanceRemovedDeletedList = service.Translate(Of cEUIssuanceRemoved())(value.EUIssuanceRemovedDeletedList)
        dt.cEUIssuanceRemovedDeletedList = New ClientList(Of cEUIssuanceRemoved)(cEUIssuanceRemovedDeletedList)

        cEBTUndistributedFoodList = service.Translate(Of cEBTUndistributedFood())(value.EBTUndistributedFoodList)
        dt.cEBTUndistributedFoodList = New ClientList(Of cEBTUndistributedFood)(cEBTUndistributedFoodList)

        cEBTUndistributedFoodDeletedList = service.Translate(Of cEBTUndistributedFood())(value.EBTUndistributedFoodDeletedList)
        dt.cEBTUndistributedFoodDeletedList = New ClientList(Of cEBTUndistributedFood)(cEBTUndistributedFoodDeletedList)

        Return dt
    End Function


End Class
End Namespace
