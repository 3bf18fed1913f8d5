' Converts family address records between the client entity cFamilyAddress and the service
' FamilyAddress object, in both directions, through the EntityMapperTranslator overrides.
' BusinessToService copies the data fields. It then stamps the insert and modify audit columns
' according to the isNew and isChanged flags, taking the staff id from GetStfpID.
' ServiceToBusiness copies the fields back and records each loaded value in OriginalValues. It
' also converts dates to local time and keeps the stored effective and end dates in the AsSaved
' properties. BusinessToService compares against those AsSaved values to decide whether a date was
' edited.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.LoginController.Interface.Services
Namespace EntityTranslators
    Public Class FamilyAddressTranslator
        Inherits EntityMapperTranslator(Of cFamilyAddress, TALMEBEX.Services.ClinicServices.BusinessObjects.FamilyAddress)
        ''' <summary>
        ''' Staff id used for audit stamps. When it is left as Guid.Empty, GetStfpID asks
        ''' LoginService instead.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Map from staff id to display name. GetUserName loads it on first use when none was
        ''' given.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)
        ''' <summary>
        ''' Leaves both fields empty, so every stamp comes from LoginService and the name map is
        ''' fetched on first use.
        ''' </summary>
        Sub New()
        End Sub

        ''' <summary>
        ''' Lets the caller supply the staff id and a preloaded name map, so no LoginService lookup
        ''' is needed. Passing Guid.Empty or Nothing still falls back to the lookup.
        ''' </summary>
        Sub New(ByVal stfpId As Guid, users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' Setting this changes the id stamped on records saved afterwards. Setting it to
        ''' Guid.Empty returns to the LoginService lookup.
        ''' </summary>
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

        ''' <summary>
        ''' The result is not cached. With no preset id, each call builds a new LoginService, so a
        ''' new record costs two lookups: one for InsertStfpID and one for ModifyStfpID.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim returnVal As Guid = Guid.Empty

            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginService
                returnVal = loginService.GetStfpID
                Return returnVal
            Else
                returnVal = _stfpId
                Return returnVal
            End If
        End Function

        ''' <summary>
        ''' Returns String.Empty when the id is not in the map, so a missing key never yields
        ''' Nothing.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim usersName As String = String.Empty

            ' Loads the map once and keeps it for later calls. If the service returns Nothing, the
            ' field stays empty and the load is retried on the next call.
            If _users Is Nothing Then
                Dim loginService As ILoginService = New LoginService
                _users = loginService.GetUserNames()
            End If

            If (Not _users Is Nothing) AndAlso (_users.ContainsKey(id)) Then
                usersName = _users(id)
            End If

            Return usersName
        End Function

        ''' <summary>
        ''' Builds the service object for saving. Data fields are copied as they are, while the
        ''' audit fields and dates are chosen by the entity's state.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cFamilyAddress) As TALMEBEX.Services.ClinicServices.BusinessObjects.FamilyAddress
            Dim returnValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.FamilyAddress
            returnValue.isNew = value.isNew
            returnValue.isChanged = value.isChanged

            returnValue.ID = value.ID

            returnValue.AttentionNm = value.AttentionNm

            returnValue.StreetAddrLine1 = value.StreetAddrLine1

            returnValue.StreetAddrLine2 = value.StreetAddrLine2

            returnValue.Apartment = value.Apartment

            returnValue.POBox = value.POBox

            returnValue.City = value.City

            returnValue.State = value.State

            returnValue.ZipCode = value.ZipCode

            returnValue.ZipPlus4 = value.ZipPlus4

            returnValue.CountyNm = value.CountyNm

            returnValue.BFam_ID = value.BFam_ID

            returnValue.AddressTypeCd = value.AddressTypeCd

            returnValue.HomelessIn = value.HomelessIn

            returnValue.MigrantIn = value.MigrantIn

            ' A new record is stamped with the current staff id and UTC time. An existing record
            ' keeps its loaded insert values.
            If value.isNew Then
                returnValue.InsertStfpID = GetStfpID()
            Else
                returnValue.InsertStfpID = value.InsertStfpID
            End If

            If value.isNew Then
                returnValue.InsertDt = Date.UtcNow()
            Else
                returnValue.InsertDt = value.InsertDt
            End If

            ' New or changed records get a fresh modify stamp. An existing record with isChanged
            ' false passes through its loaded ModifyStfpID and ModifyDt.
            If (value.isChanged Or value.isNew) Then
                returnValue.ModifyStfpID = GetStfpID()
            Else
                returnValue.ModifyStfpID = value.ModifyStfpID
            End If

            If (value.isChanged Or value.isNew) Then
                returnValue.ModifyDt = Date.UtcNow()
            Else
                returnValue.ModifyDt = value.ModifyDt
            End If

            returnValue.RefugeeIn = value.RefugeeIn

            ' ServiceToBusiness stored the raw value in EffectiveDtAsSaved and its local copy in
            ' EffectiveDt. If converting the saved value to local time still equals EffectiveDt,
            ' the date was not edited and the stored value is sent back as it was; otherwise the
            ' edited value is sent.
            If value.EffectiveDtAsSaved.ToLocalTime.Equals(value.EffectiveDt) Then
                returnValue.EffectiveDt = value.EffectiveDtAsSaved
            Else
                returnValue.EffectiveDt = value.EffectiveDt
            End If

            ' There are three cases. If both dates are present and still match, the saved value is
            ' sent. If either one is present otherwise, EndDt is sent, so clearing a saved end
            ' date sends Nothing and a newly entered end date is sent as typed. If neither is
            ' present, Nothing is sent.
            If value.EndDt.HasValue AndAlso value.EndDtAsSaved.HasValue AndAlso value.EndDtAsSaved.Value.ToLocalTime.Equals(value.EndDt.Value) Then
                returnValue.EndDt = value.EndDtAsSaved
            ElseIf value.EndDt.HasValue OrElse value.EndDtAsSaved.HasValue Then
                returnValue.EndDt = value.EndDt
            Else
                returnValue.EndDt = value.EndDtAsSaved
            End If

            Return returnValue
        End Function
        ''' <summary>
        ''' Builds the client entity from a loaded service object. It records the loaded values for
        ''' later comparison and adds local-time and display fields.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.FamilyAddress) As cFamilyAddress
            Dim returnValue As New cFamilyAddress

            ' Starts OriginalValues empty so it holds only this load's values, one entry per field
            ' keyed by the property's own name.
            returnValue.OriginalValues.Clear()

            returnValue.ID = value.ID
            returnValue.OriginalValues.Add("ID", value.ID)

            returnValue.AttentionNm = value.AttentionNm
            returnValue.OriginalValues.Add("AttentionNm", value.AttentionNm)

            returnValue.StreetAddrLine1 = value.StreetAddrLine1
            returnValue.OriginalValues.Add("StreetAddrLine1", value.StreetAddrLine1)

            returnValue.StreetAddrLine2 = value.StreetAddrLine2
            returnValue.OriginalValues.Add("StreetAddrLine2", value.StreetAddrLine2)

            returnValue.Apartment = value.Apartment
            returnValue.OriginalValues.Add("Apartment", value.Apartment)

            returnValue.POBox = value.POBox
            returnValue.OriginalValues.Add("POBox", value.POBox)

            returnValue.City = value.City
            returnValue.OriginalValues.Add("City", value.City)

            returnValue.State = value.State
            returnValue.OriginalValues.Add("State", value.State)

            returnValue.ZipCode = value.ZipCode
            returnValue.OriginalValues.Add("ZipCode", value.ZipCode)

            returnValue.ZipPlus4 = value.ZipPlus4
            returnValue.OriginalValues.Add("ZipPlus4", value.ZipPlus4)

            returnValue.CountyNm = value.CountyNm
            returnValue.OriginalValues.Add("CountyNm", value.CountyNm)

            returnValue.BFam_ID = value.BFam_ID
            returnValue.OriginalValues.Add("BFam_ID", value.BFam_ID)

            returnValue.AddressTypeCd = value.AddressTypeCd
            returnValue.OriginalValues.Add("AddressTypeCd", value.AddressTypeCd)

            returnValue.HomelessIn = value.HomelessIn
            returnValue.OriginalValues.Add("HomelessIn", value.HomelessIn)

            returnValue.MigrantIn = value.MigrantIn
            returnValue.OriginalValues.Add("MigrantIn", value.MigrantIn)

            returnValue.InsertStfpID = value.InsertStfpID
            returnValue.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            returnValue.InsertDt = value.InsertDt
            returnValue.OriginalValues.Add("InsertDt", value.InsertDt)
            ' Local copy of the insert time for display. Only the stored InsertDt is kept in
            ' OriginalValues.
            returnValue.LocalInsertDt = value.InsertDt.ToLocalTime

            returnValue.ModifyStfpID = value.ModifyStfpID
            returnValue.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)

            ' Display name of the last modifier, or an empty string when the name map has no entry
            ' for the id.
            returnValue.ModifiedUserName = GetUserName(value.ModifyStfpID)

            returnValue.ModifyDt = value.ModifyDt
            returnValue.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' This string comes from the stored value, while LocalModifiedDate comes from the
            ' local one, so the two can differ by a day. For example, a ModifyDt written as UtcNow
            ' early on the 5th still shows the 4th locally in a zone behind UTC. The "/" in the
            ' format is replaced by the current culture's date separator.
            returnValue.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            returnValue.LocalModifiedDt = value.ModifyDt.ToLocalTime
            returnValue.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            returnValue.RefugeeIn = value.RefugeeIn
            returnValue.OriginalValues.Add("RefugeeIn", value.RefugeeIn)

            returnValue.EffectiveDt = CType(value.EffectiveDt.ToLocalTime, DateTimeOffset)
            returnValue.EffectiveDtAsSaved = CType(value.EffectiveDt, DateTimeOffset)
            ' Takes the day of the local copy, not of the stored value, so it matches the day of
            ' EffectiveDt.
            returnValue.EffectiveDtDate = CType(value.EffectiveDt.ToLocalTime.Date, Date)
            ' The original kept here is the local value that EffectiveDt now holds, not the stored
            ' EffectiveDtAsSaved.
            returnValue.OriginalValues.Add("EffectiveDt", returnValue.EffectiveDt)

            ' With no end date, all three end fields are left empty, which BusinessToService reads
            ' as the case where neither date is present.
            If value.EndDt.HasValue Then
                returnValue.EndDt = CType(value.EndDt.Value.ToLocalTime, DateTimeOffset)
                returnValue.EndDtAsSaved = CType(value.EndDt, DateTimeOffset)
                returnValue.EndDtDate = CType(value.EndDt.Value.ToLocalTime.Date, Date)
            Else
                returnValue.EndDt = value.EndDt
                returnValue.EndDtAsSaved = value.EndDt
                returnValue.EndDtDate = Nothing
            End If
            ' As with EffectiveDt, the original end date is the local value, or Nothing when no
            ' end date was loaded.
            returnValue.OriginalValues.Add("EndDt", returnValue.EndDt)

            Return returnValue
        End Function
    End Class
End Namespace
