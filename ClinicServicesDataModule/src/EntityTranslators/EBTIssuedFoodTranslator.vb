' Converts issued-food records both ways between cEBTIssuedFood and the EBTIssuedFood service
' object, following the same pattern as EBTIssuanceTranslator. FirstUseDt and LastUseDt are shown
' in local time, with the received values kept in AsSaved properties. Only a date whose local
' AsSaved still matches the shown value is sent back as received. New records get the current
' StfpID and UTC time; the login service supplies the StfpID when none was set here.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities

Namespace EntityTranslators
    Public Class EBTIssuedFoodTranslator
        Inherits EntityMapperTranslator(Of cEBTIssuedFood, EBTIssuedFood)

        ''' <summary>
        ''' StfpID for new records. Guid.Empty, left by the parameterless constructor, defers to the
        ''' login service in GetStfpID.
        ''' </summary>
        Private _stfpId As System.Guid
        ''' <summary>
        ''' Name cache keyed by user id. It stays Nothing until the constructor supplies it or
        ''' GetUserName first loads it.
        ''' </summary>
        Private _users As Dictionary(Of System.Guid, String)
        ''' <summary>
        ''' Initializes a new instance of the EBTIssuedFoodTranslator class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Initialises a new instance of the EBTIssuedFoodTranslator class.
        ''' </summary>
        Public Sub New(ByVal stfpId As System.Guid, ByVal users As Dictionary(Of System.Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' A non-empty value here overrides the login service lookup for new records; Guid.Empty
        ''' restores that lookup.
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

            ' Guid's default value is Guid.Empty, so both tests catch only the unset field. Each
            ' such call asks a new LoginService.
            If _stfpId.Equals(CType(Nothing, System.Guid)) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginSvc As ILoginService = New LoginService
                currentStfpID = loginSvc.GetStfpID()
            Else
                currentStfpID = _stfpId
            End If

            Return currentStfpID
        End Function

        Private Function GetUserName(ByVal id As System.Guid) As String
            Dim userName As String = String.Empty

            ' The dictionary is fetched once and reused. A lookup of an absent id, or a failed
            ' load that returns Nothing, yields an empty string.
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
        ''' Translates cEBTIssuedFood to EBTIssuedFood.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService,
                                                       ByVal value As cEBTIssuedFood) As EBTIssuedFood

            Dim result As New EBTIssuedFood

            ' The new and changed flags carry over so the service side can choose between insert
            ' and update.
            CType(result, WICBusinessObject).isNew = CType(value, cWICBusinessObject).isNew
            CType(result, WICBusinessObject).isChanged = CType(value, cWICBusinessObject).isChanged

            result.ID = value.ID
            result.EBTI_ID = value.EBTI_ID
            result.PCon_ID = value.PCon_ID
            result.DirectShipIn = value.DirectShipIn

            ' New records are stamped with the current StfpID and UtcNow. Existing records keep
            ' the stamp they were loaded with.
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
            result.Quantity = value.Quantity
            ' Sends the received value when the date was not edited. For example,
            ' FirstUseDtAsSaved 08:00 UTC in a UTC+2 zone gives 10:00 locally. If FirstUseDt is
            ' still 10:00, the 08:00 value goes back; any other value is sent unconverted.
            If value.FirstUseDtAsSaved.ToLocalTime.Equals(value.FirstUseDt) Then
                result.FirstUseDt = value.FirstUseDtAsSaved
            Else
                result.FirstUseDt = value.FirstUseDt
            End If
            ' LastUseDt follows the same rule as FirstUseDt, compared against its own AsSaved
            ' value.
            If value.LastUseDtAsSaved.ToLocalTime.Equals(value.LastUseDt) Then
                result.LastUseDt = value.LastUseDtAsSaved
            Else
                result.LastUseDt = value.LastUseDt
            End If
            Return result

        End Function

        ''' <summary>
        ''' Translates EBTIssuedFood to cEBTIssuedFood.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService,
                                                       ByVal value As EBTIssuedFood) As cEBTIssuedFood

            Dim result As New cEBTIssuedFood
            ' Emptied before each field is recorded under its property name, so the snapshot
            ' reflects only this load.
            CType(result, cWICBusinessObject).OriginalValues.Clear()

            result.ID = value.ID
            CType(result, cWICBusinessObject).OriginalValues.Add("ID", value.ID)

            result.EBTI_ID = value.EBTI_ID
            CType(result, cWICBusinessObject).OriginalValues.Add("EBTI_ID", value.EBTI_ID)

            result.PCon_ID = value.PCon_ID
            CType(result, cWICBusinessObject).OriginalValues.Add("PCon_ID", value.PCon_ID)

            result.DirectShipIn = value.DirectShipIn
            CType(result, cWICBusinessObject).OriginalValues.Add("DirectShipIn", value.DirectShipIn)

            result.InsertStfpID = value.InsertStfpID
            CType(result, cWICBusinessObject).OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            result.InsertDt = value.InsertDt
            CType(result, cWICBusinessObject).OriginalValues.Add("InsertDt", value.InsertDt)
            ' InsertDt and its snapshot stay as received; the local-time copy goes only to
            ' LocalInsertDt.
            CType(result, cWICBusinessObject).LocalInsertDt = value.InsertDt.ToLocalTime

            result.Quantity = value.Quantity
            CType(result, cWICBusinessObject).OriginalValues.Add("Quantity", value.Quantity)

            ' FirstUseDtAsSaved keeps the received value so BusinessToService can detect whether
            ' the local FirstUseDt changed.
            result.FirstUseDt = value.FirstUseDt.ToLocalTime
            result.FirstUseDtAsSaved = value.FirstUseDt
            ' The date part comes from the local value, not the one as received, so it falls on
            ' the same day as FirstUseDt.
            result.FirstUseDtDate = value.FirstUseDt.ToLocalTime.Date
            ' The snapshot takes the local date, matching the property as shown rather than the
            ' received value.
            CType(result, cWICBusinessObject).OriginalValues.Add("FirstUseDt", result.FirstUseDt)

            result.LastUseDt = value.LastUseDt.ToLocalTime
            result.LastUseDtAsSaved = value.LastUseDt
            ' Like FirstUseDtDate, this date part comes from the local value.
            result.LastUseDtDate = value.LastUseDt.ToLocalTime.Date
            CType(result, cWICBusinessObject).OriginalValues.Add("LastUseDt", result.LastUseDt)

            Return result

        End Function


    End Class
End Namespace
