' Converts issuance records in both directions between cEBTIssuance and the EBTIssuance service
' object. The base EntityMapperTranslator calls the two overrides, and IEntityTranslatorService
' converts each child list. Reading from the service side turns every date into local time and
' keeps the received value in a matching AsSaved property. It also fills OriginalValues with the
' loaded values. Writing back compares each local date with its AsSaved value, so an unedited date
' returns exactly as received. New records are stamped with the current StfpID and UTC time; the
' login service supplies the StfpID when the translator holds none.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities

Namespace EntityTranslators
    Public Class EBTIssuanceTranslator
        Inherits EntityMapperTranslator(Of cEBTIssuance, EBTIssuance)

        ''' <summary>
        ''' StfpID stamped on new records. Guid.Empty, the default left by the parameterless
        ''' constructor, makes GetStfpID ask the login service instead.
        ''' </summary>
        Private _stfpId As System.Guid
        ''' <summary>
        ''' User names keyed by id. This stays Nothing until the constructor supplies it or
        ''' GetUserName loads it on first lookup.
        ''' </summary>
        Private _users As Dictionary(Of System.Guid, String)
        ''' <summary>
        ''' Initializes a new instance of the EBTIssuanceTranslator class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Initialises a new instance of the EBTIssuanceTranslator class.
        ''' </summary>
        Public Sub New(ByVal stfpId As System.Guid, ByVal users As Dictionary(Of System.Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' Setting a non-empty value makes new records carry it. Setting Guid.Empty sends stamping
        ''' back to the login service lookup.
        ''' </summary>
        Public Overridable Property StfpID() As System.Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As System.Guid)
                _stfpId = value
            End Set
        End Property

        Private Function GetStfpID() As System.Guid
            Dim currentStfpID As System.Guid = System.Guid.Empty

            ' CType(Nothing, Guid) is itself Guid.Empty, so both tests match only the unset value.
            ' A new LoginService is created on every such call, and its answer is not kept.
            If _stfpId.Equals(CType(Nothing, System.Guid)) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginSvc As ILoginService = New LoginService
                currentStfpID = loginSvc.GetStfpID()
            Else
                currentStfpID = _stfpId
            End If

            Return currentStfpID
        End Function

        ''' <summary>
        ''' Returns the name for id, or an empty string when the id is absent or no dictionary could
        ''' be loaded.
        ''' </summary>
        Private Function GetUserName(ByVal id As System.Guid) As String
            Dim userName As String = String.Empty

            ' Loads the whole name dictionary once and keeps it in _users for later lookups. If
            ' the service returns Nothing, the load is tried again on the next call.
            If _users Is Nothing Then
                Dim loginSvc As ILoginService = New LoginService
                Me._users = loginSvc.GetUserNames
            End If

            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                userName = _users.Item(id)
            End If

            Return userName
        End Function

        ''' <summary>
        ''' Translates cEBTIssuance to EBTIssuance.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService,
                                                       ByVal value As cEBTIssuance) As EBTIssuance

            Dim result As New EBTIssuance

            ' Copies the new and changed flags across so the service side can tell inserts from
            ' updates.
            CType(result, WICBusinessObject).isNew = CType(value, cWICBusinessObject).isNew
            CType(result, WICBusinessObject).isChanged = CType(value, cWICBusinessObject).isChanged

            result.ID = value.ID
            result.EBTC_ID = value.EBTC_ID
            ' An unedited date goes back as received. For example, with IssueDtAsSaved at 14:00
            ' UTC in a UTC-5 zone, ToLocalTime gives 09:00. If IssueDt is still 09:00, the 14:00
            ' value is sent; if it was edited to 10:00, that 10:00 value is sent unconverted.
            If value.IssueDtAsSaved.ToLocalTime.Equals(value.IssueDt) Then
                result.IssueDt = value.IssueDtAsSaved
            Else
                result.IssueDt = value.IssueDt
            End If
            result.ProrationOverrideCd = value.ProrationOverrideCd
            ' Only new records get the current StfpID and a fresh UtcNow. Existing records keep
            ' their stored insert stamp, so updates leave it as it was.
            If CType(value, cWICBusinessObject).isNew Then
                result.InsertStfpID = Me.GetStfpID
            Else
                result.InsertStfpID = value.InsertStfpID
            End If
            If CType(value, cWICBusinessObject).isNew Then
                result.InsertDt = System.DateTime.UtcNow
            Else
                result.InsertDt = value.InsertDt
            End If
            result.EBTMailedReasonCd = value.EBTMailedReasonCd
            result.OfflineLoadIn = value.OfflineLoadIn
            result.EBTIssueTypeCd = value.EBTIssueTypeCd
            result.ProrationReissueOverrideCd = value.ProrationReissueOverrideCd
            ' AndAlso binds tighter than OrElse, so AsSaved is sent when both dates hold values
            ' and the local AsSaved matches SendDt, or when both are Nothing. Otherwise SendDt
            ' goes out: a newly set date, an edited one, or Nothing when a saved date was cleared.
            If value.SendDt.HasValue AndAlso value.SendDtAsSaved.HasValue AndAlso value.SendDtAsSaved.Value.ToLocalTime.Equals(value.SendDt.Value) OrElse Not value.SendDt.HasValue AndAlso Not value.SendDtAsSaved.HasValue Then
                result.SendDt = value.SendDtAsSaved
            Else
                result.SendDt = value.SendDt
            End If
            result.SendFileNm = value.SendFileNm
            result.ReadCardContentsXML = value.ReadCardContentsXML
            ' Current and deleted children both pass through the same translator service, so their
            ' own translators apply their own date and insert-stamp rules.
            result.EBTIssuedFoodList = service.Translate(Of EBTIssuedFood())(value.cEBTIssuedFoodList.ToArray)
            result.EBTIssuedFoodDeletedList = service.Translate(Of EBTIssuedFood())(value.cEBTIssuedFoodDeletedList.ToArray)
            result.EBTUniqueIssuanceList = service.Translate(Of EBTUniqueIssuance())(value.cEBTUniqueIssuanceList.ToArray)
            result.EBTUniqueIssuanceDeletedList = service.Translate(Of EBTUniqueIssuance())(value.cEBTUniqueIssuanceDeletedList.ToArray)
            Return result

        End Function

        ''' <summary>
        ''' Translates EBTIssuance to cEBTIssuance.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService,
                                                       ByVal value As EBTIssuance) As cEBTIssuance

            Dim result As New cEBTIssuance
            ' Emptied so the snapshot holds only the values loaded below, each under its property
            ' name.
            CType(result, cWICBusinessObject).OriginalValues.Clear()

            result.ID = value.ID
            CType(result, cWICBusinessObject).OriginalValues.Add("ID", value.ID)

            result.EBTC_ID = value.EBTC_ID
            CType(result, cWICBusinessObject).OriginalValues.Add("EBTC_ID", value.EBTC_ID)

            ' IssueDt is shown in local time, while IssueDtAsSaved keeps the received value for
            ' the comparison BusinessToService makes.
            result.IssueDt = value.IssueDt.ToLocalTime
            result.IssueDtAsSaved = value.IssueDt
            ' Taken from the local value, so it matches the local IssueDt's day.
            result.IssueDtDate = value.IssueDt.ToLocalTime.Date
            ' The snapshot takes the local IssueDt, not the received one, so it lines up with the
            ' property as shown.
            CType(result, cWICBusinessObject).OriginalValues.Add("IssueDt", result.IssueDt)

            result.ProrationOverrideCd = value.ProrationOverrideCd
            CType(result, cWICBusinessObject).OriginalValues.Add("ProrationOverrideCd", value.ProrationOverrideCd)

            result.InsertStfpID = value.InsertStfpID
            CType(result, cWICBusinessObject).OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            result.InsertDt = value.InsertDt
            CType(result, cWICBusinessObject).OriginalValues.Add("InsertDt", value.InsertDt)
            ' InsertDt and its snapshot stay as received; only LocalInsertDt carries the
            ' local-time copy.
            CType(result, cWICBusinessObject).LocalInsertDt = value.InsertDt.ToLocalTime

            result.EBTMailedReasonCd = value.EBTMailedReasonCd
            CType(result, cWICBusinessObject).OriginalValues.Add("EBTMailedReasonCd", value.EBTMailedReasonCd)

            result.OfflineLoadIn = value.OfflineLoadIn
            CType(result, cWICBusinessObject).OriginalValues.Add("OfflineLoadIn", value.OfflineLoadIn)

            result.EBTIssueTypeCd = value.EBTIssueTypeCd
            CType(result, cWICBusinessObject).OriginalValues.Add("EBTIssueTypeCd", value.EBTIssueTypeCd)

            result.ProrationReissueOverrideCd = value.ProrationReissueOverrideCd
            CType(result, cWICBusinessObject).OriginalValues.Add("ProrationReissueOverrideCd", value.ProrationReissueOverrideCd)

            ' With no SendDt, both SendDt and SendDtAsSaved stay Nothing, which BusinessToService
            ' treats as unchanged.
            If value.SendDt.HasValue Then
                result.SendDt = value.SendDt.Value.ToLocalTime
                result.SendDtAsSaved = value.SendDt
                result.SendDtDate = value.SendDt.Value.ToLocalTime.Date
            Else
                result.SendDt = value.SendDt
                result.SendDtAsSaved = value.SendDt
                result.SendDtDate = Nothing
            End If
            CType(result, cWICBusinessObject).OriginalValues.Add("SendDt", result.SendDt)

            result.SendFileNm = value.SendFileNm
            CType(result, cWICBusinessObject).OriginalValues.Add("SendFileNm", value.SendFileNm)

            result.ReadCardContentsXML = value.ReadCardContentsXML
            CType(result, cWICBusinessObject).OriginalValues.Add("ReadCardContentsXML", value.ReadCardContentsXML)

            ' Each translated array is wrapped in a ClientList, for both current and deleted
            ' children.
            Dim cEBTIssuedFoodList() As cEBTIssuedFood = service.Translate(Of cEBTIssuedFood())(value.EBTIssuedFoodList)
            result.cEBTIssuedFoodList = New ClientList(Of cEBTIssuedFood)(cEBTIssuedFoodList)

            Dim cEBTIssuedFoodDeletedList() As cEBTIssuedFood = service.Translate(Of cEBTIssuedFood())(value.EBTIssuedFoodDeletedList)
            result.cEBTIssuedFoodDeletedList = New ClientList(Of cEBTIssuedFood)(cEBTIssuedFoodDeletedList)

            Dim cEBTUniqueIssuanceList() As cEBTUniqueIssuance = service.Translate(Of cEBTUniqueIssuance())(value.EBTUniqueIssuanceList)
            result.cEBTUniqueIssuanceList = New ClientList(Of cEBTUniqueIssuance)(cEBTUniqueIssuanceList)

            Dim cEBTUniqueIssuanceDeletedList() As cEBTUniqueIssuance = service.Translate(Of cEBTUniqueIssuance())(value.EBTUniqueIssuanceDeletedList)
            result.cEBTUniqueIssuanceDeletedList = New ClientList(Of cEBTUniqueIssuance)(cEBTUniqueIssuanceDeletedList)

            Return result

        End Function


    End Class
End Namespace
