' Translates a clinic FI record in both directions between its client-side business form (cFI) and
' its service form (FI). ServiceToBusiness copies each field and records each received value in
' OriginalValues. It converts every date to local time and keeps the received date in a matching
' AsSaved field. BusinessToService later compares each date with its AsSaved partner to decide
' which value to send back, and stamps new records with the inserting staff ID and a UTC insert
' time. Child peer-group price and grouping lists, including their deleted counterparts, are
' translated through the translator service passed to each method.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Services.ClinicServices
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.LoginController.Interface
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators
    ''' <summary>
    ''' The business type is cFI and the service type is FI, as the two override signatures show;
    ''' each override builds a new object and leaves its input unchanged.
    ''' </summary>
    Public Class FITranslator
        Inherits TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of cFI, FI)

#Region "Declarations"

        ''' <summary>
        ''' Staff ID used as InsertStfpID on new records. An empty Guid means none was given, and
        ''' GetStfpID then asks the login service instead.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Cache of user names keyed by user ID. While it is Nothing, GetUserName fills it from the
        ''' login service on first use and reuses it on later calls.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Leaves both fields unset, so the staff ID and the user names are fetched from the login
        ''' service when first needed.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Supplies the staff ID and the user-name map up front, which avoids the login-service
        ''' lookups. Passing Guid.Empty or Nothing brings back the lookup for that field. The
        ''' dictionary reference is stored as given, so later changes the caller makes to it are
        ''' seen here.
        ''' </summary>
        Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Reads and writes the same field the constructor sets. Setting it to Guid.Empty makes new
        ''' records fall back to the login service's staff ID again.
        ''' </summary>
        Public Overridable Property StfpID As System.Guid
            Get
                Return _stfpId
            End Get
            Set(value As System.Guid)
                _stfpId = value
            End Set
        End Property

#End Region

#Region "Getters/Setters"

        ''' <summary>
        ''' Returns the configured staff ID, or the login service's current ID when none was
        ''' configured. While the field stays empty, the lookup runs on every call, because the
        ''' result is never stored back into the field.
        ''' </summary>
        Private Function GetStfpID() As System.Guid
            Dim out = Guid.Empty
            If _stfpId.Equals(New Guid()) OrElse _stfpId.Equals(Guid.Empty) Then
                ' A new LoginService is created for each lookup and called through its interface.
                out = DirectCast(New LoginService(), ILoginService).GetStfpID()
            Else
                out = _stfpId
            End If
            Return out
        End Function

        ''' <summary>
        ''' Returns the user name for an ID. It returns an empty string when the ID is not in the
        ''' map or the service returned no map. The map is loaded only once per instance, so names
        ''' added after that first load are not found.
        ''' </summary>
        Private Function GetUserName(id As Guid) As String
            Dim out As String = String.Empty
            If _users Is Nothing Then
                Dim service As ILoginService = New LoginService
                _users = service.GetUserNames()
            End If

            ' The Nothing test covers a login service that returned no map. ContainsKey avoids the
            ' KeyNotFoundException the Dictionary indexer throws for a missing key.
            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                out = _users(id)
            End If
            Return out
        End Function

#End Region

#Region "Method Overrides"

        ''' <summary>
        ''' Maps the state of the business entity object(s) to the service entity object(s).
        ''' </summary>
        ''' <param name="service">The translator service used for the composite lists.</param>
        ''' <param name="value">The business entity object whose state is mapped to the service object.</param>
        ''' <returns>The new service entity object.</returns>
        Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cFI) As FI
            ' A fresh FI is built on each call, so no state carries over between translations.
            Dim s = New FI
            ' Both objects are cast to their base business-object types to copy the new and
            ' changed flags. DirectCast throws InvalidCastException if either object does not
            ' derive from its base type.
            DirectCast(s, WICBusinessObject).isNew = DirectCast(value, cWICBusinessObject).isNew
            DirectCast(s, WICBusinessObject).isChanged = DirectCast(value, cWICBusinessObject).isChanged

            ' The scalar fields from here on are copied as they are, with no conversion or
            ' validation.
            s.ID = value.ID
            s.FI_Nr = value.FI_Nr
            s.Cln_ID = value.Cln_ID
            s.SFI_ID = value.SFI_ID
            s.Vend_ID = value.Vend_ID
            s.Part_ID = value.Part_ID
            s.Stfp_ID = value.Stfp_ID
            s.RedemptionAmt = value.RedemptionAmt
            s.NotToExceedAmt = value.NotToExceedAmt
            s.AvgPriceAmt = value.AvgPriceAmt
            s.VoidReasonCd = value.VoidReasonCd
            s.ReissuedFIIn = value.ReissuedFIIn
            s.ComplianceBuyIn = value.ComplianceBuyIn
            s.BankExtractIn = value.BankExtractIn
            s.BankExtractCtr = value.BankExtractCtr
            s.OriginalFINr = value.OriginalFINr
            s.MailedIn = value.MailedIn
            s.BankRejectCd = value.BankRejectCd
            s.BankRejectAmt = value.BankRejectAmt
            s.DBSource = value.DBSource
            s.ReissuedToVendorIn = value.ReissuedToVendorIn
            s.CheckMailedRsnCd = value.CheckMailedRsnCd
            s.FISeqNr = value.FISeqNr
            s.ProrationOverrideCd = value.ProrationOverrideCd
            s.ProrationCd = value.ProrationCd
            ' A new record is stamped with the current staff ID. An existing record keeps the ID
            ' it was inserted with, so saving an edit leaves the inserting staff ID unchanged.
            If DirectCast(value, cWICBusinessObject).isNew Then
                s.InsertStfpID = GetStfpID()
            Else
                s.InsertStfpID = value.InsertStfpID
            End If
            If DirectCast(value, cWICBusinessObject).isNew Then
                ' UtcNow keeps the stored insert time in UTC. ServiceToBusiness relies on that
                ' when it converts InsertDt to local time for LocalInsertDt.
                s.InsertDt = DateTime.UtcNow
            Else
                s.InsertDt = value.InsertDt
            End If
            s.DirectShipIn = value.DirectShipIn
            s.PRX_ID = value.PRX_ID
            s.CashValueVoucherIn = value.CashValueVoucherIn

            ' AndAlso binds tighter than OrElse, so the test reads: the date is set and its saved
            ' value, converted to local time, equals it; or both are empty. In that case the saved
            ' value is sent as received; otherwise the edited value is sent. Example at UTC-5: a
            ' saved 14:00 UTC shows as 09:00. If CreateDt is still 09:00, 14:00 UTC is sent. If
            ' the user set 10:00, 10:00 is sent unchanged. A newly set date with no saved value,
            ' or a date cleared to Nothing, also takes the else branch.
            If (value.CreateDt.HasValue = True) AndAlso
           (value.CreateDtAsSaved.HasValue = True AndAlso value.CreateDtAsSaved.Value.ToLocalTime().Equals(value.CreateDt.Value)) _
           OrElse (value.CreateDt.HasValue = False AndAlso value.CreateDtAsSaved.HasValue = False) Then
                s.CreateDt = value.CreateDtAsSaved
            Else
                s.CreateDt = value.CreateDt
            End If
            ' Same rule as CreateDt. Each date field below repeats it with its own AsSaved
            ' partner, so adding a date field means adding a block here and another in
            ' ServiceToBusiness.
            If (value.ExpirationDt.HasValue = True) AndAlso
           (value.ExpirationDtAsSaved.HasValue = True AndAlso value.ExpirationDtAsSaved.Value.ToLocalTime().Equals(value.ExpirationDt.Value)) _
           OrElse (value.ExpirationDt.HasValue = False AndAlso value.ExpirationDtAsSaved.HasValue = False) Then
                s.ExpirationDt = value.ExpirationDtAsSaved
            Else
                s.ExpirationDt = value.ExpirationDt
            End If
            If (value.FirstUseDt.HasValue = True) AndAlso
           (value.FirstUseDtAsSaved.HasValue = True AndAlso value.FirstUseDtAsSaved.Value.ToLocalTime().Equals(value.FirstUseDt.Value)) _
           OrElse (value.FirstUseDt.HasValue = False AndAlso value.FirstUseDtAsSaved.HasValue = False) Then
                s.FirstUseDt = value.FirstUseDtAsSaved
            Else
                s.FirstUseDt = value.FirstUseDt
            End If
            If (value.LastUseDt.HasValue = True) AndAlso
           (value.LastUseDtAsSaved.HasValue = True AndAlso value.LastUseDtAsSaved.Value.ToLocalTime().Equals(value.LastUseDt.Value)) _
           OrElse (value.LastUseDt.HasValue = False AndAlso value.LastUseDtAsSaved.HasValue = False) Then
                s.LastUseDt = value.LastUseDtAsSaved
            Else
                s.LastUseDt = value.LastUseDt
            End If
            ' An edited redemption date goes out in the local form the user saw. Only an untouched
            ' date goes back in its received form.
            If (value.RedemptionDt.HasValue = True) AndAlso
           (value.RedemptionDtAsSaved.HasValue = True AndAlso value.RedemptionDtAsSaved.Value.ToLocalTime().Equals(value.RedemptionDt.Value)) _
           OrElse (value.RedemptionDt.HasValue = False AndAlso value.RedemptionDtAsSaved.HasValue = False) Then
                s.RedemptionDt = value.RedemptionDtAsSaved
            Else
                s.RedemptionDt = value.RedemptionDt
            End If
            If (value.VoidDt.HasValue = True) AndAlso
           (value.VoidDtAsSaved.HasValue = True AndAlso value.VoidDtAsSaved.Value.ToLocalTime().Equals(value.VoidDt.Value)) _
           OrElse (value.VoidDt.HasValue = False AndAlso value.VoidDtAsSaved.HasValue = False) Then
                s.VoidDt = value.VoidDtAsSaved
            Else
                s.VoidDt = value.VoidDt
            End If
            ' The bank dates follow the same rule. A date the service has set and the user has not
            ' changed goes back exactly as received.
            If (value.BankExtractDt.HasValue = True) AndAlso
           (value.BankExtractDtAsSaved.HasValue = True AndAlso value.BankExtractDtAsSaved.Value.ToLocalTime().Equals(value.BankExtractDt.Value)) _
           OrElse (value.BankExtractDt.HasValue = False AndAlso value.BankExtractDtAsSaved.HasValue = False) Then
                s.BankExtractDt = value.BankExtractDtAsSaved
            Else
                s.BankExtractDt = value.BankExtractDt
            End If
            If (value.BankRejectDt.HasValue = True) AndAlso
           (value.BankRejectDtAsSaved.HasValue = True AndAlso value.BankRejectDtAsSaved.Value.ToLocalTime().Equals(value.BankRejectDt.Value)) _
           OrElse (value.BankRejectDt.HasValue = False AndAlso value.BankRejectDtAsSaved.HasValue = False) Then
                s.BankRejectDt = value.BankRejectDtAsSaved
            Else
                s.BankRejectDt = value.BankRejectDt
            End If
            If (value.BankPayRequestDt.HasValue = True) AndAlso
           (value.BankPayRequestDtAsSaved.HasValue = True AndAlso value.BankPayRequestDtAsSaved.Value.ToLocalTime().Equals(value.BankPayRequestDt.Value)) _
           OrElse (value.BankPayRequestDt.HasValue = False AndAlso value.BankPayRequestDtAsSaved.HasValue = False) Then
                s.BankPayRequestDt = value.BankPayRequestDtAsSaved
            Else
                s.BankPayRequestDt = value.BankPayRequestDt
            End If
            If (value.RebateProcDt.HasValue = True) AndAlso
           (value.RebateProcDtAsSaved.HasValue = True AndAlso value.RebateProcDtAsSaved.Value.ToLocalTime().Equals(value.RebateProcDt.Value)) _
           OrElse (value.RebateProcDt.HasValue = False AndAlso value.RebateProcDtAsSaved.HasValue = False) Then
                s.RebateProcDt = value.RebateProcDtAsSaved
            Else
                s.RebateProcDt = value.RebateProcDt
            End If
            ' Copied directly after the date blocks, with no time conversion.
            s.ProrationReissueOverrideCd = value.ProrationReissueOverrideCd
            ' The translator service translates the child arrays element by element. The deleted
            ' lists are sent as well, so removals made on the client reach the service side.
            ' ToArray is called on each of the four lists, so each must be set, even if empty.
            s.FIPeerGroupPriceList = service.Translate(Of FIPeerGroupPrice())(value.cFIPeerGroupPriceList.ToArray)
            s.FIPeerGroupPriceDeletedList = service.Translate(Of FIPeerGroupPrice())(value.cFIPeerGroupPriceDeletedList.ToArray)
            s.MFIGroupingList = service.Translate(Of MFIGrouping())(value.cMFIGroupingList.ToArray)
            s.MFIGroupingDeletedList = service.Translate(Of MFIGrouping())(value.cMFIGroupingDeletedList.ToArray)

            ' The returned FI holds new child arrays, while its scalar fields hold the same values
            ' as the input.
            Return s
        End Function

        ''' <summary>
        ''' Maps the state of the service entity object(s) to the business entity object(s).
        ''' </summary>
        ''' <param name="service">The translator service used for the composite lists.</param>
        ''' <param name="value">The service entity object whose state is mapped to the business object.</param>
        ''' <returns>The new business entity object.</returns>
        Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As FI) As cFI
            ' Builds a fresh cFI and records each received value in OriginalValues under its
            ' property name.
            Dim t = New cFI
            ' Cleared first, so the record starts empty and holds only the values added below.
            t.OriginalValues.Clear()

            ' Each scalar is assigned and then recorded, so the property and its OriginalValues
            ' entry start out equal.
            t.ID = value.ID
            t.OriginalValues.Add("ID", value.ID)
            t.FI_Nr = value.FI_Nr
            t.OriginalValues.Add("FI_Nr", value.FI_Nr)
            t.Cln_ID = value.Cln_ID
            t.OriginalValues.Add("Cln_ID", value.Cln_ID)
            t.SFI_ID = value.SFI_ID
            t.OriginalValues.Add("SFI_ID", value.SFI_ID)
            t.Vend_ID = value.Vend_ID
            t.OriginalValues.Add("Vend_ID", value.Vend_ID)
            t.Part_ID = value.Part_ID
            t.OriginalValues.Add("Part_ID", value.Part_ID)
            t.Stfp_ID = value.Stfp_ID
            t.OriginalValues.Add("Stfp_ID", value.Stfp_ID)
            t.RedemptionAmt = value.RedemptionAmt
            t.OriginalValues.Add("RedemptionAmt", value.RedemptionAmt)
            t.NotToExceedAmt = value.NotToExceedAmt
            t.OriginalValues.Add("NotToExceedAmt", value.NotToExceedAmt)
            t.AvgPriceAmt = value.AvgPriceAmt
            t.OriginalValues.Add("AvgPriceAmt", value.AvgPriceAmt)
            t.VoidReasonCd = value.VoidReasonCd
            t.OriginalValues.Add("VoidReasonCd", value.VoidReasonCd)
            t.ReissuedFIIn = value.ReissuedFIIn
            t.OriginalValues.Add("ReissuedFIIn", value.ReissuedFIIn)
            t.ComplianceBuyIn = value.ComplianceBuyIn
            t.OriginalValues.Add("ComplianceBuyIn", value.ComplianceBuyIn)
            t.BankExtractIn = value.BankExtractIn
            t.OriginalValues.Add("BankExtractIn", value.BankExtractIn)
            t.BankExtractCtr = value.BankExtractCtr
            t.OriginalValues.Add("BankExtractCtr", value.BankExtractCtr)
            t.OriginalFINr = value.OriginalFINr
            t.OriginalValues.Add("OriginalFINr", value.OriginalFINr)
            t.MailedIn = value.MailedIn
            t.OriginalValues.Add("MailedIn", value.MailedIn)
            t.BankRejectCd = value.BankRejectCd
            t.OriginalValues.Add("BankRejectCd", value.BankRejectCd)
            t.BankRejectAmt = value.BankRejectAmt
            t.OriginalValues.Add("BankRejectAmt", value.BankRejectAmt)
            t.DBSource = value.DBSource
            t.OriginalValues.Add("DBSource", value.DBSource)
            t.ReissuedToVendorIn = value.ReissuedToVendorIn
            t.OriginalValues.Add("ReissuedToVendorIn", value.ReissuedToVendorIn)
            t.CheckMailedRsnCd = value.CheckMailedRsnCd
            t.OriginalValues.Add("CheckMailedRsnCd", value.CheckMailedRsnCd)
            t.FISeqNr = value.FISeqNr
            t.OriginalValues.Add("FISeqNr", value.FISeqNr)
            t.ProrationOverrideCd = value.ProrationOverrideCd
            t.OriginalValues.Add("ProrationOverrideCd", value.ProrationOverrideCd)
            t.ProrationCd = value.ProrationCd
            t.OriginalValues.Add("ProrationCd", value.ProrationCd)
            t.InsertStfpID = value.InsertStfpID
            t.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            t.InsertDt = value.InsertDt
            t.OriginalValues.Add("InsertDt", value.InsertDt)
            ' LocalInsertDt gets the local form, while InsertDt and its OriginalValues entry keep
            ' the value as received. BusinessToService sends that received InsertDt back unchanged
            ' for an existing record.
            DirectCast(t, cWICBusinessObject).LocalInsertDt = value.InsertDt.ToLocalTime()
            t.DirectShipIn = value.DirectShipIn
            t.OriginalValues.Add("DirectShipIn", value.DirectShipIn)
            t.PRX_ID = value.PRX_ID
            t.OriginalValues.Add("PRX_ID", value.PRX_ID)
            t.CashValueVoucherIn = value.CashValueVoucherIn
            t.OriginalValues.Add("CashValueVoucherIn", value.CashValueVoucherIn)
            ' Dates come from the service and are shown in local time. The AsSaved field keeps the
            ' received value so BusinessToService can tell whether the user changed it. The Date
            ' field is taken from the local value, not the received one, so it falls on the day
            ' shown: 02:00 UTC at UTC-5 shows as 21:00 the previous day, and the Date field holds
            ' that previous day.
            If value.CreateDt.HasValue Then
                ' ToLocalTime treats a value whose Kind is Utc or Unspecified as UTC, and returns
                ' a value already marked Local unchanged.
                t.CreateDt = value.CreateDt.Value.ToLocalTime
                t.CreateDtAsSaved = value.CreateDt
                t.CreateDtDate = value.CreateDt.Value.ToLocalTime.Date
            Else
                ' With no date, all three fields stay empty. BusinessToService's both-empty test
                ' then sends Nothing unless the user sets a date.
                t.CreateDt = value.CreateDt
                t.CreateDtAsSaved = value.CreateDt
                t.CreateDtDate = Nothing
            End If
            ' The local value is recorded rather than the received one, so the entry matches what
            ' CreateDt holds. An absent date is recorded as Nothing.
            t.OriginalValues.Add("CreateDt", t.CreateDt)
            ' Each remaining date follows the same four steps: local value, AsSaved copy of the
            ' received value, local day, then the OriginalValues entry.
            If value.ExpirationDt.HasValue Then
                t.ExpirationDt = value.ExpirationDt.Value.ToLocalTime
                t.ExpirationDtAsSaved = value.ExpirationDt
                t.ExpirationDtDate = value.ExpirationDt.Value.ToLocalTime.Date
            Else
                t.ExpirationDt = value.ExpirationDt
                t.ExpirationDtAsSaved = value.ExpirationDt
                t.ExpirationDtDate = Nothing
            End If
            t.OriginalValues.Add("ExpirationDt", t.ExpirationDt)
            If value.FirstUseDt.HasValue Then
                t.FirstUseDt = value.FirstUseDt.Value.ToLocalTime
                t.FirstUseDtAsSaved = value.FirstUseDt
                t.FirstUseDtDate = value.FirstUseDt.Value.ToLocalTime.Date
            Else
                t.FirstUseDt = value.FirstUseDt
                t.FirstUseDtAsSaved = value.FirstUseDt
                t.FirstUseDtDate = Nothing
            End If
            t.OriginalValues.Add("FirstUseDt", t.FirstUseDt)
            If value.LastUseDt.HasValue Then
                t.LastUseDt = value.LastUseDt.Value.ToLocalTime
                t.LastUseDtAsSaved = value.LastUseDt
                t.LastUseDtDate = value.LastUseDt.Value.ToLocalTime.Date
            Else
                t.LastUseDt = value.LastUseDt
                t.LastUseDtAsSaved = value.LastUseDt
                t.LastUseDtDate = Nothing
            End If
            t.OriginalValues.Add("LastUseDt", t.LastUseDt)
            If value.RedemptionDt.HasValue Then
                t.RedemptionDt = value.RedemptionDt.Value.ToLocalTime
                t.RedemptionDtAsSaved = value.RedemptionDt
                t.RedemptionDtDate = value.RedemptionDt.Value.ToLocalTime.Date
            Else
                t.RedemptionDt = value.RedemptionDt
                t.RedemptionDtAsSaved = value.RedemptionDt
                t.RedemptionDtDate = Nothing
            End If
            t.OriginalValues.Add("RedemptionDt", t.RedemptionDt)
            If value.VoidDt.HasValue Then
                t.VoidDt = value.VoidDt.Value.ToLocalTime
                t.VoidDtAsSaved = value.VoidDt
                t.VoidDtDate = value.VoidDt.Value.ToLocalTime.Date
            Else
                t.VoidDt = value.VoidDt
                t.VoidDtAsSaved = value.VoidDt
                t.VoidDtDate = Nothing
            End If
            t.OriginalValues.Add("VoidDt", t.VoidDt)
            ' Bank extract, reject and pay-request dates are converted the same way, so their Date
            ' fields also hold the local day rather than the UTC day.
            If value.BankExtractDt.HasValue Then
                t.BankExtractDt = value.BankExtractDt.Value.ToLocalTime
                t.BankExtractDtAsSaved = value.BankExtractDt
                t.BankExtractDtDate = value.BankExtractDt.Value.ToLocalTime.Date
            Else
                t.BankExtractDt = value.BankExtractDt
                t.BankExtractDtAsSaved = value.BankExtractDt
                t.BankExtractDtDate = Nothing
            End If
            t.OriginalValues.Add("BankExtractDt", t.BankExtractDt)
            If value.BankRejectDt.HasValue Then
                t.BankRejectDt = value.BankRejectDt.Value.ToLocalTime
                t.BankRejectDtAsSaved = value.BankRejectDt
                t.BankRejectDtDate = value.BankRejectDt.Value.ToLocalTime.Date
            Else
                t.BankRejectDt = value.BankRejectDt
                t.BankRejectDtAsSaved = value.BankRejectDt
                t.BankRejectDtDate = Nothing
            End If
            t.OriginalValues.Add("BankRejectDt", t.BankRejectDt)
            If value.BankPayRequestDt.HasValue Then
                t.BankPayRequestDt = value.BankPayRequestDt.Value.ToLocalTime
                t.BankPayRequestDtAsSaved = value.BankPayRequestDt
                t.BankPayRequestDtDate = value.BankPayRequestDt.Value.ToLocalTime.Date
            Else
                t.BankPayRequestDt = value.BankPayRequestDt
                t.BankPayRequestDtAsSaved = value.BankPayRequestDt
                t.BankPayRequestDtDate = Nothing
            End If
            t.OriginalValues.Add("BankPayRequestDt", t.BankPayRequestDt)
            If value.RebateProcDt.HasValue Then
                t.RebateProcDt = value.RebateProcDt.Value.ToLocalTime
                t.RebateProcDtAsSaved = value.RebateProcDt
                t.RebateProcDtDate = value.RebateProcDt.Value.ToLocalTime.Date
            Else
                t.RebateProcDt = value.RebateProcDt
                t.RebateProcDtAsSaved = value.RebateProcDt
                t.RebateProcDtDate = Nothing
            End If
            t.OriginalValues.Add("RebateProcDt", t.RebateProcDt)
            ' Copied and recorded like the other scalars, after all the dates.
            t.ProrationReissueOverrideCd = value.ProrationReissueOverrideCd
            t.OriginalValues.Add("ProrationReissueOverrideCd", value.ProrationReissueOverrideCd)
            ' Each child array is translated by the service and then wrapped in a ClientList. The
            ' deleted lists are carried across as well, so a later BusinessToService can send them
            ' back.
            Dim p = service.Translate(Of cFIPeerGroupPrice())(value.FIPeerGroupPriceList)
            t.cFIPeerGroupPriceList = New ClientList(Of cFIPeerGroupPrice)(p)
            Dim pd = service.Translate(Of cFIPeerGroupPrice())(value.FIPeerGroupPriceDeletedList)
            t.cFIPeerGroupPriceDeletedList = New ClientList(Of cFIPeerGroupPrice)(pd)
            Dim mfig = service.Translate(Of cMFIGrouping())(value.MFIGroupingList)
            t.cMFIGroupingList = New ClientList(Of cMFIGrouping)(mfig)
            Dim dmfig = service.Translate(Of cMFIGrouping())(value.MFIGroupingDeletedList)
            t.cMFIGroupingDeletedList = New ClientList(Of cMFIGrouping)(dmfig)
            ' The returned cFI has its OriginalValues filled from this translation alone.
            Return t
        End Function

#End Region

    End Class
End Namespace
