' Converts an EBT card transaction between the client business entity and the service business
' object, in both directions. BusinessToService stamps audit columns from GetStfpID and the UTC
' clock according to isNew and isChanged. For each positional date the user left alone, it returns
' the AsSaved UTC value. ServiceToBusiness turns UTC dates into local time, keeps the received
' values in the AsSaved fields, records loaded values in OriginalValues and names the modifier
' through GetUserName. Both helpers share the staff id and name map held in the fields.
Namespace EntityTranslators
Public Class EBTCardTransactionTranslator
    Inherits TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCardTransaction, _
                                                        TALMEBEX.Services.ClinicServices.BusinessObjects.EBTCardTransaction)
#Region " Properties "
    ''' <summary>
    ''' Staff id stamped into audit columns; while it is Guid.Empty, GetStfpID asks the login
    ''' service instead.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Map from staff id to display name for GetUserName; it is Nothing until passed in or fetched
    ''' on the first lookup.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)

    ''' <summary>
    ''' Leaves both fields unset, so both lookups fall back to the login service.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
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

#End Region

#Region " Methods "
    ''' <summary>
    ''' The looked-up id is not stored, so with the field unset every call creates a new
    ''' LoginService; translating a new row makes two such calls.
    ''' </summary>
    Private Function GetStfpID() As Guid
        Dim result As Guid = Guid.Empty
        If (_stfpId.Equals(New Guid())) OrElse (_stfpId.Equals(Guid.Empty)) Then
            ' this is where we Get the StfpID from elsewhere
            Dim loginService As TALMEBEX.LoginController.Interface.Services.ILoginService = New TALMEBEX.LoginController.Services.LoginService
            result = loginService.GetStfpID()
        Else
            result = _stfpId
        End If

        Return result
    End Function

    ''' <summary>
    ''' Fetches the whole map on first use and keeps it. An unknown id, or a map that stays Nothing,
    ''' gives an empty string, and a Nothing map is fetched again on the next call.
    ''' </summary>
    Private Function GetUserName(ByVal id As Guid) As String
        Dim result As String = String.Empty
        If (_users Is Nothing) Then
            Dim loginService As TALMEBEX.LoginController.Interface.Services.ILoginService = New TALMEBEX.LoginController.Services.LoginService
            _users = loginService.GetUserNames()
        End If
        If ((Not _users Is Nothing) AndAlso (_users.ContainsKey(id))) Then
            result = _users(id)
        End If
        Return result
    End Function
#End Region

#Region " Translation "
    ''' <summary>
    ''' Audit stamps follow the flags only: a new row gets insert and modify stamps, a changed row
    ''' gets only modify stamps, and an unchanged row keeps all four as loaded.
    ''' </summary>
    Protected Overrides Function BusinessToService(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCardTransaction) As TALMEBEX.Services.ClinicServices.BusinessObjects.EBTCardTransaction
        Dim result As New TALMEBEX.Services.ClinicServices.BusinessObjects.EBTCardTransaction

        ' Standard WICBusinessObject
        result.isNew = value.isNew
        result.isChanged = value.isChanged

        ' ID Columns
        result.ID = value.ID

        ' Data Columns
        result.EBTC_ID = value.EBTC_ID

        result.EBTTransactionTypeCd = value.EBTTransactionTypeCd

        result.HotCardReasonCd = value.HotCardReasonCd

        result.LA_ID = value.LA_ID

        result.Cln_ID = value.Cln_ID

        ' Standard Columns
        If (value.isNew) Then
            ' Set Insert columns
            result.InsertStfpID = GetStfpID()

        Else
            result.InsertStfpID = value.InsertStfpID

        End If
        If (value.isNew) Then
            ' Set Insert columns
            result.InsertDt = Date.UtcNow

        Else
            result.InsertDt = value.InsertDt

        End If
        If (value.isChanged) Or (value.isNew) Then
            ' Set Update columns
            result.ModifyStfpID = GetStfpID()

        Else
            result.ModifyStfpID = value.ModifyStfpID

        End If
        ' This is a second Date.UtcNow read, so a new row's ModifyDt can be a few ticks later than
        ' its InsertDt.
        If (value.isChanged) Or (value.isNew) Then
            ' Set Update columns
            result.ModifyDt = Date.UtcNow

        Else
            result.ModifyDt = value.ModifyDt

        End If

        ' Positional Columns
        If (((value.HotCardEffectiveDt.HasValue _
                    AndAlso value.HotCardEffectiveDtAsSaved.HasValue) _
                AndAlso (value.HotCardEffectiveDtAsSaved.Value.ToLocalTime.Equals(value.HotCardEffectiveDt.Value))) _
                    OrElse ((Not value.HotCardEffectiveDt.HasValue) _
                        AndAlso (Not value.HotCardEffectiveDtAsSaved.HasValue))) Then
            ' Sends the original UTC value when the shown local value still matches it or both are
            ' empty. Example: a date loaded as 14:00 UTC shows as 09:00 in a UTC-5 zone; if it is
            ' still 09:00, 14:00 UTC is sent. If it was set to 10:00, cleared or newly entered,
            ' the else branch sends it as held.
            result.HotCardEffectiveDt = value.HotCardEffectiveDtAsSaved
        Else
            result.HotCardEffectiveDt = value.HotCardEffectiveDt
        End If
        If (((value.TransactionDt.HasValue _
                    AndAlso value.TransactionDtAsSaved.HasValue) _
                AndAlso (value.TransactionDtAsSaved.Value.ToLocalTime.Equals(value.TransactionDt.Value))) _
                    OrElse ((Not value.TransactionDt.HasValue) _
                        AndAlso (Not value.TransactionDtAsSaved.HasValue))) Then
            ' Same rule for TransactionDt and its AsSaved copy.
            result.TransactionDt = value.TransactionDtAsSaved
        Else
            result.TransactionDt = value.TransactionDt
        End If

        ' SendDt and SendFileNm have no AsSaved pair and pass straight through.
        result.SendDt = value.SendDt

        ' Native Data Columns (Those not in the ID, Data, Positional, or Standard Sections
        result.SendFileNm = value.SendFileNm

        Return result
    End Function

    Protected Overrides Function ServiceToBusiness(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.EBTCardTransaction) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCardTransaction
        Dim result As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCardTransaction
        ' OriginalValues is emptied first so it ends up with only the keys added below, each named
        ' after its property.
        result.OriginalValues.Clear()

        ' ID Columns
        result.ID = value.ID
        result.OriginalValues.Add("ID", value.ID)

        result.EBTC_ID = value.EBTC_ID
        result.OriginalValues.Add("EBTC_ID", value.EBTC_ID)

        result.EBTTransactionTypeCd = value.EBTTransactionTypeCd
        result.OriginalValues.Add("EBTTransactionTypeCd", value.EBTTransactionTypeCd)

        result.HotCardReasonCd = value.HotCardReasonCd
        result.OriginalValues.Add("HotCardReasonCd", value.HotCardReasonCd)

        result.LA_ID = value.LA_ID
        result.OriginalValues.Add("LA_ID", value.LA_ID)

        result.Cln_ID = value.Cln_ID
        result.OriginalValues.Add("Cln_ID", value.Cln_ID)

        ' Standard Columns
        result.InsertStfpID = value.InsertStfpID
        result.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

        result.InsertDt = value.InsertDt
        result.OriginalValues.Add("InsertDt", value.InsertDt)
        ' InsertDt keeps the received value and LocalInsertDt holds the local copy; ToLocalTime
        ' treats a value of unspecified Kind as UTC.
        result.LocalInsertDt = value.InsertDt.ToLocalTime

        result.ModifyStfpID = value.ModifyStfpID
        result.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
        ' Empty string when the modifier's id is not in the map.
        result.ModifiedUserName = GetUserName(value.ModifyStfpID)

        result.ModifyDt = value.ModifyDt
        result.OriginalValues.Add("ModifyDt", value.ModifyDt)

        ' Formats the received value, while LocalModifiedDate formats the local one, so near
        ' midnight they differ: 02:00 UTC on day 5 is day 4 in a UTC-5 zone. The / takes the
        ' current culture's date separator.
        result.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
        result.LocalModifiedDt = value.ModifyDt.ToLocalTime
        result.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")

        ' Data Columns

        ' Positional Columns
        result.SendDt = value.SendDt
        result.OriginalValues.Add("SendDt", result.SendDt)

        ' Native Data Columns (Those not in the ID, Data, Positional, or Standard Sections
        result.SendFileNm = value.SendFileNm
        result.OriginalValues.Add("SendFileNm", result.SendFileNm)

        If (value.HotCardEffectiveDt.HasValue) Then
            result.HotCardEffectiveDt = value.HotCardEffectiveDt.Value.ToLocalTime
            ' AsSaved keeps the UTC value as received, so BusinessToService can tell whether the
            ' local time was edited. The Date part is taken from the local value, not the UTC one.
            result.HotCardEffectiveDtAsSaved = value.HotCardEffectiveDt
            result.HotCardEffectiveDtDate = value.HotCardEffectiveDt.Value.ToLocalTime.Date
        Else
            result.HotCardEffectiveDt = value.HotCardEffectiveDt
            result.HotCardEffectiveDtAsSaved = value.HotCardEffectiveDt
            result.HotCardEffectiveDtDate = Nothing
        End If
        ' Must come after the If block, because it records the local value (or Nothing), whereas
        ' the audit dates above are recorded as received.
        result.OriginalValues.Add("HotCardEffectiveDt", result.HotCardEffectiveDt)
        If (value.TransactionDt.HasValue) Then
            result.TransactionDt = value.TransactionDt.Value.ToLocalTime
            result.TransactionDtAsSaved = value.TransactionDt
            result.TransactionDtDate = value.TransactionDt.Value.ToLocalTime.Date
        Else
            result.TransactionDt = value.TransactionDt
            result.TransactionDtAsSaved = value.TransactionDt
            result.TransactionDtDate = Nothing
        End If
        ' TransactionDt is likewise recorded in local time.
        result.OriginalValues.Add("TransactionDt", result.TransactionDt)

        Return result
    End Function

#End Region

End Class
End Namespace
