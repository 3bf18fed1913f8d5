' Converts a check book record between the client entity cFMCheckBook and the service entity
' FMCheckBook, in both directions, and passes its active and deleted detail lists to the
' translator service. ServiceToBusiness copies each stored field, records it in OriginalValues,
' and adds local-time and display forms of the dates. BusinessToService copies the fields back and
' stamps the insert and modify audit fields according to the isNew and isChanged flags. Both
' directions use the user id and the name map, which come from the second constructor or else from
' LoginService.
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

    ''' <seealso cref="TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cFMCheckBook, TALMEBEX.Services.ClinicServices.BusinessObjects.FMCheckBook)" />
    Public Class FMCheckBookTranslator
        Inherits EntityMapperTranslator(Of cFMCheckBook, FMCheckBook)

        ''' <summary>
        ''' User id stamped into the audit fields; while it is Guid.Empty, GetStfpID asks
        ''' LoginService instead.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Map from user id to name, loaded from LoginService on the first lookup unless it was
        ''' passed to the constructor.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Gets the stfp id.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim stfpId = Guid.Empty
            ' Nothing for a Guid is Guid.Empty, so both tests match only the empty id. The fetched
            ' id is not kept, so each call made while the field is empty creates another
            ' LoginService.
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim user As ILoginService = New LoginService()
                stfpId = user.GetStfpID()
            Else
                stfpId = _stfpId
            End If
            Return stfpId
        End Function

        ''' <summary>
        ''' Returns an empty string for an id that is missing from the map. If GetUserNames returns
        ''' Nothing, the field stays Nothing and the next call asks again.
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
        ''' Passing Guid.Empty or Nothing here still leads to LoginService lookups.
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
        Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cFMCheckBook) As FMCheckBook
            Dim item = New FMCheckBook()
            '-- Copy base FMCheckBook properties
            item.isNew = value.isNew
            item.isChanged = value.isChanged

            item.ID = value.ID
            item.Part_ID = value.Part_ID
            item.FMGS_ID = value.FMGS_ID
            item.DeclinedIn = value.DeclinedIn
            item.DeclinedRsnCd = value.DeclinedRsnCd
            item.FirstCheckNr = value.FirstCheckNr
            item.LastCheckNr = value.LastCheckNr
            item.TotalAmt = value.TotalAmt
            item.DBSource = value.DBSource
            ' Only a new record takes the current user and UTC time as its insert stamp; an
            ' existing record keeps the values it was read with.
            item.InsertStfpID = If(value.isNew, GetStfpID(), value.InsertStfpID)
            item.InsertDt = If(value.isNew, DateTime.UtcNow, value.InsertDt)
            ' With isNew False and isChanged True, the insert stamp is kept and the modify stamp
            ' is renewed; with both False, all four audit fields pass through unchanged.
            item.ModifyStfpID = If((value.isChanged Or value.isNew), GetStfpID(), value.ModifyStfpID)
            item.ModifyDt = If((value.isChanged Or value.isNew), DateTime.UtcNow, value.ModifyDt)
            ' RecordedDt holds the local form of the stored time. If the saved value, converted to
            ' local, still equals it, the exact stored value goes back: 14:00 UTC shown at UTC-5
            ' as 09:00 stays 14:00. An edited value is sent as entered.
            If ((value.RecordedDtAsSaved).ToLocalTime.Equals(value.RecordedDt)) Then
                item.RecordedDt = value.RecordedDtAsSaved
            Else
                item.RecordedDt = value.RecordedDt
            End If

            '-- Convert List property cFMCheckBookDetail to array FMCheckBookDetail
            item.FMCheckBookDetailList = service.Translate(Of FMCheckBookDetail())(value.cFMCheckBookDetailList.ToArray())
            item.FMCheckBookDetailDeletedList = service.Translate(Of FMCheckBookDetail())(value.cFMCheckBookDetailDeletedList.ToArray())

            Return item
        End Function

        Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As FMCheckBook) As cFMCheckBook
            Dim item = New cFMCheckBook()

            '-- Copy base FMCheckBook properties and instantiate OriginalValues collection
            item.OriginalValues.Clear()

            item.ID = value.ID
            ' Each value is recorded under its property name as it was read, giving a baseline to
            ' compare later edits against.
            item.OriginalValues.Add("ID", value.ID)

            item.Part_ID = value.Part_ID
            item.OriginalValues.Add("Part_ID", value.Part_ID)

            item.FMGS_ID = value.FMGS_ID
            item.OriginalValues.Add("FMGS_ID", value.FMGS_ID)

            item.DeclinedIn = value.DeclinedIn
            item.OriginalValues.Add("DeclinedIn", value.DeclinedIn)

            item.DeclinedRsnCd = value.DeclinedRsnCd
            item.OriginalValues.Add("DeclinedRsnCd", value.DeclinedRsnCd)

            item.FirstCheckNr = value.FirstCheckNr
            item.OriginalValues.Add("FirstCheckNr", value.FirstCheckNr)

            item.LastCheckNr = value.LastCheckNr
            item.OriginalValues.Add("LastCheckNr", value.LastCheckNr)

            item.TotalAmt = value.TotalAmt
            item.OriginalValues.Add("TotalAmt", value.TotalAmt)

            item.DBSource = value.DBSource
            item.OriginalValues.Add("DBSource", value.DBSource)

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
            ' ModifiedDate takes the UTC date and LocalModifiedDate the local one, so they can
            ' differ: 02:00 UTC at UTC-5 falls on the previous local day.
            item.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            item.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            item.LocalModifiedDate = (value.ModifyDt.ToLocalTime()).ToString("MM/dd/yyyy")

            item.RecordedDt = value.RecordedDt.ToLocalTime()
            item.RecordedDtAsSaved = value.RecordedDt
            ' This is the date part of the local value, not of the stored one.
            item.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
            ' Unlike the other entries, this original is the local value, so it compares directly
            ' with RecordedDt as edited on the client.
            item.OriginalValues.Add("RecordedDt", item.RecordedDt)

            '-- Convert FMCheckBookDetail array to List property cFMCheckBookDetail
            Dim details As cFMCheckBookDetail() = service.Translate(Of cFMCheckBookDetail())(value.FMCheckBookDetailList)
            ' BusinessToService turns these ClientLists back into arrays with ToArray, and the
            ' deleted list is kept apart so that removed details reach the service separately.
            item.cFMCheckBookDetailList = New ClientList(Of cFMCheckBookDetail)(details)

            Dim deleted As cFMCheckBookDetail() = service.Translate(Of cFMCheckBookDetail())(value.FMCheckBookDetailDeletedList)
            item.cFMCheckBookDetailDeletedList = New ClientList(Of cFMCheckBookDetail)(deleted)

            Return item
        End Function

    End Class
End Namespace
