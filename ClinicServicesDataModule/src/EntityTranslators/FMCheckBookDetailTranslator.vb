' Converts a family-member check-book detail line between the client-side cFMCheckBookDetail
' object and the service-side FMCheckBookDetail object, through overrides of the
' EntityMapperTranslator hooks. BusinessToService copies the check fields and the isNew/isChanged
' flags and stamps insert audit data for new rows. For each of RedemptionDt, BankExtractDt and
' BankRejectDt, it then sends either the stored value or the edited one. ServiceToBusiness copies
' every field into OriginalValues and converts the three dates to local time. It keeps an AsSaved
' copy of each date, so a later save can tell an unedited date from a changed one.
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace EntityTranslators

    ''' <summary>
    ''' Two-way mapper; the instance holds the user id used for audit stamps and a user-name map.
    ''' </summary>
    Public Class FMCheckBookDetailTranslator
        Inherits EntityMapperTranslator(Of cFMCheckBookDetail, FMCheckBookDetail)

        ''' <summary>
        ''' User id for insert stamps; Guid.Empty makes GetStfpID ask LoginService instead.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' User-name map passed in through the constructor; Nothing when the parameterless
        ''' constructor is used.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Supplying the id up front keeps stamping from calling LoginService on every new row.
        ''' </summary>
        Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' Can be set after construction, which takes effect on the next BusinessToService call.
        ''' </summary>
        Public Overridable Property StfpID As Guid
            Get
                Return _stfpId
            End Get
            Set(value As Guid)
                _stfpId = value
            End Set
        End Property
        ''' <summary>
        ''' Uses the configured id unless it is empty, then asks a new LoginService; nothing is
        ''' cached, so every empty-id stamp repeats the call.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim stfpId As Guid = Guid.Empty
            If _stfpId.Equals(CType(Nothing, System.Guid)) OrElse _stfpId.Equals(Guid.Empty) Then
                stfpId = CType(New LoginService, ILoginService).GetStfpID
            Else
                stfpId = _stfpId
            End If
            Return stfpId
        End Function
        Private Function GetUserName(id As Guid) As String
            Dim UserName As String = String.Empty

            If _users Is Nothing Then
                Dim lService As ILoginService
                lService = New LoginService
                _users = lService.GetUserNames
            End If

            If (_users IsNot Nothing) AndAlso _users.ContainsKey(id) Then
                UserName = _users(id)
            End If

            Return UserName
        End Function


        ''' <summary>
        ''' Builds the outgoing row for saving; only the insert audit pair is filled here, and no
        ''' modify stamp is written by this method.
        ''' </summary>
        Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cFMCheckBookDetail) As FMCheckBookDetail
            Dim ser = New FMCheckBookDetail

            ' The flags are copied first so the service side knows whether the row is an insert or
            ' an update.
            CType(ser, TALMEBEX.Services.Base.BusinessObjects.WICBusinessObject).isNew = CType(value, cWICBusinessObject).isNew
            CType(ser, TALMEBEX.Services.Base.BusinessObjects.WICBusinessObject).isChanged = CType(value, cWICBusinessObject).isChanged

            ser.ID = value.ID
            ser.FMCB_ID = value.FMCB_ID
            ser.CheckNr = value.CheckNr
            ser.RedemptionAm = value.RedemptionAm
            ser.BankExtractIn = value.BankExtractIn
            ser.BankExtractCtr = value.BankExtractCtr
            ser.BankRejectCd = value.BankRejectCd
            ser.BankRejectAmt = value.BankRejectAmt
            ser.FMVendorID = value.FMVendorID
            ser.LostStolenIn = value.LostStolenIn
            ser.VoidIn = value.VoidIn

            ' New rows get the resolved user id and the current UTC time; existing rows keep the
            ' insert values they were loaded with.
            If CType(value, cWICBusinessObject).isNew Then
                ser.InsertStfpID = GetStfpID()
            Else
                ser.InsertStfpID = value.InsertStfpID
            End If

            If CType(value, cWICBusinessObject).isNew Then
                ser.InsertDt = DateTime.UtcNow
            Else
                ser.InsertDt = value.InsertDt
            End If

            ' If the screen date still equals the stored date converted to local time, the stored
            ' value is sent unchanged. For example, at UTC-5, a stored 05:00 UTC is shown as
            ' 00:00. Left alone, 05:00 UTC goes back; changed to another day, the new screen value
            ' is sent as is. Clearing the date sends Nothing, and a date added where none was
            ' stored is sent as entered.
            If value.RedemptionDt IsNot Nothing AndAlso value.RedemptionDtAsSaved IsNot Nothing AndAlso _
                value.RedemptionDtAsSaved.Value.ToLocalTime.Equals(value.RedemptionDt.Value) Then
                ser.RedemptionDt = value.RedemptionDtAsSaved
            ElseIf value.RedemptionDt IsNot Nothing OrElse value.RedemptionDtAsSaved IsNot Nothing Then
                ser.RedemptionDt = value.RedemptionDt
            Else
                ser.RedemptionDt = value.RedemptionDtAsSaved
            End If

            ' Same rule as RedemptionDt: resend the stored value when the local form is unchanged,
            ' otherwise send the screen value or Nothing.
            If value.BankExtractDt IsNot Nothing AndAlso value.BankExtractDtAsSaved IsNot Nothing AndAlso _
                value.BankExtractDtAsSaved.Value.ToLocalTime.Equals(value.BankExtractDt.Value) Then
                ser.BankExtractDt = value.BankExtractDtAsSaved
            ElseIf value.BankExtractDt IsNot Nothing OrElse value.BankExtractDtAsSaved IsNot Nothing Then
                ser.BankExtractDt = value.BankExtractDt
            Else
                ser.BankExtractDt = value.BankExtractDtAsSaved
            End If

            ' Same rule again for the reject date, so a reject date that is only displayed is not
            ' rewritten by the time conversion.
            If value.BankRejectDt IsNot Nothing AndAlso value.BankRejectDtAsSaved IsNot Nothing AndAlso _
                value.BankRejectDtAsSaved.Value.ToLocalTime.Equals(value.BankRejectDt.Value) Then
                ser.BankRejectDt = value.BankRejectDtAsSaved
            ElseIf value.BankRejectDt IsNot Nothing OrElse value.BankRejectDtAsSaved IsNot Nothing Then
                ser.BankRejectDt = value.BankRejectDt
            Else
                ser.BankRejectDt = value.BankRejectDtAsSaved
            End If

            Return ser
        End Function

        ''' <summary>
        ''' Builds the screen object from a loaded row and snapshots each field into OriginalValues
        ''' under its property name for later change checks.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As FMCheckBookDetail) As cFMCheckBookDetail
            Dim bus = New cFMCheckBookDetail

            ' Clears the snapshot so it holds only this row's values.
            CType(bus, cWICBusinessObject).OriginalValues.Clear()

            bus.ID = value.ID
            CType(bus, cWICBusinessObject).OriginalValues.Add("ID", value.ID)
            bus.FMCB_ID = value.FMCB_ID
            CType(bus, cWICBusinessObject).OriginalValues.Add("FMCB_ID", value.FMCB_ID)
            bus.CheckNr = value.CheckNr
            CType(bus, cWICBusinessObject).OriginalValues.Add("CheckNr", value.CheckNr)
            bus.RedemptionAm = value.RedemptionAm
            CType(bus, cWICBusinessObject).OriginalValues.Add("RedemptionAm", value.RedemptionAm)
            bus.BankExtractIn = value.BankExtractIn
            CType(bus, cWICBusinessObject).OriginalValues.Add("BankExtractIn", value.BankExtractIn)
            bus.BankExtractCtr = value.BankExtractCtr
            CType(bus, cWICBusinessObject).OriginalValues.Add("BankExtractCtr", value.BankExtractCtr)
            bus.BankRejectCd = value.BankRejectCd
            CType(bus, cWICBusinessObject).OriginalValues.Add("BankRejectCd", value.BankRejectCd)
            bus.BankRejectAmt = value.BankRejectAmt
            CType(bus, cWICBusinessObject).OriginalValues.Add("BankRejectAmt", value.BankRejectAmt)
            bus.FMVendorID = value.FMVendorID
            CType(bus, cWICBusinessObject).OriginalValues.Add("FMVendorID", value.FMVendorID)
            bus.LostStolenIn = value.LostStolenIn
            CType(bus, cWICBusinessObject).OriginalValues.Add("LostStolenIn", value.LostStolenIn)
            bus.VoidIn = value.VoidIn
            CType(bus, cWICBusinessObject).OriginalValues.Add("VoidIn", value.VoidIn)

            bus.InsertStfpID = value.InsertStfpID
            CType(bus, cWICBusinessObject).OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            bus.InsertDt = value.InsertDt
            CType(bus, cWICBusinessObject).OriginalValues.Add("InsertDt", value.InsertDt)
            ' The insert time is kept twice: UTC on the entity and local time for display.
            CType(bus, cWICBusinessObject).LocalInsertDt = value.InsertDt.ToLocalTime
            ' For each nullable date, the screen value is converted to local time and the AsSaved
            ' copy keeps the stored value for the comparison in BusinessToService. The Date field
            ' is the date part of the local value, taken after conversion. A missing date leaves
            ' all three fields as Nothing.
            If value.RedemptionDt IsNot Nothing Then
                bus.RedemptionDt = value.RedemptionDt.Value.ToLocalTime
                bus.RedemptionDtAsSaved = value.RedemptionDt
                bus.RedemptionDtDate = value.RedemptionDt.Value.ToLocalTime.Date
            Else
                bus.RedemptionDt = value.RedemptionDt
                bus.RedemptionDtAsSaved = value.RedemptionDt
                bus.RedemptionDtDate = Nothing
            End If
            ' The snapshot takes the local-converted date, the same form the screen edits, so an
            ' untouched date compares equal.
            CType(bus, cWICBusinessObject).OriginalValues.Add("RedemptionDt", bus.RedemptionDt)
            If value.BankExtractDt IsNot Nothing Then
                bus.BankExtractDt = value.BankExtractDt.Value.ToLocalTime
                bus.BankExtractDtAsSaved = value.BankExtractDt
                bus.BankExtractDtDate = value.BankExtractDt.Value.ToLocalTime.Date
            Else
                bus.BankExtractDt = value.BankExtractDt
                bus.BankExtractDtAsSaved = value.BankExtractDt
                bus.BankExtractDtDate = Nothing
            End If
            ' Snapshot of the local-converted extract date, or Nothing when none was stored.
            CType(bus, cWICBusinessObject).OriginalValues.Add("BankExtractDt", bus.BankExtractDt)
            If value.BankRejectDt IsNot Nothing Then
                bus.BankRejectDt = value.BankRejectDt.Value.ToLocalTime
                bus.BankRejectDtAsSaved = value.BankRejectDt
                bus.BankRejectDtDate = value.BankRejectDt.Value.ToLocalTime.Date
            Else
                bus.BankRejectDt = value.BankRejectDt
                bus.BankRejectDtAsSaved = value.BankRejectDt
                bus.BankRejectDtDate = Nothing
            End If
            ' Snapshot of the local-converted reject date, the last entry before the object is
            ' returned.
            CType(bus, cWICBusinessObject).OriginalValues.Add("BankRejectDt", bus.BankRejectDt)

            Return bus
        End Function
    End Class

End Namespace
