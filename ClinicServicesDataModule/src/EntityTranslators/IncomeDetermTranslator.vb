' Converts an income determination between the client entity cIncomeDeterm and the service entity
' IncomeDeterm, in both directions, and passes its active and deleted detail arrays to the
' translator service. ServiceToBusiness records every field in OriginalValues, converts the
' recorded and audit dates to local time, and looks up the modifying user's name.
' BusinessToService restores the stored recorded date when it was not edited, and stamps the audit
' fields from isNew and isChanged. The user id and name map come from the constructor or, when
' absent, from LoginService.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities

Namespace EntityTranslators

    ''' <seealso cref="TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cIncomeDeterm, TALMEBEX.Services.ClinicServices.BusinessObjects.IncomeDeterm)" />
    Public Class IncomeDetermTranslator
        Inherits EntityMapperTranslator(Of cIncomeDeterm, IncomeDeterm)

        ''' <summary>
        ''' Audit user id; while it is empty, GetStfpID consults LoginService on each call.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Map from id to name, shared by every record this translator converts once it is loaded.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Gets the stfp id.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim stfpId = Guid.Empty
            ' Since Nothing for a Guid equals Guid.Empty, the test reduces to an empty check; a
            ' non-empty field is returned without any service call.
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim user As ILoginService = New LoginService()
                stfpId = user.GetStfpID()
            Else
                stfpId = _stfpId
            End If
            Return stfpId
        End Function

        ''' <summary>
        ''' Loads the map on first use and then reads from it; an unknown id, or a map that is still
        ''' Nothing, gives an empty string.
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
        ''' Supplying both values here avoids LoginService lookups, provided the id is not
        ''' Guid.Empty.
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
        Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cIncomeDeterm) As IncomeDeterm
            Dim item = New IncomeDeterm()
            '-- Copy base IncomeDeterm properties
            item.isNew = value.isNew
            item.isChanged = value.isChanged

            item.ID = value.ID
            item.HouseholdSizeNr = value.HouseholdSizeNr
            item.TotalYearlyIncomeAmt = value.TotalYearlyIncomeAmt
            item.IncF_ID = value.IncF_ID
            item.SI_ID = value.SI_ID
            ' For a new determination both stamps use the current user and UTC time; for an edited
            ' one only the modify stamp is renewed.
            item.InsertStfpID = If(value.isNew, GetStfpID(), value.InsertStfpID)
            item.InsertDt = If(value.isNew, DateTime.UtcNow, value.InsertDt)
            item.ModifyStfpID = If((value.isChanged Or value.isNew), GetStfpID(), value.ModifyStfpID)
            item.ModifyDt = If((value.isChanged Or value.isNew), DateTime.UtcNow, value.ModifyDt)
            item.AffidavitReasonCd = value.AffidavitReasonCd
            ' ServiceToBusiness put the local form in RecordedDt and the stored form in
            ' RecordedDtAsSaved. When they still match, the stored value is sent back untouched
            ' rather than making a round trip through local time: 20:00 UTC at UTC+2 shows as
            ' 22:00, and if it is left at 22:00, the 20:00 value is sent. Otherwise the edited
            ' value goes as entered.
            If ((value.RecordedDtAsSaved).ToLocalTime.Equals(value.RecordedDt)) Then
                item.RecordedDt = value.RecordedDtAsSaved
            Else
                item.RecordedDt = value.RecordedDt
            End If
            item.DetermPeriodCd = value.DetermPeriodCd
            item.DetermPeriodAmt = value.DetermPeriodAmt

            '-- Convert List property cIncomeDetermDetail to array IncomeDetermDetail
            item.IncomeDetermDetailList = service.Translate(Of IncomeDetermDetail())(value.cIncomeDetermDetailList.ToArray())
            ' ToArray comes from System.Linq; the deleted lines are sent in their own array, so
            ' the service receives removed rows apart from kept ones.
            item.IncomeDetermDetailDeletedList = service.Translate(Of IncomeDetermDetail())(value.cIncomeDetermDetailDeletedList.ToArray())

            Return item
        End Function

        Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As IncomeDeterm) As cIncomeDeterm
            Dim item = New cIncomeDeterm()

            '-- Copy base IncomeDeterm properties and instantiate OriginalValues collection
            item.OriginalValues.Clear()

            item.ID = value.ID
            ' Each field is set and recorded under its property name in OriginalValues, which the
            ' Clear just above emptied.
            item.OriginalValues.Add("ID", value.ID)

            item.HouseholdSizeNr = value.HouseholdSizeNr
            item.OriginalValues.Add("HouseholdSizeNr", value.HouseholdSizeNr)

            item.TotalYearlyIncomeAmt = value.TotalYearlyIncomeAmt
            item.OriginalValues.Add("TotalYearlyIncomeAmt", value.TotalYearlyIncomeAmt)

            item.IncF_ID = value.IncF_ID
            item.OriginalValues.Add("IncF_ID", value.IncF_ID)

            item.SI_ID = value.SI_ID
            item.OriginalValues.Add("SI_ID", value.SI_ID)

            item.InsertStfpID = value.InsertStfpID
            item.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            item.InsertDt = value.InsertDt
            item.OriginalValues.Add("InsertDt", value.InsertDt)
            item.LocalInsertDt = value.InsertDt.ToLocalTime()

            item.ModifyStfpID = value.ModifyStfpID
            item.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            item.ModifiedUserName = GetUserName(value.ModifyStfpID)

            item.ModifyDt = value.ModifyDt
            item.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate formats the UTC value and LocalModifiedDate the local one; 01:00 UTC at
            ' UTC-5 gives a local time on the day before.
            item.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            item.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            item.LocalModifiedDate = (value.ModifyDt.ToLocalTime()).ToString("MM/dd/yyyy")

            item.AffidavitReasonCd = value.AffidavitReasonCd
            item.OriginalValues.Add("AffidavitReasonCd", value.AffidavitReasonCd)

            item.RecordedDt = value.RecordedDt.ToLocalTime()
            item.RecordedDtAsSaved = value.RecordedDt
            ' This takes the date of the local value, matching the local RecordedDt.
            item.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
            ' The original RecordedDt is the local value, the same form the client edits, not the
            ' stored UTC value.
            item.OriginalValues.Add("RecordedDt", item.RecordedDt)

            item.DetermPeriodCd = value.DetermPeriodCd
            item.OriginalValues.Add("DetermPeriodCd", value.DetermPeriodCd)

            item.DetermPeriodAmt = value.DetermPeriodAmt
            item.OriginalValues.Add("DetermPeriodAmt", value.DetermPeriodAmt)

            '-- Convert IncomeDetermDetail array to List property cIncomeDetermDetail
            Dim details As cIncomeDetermDetail() = service.Translate(Of cIncomeDetermDetail())(value.IncomeDetermDetailList)
            ' Active and deleted lines are wrapped in separate ClientLists, mirroring the two
            ' arrays that BusinessToService sends back.
            item.cIncomeDetermDetailList = New ClientList(Of cIncomeDetermDetail)(details)

            Dim deleted As cIncomeDetermDetail() = service.Translate(Of cIncomeDetermDetail())(value.IncomeDetermDetailDeletedList)
            item.cIncomeDetermDetailDeletedList = New ClientList(Of cIncomeDetermDetail)(deleted)

            Return item
        End Function

    End Class
End Namespace
