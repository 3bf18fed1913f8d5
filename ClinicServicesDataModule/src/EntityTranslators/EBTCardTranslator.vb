' Converts an EBT card between the client business entity and the service business object, in both
' directions, together with five kinds of child records, each held as a live list and a deleted
' list. Card columns are copied directly. BusinessToService stamps audit columns from GetStfpID
' and the UTC clock according to isNew and isChanged. All ten child collections are converted by
' the service parameter's Translate rather than in this class. ServiceToBusiness also records the
' loaded card and audit columns in OriginalValues, wraps each translated child array in a new
' ClientList, and names the modifier through GetUserName.
Namespace EntityTranslators
Public Class EBTCardTranslator
    Inherits TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCard, _
                                                        TALMEBEX.Services.ClinicServices.BusinessObjects.EBTCard)
#Region " Properties "
    ''' <summary>
    ''' Staff id used for audit stamps; left as Guid.Empty, it makes GetStfpID ask the login service
    ''' on every call.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Map from id to name for ModifiedUserName; GetUserName fills it lazily when none was given.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)

    ''' <summary>
    ''' With no arguments, both lookups fall back to the login service.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Supplying a non-empty id and a map avoids login service calls for audit stamps and user
    ''' names.
    ''' </summary>
    Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
        _stfpId = stfpId
        _users = users

    End Sub
    ''' <summary>
    ''' Setting a non-empty value makes GetStfpID return it.
    ''' </summary>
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
    ''' Returns the field when it is set. Otherwise each call builds a new LoginService and returns
    ''' its id without storing it, so BusinessToService queries it twice for one new card.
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
    ''' A missing map is fetched once and kept. An unknown id, or a Nothing returned by the service,
    ''' gives an empty string, and a Nothing map means the fetch is retried on the next call.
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
    ''' Audit stamps depend only on the flags: isNew sets insert and modify stamps, isChanged sets
    ''' only the modify stamps, and otherwise the loaded values pass through.
    ''' </summary>
    Protected Overrides Function BusinessToService(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCard) As TALMEBEX.Services.ClinicServices.BusinessObjects.EBTCard
        Dim result As New TALMEBEX.Services.ClinicServices.BusinessObjects.EBTCard

        ' Standard WICBusinessObject
        result.isNew = value.isNew
        result.isChanged = value.isChanged

        ' ID Columns
        result.ID = value.ID

        ' Data Columns
        result.CardNr = value.CardNr

        result.IncF_ID = value.IncF_ID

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
        ' Separate Date.UtcNow reads mean a new card's ModifyDt can be slightly later than its
        ' InsertDt.
        If (value.isChanged) Or (value.isNew) Then
            ' Set Update columns
            result.ModifyDt = Date.UtcNow

        Else
            result.ModifyDt = value.ModifyDt

        End If

        ' Positional Columns

        ' Native Data Columns (Those not in the ID, Data, Positional, or Standard Sections
        result.EBTIssuanceList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.EBTIssuance())(value.cEBTIssuanceList.ToArray)
        ' ToArray is called on each client list before translation, so none of these lists, live
        ' or deleted, may be Nothing; an empty list gives an empty array. Deleted children use the
        ' same element type as live ones and travel in their own array.
        result.EBTIssuanceDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.EBTIssuance())(value.cEBTIssuanceDeletedList.ToArray)
        ' Child card transactions also go through the service's Translate, with no audit stamping
        ' done here.
        result.EBTCardTransactionList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.EBTCardTransaction())(value.cEBTCardTransactionList.ToArray)
        result.EBTCardTransactionDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.EBTCardTransaction())(value.cEBTCardTransactionDeletedList.ToArray)
        result.EBTAdjustmentTransactionList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.EBTAdjustmentTransaction())(value.cEBTAdjustmentTransactionList.ToArray)
        result.EBTAdjustmentTransactionDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.EBTAdjustmentTransaction())(value.cEBTAdjustmentTransactionDeletedList.ToArray)
        ' ARFD4 rows follow the same pattern, with the live and deleted lists translated
        ' independently.
        result.ARFD4List = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ARFD4())(value.cARFD4List.ToArray)
        result.ARFD4DeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ARFD4())(value.cARFD4DeletedList.ToArray)
        result.EBTRemoteIssuanceList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.EBTRemoteIssuance())(value.cEBTRemoteIssuanceList.ToArray)
        result.EBTRemoteIssuanceDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.EBTRemoteIssuance())(value.cEBTRemoteIssuanceDeletedList.ToArray)

        ' Children are translated whatever the card's flags are, so even an unchanged card sends
        ' all ten arrays.
        Return result
    End Function

    Protected Overrides Function ServiceToBusiness(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.EBTCard) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCard
        Dim result As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCard
        ' Cleared and then filled with the card and audit columns as loaded; the child lists are
        ' not recorded in it.
        result.OriginalValues.Clear()

        ' ID Columns
        result.ID = value.ID
        result.OriginalValues.Add("ID", value.ID)

        result.CardNr = value.CardNr
        result.OriginalValues.Add("CardNr", value.CardNr)

        result.IncF_ID = value.IncF_ID
        result.OriginalValues.Add("IncF_ID", value.IncF_ID)

        ' Standard Columns
        result.InsertStfpID = value.InsertStfpID
        result.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

        result.InsertDt = value.InsertDt
        result.OriginalValues.Add("InsertDt", value.InsertDt)
        ' LocalInsertDt is the local-time copy; InsertDt itself keeps the received value.
        result.LocalInsertDt = value.InsertDt.ToLocalTime

        result.ModifyStfpID = value.ModifyStfpID
        result.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
        ' Empty when the modifier is not in the name map.
        result.ModifiedUserName = GetUserName(value.ModifyStfpID)

        result.ModifyDt = value.ModifyDt
        result.OriginalValues.Add("ModifyDt", value.ModifyDt)

        ' ModifiedDate uses the received value and LocalModifiedDate the local one, so they can
        ' differ by a day: 01:00 UTC on day 10 is day 9 in a UTC-6 zone.
        result.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
        result.LocalModifiedDt = value.ModifyDt.ToLocalTime
        result.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")

        ' Data Columns

        ' Positional Columns

        ' Native Data Columns (Those not in the ID, Data, Positional, or Standard Sections
        Dim cEBTIssuanceList As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTIssuance() = service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTIssuance())(value.EBTIssuanceList)
        ' The translated array goes to the ClientList constructor. This translate-then-wrap pair
        ' repeats for all ten collections, and here the service-side arrays reach Translate
        ' directly, with no ToArray step.
        result.cEBTIssuanceList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTIssuance)(cEBTIssuanceList)
        Dim cEBTIssuanceDeletedList As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTIssuance() = service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTIssuance())(value.EBTIssuanceDeletedList)
        ' Deleted children come back in their own ClientList, separate from the live list.
        result.cEBTIssuanceDeletedList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTIssuance)(cEBTIssuanceDeletedList)
        Dim cEBTCardTransactionList As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCardTransaction() = service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCardTransaction())(value.EBTCardTransactionList)
        result.cEBTCardTransactionList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCardTransaction)(cEBTCardTransactionList)
        Dim cEBTCardTransactionDeletedList As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCardTransaction() = service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCardTransaction())(value.EBTCardTransactionDeletedList)
        result.cEBTCardTransactionDeletedList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTCardTransaction)(cEBTCardTransactionDeletedList)
        Dim cEBTAdjustmentTransactionList As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTAdjustmentTransaction() = service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTAdjustmentTransaction())(value.EBTAdjustmentTransactionList)
        result.cEBTAdjustmentTransactionList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTAdjustmentTransaction)(cEBTAdjustmentTransactionList)
        Dim cEBTAdjustmentTransactionDeletedList As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTAdjustmentTransaction() = service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTAdjustmentTransaction())(value.EBTAdjustmentTransactionDeletedList)
        result.cEBTAdjustmentTransactionDeletedList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTAdjustmentTransaction)(cEBTAdjustmentTransactionDeletedList)
        Dim cARFD4List As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cARFD4() = service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cARFD4())(value.ARFD4List)
        result.cARFD4List = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cARFD4)(cARFD4List)
        Dim cARFD4DeletedList As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cARFD4() = service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cARFD4())(value.ARFD4DeletedList)
        result.cARFD4DeletedList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cARFD4)(cARFD4DeletedList)
        Dim cEBTRemoteIssuanceList As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTRemoteIssuance() = service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTRemoteIssuance())(value.EBTRemoteIssuanceList)
        result.cEBTRemoteIssuanceList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTRemoteIssuance)(cEBTRemoteIssuanceList)
        Dim cEBTRemoteIssuanceDeletedList As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTRemoteIssuance() = service.Translate(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTRemoteIssuance())(value.EBTRemoteIssuanceDeletedList)
        ' This is the last of the ten collections; a new child collection on the card needs a
        ' matching pair here and a Translate line in BusinessToService.
        result.cEBTRemoteIssuanceDeletedList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cEBTRemoteIssuance)(cEBTRemoteIssuanceDeletedList)

        Return result
    End Function

#End Region

End Class
End Namespace
