' Converts an income determination detail line between the client entity cIncomeDetermDetail and
' the service entity IncomeDetermDetail, in both directions. ServiceToBusiness copies each field,
' records it in OriginalValues, and adds local and formatted forms of the audit dates plus the
' modifying user's name. BusinessToService copies the fields back and restamps the audit fields
' with the current user and UTC time as the isNew and isChanged flags require. Unlike
' IncomeDetermTranslator, it carries no child lists and no recorded date.
Imports System
Imports System.Collections.Generic
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities

Namespace EntityTranslators

    ''' <seealso cref="TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cIncomeDetermDetail, TALMEBEX.Services.ClinicServices.BusinessObjects.IncomeDetermDetail)" />
    Public Class IncomeDetermDetailTranslator
        Inherits EntityMapperTranslator(Of cIncomeDetermDetail, IncomeDetermDetail)

        ''' <summary>
        ''' Id used for the audit stamps; Guid.Empty makes GetStfpID fall back to LoginService.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Cached map from id to name; it stays Nothing until the first GetUserName call loads it,
        ''' unless the constructor supplied one.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Gets the stfp id.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim stfpId = Guid.Empty
            ' Both tests match only the empty Guid. A looked-up id is returned but not cached, so
            ' a new row triggers two LoginService lookups in BusinessToService.
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim user As ILoginService = New LoginService()
                stfpId = user.GetStfpID()
            Else
                stfpId = _stfpId
            End If
            Return stfpId
        End Function

        ''' <summary>
        ''' The map is fetched once per translator and reused for every later row; an id it lacks,
        ''' or a map that is still Nothing, yields an empty string.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim name As String = String.Empty

            If _users Is Nothing Then
                Dim user As ILoginService = New LoginService()
                _users = user.GetUserNames()
            End If

            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                name = _users(id)
            End If
            Return name
        End Function

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Callers can pass a known user id and name map here, so lookups skip LoginService when
        ''' both are set.
        ''' </summary>
        Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        Public Overridable Property StfpID As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

        ''' <param name="service">The service.</param>
        ''' <param name="value">The value.</param>
        Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cIncomeDetermDetail) As IncomeDetermDetail
            Dim item = New IncomeDetermDetail()
            '-- Copy base IncomeDetermDetail properties
            item.isNew = value.isNew
            item.isChanged = value.isChanged

            item.ID = value.ID
            item.IncD_ID = value.IncD_ID
            item.IncomeSourceCd = value.IncomeSourceCd
            item.IncomeAmt = value.IncomeAmt
            item.DetermMethodCd = value.DetermMethodCd
            item.DetermPeriodCd = value.DetermPeriodCd
            item.Notes = value.Notes
            ' Insert stamps change only for a new row; ModifyDt and ModifyStfpId change for a new
            ' or edited row. An unchanged existing row passes all four fields through as read.
            item.InsertStfpID = If(value.isNew, GetStfpID(), value.InsertStfpID)
            item.InsertDt = If(value.isNew, DateTime.UtcNow, value.InsertDt)
            item.ModifyDt = If((value.isChanged Or value.isNew), DateTime.UtcNow, value.ModifyDt)
            item.ModifyStfpId = If((value.isChanged Or value.isNew), GetStfpID(), value.ModifyStfpId)

            Return item
        End Function

        Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As IncomeDetermDetail) As cIncomeDetermDetail
            Dim item = New cIncomeDetermDetail()

            '-- Copy base IncomeDetermDetail properties and instantiate OriginalValues collection
            item.OriginalValues.Clear()

            ' Each pair below sets the property and records the same value under its name, as the
            ' baseline the entity keeps from the service.
            item.ID = value.ID
            item.OriginalValues.Add("ID", value.ID)

            item.IncD_ID = value.IncD_ID
            item.OriginalValues.Add("IncD_ID", value.IncD_ID)

            item.IncomeSourceCd = value.IncomeSourceCd
            item.OriginalValues.Add("IncomeSourceCd", value.IncomeSourceCd)

            item.IncomeAmt = value.IncomeAmt
            item.OriginalValues.Add("IncomeAmt", value.IncomeAmt)

            item.DetermMethodCd = value.DetermMethodCd
            item.OriginalValues.Add("DetermMethodCd", value.DetermMethodCd)

            item.DetermPeriodCd = value.DetermPeriodCd
            item.OriginalValues.Add("DetermPeriodCd", value.DetermPeriodCd)

            item.Notes = value.Notes
            item.OriginalValues.Add("Notes", value.Notes)

            item.InsertStfpID = value.InsertStfpID
            item.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            item.InsertDt = value.InsertDt
            item.OriginalValues.Add("InsertDt", value.InsertDt)
            ' ToLocalTime treats a value of Unspecified kind as UTC, so the stored times are read
            ' as UTC here.
            item.LocalInsertDt = value.InsertDt.ToLocalTime()

            item.ModifyDt = value.ModifyDt
            item.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' The ModifiedDate string comes from the UTC value and LocalModifiedDate from the
            ' local one; near midnight, such as 03:00 UTC at UTC-5, they name different days.
            item.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            item.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            item.LocalModifiedDate = (value.ModifyDt.ToLocalTime()).ToString("MM/dd/yyyy")

            item.ModifyStfpId = value.ModifyStfpId
            item.OriginalValues.Add("ModifyStfpId", value.ModifyStfpId)
            ' The name comes from the shared map and is empty when the id is unknown.
            item.ModifiedUserName = GetUserName(value.ModifyStfpId)


            Return item
        End Function

    End Class
End Namespace
