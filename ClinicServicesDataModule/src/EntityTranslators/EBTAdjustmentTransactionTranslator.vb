' Converts an EBT adjustment transaction between the client-side cEBTAdjustmentTransaction and the
' service EBTAdjustmentTransaction, in both directions. Going to the service, new records are
' stamped with a staff id and the current UTC time, and each date is either restored from its
' stored AsSaved value or taken as edited. Coming from the service, dates are shown in local time,
' the raw values are kept in the AsSaved properties, and OriginalValues is filled for later change
' tracking. The food line lists on both sides are converted through the shared translator service
' rather than in this class.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Infrastructure.Library

Namespace EntityTranslators
Public Class EBTAdjustmentTransactionTranslator
    Inherits EntityMapperTranslator(Of cEBTAdjustmentTransaction, EBTAdjustmentTransaction)

    ''' <summary>
    ''' Staff id used for InsertStfpID on new records; Guid.Empty means it has not been supplied.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Map from user id to user name, filled on first lookup when the constructor did not supply
    ''' it.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)

    Public Sub New()
        MyBase.New()
    End Sub

    Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
        _stfpId = stfpId
        _users = users
    End Sub

#Region "Properties"
    Public Overridable Property StfpID As Guid
        Get
            Return _stfpId
        End Get
        Set(value As Guid)
            _stfpId = value
        End Set
    End Property


#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Returns the staff id given to this translator, or asks a new LoginService when none was set.
    ''' The login value is fetched on each call and is not stored back into _stfpId.
    ''' </summary>
    Private Function GetStfpID() As Guid
        Dim Id As Guid = Guid.Empty

        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            Id = (New LoginService).GetStfpID
        Else
            Id = _stfpId
        End If

        Return Id
    End Function

    ''' <summary>
    ''' Returns String.Empty when the id is not in the map or no map could be loaded. After the
    ''' first call the loaded map is reused.
    ''' </summary>
    Private Function GetUserName(id As Guid) As String
        Dim userName As String = String.Empty

        If _users Is Nothing Then
            Dim _loginService As ILoginService = New LoginService
            _users = _loginService.GetUserNames()
        End If

        If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
            userName = _users.Item(id)
        End If

        Return userName
    End Function

#End Region

#Region "Translate Methods"
    ''' <summary>
    ''' Translate from the Biz Entity to the Service Business Object
    ''' </summary>
    ''' <param name="service"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cEBTAdjustmentTransaction) As EBTAdjustmentTransaction

        '  Auto Generated translation.  Description property 
        '  was removed during generation requiring manual edit
        Dim result As EBTAdjustmentTransaction

        result = New EBTAdjustmentTransaction

        With value
            result.isNew = .isNew
            result.isChanged = .isChanged
            ' Use explict property transfer to avoid
            ' transfer of other cWICBusinessObject values
            result.ID = .ID
            result.EBTC_ID = .EBTC_ID

            ' Only new records get the current staff id and time; existing records keep their
            ' stored insert values so the service sees no change to them.
            If .isNew Then
                result.InsertStfpID = GetStfpID()
            Else
                result.InsertStfpID = .InsertStfpID
            End If
            If .isNew Then
                ' Stored in UTC; ServiceToBusiness converts it back to LocalInsertDt for display.
                result.InsertDt = DateTime.UtcNow()
            Else
                result.InsertDt = .InsertDt
            End If
            result.TransTypeCd = .TransTypeCd

            ' For example, a service value of 14:00 UTC is shown as 09:00 in a UTC-5 zone. If the
            ' user leaves it at 09:00, AsSaved.ToLocalTime equals it and the original UTC value is
            ' sent. If the user changes it to 10:00, the values differ and the local 10:00 is sent
            ' instead.
            If Not .TransactionDt Is Nothing AndAlso _
       Not .TransactionDtAsSaved Is Nothing AndAlso _
       .TransactionDtAsSaved.Value.ToLocalTime.Equals(.TransactionDt.Value) Then
                'Here we know that .TransactionDt has NOT been edited
                'services expect the most precise value possible
                result.TransactionDt = .TransactionDtAsSaved
            ElseIf .TransactionDt IsNot Nothing OrElse _
                   .TransactionDtAsSaved IsNot Nothing Then
                'Here we assume that .TransactionDt has been edited 
                'or else is new and should have a value
                result.TransactionDt = .TransactionDt
            Else
                ' Reached only when both values are Nothing, so Nothing is sent.
                result.TransactionDt = .TransactionDtAsSaved
            End If
            ' Same unchanged-or-edited test as TransactionDt, applied to SendDt.
            If Not .SendDt Is Nothing AndAlso _
       Not .SendDtAsSaved Is Nothing AndAlso _
       .SendDtAsSaved.Value.ToLocalTime.Equals(.SendDt.Value) Then
                'Here we know that .SendDt has NOT been edited
                'services expect the most precise value possible
                result.SendDt = .SendDtAsSaved
            ElseIf .SendDt IsNot Nothing OrElse _
                   .SendDtAsSaved IsNot Nothing Then
                'Here we assume that .SendDt has been edited 
                'or else is new and should have a value
                result.SendDt = .SendDt
            Else
                result.SendDt = .SendDtAsSaved
            End If
            result.SendFileNm = .SendFileNm
            result.ReadCardContentsXML = .ReadCardContentsXML
            result.ManAdjReasonCd = .ManAdjReasonCd
            result.ManAdjReason = .ManAdjReason
            result.InitiatingUserID = .InitiatingUserID
            result.WorkstationID = .WorkstationID

            ' Live and deleted food lines go as separate arrays. Each list is converted by the
            ' translator service registered for EBTAdjustmentFood.
            result.EBTAdjustmentFoodList = service.Translate(Of EBTAdjustmentFood())(.cEBTAdjustmentFoodList.ToArray)
            result.EBTAdjustmentFoodDeletedList = service.Translate(Of EBTAdjustmentFood())(.cEBTAdjustmentFoodDeletedList.ToArray)
        End With

        Return result

    End Function


    ''' <summary>
    ''' Translate from the Service Business Object to the Biz Entity
    ''' </summary>
    ''' <param name="service"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As EBTAdjustmentTransaction) As cEBTAdjustmentTransaction

        '  Auto Generated translation.  Description property 
        '  was removed during generation requiring manual edit


        Dim result As cEBTAdjustmentTransaction = Nothing

        result = New cEBTAdjustmentTransaction


        With value
            ' Cleared first so that only the values loaded here count as the originals for this
            ' object.
            result.OriginalValues.Clear()


            result.ID = .ID
            result.OriginalValues.Add("ID", .ID)
            result.EBTC_ID = .EBTC_ID
            result.OriginalValues.Add("EBTC_ID", .EBTC_ID)
            result.InsertStfpID = .InsertStfpID
            result.OriginalValues.Add("InsertStfpID", .InsertStfpID)
            result.InsertDt = .InsertDt
            result.OriginalValues.Add("InsertDt", .InsertDt)
            ' Derived for display only and not recorded in OriginalValues.
            result.LocalInsertDt = .InsertDt.ToLocalTime
            result.TransTypeCd = .TransTypeCd
            result.OriginalValues.Add("TransTypeCd", .TransTypeCd)

            ' AsSaved keeps the service value for the comparison in BusinessToService; the Date
            ' part is taken after the local conversion.
            If Not .TransactionDt Is Nothing Then
                result.TransactionDt = .TransactionDt.Value.ToLocalTime
                result.TransactionDtAsSaved = .TransactionDt
                result.TransactionDtDate = .TransactionDt.Value.ToLocalTime.Date
            Else
                result.TransactionDt = .TransactionDt
                result.TransactionDtAsSaved = .TransactionDt
                result.TransactionDtDate = Nothing
            End If
            ' The local-time value is recorded, so it can be compared directly with what the user
            ' edits.
            result.OriginalValues.Add("TransactionDt", result.TransactionDt)

            If Not .SendDt Is Nothing Then
                result.SendDt = .SendDt.Value.ToLocalTime
                result.SendDtAsSaved = .SendDt
                result.SendDtDate = .SendDt.Value.ToLocalTime.Date
            Else
                result.SendDt = .SendDt
                result.SendDtAsSaved = .SendDt
                result.SendDtDate = Nothing
            End If
            result.OriginalValues.Add("SendDt", result.SendDt)
            result.SendFileNm = .SendFileNm
            result.OriginalValues.Add("SendFileNm", .SendFileNm)
            result.ReadCardContentsXML = .ReadCardContentsXML
            result.OriginalValues.Add("ReadCardContentsXML", .ReadCardContentsXML)
            result.ManAdjReasonCd = .ManAdjReasonCd
            result.OriginalValues.Add("ManAdjReasonCd", .ManAdjReasonCd)
            result.ManAdjReason = .ManAdjReason
            result.OriginalValues.Add("ManAdjReason", .ManAdjReason)
            ' Read from the service but not copied back in BusinessToService, and not recorded in
            ' OriginalValues.
            result.UniqueNr = .UniqueNr

            ' Copied in both directions but not tracked in OriginalValues.
            result.WorkstationID = .WorkstationID
            result.InitiatingUserID = .InitiatingUserID

            ' The translated array is wrapped in a ClientList, because the client entity exposes
            ' its food lines as lists rather than arrays.
            Dim eBTAdjustmentFoodList() As cEBTAdjustmentFood = service.Translate(Of cEBTAdjustmentFood())(.EBTAdjustmentFoodList)
            result.cEBTAdjustmentFoodList = New ClientList(Of cEBTAdjustmentFood)(eBTAdjustmentFoodList)

            Dim eBTAdjustmentFoodDeletedList() As cEBTAdjustmentFood = service.Translate(Of cEBTAdjustmentFood())(.EBTAdjustmentFoodDeletedList)
            result.cEBTAdjustmentFoodDeletedList = New ClientList(Of cEBTAdjustmentFood)(eBTAdjustmentFoodDeletedList)

        End With

        Return result


    End Function

#End Region

End Class
End Namespace
