' Converts peer-group price records in both directions between the client entity and the
' clinic-services object, through the two EntityMapperTranslator overrides. BusinessToService
' copies the key and the two amounts, then fills the insert and modify audit columns depending on
' whether the entity is new or changed. The acting staff id comes from GetStfpID.
' ServiceToBusiness copies every field back and records each raw value in OriginalValues, then
' adds local times, formatted dates and the modifier's name looked up through GetUserName. The
' staff id and name map are instance state shared by both helpers.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators

Public Class FIPeerGroupPriceTranslator
    Inherits EntityMapperTranslator(Of cFIPeerGroupPrice, TALMEBEX.Services.ClinicServices.BusinessObjects.FIPeerGroupPrice)

#Region "Instance Variables"
    Private _stfpId As System.Guid
    ''' <summary>
    ''' Maps a staff id to a display name. When it is Nothing, it is filled from the login service
    ''' the first time a name is needed.
    ''' </summary>
    Private _users As System.Collections.Generic.Dictionary(Of Guid, String)

#End Region
#Region "Constructors"
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Lets a caller provide the acting staff id and a preloaded name map, avoiding login-service
    ''' lookups.
    ''' </summary>
    Public Sub New(ByVal stfpId As System.Guid, ByVal users As Generic.Dictionary(Of Guid, String))
        Me._stfpId = stfpId
        Me._users = users
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' If property is not set as public then simply assign private property to public property
    ''' </summary>
    Public Overridable Property StfpID() As System.Guid
        Get
            ' A non-empty value here is what GetStfpID returns instead of asking the login
            ' service.
            Return Me._stfpId
        End Get
        Set(ByVal value As System.Guid)
            Me._stfpId = value
        End Set
    End Property

    Private Function GetStfpID() As Guid
        Dim value As Guid = Guid.Empty
        ' A Guid of Nothing equals Guid.Empty, so only an empty id triggers the lookup. The
        ' looked-up id is not kept, so each call repeats it.
        If Me._stfpId.Equals(Nothing) OrElse Me._stfpId.Equals(Guid.Empty) Then
            Dim loginService As ILoginService = New LoginController.Services.LoginService()
            value = loginService.GetStfpID
        Else
            value = Me._stfpId
        End If
        Return value
    End Function

    Private Function GetUserName(id As Guid) As String
        Dim user As String = String.Empty
        If Me._users Is Nothing Then
            Dim loginService As ILoginService = New LoginController.Services.LoginService()
            ' If the service returns Nothing, _users stays Nothing and the next call asks again.
            Me._users = loginService.GetUserNames
        End If
        If Me._users IsNot Nothing AndAlso Me._users.ContainsKey(id) Then
            ' Unknown ids, including Guid.Empty, give an empty string.
            user = Me._users(id)
        End If
        Return user
    End Function
#End Region

#Region "Protected Methods"
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cFIPeerGroupPrice) As TALMEBEX.Services.ClinicServices.BusinessObjects.FIPeerGroupPrice
        Dim rtnValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.FIPeerGroupPrice()
        With value
            rtnValue.isNew = .isNew
            rtnValue.isChanged = .isChanged

            rtnValue.ID = .ID
            rtnValue.FI_ID = .FI_ID
            rtnValue.PG_ID = .PG_ID
            rtnValue.NotToExceedAmt = .NotToExceedAmt
            ' Amounts are copied without rounding. A price of 2.49 leaves as 2.49 and comes back
            ' the same in both the property and OriginalValues.
            rtnValue.AvgPriceAmt = .AvgPriceAmt

            'audit columns
            If .isNew Then
                rtnValue.InsertStfpID = Me.GetStfpID()
            Else
                rtnValue.InsertStfpID = .InsertStfpID
            End If
            If .isNew Then
                rtnValue.InsertDt = DateTime.UtcNow
            Else
                rtnValue.InsertDt = .InsertDt
            End If

            ' Either flag restamps the modify columns. With both flags False, the values read
            ' earlier are sent back untouched.
            If .isChanged Or .isNew Then
                rtnValue.ModifyStfpID = Me.GetStfpID()
            Else
                rtnValue.ModifyStfpID = .ModifyStfpID
            End If

            If .isChanged Or .isNew Then
                rtnValue.ModifyDt = DateTime.UtcNow
            Else
                rtnValue.ModifyDt = .ModifyDt
            End If

        End With

        Return rtnValue

    End Function

    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.FIPeerGroupPrice) As cFIPeerGroupPrice
        Dim rtnValue As New cFIPeerGroupPrice()
        With rtnValue
            ' Cleared so it reflects only this read, keyed by property name.
            .OriginalValues.Clear()

            rtnValue.ID = value.ID
            .OriginalValues.Add("ID", value.ID)
            rtnValue.FI_ID = value.FI_ID
            .OriginalValues.Add("FI_ID", value.FI_ID)
            rtnValue.PG_ID = value.PG_ID
            .OriginalValues.Add("PG_ID", value.PG_ID)
            rtnValue.NotToExceedAmt = value.NotToExceedAmt
            .OriginalValues.Add("NotToExceedAmt", value.NotToExceedAmt)
            rtnValue.AvgPriceAmt = value.AvgPriceAmt
            .OriginalValues.Add("AvgPriceAmt", value.AvgPriceAmt)

            'audit columns
            .InsertStfpID = value.InsertStfpID
            .OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            .InsertDt = value.InsertDt
            .OriginalValues.Add("InsertDt", value.InsertDt)
            ' ToLocalTime treats an Unspecified Kind as UTC, in line with the UtcNow values
            ' written outbound.
            .LocalInsertDt = value.InsertDt.ToLocalTime
            .ModifyStfpID = value.ModifyStfpID
            .OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            .ModifiedUserName = Me.GetUserName(value.ModifyStfpID)
            .ModifyDt = value.ModifyDt
            .OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' This formats the UTC value, while LocalModifiedDate formats local time, so the two
            ' can differ by a day near midnight. The "/" uses the current culture's date
            ' separator.
            .ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            .LocalModifiedDt = value.ModifyDt.ToLocalTime
            .LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
        End With

        Return rtnValue
    End Function

#End Region


End Class

End Namespace
