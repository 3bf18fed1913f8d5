' Converts a family-member alias record between the client-side cFMAlias object and the
' service-side FMAlias object, in both directions, through overrides of the EntityMapperTranslator
' hooks. BusinessToService copies the fields and the isNew/isChanged flags, then fills the insert
' and modify audit stamps. It also decides whether RecordedDt goes back as the stored value or as
' the edited screen value. ServiceToBusiness copies the fields, records each one in
' OriginalValues, and converts the timestamps to local time for display. It also looks up the
' modifying user's name from a user dictionary, which is loaded once and then kept.
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace EntityTranslators

    ''' <summary>
    ''' Two-way mapper; the translator instance holds the user id and the name cache shared by both
    ''' directions.
    ''' </summary>
    Public Class FMAliasTranslator
        Inherits EntityMapperTranslator(Of cFMAlias, FMAlias)

        ''' <summary>
        ''' User id stamped on new or changed records; Guid.Empty means it is asked from
        ''' LoginService at stamp time.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Map of user id to name; Nothing until passed in or first filled by GetUserName.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Passing both values lets a batch of translations avoid calls to LoginService.
        ''' </summary>
        Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        Public Overridable Property StfpID As Guid
            Get
                Return _stfpId
            End Get
            Set(value As Guid)
                _stfpId = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the configured id, or, when it is empty, a fresh LoginService lookup; the result
        ''' is not cached, so every stamp made while the field is empty calls the service again.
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
        ''' <summary>
        ''' On first use with no dictionary, the full user-name map is fetched and kept in _users
        ''' for later calls. An unknown id or a Nothing map gives String.Empty.
        ''' </summary>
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
        ''' Builds the outgoing object for saving; audit stamps depend on the flags, so the flags
        ''' must be set on value before this runs.
        ''' </summary>
        Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cFMAlias) As FMAlias
            Dim ser = New FMAlias

            ' The state flags travel with the object, so the service side can tell an insert from
            ' an update.
            CType(ser, TALMEBEX.Services.Base.BusinessObjects.WICBusinessObject).isNew = CType(value, cWICBusinessObject).isNew
            CType(ser, TALMEBEX.Services.Base.BusinessObjects.WICBusinessObject).isChanged = CType(value, cWICBusinessObject).isChanged

            ser.ID = value.ID
            ser.FMem_ID = value.FMem_ID
            ser.FirstName = value.FirstName
            ser.MiddleName = value.MiddleName
            ser.LastName = value.LastName
            ser.LastNameSuffix = value.LastNameSuffix
            ser.Status = value.Status

            ' Insert stamps are set only for new records; existing ones keep their loaded values.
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

            ' Any new or changed record gets a fresh modify stamp in UTC; an unchanged one passes
            ' its loaded stamp through.
            If CType(value, cWICBusinessObject).isChanged = True Or CType(value, cWICBusinessObject).isNew = True Then
                ser.ModifyStfpID = GetStfpID()
            Else
                ser.ModifyStfpID = value.ModifyStfpID
            End If

            If CType(value, cWICBusinessObject).isChanged = True Or CType(value, cWICBusinessObject).isNew = True Then
                ser.ModifyDt = DateTime.UtcNow
            Else
                ser.ModifyDt = value.ModifyDt
            End If
            ' When the screen value equals the stored value converted to local time, the untouched
            ' stored value is sent. For example, at UTC-5, stored 14:00 UTC shows as 09:00; if it
            ' is still 09:00, 14:00 is sent, and if it is edited to 10:00, 10:00 is sent. A value
            ' cleared on screen sends Nothing.
            If value.RecordedDt IsNot Nothing AndAlso value.RecordedDtAsSaved IsNot Nothing AndAlso _
                value.RecordedDtAsSaved.Value.ToLocalTime.Equals(value.RecordedDt.Value) Then
                ser.RecordedDt = value.RecordedDtAsSaved
            ElseIf value.RecordedDt IsNot Nothing OrElse value.RecordedDtAsSaved IsNot Nothing Then
                ser.RecordedDt = value.RecordedDt
            Else
                ser.RecordedDt = value.RecordedDtAsSaved
            End If

            Return ser
        End Function

        ''' <summary>
        ''' Builds the screen object from a loaded record and snapshots every field into
        ''' OriginalValues for later change checks.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As FMAlias) As cFMAlias
            Dim bus = New cFMAlias

            ' Starts the snapshot empty so only this record's values are in it.
            CType(bus, cWICBusinessObject).OriginalValues.Clear()

            bus.ID = value.ID
            CType(bus, cWICBusinessObject).OriginalValues.Add("ID", value.ID)
            bus.FMem_ID = value.FMem_ID
            CType(bus, cWICBusinessObject).OriginalValues.Add("FMem_ID", value.FMem_ID)
            bus.FirstName = value.FirstName
            CType(bus, cWICBusinessObject).OriginalValues.Add("FirstName", value.FirstName)
            bus.MiddleName = value.MiddleName
            CType(bus, cWICBusinessObject).OriginalValues.Add("MiddleName", value.MiddleName)
            bus.LastName = value.LastName
            CType(bus, cWICBusinessObject).OriginalValues.Add("LastName", value.LastName)
            bus.LastNameSuffix = value.LastNameSuffix
            CType(bus, cWICBusinessObject).OriginalValues.Add("LastNameSuffix", value.LastNameSuffix)
            bus.Status = value.Status
            CType(bus, cWICBusinessObject).OriginalValues.Add("Status", value.Status)

            bus.InsertStfpID = value.InsertStfpID
            CType(bus, cWICBusinessObject).OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            bus.InsertDt = value.InsertDt
            CType(bus, cWICBusinessObject).OriginalValues.Add("InsertDt", value.InsertDt)
            CType(bus, cWICBusinessObject).LocalInsertDt = value.InsertDt.ToLocalTime
            bus.ModifyStfpID = value.ModifyStfpID
            CType(bus, cWICBusinessObject).OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Resolves through the cached map, so the first call may trigger the user-name fetch.
            CType(bus, cWICBusinessObject).ModifiedUserName = GetUserName(value.ModifyStfpID)
            bus.ModifyDt = value.ModifyDt
            CType(bus, cWICBusinessObject).OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate formats the stored UTC value, while LocalModifiedDate formats it after
            ' local conversion, so the two can differ by a day near midnight.
            CType(bus, cWICBusinessObject).ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            CType(bus, cWICBusinessObject).LocalModifiedDt = value.ModifyDt.ToLocalTime
            CType(bus, cWICBusinessObject).LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
            If value.RecordedDt IsNot Nothing Then
                bus.RecordedDt = value.RecordedDt.Value.ToLocalTime
                bus.RecordedDtAsSaved = value.RecordedDt
                ' RecordedDtDate is the date part of the value after local conversion.
                bus.RecordedDtDate = value.RecordedDt.Value.ToLocalTime.Date
            Else
                bus.RecordedDt = value.RecordedDt
                bus.RecordedDtAsSaved = value.RecordedDt
                bus.RecordedDtDate = Nothing
            End If
            ' The snapshot holds the local-converted value, matching what the screen shows rather
            ' than what was stored.
            CType(bus, cWICBusinessObject).OriginalValues.Add("RecordedDt", bus.RecordedDt)
            Return bus
        End Function
    End Class

End Namespace
