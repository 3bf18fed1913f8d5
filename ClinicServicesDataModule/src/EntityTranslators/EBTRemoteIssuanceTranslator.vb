' Converts remote issuance records both ways between cEBTRemoteIssuance and the EBTRemoteIssuance
' service object, through EntityMapperTranslator overrides. The translator service also converts
' the current and deleted food lists. Loading turns IssueDt, SentAvailableDt and CancelDt into
' local time and keeps each received value in an AsSaved property. It also records the loaded
' values in OriginalValues. Saving sends an unedited date back as received and an edited one as
' shown. New records are stamped with the current StfpID, from the login service when none was
' given, and the current UTC time.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities

Namespace EntityTranslators
    Public Class EBTRemoteIssuanceTranslator
        Inherits EntityMapperTranslator(Of cEBTRemoteIssuance, EBTRemoteIssuance)

        ''' <summary>
        ''' StfpID used for new records. Guid.Empty, the default from the parameterless constructor,
        ''' makes GetStfpID ask the login service.
        ''' </summary>
        Private _stfpId As System.Guid
        ''' <summary>
        ''' User names keyed by id. This stays Nothing until the constructor supplies it or
        ''' GetUserName first loads it.
        ''' </summary>
        Private _users As Dictionary(Of System.Guid, String)
        ''' <summary>
        ''' Initializes a new instance of the EBTRemoteIssuanceTranslator class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Initialises a new instance of the EBTRemoteIssuanceTranslator class.
        ''' </summary>
        Public Sub New(ByVal stfpId As System.Guid, ByVal users As Dictionary(Of System.Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' A non-empty value set here replaces the login service lookup for new records; Guid.Empty
        ''' brings the lookup back.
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

            ' CType(Nothing, Guid) equals Guid.Empty, so both tests catch only the unset field. A
            ' new LoginService is created on each such call, without caching.
            If _stfpId.Equals(CType(Nothing, System.Guid)) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginSvc As ILoginService = New LoginService
                currentStfpID = loginSvc.GetStfpID()
            Else
                currentStfpID = _stfpId
            End If

            Return currentStfpID
        End Function

        ''' <summary>
        ''' Returns the name for id, or an empty string when the id is absent or the dictionary
        ''' could not be loaded.
        ''' </summary>
        Private Function GetUserName(ByVal id As System.Guid) As String
            Dim userName As String = String.Empty

            ' Loads all names once and keeps them in _users. If the service returns Nothing, the
            ' next call tries again.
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
        ''' Translates cEBTRemoteIssuance to EBTRemoteIssuance.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService,
                                                       ByVal value As cEBTRemoteIssuance) As EBTRemoteIssuance

            Dim result As New EBTRemoteIssuance

            ' New and changed flags carry over so the service side can tell an insert from an
            ' update.
            CType(result, WICBusinessObject).isNew = CType(value, cWICBusinessObject).isNew
            CType(result, WICBusinessObject).isChanged = CType(value, cWICBusinessObject).isChanged

            result.ID = value.ID
            result.EBTC_ID = value.EBTC_ID
            result.Vend_ID = value.Vend_ID
            result.RemoteRefNr = value.RemoteRefNr
            result.StatusCd = value.StatusCd
            result.AvailFileNm = value.AvailFileNm
            result.LoadFileNm = value.LoadFileNm
            result.EBTIssueTypeCd = value.EBTIssueTypeCd
            result.ProrationOverrideCd = value.ProrationOverrideCd
            ' Only new records take the current StfpID and UtcNow. Existing records keep their
            ' loaded insert stamp, so an update does not rewrite it.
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
            ' An unedited IssueDt goes back as received. For example, IssueDtAsSaved 14:00 UTC in
            ' a UTC-5 zone shows as 09:00. If IssueDt is still 09:00, the 14:00 value is sent; an
            ' edited 11:00 is sent unconverted.
            If value.IssueDtAsSaved.ToLocalTime.Equals(value.IssueDt) Then
                result.IssueDt = value.IssueDtAsSaved
            Else
                result.IssueDt = value.IssueDt
            End If
            ' AndAlso binds tighter than OrElse, so AsSaved is sent when both dates hold values
            ' and the local AsSaved matches, or when both are Nothing. Otherwise SentAvailableDt
            ' goes out: a newly set date, an edited one, or Nothing when a saved date was cleared.
            If value.SentAvailableDt.HasValue AndAlso value.SentAvailableDtAsSaved.HasValue AndAlso value.SentAvailableDtAsSaved.Value.ToLocalTime.Equals(value.SentAvailableDt.Value) OrElse Not value.SentAvailableDt.HasValue AndAlso Not value.SentAvailableDtAsSaved.HasValue Then
                result.SentAvailableDt = value.SentAvailableDtAsSaved
            Else
                result.SentAvailableDt = value.SentAvailableDt
            End If
            ' CancelDt follows the same rule as SentAvailableDt. Clearing a saved cancel date
            ' sends Nothing, and setting one where none was saved sends the new value.
            If value.CancelDt.HasValue AndAlso value.CancelDtAsSaved.HasValue AndAlso value.CancelDtAsSaved.Value.ToLocalTime.Equals(value.CancelDt.Value) OrElse Not value.CancelDt.HasValue AndAlso Not value.CancelDtAsSaved.HasValue Then
                result.CancelDt = value.CancelDtAsSaved
            Else
                result.CancelDt = value.CancelDt
            End If
            result.ProrationReissueOverrideCd = value.ProrationReissueOverrideCd
            ' The food children, current and deleted, pass through the same translator service so
            ' their own translators handle their dates and stamps.
            result.EBTRemoteIssuedFoodList = service.Translate(Of EBTRemoteIssuedFood())(value.cEBTRemoteIssuedFoodList.ToArray)
            result.EBTRemoteIssuedFoodDeletedList = service.Translate(Of EBTRemoteIssuedFood())(value.cEBTRemoteIssuedFoodDeletedList.ToArray)
            Return result

        End Function

        ''' <summary>
        ''' Translates EBTRemoteIssuance to cEBTRemoteIssuance.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService,
                                                       ByVal value As EBTRemoteIssuance) As cEBTRemoteIssuance

            Dim result As New cEBTRemoteIssuance
            ' Emptied so the snapshot holds only the values recorded below, each under its
            ' property name.
            CType(result, cWICBusinessObject).OriginalValues.Clear()

            result.ID = value.ID
            CType(result, cWICBusinessObject).OriginalValues.Add("ID", value.ID)

            result.EBTC_ID = value.EBTC_ID
            CType(result, cWICBusinessObject).OriginalValues.Add("EBTC_ID", value.EBTC_ID)

            result.Vend_ID = value.Vend_ID
            CType(result, cWICBusinessObject).OriginalValues.Add("Vend_ID", value.Vend_ID)

            result.RemoteRefNr = value.RemoteRefNr
            CType(result, cWICBusinessObject).OriginalValues.Add("RemoteRefNr", value.RemoteRefNr)

            result.StatusCd = value.StatusCd
            CType(result, cWICBusinessObject).OriginalValues.Add("StatusCd", value.StatusCd)

            result.AvailFileNm = value.AvailFileNm
            CType(result, cWICBusinessObject).OriginalValues.Add("AvailFileNm", value.AvailFileNm)

            result.LoadFileNm = value.LoadFileNm
            CType(result, cWICBusinessObject).OriginalValues.Add("LoadFileNm", value.LoadFileNm)

            result.EBTIssueTypeCd = value.EBTIssueTypeCd
            CType(result, cWICBusinessObject).OriginalValues.Add("EBTIssueTypeCd", value.EBTIssueTypeCd)

            result.ProrationOverrideCd = value.ProrationOverrideCd
            CType(result, cWICBusinessObject).OriginalValues.Add("ProrationOverrideCd", value.ProrationOverrideCd)

            result.InsertStfpID = value.InsertStfpID
            CType(result, cWICBusinessObject).OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            result.InsertDt = value.InsertDt
            CType(result, cWICBusinessObject).OriginalValues.Add("InsertDt", value.InsertDt)
            ' InsertDt and its snapshot stay as received; LocalInsertDt alone holds the local-time
            ' copy.
            CType(result, cWICBusinessObject).LocalInsertDt = value.InsertDt.ToLocalTime

            ' IssueDt is shown in local time, and IssueDtAsSaved keeps the received value for the
            ' save-time comparison.
            result.IssueDt = value.IssueDt.ToLocalTime
            result.IssueDtAsSaved = value.IssueDt
            ' Taken from the local value, so it matches the local IssueDt's day.
            result.IssueDtDate = value.IssueDt.ToLocalTime.Date
            ' The snapshot records the local IssueDt so it compares directly with the property as
            ' shown.
            CType(result, cWICBusinessObject).OriginalValues.Add("IssueDt", result.IssueDt)

            ' With no SentAvailableDt, both the value and its AsSaved stay Nothing, which
            ' BusinessToService treats as unchanged.
            If value.SentAvailableDt.HasValue Then
                result.SentAvailableDt = value.SentAvailableDt.Value.ToLocalTime
                result.SentAvailableDtAsSaved = value.SentAvailableDt
                result.SentAvailableDtDate = value.SentAvailableDt.Value.ToLocalTime.Date
            Else
                result.SentAvailableDt = value.SentAvailableDt
                result.SentAvailableDtAsSaved = value.SentAvailableDt
                result.SentAvailableDtDate = Nothing
            End If
            ' The snapshot takes the local SentAvailableDt, or Nothing.
            CType(result, cWICBusinessObject).OriginalValues.Add("SentAvailableDt", result.SentAvailableDt)

            ' CancelDt is handled like SentAvailableDt: converted to local time when present,
            ' otherwise left Nothing alongside its AsSaved.
            If value.CancelDt.HasValue Then
                result.CancelDt = value.CancelDt.Value.ToLocalTime
                result.CancelDtAsSaved = value.CancelDt
                result.CancelDtDate = value.CancelDt.Value.ToLocalTime.Date
            Else
                result.CancelDt = value.CancelDt
                result.CancelDtAsSaved = value.CancelDt
                result.CancelDtDate = Nothing
            End If
            ' The snapshot takes the local CancelDt, or Nothing.
            CType(result, cWICBusinessObject).OriginalValues.Add("CancelDt", result.CancelDt)

            result.ProrationReissueOverrideCd = value.ProrationReissueOverrideCd
            CType(result, cWICBusinessObject).OriginalValues.Add("ProrationReissueOverrideCd", value.ProrationReissueOverrideCd)

            ' Translated arrays are wrapped in ClientList objects for both current and deleted
            ' food children.
            Dim cEBTRemoteIssuedFoodList() As cEBTRemoteIssuedFood = service.Translate(Of cEBTRemoteIssuedFood())(value.EBTRemoteIssuedFoodList)
            result.cEBTRemoteIssuedFoodList = New ClientList(Of cEBTRemoteIssuedFood)(cEBTRemoteIssuedFoodList)

            Dim cEBTRemoteIssuedFoodDeletedList() As cEBTRemoteIssuedFood = service.Translate(Of cEBTRemoteIssuedFood())(value.EBTRemoteIssuedFoodDeletedList)
            result.cEBTRemoteIssuedFoodDeletedList = New ClientList(Of cEBTRemoteIssuedFood)(cEBTRemoteIssuedFoodDeletedList)

            Return result

        End Function


    End Class
End Namespace
