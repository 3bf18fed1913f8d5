Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Infrastructure.Library

Namespace EntityTranslators
''' <summary>
''' Maps one food item of an adjustment between the client entity and the service object. New rows
''' are stamped with the staff ID from the constructor or, if that is empty, from the login service.
''' </summary>
Public Class EBTAdjustmentFoodTranslator
    Inherits EntityMapperTranslator(Of cEBTAdjustmentFood, EBTAdjustmentFood)

    Private _stfpId As Guid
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
    ''' An empty staff ID, including the default left by the parameterless constructor, falls back
    ''' to a login service call each time; the result is not kept.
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
    ''' The name map is loaded on first use and kept; while it stays Nothing each call asks again.
    ''' An unknown ID gives an empty string.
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
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cEBTAdjustmentFood) As EBTAdjustmentFood

        '  Auto Generated translation.  Description property 
        '  was removed during generation requiring manual edit
        Dim result As EBTAdjustmentFood

        result = New EBTAdjustmentFood

        With value
            result.isNew = .isNew
            result.isChanged = .isChanged
            ' Use explict property transfer to avoid
            ' transfer of other cWICBusinessObject values
            result.ID = .ID
            result.EBTA_ID = .EBTA_ID
            result.PCon_ID = .PCon_ID

            ' Only new rows take the current staff ID; existing rows keep their first inserter so
            ' an update never rewrites it.
            If .isNew Then
                result.InsertStfpID = GetStfpID()
            Else
                result.InsertStfpID = .InsertStfpID
            End If

            ' The client holds local time while AsSaved keeps the service value. If the saved
            ' value converted to local still matches, it is sent back as is, keeping its
            ' precision; e.g. 14:00 UTC shown as 16:00 at UTC+2 goes back as 14:00.
            If Not .FirstUseDt Is Nothing AndAlso _
       Not .FirstUseDtAsSaved Is Nothing AndAlso _
       .FirstUseDtAsSaved.Value.ToLocalTime.Equals(.FirstUseDt.Value) Then
                'Here we know that .FirstUseDt has NOT been edited
                'services expect the most precise value possible
                result.FirstUseDt = .FirstUseDtAsSaved
            ' Edited, cleared or newly set: the client value, possibly Nothing, is sent.
            ElseIf .FirstUseDt IsNot Nothing OrElse _
                   .FirstUseDtAsSaved IsNot Nothing Then
                'Here we assume that .FirstUseDt has been edited 
                'or else is new and should have a value
                result.FirstUseDt = .FirstUseDt
            Else
                result.FirstUseDt = .FirstUseDtAsSaved
            End If
            If Not .LastUseDt Is Nothing AndAlso _
       Not .LastUseDtAsSaved Is Nothing AndAlso _
       .LastUseDtAsSaved.Value.ToLocalTime.Equals(.LastUseDt.Value) Then
                'Here we know that .LastUseDt has NOT been edited
                'services expect the most precise value possible
                result.LastUseDt = .LastUseDtAsSaved
            ElseIf .LastUseDt IsNot Nothing OrElse _
                   .LastUseDtAsSaved IsNot Nothing Then
                'Here we assume that .LastUseDt has been edited 
                'or else is new and should have a value
                result.LastUseDt = .LastUseDt
            Else
                result.LastUseDt = .LastUseDtAsSaved
            End If
            result.Quantity = .Quantity

            ' Insert time is set in UTC only for new rows; existing rows send back the stored
            ' value.
            If .isNew Then
                result.InsertDt = DateTime.UtcNow()
            Else
                result.InsertDt = .InsertDt
            End If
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
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As EBTAdjustmentFood) As cEBTAdjustmentFood

        '  Auto Generated translation.  Description property 
        '  was removed during generation requiring manual edit


        Dim result As cEBTAdjustmentFood = Nothing

        result = New cEBTAdjustmentFood


        With value
            result.OriginalValues.Clear()


            result.ID = .ID
            result.OriginalValues.Add("ID", .ID)
            result.EBTA_ID = .EBTA_ID
            result.OriginalValues.Add("EBTA_ID", .EBTA_ID)
            result.PCon_ID = .PCon_ID
            result.OriginalValues.Add("PCon_ID", .PCon_ID)
            result.InsertStfpID = .InsertStfpID
            result.OriginalValues.Add("InsertStfpID", .InsertStfpID)

            ' The raw service value is kept in AsSaved for the comparison in BusinessToService.
            ' The Date part is taken after the local conversion.
            If Not .FirstUseDt Is Nothing Then
                result.FirstUseDt = .FirstUseDt.Value.ToLocalTime
                result.FirstUseDtAsSaved = .FirstUseDt
                result.FirstUseDtDate = .FirstUseDt.Value.ToLocalTime.Date
            Else
                result.FirstUseDt = .FirstUseDt
                result.FirstUseDtAsSaved = .FirstUseDt
                result.FirstUseDtDate = Nothing
            End If
            ' The baseline holds the local value, the same form as the property, so an unedited
            ' field compares equal.
            result.OriginalValues.Add("FirstUseDt", result.FirstUseDt)

            If Not .LastUseDt Is Nothing Then
                result.LastUseDt = .LastUseDt.Value.ToLocalTime
                result.LastUseDtAsSaved = .LastUseDt
                result.LastUseDtDate = .LastUseDt.Value.ToLocalTime.Date
            Else
                result.LastUseDt = .LastUseDt
                result.LastUseDtAsSaved = .LastUseDt
                result.LastUseDtDate = Nothing
            End If
            result.OriginalValues.Add("LastUseDt", result.LastUseDt)
            result.Quantity = .Quantity
            result.OriginalValues.Add("Quantity", .Quantity)
            result.InsertDt = .InsertDt
            result.OriginalValues.Add("InsertDt", .InsertDt)
            ' LocalInsertDt is for display; InsertDt stays as received so it round-trips
            ' unchanged.
            result.LocalInsertDt = .InsertDt.ToLocalTime


        End With

        Return result


    End Function

#End Region

End Class
End Namespace
