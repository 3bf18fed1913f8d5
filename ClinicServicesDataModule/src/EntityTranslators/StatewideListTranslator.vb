' Converts statewide-list records in both directions between the client entity cStatewideList and
' the clinic services StatewideList object, through the EntityMapperTranslator base.
' ServiceToBusiness copies every field and converts each nullable date to local time. For each
' such date it also keeps the received value in a matching AsSaved property and a date-only value,
' and it records the loaded values in OriginalValues. BusinessToService copies the fields back
' and, for each date, sends the kept AsSaved value when the local value still matches it, so an
' unedited date returns exactly as it was received. Two private helpers resolve an stfp ID and
' user names, either from values given to the constructor or from a login service.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Library.EntityTranslators

Namespace EntityTranslators

    ''' <summary>
    ''' The first type argument is the client-side entity and the second the service-side object,
    ''' matching the parameter and return types of the two overrides below.
    ''' </summary>
    Public Class StatewideListTranslator
        Inherits EntityMapperTranslator(Of cStatewideList, TALMEBEX.Services.ClinicServices.BusinessObjects.StatewideList)

        ''' <summary>
        ''' Set by the constructor or StfpID; Guid.Empty means no ID was given, and GetStfpID then
        ''' asks the login service instead.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Maps user IDs to names; Nothing means not loaded yet, and GetUserName then fills it from
        ''' the login service and keeps it for later lookups.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Leaves both fields at their defaults, so both helpers fall back to the login service.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The dictionary reference is stored as given, so a caller that already holds the user
        ''' names spares GetUserName a call to the login service.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' The value is read again on each GetStfpID call, so a change here takes effect on the
        ''' next call.
        ''' </summary>
        Public Overridable Property StfpID As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

        Private Function GetStfpID() As Guid
            Dim result As Guid
            result = Guid.Empty

            ' An unset field sends the request to a login service created for this call; its
            ' answer is returned but not stored in _stfpId, so every call made while the field is
            ' empty asks the service again.
            If (_stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty)) Then
                Dim service As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService
                result = service.GetStfpID

            Else
                result = _stfpId
            End If

            Return result

        End Function

        Private Function GetUserName(ByVal id As Guid) As String

            Dim name As String
            name = String.Empty
            ' The names are fetched only while the field is Nothing; once a dictionary comes back
            ' it is reused, but if the service returns Nothing the next call asks again.
            If (_users Is Nothing) Then
                Dim service As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService
                _users = service.GetUserNames

            End If

            ' An ID that is not in the map, or a map that could not be loaded, yields String.Empty
            ' rather than an error.
            If Not _users Is Nothing AndAlso _users.ContainsKey(id) Then
                name = _users.Item(id)
            End If

            Return name

        End Function

        ''' <summary>
        ''' Builds a fresh service object from the entity; value must not be Nothing, since its
        ''' members are read directly.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cStatewideList) As TALMEBEX.Services.ClinicServices.BusinessObjects.StatewideList

            Dim serviceObject As TALMEBEX.Services.ClinicServices.BusinessObjects.StatewideList
            serviceObject = New TALMEBEX.Services.ClinicServices.BusinessObjects.StatewideList

            serviceObject.isNew = value.isNew
            serviceObject.isChanged = value.isChanged

            serviceObject.ID = value.ID
            serviceObject.FFMemberID = value.FFMemberID
            serviceObject.FFFamilyID = value.FFFamilyID
            serviceObject.FFClinicID = value.FFClinicID
            serviceObject.FirstName = value.FirstName
            serviceObject.MiddleName = value.MiddleName
            serviceObject.LastName = value.LastName
            serviceObject.LastNameSuffix = value.LastNameSuffix

            serviceObject.ParticipantTypeCd = value.ParticipantTypeCd
            serviceObject.WICStatusCd = value.WICStatusCd
            serviceObject.SexCd = value.SexCd
            serviceObject.ApplicationTypeCd = value.ApplicationTypeCd

            serviceObject.ZipCode = value.ZipCode
            serviceObject.HomePhoneAreaCd = value.HomePhoneAreaCd
            serviceObject.HomePhoneNr = value.HomePhoneNr
            serviceObject.FIIssuanceCd = value.FIIssuanceCd


            serviceObject.PGFirstName = value.PGFirstName
            serviceObject.PGMiddleName = value.PGMiddleName
            serviceObject.PGLastName = value.PGLastName
            serviceObject.PGLastNameSuffix = value.PGLastNameSuffix

            serviceObject.PGFFMemberID = value.PGFFMemberID
            serviceObject.FFLocalAgencyID = value.FFLocalAgencyID
            serviceObject.EBTCardNr = value.EBTCardNr

            ' A new record is stamped with the current UTC time, while an existing one keeps the
            ' stamp it carries, so saving an old record does not move its insert time.
            If value.isNew Then
                serviceObject.InsertDt = Date.UtcNow
            Else
                serviceObject.InsertDt = value.InsertDt
            End If

            ' Picks which RecordedDt to send. If both values exist and the kept value, in local
            ' time, equals the current one, the untouched received value goes back. For example,
            ' 14:00 UTC received becomes 09:00 at UTC-5; if it is still 09:00, 14:00 UTC is sent.
            If Not value.RecordedDt Is Nothing AndAlso Not value.RecordedDtAsSaved Is Nothing AndAlso value.RecordedDtAsSaved.Value.ToLocalTime.Equals(value.RecordedDt.Value) Then
                serviceObject.RecordedDt = value.RecordedDtAsSaved
            ElseIf Not value.RecordedDt Is Nothing OrElse Not value.RecordedDtAsSaved Is Nothing Then
                serviceObject.RecordedDt = value.RecordedDt
            Else
                serviceObject.RecordedDt = value.RecordedDtAsSaved
            End If

            ' FirstUseDt follows the same three-way rule as RecordedDt.
            If Not value.FirstUseDt Is Nothing AndAlso Not value.FirstUseDtAsSaved Is Nothing AndAlso value.FirstUseDtAsSaved.Value.ToLocalTime.Equals(value.FirstUseDt.Value) Then
                serviceObject.FirstUseDt = value.FirstUseDtAsSaved
            ElseIf Not value.FirstUseDt Is Nothing OrElse Not value.FirstUseDtAsSaved Is Nothing Then
                serviceObject.FirstUseDt = value.FirstUseDt
            Else
                serviceObject.FirstUseDt = value.FirstUseDtAsSaved
            End If

            ' LastUseDt follows the same rule.
            If Not value.LastUseDt Is Nothing AndAlso Not value.LastUseDtAsSaved Is Nothing AndAlso value.LastUseDtAsSaved.Value.ToLocalTime.Equals(value.LastUseDt.Value) Then
                serviceObject.LastUseDt = value.LastUseDtAsSaved
            ElseIf Not value.LastUseDt Is Nothing OrElse Not value.LastUseDtAsSaved Is Nothing Then
                serviceObject.LastUseDt = value.LastUseDt
            Else
                serviceObject.LastUseDt = value.LastUseDtAsSaved
            End If

            ' CertificationEndDt follows the same rule.
            If Not value.CertificationEndDt Is Nothing AndAlso Not value.CertificationEndDtAsSaved Is Nothing AndAlso value.CertificationEndDtAsSaved.Value.ToLocalTime.Equals(value.CertificationEndDt.Value) Then
                serviceObject.CertificationEndDt = value.CertificationEndDtAsSaved
            ElseIf Not value.CertificationEndDt Is Nothing OrElse Not value.CertificationEndDtAsSaved Is Nothing Then
                serviceObject.CertificationEndDt = value.CertificationEndDt
            Else
                serviceObject.CertificationEndDt = value.CertificationEndDtAsSaved
            End If

            ' CategoricalEligibilityEndDt follows the same rule.
            If Not value.CategoricalEligibilityEndDt Is Nothing AndAlso Not value.CategoricalEligibilityEndDtAsSaved Is Nothing AndAlso value.CategoricalEligibilityEndDtAsSaved.Value.ToLocalTime.Equals(value.CategoricalEligibilityEndDt.Value) Then
                serviceObject.CategoricalEligibilityEndDt = value.CategoricalEligibilityEndDtAsSaved
            ElseIf Not value.CategoricalEligibilityEndDt Is Nothing OrElse Not value.CategoricalEligibilityEndDtAsSaved Is Nothing Then
                serviceObject.CategoricalEligibilityEndDt = value.CategoricalEligibilityEndDt
            Else
                serviceObject.CategoricalEligibilityEndDt = value.CategoricalEligibilityEndDtAsSaved
            End If


            ' BirthDt follows the same rule, so a birth date that was not edited also goes back as
            ' the exact value received.
            If Not value.BirthDt Is Nothing AndAlso Not value.BirthDtAsSaved Is Nothing AndAlso value.BirthDtAsSaved.Value.ToLocalTime.Equals(value.BirthDt.Value) Then
                serviceObject.BirthDt = value.BirthDtAsSaved
            ElseIf Not value.BirthDt Is Nothing OrElse Not value.BirthDtAsSaved Is Nothing Then
                serviceObject.BirthDt = value.BirthDt
            Else
                serviceObject.BirthDt = value.BirthDtAsSaved
            End If


            Return serviceObject
        End Function

        ''' <summary>
        ''' Builds a fresh entity from a service object and records each loaded value in
        ''' OriginalValues under the property's name. Comparing against these recorded values later
        ''' can show which properties were edited.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.StatewideList) As cStatewideList

            Dim businessObject As New cStatewideList

            ' Cleared first so that the record holds only the values from this load.
            businessObject.OriginalValues.Clear()

            businessObject.ID = value.ID
            ' Each key is the property name written exactly as the property, so any new field
            ' needs both the assignment and a matching entry here.
            businessObject.OriginalValues.Add("ID", value.ID)

            businessObject.FFMemberID = value.FFMemberID
            businessObject.OriginalValues.Add("FFMemberID", value.FFMemberID)

            businessObject.FFFamilyID = value.FFFamilyID
            businessObject.OriginalValues.Add("FFFamilyID", value.FFFamilyID)

            businessObject.FFClinicID = value.FFClinicID
            businessObject.OriginalValues.Add("FFClinicID", value.FFClinicID)

            businessObject.FirstName = value.FirstName
            businessObject.OriginalValues.Add("FirstName", value.FirstName)

            businessObject.MiddleName = value.MiddleName
            businessObject.OriginalValues.Add("MiddleName", value.MiddleName)

            businessObject.LastName = value.LastName
            businessObject.OriginalValues.Add("LastName", value.LastName)

            businessObject.LastNameSuffix = value.LastNameSuffix
            businessObject.OriginalValues.Add("LastNameSuffix", value.LastNameSuffix)

            businessObject.ParticipantTypeCd = value.ParticipantTypeCd
            businessObject.OriginalValues.Add("ParticipantTypeCd", value.ParticipantTypeCd)

            businessObject.WICStatusCd = value.WICStatusCd
            businessObject.OriginalValues.Add("WICStatusCd", value.WICStatusCd)

            businessObject.SexCd = value.SexCd
            businessObject.OriginalValues.Add("SexCd", value.SexCd)

            businessObject.ApplicationTypeCd = value.ApplicationTypeCd
            businessObject.OriginalValues.Add("ApplicationTypeCd", value.ApplicationTypeCd)

            businessObject.ZipCode = value.ZipCode
            businessObject.OriginalValues.Add("ZipCode", value.ZipCode)

            businessObject.HomePhoneAreaCd = value.HomePhoneAreaCd
            businessObject.OriginalValues.Add("HomePhoneAreaCd", value.HomePhoneAreaCd)

            businessObject.HomePhoneNr = value.HomePhoneNr
            businessObject.OriginalValues.Add("HomePhoneNr", value.HomePhoneNr)

            businessObject.FIIssuanceCd = value.FIIssuanceCd
            businessObject.OriginalValues.Add("FIIssuanceCd", value.FIIssuanceCd)

            businessObject.PGFirstName = value.PGFirstName
            businessObject.OriginalValues.Add("PGFirstName", value.PGFirstName)

            businessObject.PGMiddleName = value.PGMiddleName
            businessObject.OriginalValues.Add("PGMiddleName", value.PGMiddleName)

            businessObject.PGLastName = value.PGLastName
            businessObject.OriginalValues.Add("PGLastName", value.PGLastName)

            businessObject.PGLastNameSuffix = value.PGLastNameSuffix
            businessObject.OriginalValues.Add("PGLastNameSuffix", value.PGLastNameSuffix)

            businessObject.PGFFMemberID = value.PGFFMemberID
            businessObject.OriginalValues.Add("PGFFMemberID", value.PGFFMemberID)

            businessObject.FFLocalAgencyID = value.FFLocalAgencyID
            businessObject.OriginalValues.Add("FFLocalAgencyID", value.FFLocalAgencyID)

            businessObject.EBTCardNr = value.EBTCardNr
            businessObject.OriginalValues.Add("EBTCardNr", value.EBTCardNr)

            ' InsertDt is used without a HasValue check, unlike the dates below. It and its
            ' recorded value stay as received, and only LocalInsertDt holds the local-time form.
            businessObject.InsertDt = value.InsertDt
            businessObject.OriginalValues.Add("InsertDt", value.InsertDt)
            businessObject.LocalInsertDt = value.InsertDt.ToLocalTime

            ' Each nullable date is split three ways: a local-time value to show and edit, the
            ' received value kept in AsSaved for BusinessToService, and the local calendar day.
            If value.RecordedDt.HasValue Then
                businessObject.RecordedDt = value.RecordedDt.Value.ToLocalTime
                businessObject.RecordedDtAsSaved = value.RecordedDt
                ' The day is taken from the local value, not the received one, so it matches
                ' RecordedDt: for example 02:00 UTC received is 21:00 the day before at UTC-5, and
                ' the day is that day before.
                businessObject.RecordedDtDate = value.RecordedDt.Value.ToLocalTime.Date
            Else
                ' With no value, all three forms are left empty, and BusinessToService's last
                ' branch sends Nothing back if the date is still unset.
                businessObject.RecordedDt = value.RecordedDt
                businessObject.RecordedDtAsSaved = value.RecordedDt
                businessObject.RecordedDtDate = Nothing
            End If
            ' The recorded value is the local-time one, not the received one, so it compares
            ' directly with the property the user edits.
            businessObject.OriginalValues.Add("RecordedDt", businessObject.RecordedDt)

            ' FirstUseDt is split the same way as RecordedDt.
            If value.FirstUseDt.HasValue Then
                businessObject.FirstUseDt = value.FirstUseDt.Value.ToLocalTime
                businessObject.FirstUseDtAsSaved = value.FirstUseDt
                businessObject.FirstUseDtDate = value.FirstUseDt.Value.ToLocalTime.Date
            Else
                businessObject.FirstUseDt = value.FirstUseDt
                businessObject.FirstUseDtAsSaved = value.FirstUseDt
                businessObject.FirstUseDtDate = Nothing
            End If
            businessObject.OriginalValues.Add("FirstUseDt", businessObject.FirstUseDt)

            ' LastUseDt is split the same way.
            If value.LastUseDt.HasValue Then
                businessObject.LastUseDt = value.LastUseDt.Value.ToLocalTime
                businessObject.LastUseDtAsSaved = value.LastUseDt
                businessObject.LastUseDtDate = value.LastUseDt.Value.ToLocalTime.Date
            Else
                businessObject.LastUseDt = value.LastUseDt
                businessObject.LastUseDtAsSaved = value.LastUseDt
                businessObject.LastUseDtDate = Nothing
            End If
            businessObject.OriginalValues.Add("LastUseDt", businessObject.LastUseDt)

            ' CertificationEndDt is split the same way.
            If value.CertificationEndDt.HasValue Then
                businessObject.CertificationEndDt = value.CertificationEndDt.Value.ToLocalTime
                businessObject.CertificationEndDtAsSaved = value.CertificationEndDt
                businessObject.CertificationEndDtDate = value.CertificationEndDt.Value.ToLocalTime.Date
            Else
                businessObject.CertificationEndDt = value.CertificationEndDt
                businessObject.CertificationEndDtAsSaved = value.CertificationEndDt
                businessObject.CertificationEndDtDate = Nothing
            End If
            businessObject.OriginalValues.Add("CertificationEndDt", businessObject.CertificationEndDt)

            ' CategoricalEligibilityEndDt is split the same way.
            If value.CategoricalEligibilityEndDt.HasValue Then
                businessObject.CategoricalEligibilityEndDt = value.CategoricalEligibilityEndDt.Value.ToLocalTime
                businessObject.CategoricalEligibilityEndDtAsSaved = value.CategoricalEligibilityEndDt
                businessObject.CategoricalEligibilityEndDtDate = value.CategoricalEligibilityEndDt.Value.ToLocalTime.Date
            Else
                businessObject.CategoricalEligibilityEndDt = value.CategoricalEligibilityEndDt
                businessObject.CategoricalEligibilityEndDtAsSaved = value.CategoricalEligibilityEndDt
                businessObject.CategoricalEligibilityEndDtDate = Nothing
            End If
            businessObject.OriginalValues.Add("CategoricalEligibilityEndDt", businessObject.CategoricalEligibilityEndDt)

            ' BirthDt is converted to local time like the other dates. A birth date received as
            ' midnight UTC therefore becomes 19:00 the day before at UTC-5, and BirthDtDate takes
            ' that earlier day.
            If value.BirthDt.HasValue Then
                businessObject.BirthDt = value.BirthDt.Value.ToLocalTime
                businessObject.BirthDtAsSaved = value.BirthDt
                businessObject.BirthDtDate = value.BirthDt.Value.ToLocalTime.Date
            Else
                businessObject.BirthDt = value.BirthDt
                businessObject.BirthDtAsSaved = value.BirthDt
                businessObject.BirthDtDate = Nothing
            End If
            businessObject.OriginalValues.Add("BirthDt", businessObject.BirthDt)

            ' The entity is returned with its values and recorded values in step, matching what
            ' was received.
            Return businessObject
        End Function

    End Class

End Namespace
