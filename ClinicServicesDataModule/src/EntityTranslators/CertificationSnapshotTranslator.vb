Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.ClinicServices
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators
''' <summary>
''' Maps one certification snapshot between the screen-side cCertificationSnapshot and the
''' service-side CertificationSnapshot. Dates are shown in local time on the screen side, while the
''' value as served is kept beside each one. A date nobody touched therefore goes back with its
''' original offset. New records are stamped with a staff id and a UTC time on the way out.
''' </summary>
Public Class CertificationSnapshotTranslator
    Inherits EntityMapperTranslator(Of cCertificationSnapshot, CertificationSnapshot)

    ''' <summary>
    ''' Staff id stamped as InsertStfpID on records that BusinessToService treats as new. After the
    ''' parameterless constructor it stays Guid.Empty. While it is empty, GetStfpID asks
    ''' LoginService on every call instead of using this field.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Map from a user id to a display name, read only by GetUserName. It is Nothing unless the
    ''' second constructor supplied one. GetUserName fills it from LoginService on first use, and
    ''' the same map then serves every later lookup for the life of this translator.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)

    ''' <summary>
    ''' Leaves the staff id empty. The first new record translated then looks up the staff id
    ''' through LoginService.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' stfpId is stamped as InsertStfpID on new records. Passing Guid.Empty keeps the LoginService
    ''' lookup.
    ''' </summary>
    Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
        ' Stored as given, with no check. A Guid.Empty here stamps records exactly as the
        ' parameterless constructor does, because GetStfpID treats the empty id as not set.
        _stfpId = stfpId
        ' The dictionary is kept by reference, so entries the caller adds or removes afterwards
        ' are seen by GetUserName. Passing Nothing puts off loading the names until the first
        ' lookup.
        _users = users
    End Sub

    ''' <summary>
    ''' Setting this changes the id stamped on records translated afterwards. Setting Guid.Empty
    ''' brings back the LoginService lookup in GetStfpID.
    ''' </summary>
    Public Overridable Property StfpID As Guid
        Get
            ' Returns the stored field only. When no id was set this reads Guid.Empty, not the id
            ' GetStfpID would fetch from LoginService, because that fetched id is never written
            ' back here.
            Return _stfpId
        End Get
        Set(value As Guid)
            ' Any Guid is accepted. The next BusinessToService call on a new record uses the new
            ' value. Objects already built keep the id they were stamped with.
            _stfpId = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the staff id to stamp on new records. The result is not stored back into _stfpId.
    ''' With no id set, each new record creates another LoginService and asks again, and the answer
    ''' is whatever that service reports at the time.
    ''' </summary>
    Private Function GetStfpID() As Guid
        ' Both branches below overwrite this start value. The method returns Guid.Empty only when
        ' LoginService itself reports Guid.Empty.
        Dim defaultId As Guid = Guid.Empty
        ' In Visual Basic, Nothing converted to a Guid is Guid.Empty, so both halves of this test
        ' match the same single value: an id never set, or set to empty. Any other id skips the
        ' service call entirely.
        If (_stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty)) Then
            ' A fresh LoginService is built on every call and used through ILoginService to reach
            ' GetStfpID. Translating three new records with no id set therefore builds three
            ' services and asks three times, and each answer may differ if the login state changes
            ' in between.
            defaultId = CType(New LoginController.Services.LoginService(), ILoginService).GetStfpID()
        Else
            ' A supplied id is used as it stands, whatever the login service would report.
            defaultId = _stfpId
        End If
        Return defaultId
    End Function

    ''' <summary>
    ''' Looks up a display name for a user id. It returns an empty string when the id is not in the
    ''' map or no map could be loaded, and otherwise whatever the map stores for that id.
    ''' </summary>
    Private Function GetUserName(id As Guid) As String
        Dim userName As String = String.Empty

        ' Names are loaded only when no map exists yet. A map that was supplied or loaded is never
        ' refreshed, even when empty, so an id missing from it keeps returning an empty name.
        If (_users Is Nothing) Then
            Dim loginService As ILoginService = New LoginController.Services.LoginService()
            ' If GetUserNames returns Nothing, _users stays Nothing, and the next call creates
            ' another LoginService and asks again.
            _users = loginService.GetUserNames()
        End If

        ' ContainsKey is checked first because the Dictionary indexer raises KeyNotFoundException
        ' for a missing key. Example: a map holding only id A, asked for id B, skips the read and
        ' returns String.Empty.
        If (_users IsNot Nothing AndAlso _users.ContainsKey(id)) Then
            userName = _users(id)
        End If
        Return userName
    End Function

    ''' <summary>
    ''' Builds the service form from the screen form. Only new records get a fresh InsertStfpID and
    ''' InsertDt. Every other field is passed through as it stands, apart from dates, which follow
    ''' the rule given at AnthCollectedDt.
    ''' </summary>
    Protected Overrides Function BusinessToService(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As cCertificationSnapshot) As CertificationSnapshot
        ' Only the properties assigned below are set on the new service object. Any property of
        ' CertificationSnapshot not named in this method keeps the default a new instance starts
        ' with.
        Dim ret As New CertificationSnapshot

        ' The new and changed flags are copied through the shared base types rather than the
        ' snapshot types. The isNew value read from the screen form also decides the stamping of
        ' InsertStfpID and InsertDt further down.
        CType(ret, WICBusinessObject).isNew = CType(value, cWICBusinessObject).isNew
        ' isChanged is copied exactly. This method never compares fields against OriginalValues to
        ' work it out, so the service receives whatever the screen side set.
        CType(ret, WICBusinessObject).isChanged = CType(value, cWICBusinessObject).isChanged
        ' ID is copied for new records as well. Only InsertStfpID and InsertDt are replaced when
        ' isNew is set.
        ret.ID = value.ID
        ' FMem_ID is copied unchanged. Nothing here checks it against ID or fills it in for new
        ' records.
        ret.FMem_ID = value.FMem_ID
        ' Date rule used for every date field in this method. When both the screen value and the
        ' value as loaded are present, and the loaded value turned to local time equals the screen
        ' value, the loaded value goes back with its own offset. When both are empty, empty goes
        ' back. Otherwise the screen value is sent, which covers a newly entered date, a changed
        ' date and a cleared date (sent as empty). Example: a date loaded as 03:00 +00:00 is shown
        ' at UTC-5 as 22:00 -05:00 on the previous day; left as is, 03:00 +00:00 is what the
        ' service receives.
        ret.AnthCollectedDt = If(value.AnthCollectedDt.HasValue AndAlso value.AnthCollectedDtAsSaved.HasValue AndAlso value.AnthCollectedDtAsSaved.Value.ToLocalTime.Equals(value.AnthCollectedDt), value.AnthCollectedDtAsSaved, If(Not value.AnthCollectedDt.HasValue AndAlso Not value.AnthCollectedDtAsSaved.HasValue, CType(value.AnthCollectedDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.AnthCollectedDt, Nullable(Of DateTimeOffset))))
        ' The Nullable casts keep an empty measurement empty instead of turning it into zero.
        ret.HeightInches = CType(value.HeightInches, Nullable(Of Decimal))
        ret.BirthHeightInches = CType(value.BirthHeightInches, Nullable(Of Decimal))
        ret.BirthWeightLBS = CType(value.BirthWeightLBS, Nullable(Of Decimal))
        ' AnthRecordedDt has its own AsSaved twin and is judged alone. A changed case: loaded as
        ' 15:00 +00:00, shown at UTC-5 as 10:00, edited to 11:00 local. The local form of the
        ' saved value, 10:00, no longer matches, so 11:00 -05:00 is sent.
        ret.AnthRecordedDt = If(value.AnthRecordedDt.HasValue AndAlso value.AnthRecordedDtAsSaved.HasValue AndAlso value.AnthRecordedDtAsSaved.Value.ToLocalTime.Equals(value.AnthRecordedDt), value.AnthRecordedDtAsSaved, If(Not value.AnthRecordedDt.HasValue AndAlso Not value.AnthRecordedDtAsSaved.HasValue, CType(value.AnthRecordedDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.AnthRecordedDt, Nullable(Of DateTimeOffset))))
        ' WeightLBS goes out with the same Nullable Decimal cast. No rounding or unit conversion
        ' happens between the two forms.
        ret.WeightLBS = CType(value.WeightLBS, Nullable(Of Decimal))
        ' AnthStfpID is copied as entered. Unlike InsertStfpID, it is never filled from this
        ' translator's staff id, even on new records.
        ret.AnthStfpID = value.AnthStfpID
        ' A new ApplicationDt: the screen has a value and AsSaved is empty. The first branch fails
        ' on HasValue, and the second fails because one side has a value, so the screen value is
        ' sent as entered, with the local offset.
        ret.ApplicationDt = If(value.ApplicationDt.HasValue AndAlso value.ApplicationDtAsSaved.HasValue AndAlso value.ApplicationDtAsSaved.Value.ToLocalTime.Equals(value.ApplicationDt), value.ApplicationDtAsSaved, If(Not value.ApplicationDt.HasValue AndAlso Not value.ApplicationDtAsSaved.HasValue, CType(value.ApplicationDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.ApplicationDt, Nullable(Of DateTimeOffset))))
        ret.ApplicationTypeCd = value.ApplicationTypeCd
        ' VOCLastCertBegDt with both sides empty takes the middle branch. It sends the empty
        ' AsSaved value, the same empty result the screen value would give.
        ret.VOCLastCertBegDt = If(value.VOCLastCertBegDt.HasValue AndAlso value.VOCLastCertBegDtAsSaved.HasValue AndAlso value.VOCLastCertBegDtAsSaved.Value.ToLocalTime.Equals(value.VOCLastCertBegDt), value.VOCLastCertBegDtAsSaved, If(Not value.VOCLastCertBegDt.HasValue AndAlso Not value.VOCLastCertBegDtAsSaved.HasValue, CType(value.VOCLastCertBegDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.VOCLastCertBegDt, Nullable(Of DateTimeOffset))))
        ret.VOCLastCertEndDt = If(value.VOCLastCertEndDt.HasValue AndAlso value.VOCLastCertEndDtAsSaved.HasValue AndAlso value.VOCLastCertEndDtAsSaved.Value.ToLocalTime.Equals(value.VOCLastCertEndDt), value.VOCLastCertEndDtAsSaved, If(Not value.VOCLastCertEndDt.HasValue AndAlso Not value.VOCLastCertEndDtAsSaved.HasValue, CType(value.VOCLastCertEndDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.VOCLastCertEndDt, Nullable(Of DateTimeOffset))))
        ' CollectionDt cleared on screen: the screen value is empty while AsSaved still holds the
        ' loaded date. Neither of the first two branches applies, so the empty screen value is
        ' sent and the date is cleared on the service side.
        ret.CollectionDt = If(value.CollectionDt.HasValue AndAlso value.CollectionDtAsSaved.HasValue AndAlso value.CollectionDtAsSaved.Value.ToLocalTime.Equals(value.CollectionDt), value.CollectionDtAsSaved, If(Not value.CollectionDt.HasValue AndAlso Not value.CollectionDtAsSaved.HasValue, CType(value.CollectionDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.CollectionDt, Nullable(Of DateTimeOffset))))
        ret.Hematocrit = CType(value.Hematocrit, Nullable(Of Decimal))
        ret.Hemoglobin = CType(value.Hemoglobin, Nullable(Of Decimal))
        ' NoTestPerformedCd is copied as a plain code. Nothing here empties Hematocrit or
        ' Hemoglobin when it is set, so both can travel with it.
        ret.NoTestPerformedCd = value.NoTestPerformedCd
        ret.BWStfpID = value.BWStfpID
        ret.BWRecordedDt = If(value.BWRecordedDt.HasValue AndAlso value.BWRecordedDtAsSaved.HasValue AndAlso value.BWRecordedDtAsSaved.Value.ToLocalTime.Equals(value.BWRecordedDt), value.BWRecordedDtAsSaved, If(Not value.BWRecordedDt.HasValue AndAlso Not value.BWRecordedDtAsSaved.HasValue, CType(value.BWRecordedDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.BWRecordedDt, Nullable(Of DateTimeOffset))))
        ' The flags are cast to Nullable(Of Boolean), so an unanswered question stays empty
        ' instead of going out as False.
        ret.BFEverIn = CType(value.BFEverIn, Nullable(Of Boolean))
        ret.BFNowIn = CType(value.BFNowIn, Nullable(Of Boolean))
        ret.BFActionCd = value.BFActionCd
        ' CategoricalEligibilityEndDt is resolved from its own value and AsSaved pair only. No
        ' other date above or below affects which branch it takes.
        ret.CategoricalEligibilityEndDt = If(value.CategoricalEligibilityEndDt.HasValue AndAlso value.CategoricalEligibilityEndDtAsSaved.HasValue AndAlso value.CategoricalEligibilityEndDtAsSaved.Value.ToLocalTime.Equals(value.CategoricalEligibilityEndDt), value.CategoricalEligibilityEndDtAsSaved, If(Not value.CategoricalEligibilityEndDt.HasValue AndAlso Not value.CategoricalEligibilityEndDtAsSaved.HasValue, CType(value.CategoricalEligibilityEndDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.CategoricalEligibilityEndDt, Nullable(Of DateTimeOffset))))
        ' CertificationEndDt and CertificationStartDt each follow the date rule on their own.
        ' Nothing here checks that the end falls after the start.
        ret.CertificationEndDt = If(value.CertificationEndDt.HasValue AndAlso value.CertificationEndDtAsSaved.HasValue AndAlso value.CertificationEndDtAsSaved.Value.ToLocalTime.Equals(value.CertificationEndDt), value.CertificationEndDtAsSaved, If(Not value.CertificationEndDt.HasValue AndAlso Not value.CertificationEndDtAsSaved.HasValue, CType(value.CertificationEndDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.CertificationEndDt, Nullable(Of DateTimeOffset))))
        ' CertStfpID, like the other staff id fields in this method, is passed through unchanged
        ' and does not depend on the StfpID property.
        ret.CertStfpID = value.CertStfpID
        ret.CertificationStartDt = If(value.CertificationStartDt.HasValue AndAlso value.CertificationStartDtAsSaved.HasValue AndAlso value.CertificationStartDtAsSaved.Value.ToLocalTime.Equals(value.CertificationStartDt), value.CertificationStartDtAsSaved, If(Not value.CertificationStartDt.HasValue AndAlso Not value.CertificationStartDtAsSaved.HasValue, CType(value.CertificationStartDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.CertificationStartDt, Nullable(Of DateTimeOffset))))
        ret.CertTypeCd = value.CertTypeCd
        ret.CertificationCategoryCd = value.CertificationCategoryCd
        ret.City = value.City
        ret.CountyNm = value.CountyNm
        ' FAddEffectiveDt uses the shared date rule even though the address fields around it are
        ' copied as plain values.
        ret.FAddEffectiveDt = If(value.FAddEffectiveDt.HasValue AndAlso value.FAddEffectiveDtAsSaved.HasValue AndAlso value.FAddEffectiveDtAsSaved.Value.ToLocalTime.Equals(value.FAddEffectiveDt), value.FAddEffectiveDtAsSaved, If(Not value.FAddEffectiveDt.HasValue AndAlso Not value.FAddEffectiveDtAsSaved.HasValue, CType(value.FAddEffectiveDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.FAddEffectiveDt, Nullable(Of DateTimeOffset))))
        ret.State = value.State
        ret.StreetAddrLine1 = value.StreetAddrLine1
        ret.ZipCode = value.ZipCode
        ' Name, address and member id strings are copied with no trimming or case change. Whatever
        ' the screen holds, including Nothing, is what the service receives.
        ret.FFMemberID = value.FFMemberID
        ret.FirstName = value.FirstName
        ret.LastName = value.LastName
        ret.PGFirstName = value.PGFirstName
        ret.PGLastName = value.PGLastName
        ret.IncomeFamilyDesc = value.IncomeFamilyDesc
        ' TotalYearlyIncomeAmt and HouseholdSizeNr are sent as entered. Nothing here derives one
        ' from the other or checks either against a range.
        ret.TotalYearlyIncomeAmt = CType(value.TotalYearlyIncomeAmt, Nullable(Of Decimal))
        ret.HouseholdSizeNr = CType(value.HouseholdSizeNr, Nullable(Of Decimal))
        ret.ProofOfAddressCd = value.ProofOfAddressCd
        ret.IncDetailRecordedDt = If(value.IncDetailRecordedDt.HasValue AndAlso value.IncDetailRecordedDtAsSaved.HasValue AndAlso value.IncDetailRecordedDtAsSaved.Value.ToLocalTime.Equals(value.IncDetailRecordedDt), value.IncDetailRecordedDtAsSaved, If(Not value.IncDetailRecordedDt.HasValue AndAlso Not value.IncDetailRecordedDtAsSaved.HasValue, CType(value.IncDetailRecordedDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.IncDetailRecordedDt, Nullable(Of DateTimeOffset))))
        ret.ProofOfIncCd = value.ProofOfIncCd
        ret.IncStfpID = value.IncStfpID
        ret.ApplyIn = CType(value.ApplyIn, Nullable(Of Boolean))
        ret.RegisterIn = CType(value.RegisterIn, Nullable(Of Boolean))
        ' MVRecordedDt follows the shared date rule. Its Date twin is never read in this method,
        ' so a change reaches the service only through MVRecordedDt itself. The same holds for
        ' every other Date twin.
        ret.MVRecordedDt = If(value.MVRecordedDt.HasValue AndAlso value.MVRecordedDtAsSaved.HasValue AndAlso value.MVRecordedDtAsSaved.Value.ToLocalTime.Equals(value.MVRecordedDt), value.MVRecordedDtAsSaved, If(Not value.MVRecordedDt.HasValue AndAlso Not value.MVRecordedDtAsSaved.HasValue, CType(value.MVRecordedDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.MVRecordedDt, Nullable(Of DateTimeOffset))))
        ret.FIIssuanceCd = value.FIIssuanceCd
        ' HispanicIn, FoodStampIn, MedicalAssistanceIn and TANFIn all use the Nullable(Of Boolean)
        ' cast. SexCd and MedicalAssistanceID between them are copied as they are.
        ret.HispanicIn = CType(value.HispanicIn, Nullable(Of Boolean))
        ret.SexCd = value.SexCd
        ret.FoodStampIn = CType(value.FoodStampIn, Nullable(Of Boolean))
        ret.MedicalAssistanceIn = CType(value.MedicalAssistanceIn, Nullable(Of Boolean))
        ret.MedicalAssistanceID = value.MedicalAssistanceID
        ret.EligStfpID = value.EligStfpID
        ret.ParticipantTypeCd = value.ParticipantTypeCd
        ret.PTypRecordedDt = If(value.PTypRecordedDt.HasValue AndAlso value.PTypRecordedDtAsSaved.HasValue AndAlso value.PTypRecordedDtAsSaved.Value.ToLocalTime.Equals(value.PTypRecordedDt), value.PTypRecordedDtAsSaved, If(Not value.PTypRecordedDt.HasValue AndAlso Not value.PTypRecordedDtAsSaved.HasValue, CType(value.PTypRecordedDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.PTypRecordedDt, Nullable(Of DateTimeOffset))))
        ret.PhysicallySeenCd = value.PhysicallySeenCd
        ret.ProofOfAdjunctEligCd = value.ProofOfAdjunctEligCd
        ret.ProofOfIdentityCd = value.ProofOfIdentityCd
        ret.IDStfpID = value.IDStfpID
        ' EligRecordedDt is resolved from its own pair only. EligStfpID, set a few lines above, is
        ' not stamped even when this date is newly entered.
        ret.EligRecordedDt = If(value.EligRecordedDt.HasValue AndAlso value.EligRecordedDtAsSaved.HasValue AndAlso value.EligRecordedDtAsSaved.Value.ToLocalTime.Equals(value.EligRecordedDt), value.EligRecordedDtAsSaved, If(Not value.EligRecordedDt.HasValue AndAlso Not value.EligRecordedDtAsSaved.HasValue, CType(value.EligRecordedDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.EligRecordedDt, Nullable(Of DateTimeOffset))))
        ret.TANFIn = CType(value.TANFIn, Nullable(Of Boolean))
        ' ActualDeliveryDt, PregEffectiveDt and ExpectedDeliveryDt are each resolved on their own
        ' pair. No order among the delivery dates is checked here.
        ret.ActualDeliveryDt = If(value.ActualDeliveryDt.HasValue AndAlso value.ActualDeliveryDtAsSaved.HasValue AndAlso value.ActualDeliveryDtAsSaved.Value.ToLocalTime.Equals(value.ActualDeliveryDt), value.ActualDeliveryDtAsSaved, If(Not value.ActualDeliveryDt.HasValue AndAlso Not value.ActualDeliveryDtAsSaved.HasValue, CType(value.ActualDeliveryDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.ActualDeliveryDt, Nullable(Of DateTimeOffset))))
        ret.PregEffectiveDt = If(value.PregEffectiveDt.HasValue AndAlso value.PregEffectiveDtAsSaved.HasValue AndAlso value.PregEffectiveDtAsSaved.Value.ToLocalTime.Equals(value.PregEffectiveDt), value.PregEffectiveDtAsSaved, If(Not value.PregEffectiveDt.HasValue AndAlso Not value.PregEffectiveDtAsSaved.HasValue, CType(value.PregEffectiveDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.PregEffectiveDt, Nullable(Of DateTimeOffset))))
        ret.ExpectedDeliveryDt = If(value.ExpectedDeliveryDt.HasValue AndAlso value.ExpectedDeliveryDtAsSaved.HasValue AndAlso value.ExpectedDeliveryDtAsSaved.Value.ToLocalTime.Equals(value.ExpectedDeliveryDt), value.ExpectedDeliveryDtAsSaved, If(Not value.ExpectedDeliveryDt.HasValue AndAlso Not value.ExpectedDeliveryDtAsSaved.HasValue, CType(value.ExpectedDeliveryDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.ExpectedDeliveryDt, Nullable(Of DateTimeOffset))))
        ret.PrepregnancyWtLB = CType(value.PrepregnancyWtLB, Nullable(Of Decimal))
        ret.PregnancyWeightGain = CType(value.PregnancyWeightGain, Nullable(Of Decimal))
        ret.RiskRecordedDt = If(value.RiskRecordedDt.HasValue AndAlso value.RiskRecordedDtAsSaved.HasValue AndAlso value.RiskRecordedDtAsSaved.Value.ToLocalTime.Equals(value.RiskRecordedDt), value.RiskRecordedDtAsSaved, If(Not value.RiskRecordedDt.HasValue AndAlso Not value.RiskRecordedDtAsSaved.HasValue, CType(value.RiskRecordedDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.RiskRecordedDt, Nullable(Of DateTimeOffset))))
        ' Risks and Races are assigned straight across with no conversion, whatever they contain.
        ret.Risks = value.Risks
        ret.HighRiskIn = CType(value.HighRiskIn, Nullable(Of Boolean))
        ret.Priority = CType(value.Priority, Nullable(Of Decimal))
        ret.Races = value.Races
        ret.ModelRxName = value.ModelRxName
        ' Only new records take the current staff id. A saved record keeps the id it was inserted
        ' with, so editing and saving again never changes who is recorded as entering it.
        ret.InsertStfpID = If(cType(value, cWICBusinessObject).isNew, GetStfpID(), value.InsertStfpID)

        ' The UTC stamp is taken only for new records. Existing records keep InsertDt as loaded,
        ' which ServiceToBusiness never shifts to local time, so it round-trips with no offset
        ' change.
        ret.InsertDt = If(cType(value, cWICBusinessObject).isNew, Date.UtcNow, value.InsertDt)
        ' ResidencyRecordedDt comes after the insert stamping but depends on nothing set above it.
        ' Each assignment in this method reads only from value, so reordering the lines would not
        ' change the result.
        ret.ResidencyRecordedDt = If(value.ResidencyRecordedDt.HasValue AndAlso value.ResidencyRecordedDtAsSaved.HasValue AndAlso value.ResidencyRecordedDtAsSaved.Value.ToLocalTime.Equals(value.ResidencyRecordedDt), value.ResidencyRecordedDtAsSaved, If(Not value.ResidencyRecordedDt.HasValue AndAlso Not value.ResidencyRecordedDtAsSaved.HasValue, CType(value.ResidencyRecordedDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.ResidencyRecordedDt, Nullable(Of DateTimeOffset))))
        ret.BFRecordedDt = If(value.BFRecordedDt.HasValue AndAlso value.BFRecordedDtAsSaved.HasValue AndAlso value.BFRecordedDtAsSaved.Value.ToLocalTime.Equals(value.BFRecordedDt), value.BFRecordedDtAsSaved, If(Not value.BFRecordedDt.HasValue AndAlso Not value.BFRecordedDtAsSaved.HasValue, CType(value.BFRecordedDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.BFRecordedDt, Nullable(Of DateTimeOffset))))
        ret.LastMenstrualPeriod = If(value.LastMenstrualPeriod.HasValue AndAlso value.LastMenstrualPeriodAsSaved.HasValue AndAlso value.LastMenstrualPeriodAsSaved.Value.ToLocalTime.Equals(value.LastMenstrualPeriod), value.LastMenstrualPeriodAsSaved, If(Not value.LastMenstrualPeriod.HasValue AndAlso Not value.LastMenstrualPeriodAsSaved.HasValue, CType(value.LastMenstrualPeriodAsSaved, Nullable(Of DateTimeOffset)), CType(value.LastMenstrualPeriod, Nullable(Of DateTimeOffset))))
        ' Date-only fields such as BirthDt follow the same rule. When unchanged, the time and
        ' offset of the loaded value are what go back, not a local midnight.
        ret.BirthDt = If(value.BirthDt.HasValue AndAlso value.BirthDtAsSaved.HasValue AndAlso value.BirthDtAsSaved.Value.ToLocalTime.Equals(value.BirthDt), value.BirthDtAsSaved, If(Not value.BirthDt.HasValue AndAlso Not value.BirthDtAsSaved.HasValue, CType(value.BirthDtAsSaved, Nullable(Of DateTimeOffset)), CType(value.BirthDt, Nullable(Of DateTimeOffset))))
        ' GestationalAgeAdjustmentWeek is the only field cast to Nullable(Of Integer) instead of
        ' Decimal or Boolean. An empty adjustment stays empty.
        ret.GestationalAgeAdjustmentWeek = CType(value.GestationalAgeAdjustmentWeek, Nullable(Of Integer))
        ' value is left unmodified. The stamped InsertStfpID and InsertDt exist only on the
        ' returned object, so the screen form still holds its old values after this call.
        Return ret
    End Function

    ''' <summary>
    ''' Builds the screen form from a service record. Each date is shown in local time, the served
    ''' value is kept in its AsSaved twin for BusinessToService, and a Date twin holds its calendar
    ''' day. Each field's starting value goes into OriginalValues under the property's own name.
    ''' </summary>
    Protected Overrides Function ServiceToBusiness(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As CertificationSnapshot) As cCertificationSnapshot
        ' The screen object is built fresh, and this method does not set its isNew or isChanged
        ' flags. They keep whatever a new cCertificationSnapshot starts with.
        Dim ret As New cCertificationSnapshot
        ' Emptied first so OriginalValues holds only the values loaded below, one entry per
        ' property.
        CType(ret, cWICBusinessObject).OriginalValues.Clear()
        ret.ID = value.ID
        ' Keys are the property names spelled out as strings. A renamed property needs its key
        ' renamed with it, or the two stop lining up.
        CType(ret, cWICBusinessObject).OriginalValues.Add("ID", value.ID)
        ret.FMem_ID = value.FMem_ID
        ' FMem_ID is recorded like ID. Both are copied as served on load and sent back unchanged
        ' by BusinessToService.
        CType(ret, cWICBusinessObject).OriginalValues.Add("FMem_ID", value.FMem_ID)
        ' This pattern repeats for every date field below. The AsSaved copy keeps the served value
        ' with its offset, and BusinessToService sends that copy back when the screen value still
        ' matches it.
        If (value.AnthCollectedDt IsNot Nothing) Then
            ' ToLocalTime converts to the time zone of the machine running this code. The same
            ' record can therefore show different clock times on machines in different zones,
            ' while the AsSaved copy stays identical.
            ret.AnthCollectedDt = value.AnthCollectedDt.Value.ToLocalTime()
            ret.AnthCollectedDtAsSaved = value.AnthCollectedDt
            ' The day is taken from the local value, not from the served value in its own offset,
            ' so it matches the day shown. Example: 03:00 +00:00 viewed at UTC-5 shows 22:00 on
            ' the day before, and AnthCollectedDtDate holds that day before. Every Date twin
            ' below is filled the same way.
            ret.AnthCollectedDtDate = value.AnthCollectedDt.Value.ToLocalTime.Date
        Else
            ' An empty served date leaves all three twins empty. BusinessToService reads that as
            ' both sides empty and sends empty.
            ret.AnthCollectedDt = value.AnthCollectedDt
            ret.AnthCollectedDtAsSaved = value.AnthCollectedDt
            ret.AnthCollectedDtDate = Nothing
        End If
        ' For dates the recorded original is the local value, the same form the screen edits, not
        ' the served value. Every non-date field records the served value unchanged.
        CType(ret, cWICBusinessObject).OriginalValues.Add("AnthCollectedDt", ret.AnthCollectedDt)
        ' Non-date fields take the served value directly. The Nullable casts happen only on the
        ' way out, in BusinessToService.
        ret.HeightInches = value.HeightInches
        CType(ret, cWICBusinessObject).OriginalValues.Add("HeightInches", value.HeightInches)
        ret.BirthHeightInches = value.BirthHeightInches
        CType(ret, cWICBusinessObject).OriginalValues.Add("BirthHeightInches", value.BirthHeightInches)
        ret.BirthWeightLBS = value.BirthWeightLBS
        CType(ret, cWICBusinessObject).OriginalValues.Add("BirthWeightLBS", value.BirthWeightLBS)
        ' AnthRecordedDt repeats the three-twin pattern. Example: served as 23:30 +00:00 and
        ' viewed at UTC+2, it shows 01:30 +02:00, and its Date twin holds the following day at
        ' 00:00.
        If (value.AnthRecordedDt IsNot Nothing) Then
            ret.AnthRecordedDt = value.AnthRecordedDt.Value.ToLocalTime()
            ret.AnthRecordedDtAsSaved = value.AnthRecordedDt
            ret.AnthRecordedDtDate = value.AnthRecordedDt.Value.ToLocalTime.Date
        Else
            ret.AnthRecordedDt = value.AnthRecordedDt
            ret.AnthRecordedDtAsSaved = value.AnthRecordedDt
            ret.AnthRecordedDtDate = Nothing
        End If
        ' The key matches the property name, and the stored value is the local DateTimeOffset just
        ' assigned, so the entry and the property start out equal.
        CType(ret, cWICBusinessObject).OriginalValues.Add("AnthRecordedDt", ret.AnthRecordedDt)
        ret.WeightLBS = value.WeightLBS
        CType(ret, cWICBusinessObject).OriginalValues.Add("WeightLBS", value.WeightLBS)
        ret.AnthStfpID = value.AnthStfpID
        CType(ret, cWICBusinessObject).OriginalValues.Add("AnthStfpID", value.AnthStfpID)
        If (value.ApplicationDt IsNot Nothing) Then
            ret.ApplicationDt = value.ApplicationDt.Value.ToLocalTime()
            ret.ApplicationDtAsSaved = value.ApplicationDt
            ret.ApplicationDtDate = value.ApplicationDt.Value.ToLocalTime.Date
        Else
            ret.ApplicationDt = value.ApplicationDt
            ret.ApplicationDtAsSaved = value.ApplicationDt
            ret.ApplicationDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("ApplicationDt", ret.ApplicationDt)
        ret.ApplicationTypeCd = value.ApplicationTypeCd
        CType(ret, cWICBusinessObject).OriginalValues.Add("ApplicationTypeCd", value.ApplicationTypeCd)
        If (value.VOCLastCertBegDt IsNot Nothing) Then
            ret.VOCLastCertBegDt = value.VOCLastCertBegDt.Value.ToLocalTime()
            ret.VOCLastCertBegDtAsSaved = value.VOCLastCertBegDt
            ret.VOCLastCertBegDtDate = value.VOCLastCertBegDt.Value.ToLocalTime.Date
        Else
            ret.VOCLastCertBegDt = value.VOCLastCertBegDt
            ret.VOCLastCertBegDtAsSaved = value.VOCLastCertBegDt
            ret.VOCLastCertBegDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("VOCLastCertBegDt", ret.VOCLastCertBegDt)
        If (value.VOCLastCertEndDt IsNot Nothing) Then
            ret.VOCLastCertEndDt = value.VOCLastCertEndDt.Value.ToLocalTime()
            ret.VOCLastCertEndDtAsSaved = value.VOCLastCertEndDt
            ret.VOCLastCertEndDtDate = value.VOCLastCertEndDt.Value.ToLocalTime.Date
        Else
            ret.VOCLastCertEndDt = value.VOCLastCertEndDt
            ret.VOCLastCertEndDtAsSaved = value.VOCLastCertEndDt
            ret.VOCLastCertEndDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("VOCLastCertEndDt", ret.VOCLastCertEndDt)
        If (value.CollectionDt IsNot Nothing) Then
            ret.CollectionDt = value.CollectionDt.Value.ToLocalTime()
            ret.CollectionDtAsSaved = value.CollectionDt
            ret.CollectionDtDate = value.CollectionDt.Value.ToLocalTime.Date
        Else
            ret.CollectionDt = value.CollectionDt
            ret.CollectionDtAsSaved = value.CollectionDt
            ret.CollectionDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("CollectionDt", ret.CollectionDt)
        ' Hematocrit and Hemoglobin keep the precision and emptiness the service sends. No
        ' rounding happens on load.
        ret.Hematocrit = value.Hematocrit
        CType(ret, cWICBusinessObject).OriginalValues.Add("Hematocrit", value.Hematocrit)
        ret.Hemoglobin = value.Hemoglobin
        CType(ret, cWICBusinessObject).OriginalValues.Add("Hemoglobin", value.Hemoglobin)
        ret.NoTestPerformedCd = value.NoTestPerformedCd
        CType(ret, cWICBusinessObject).OriginalValues.Add("NoTestPerformedCd", value.NoTestPerformedCd)
        ret.BWStfpID = value.BWStfpID
        CType(ret, cWICBusinessObject).OriginalValues.Add("BWStfpID", value.BWStfpID)
        If (value.BWRecordedDt IsNot Nothing) Then
            ret.BWRecordedDt = value.BWRecordedDt.Value.ToLocalTime()
            ret.BWRecordedDtAsSaved = value.BWRecordedDt
            ret.BWRecordedDtDate = value.BWRecordedDt.Value.ToLocalTime.Date
        Else
            ret.BWRecordedDt = value.BWRecordedDt
            ret.BWRecordedDtAsSaved = value.BWRecordedDt
            ret.BWRecordedDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("BWRecordedDt", ret.BWRecordedDt)
        ' BFEverIn and BFNowIn are loaded as served. An empty flag stays empty here and is
        ' recorded as empty in OriginalValues.
        ret.BFEverIn = value.BFEverIn
        CType(ret, cWICBusinessObject).OriginalValues.Add("BFEverIn", value.BFEverIn)
        ret.BFNowIn = value.BFNowIn
        CType(ret, cWICBusinessObject).OriginalValues.Add("BFNowIn", value.BFNowIn)
        ret.BFActionCd = value.BFActionCd
        CType(ret, cWICBusinessObject).OriginalValues.Add("BFActionCd", value.BFActionCd)
        If (value.CategoricalEligibilityEndDt IsNot Nothing) Then
            ret.CategoricalEligibilityEndDt = value.CategoricalEligibilityEndDt.Value.ToLocalTime()
            ret.CategoricalEligibilityEndDtAsSaved = value.CategoricalEligibilityEndDt
            ret.CategoricalEligibilityEndDtDate = value.CategoricalEligibilityEndDt.Value.ToLocalTime.Date
        Else
            ret.CategoricalEligibilityEndDt = value.CategoricalEligibilityEndDt
            ret.CategoricalEligibilityEndDtAsSaved = value.CategoricalEligibilityEndDt
            ret.CategoricalEligibilityEndDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("CategoricalEligibilityEndDt", ret.CategoricalEligibilityEndDt)
        ' Converting to local time keeps the instant. If the served end falls after the served
        ' start, the local values keep that order, even when their calendar days in the Date twins
        ' shift.
        If (value.CertificationEndDt IsNot Nothing) Then
            ret.CertificationEndDt = value.CertificationEndDt.Value.ToLocalTime()
            ret.CertificationEndDtAsSaved = value.CertificationEndDt
            ret.CertificationEndDtDate = value.CertificationEndDt.Value.ToLocalTime.Date
        Else
            ret.CertificationEndDt = value.CertificationEndDt
            ret.CertificationEndDtAsSaved = value.CertificationEndDt
            ret.CertificationEndDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("CertificationEndDt", ret.CertificationEndDt)
        ret.CertStfpID = value.CertStfpID
        CType(ret, cWICBusinessObject).OriginalValues.Add("CertStfpID", value.CertStfpID)
        If (value.CertificationStartDt IsNot Nothing) Then
            ret.CertificationStartDt = value.CertificationStartDt.Value.ToLocalTime()
            ret.CertificationStartDtAsSaved = value.CertificationStartDt
            ret.CertificationStartDtDate = value.CertificationStartDt.Value.ToLocalTime.Date
        Else
            ret.CertificationStartDt = value.CertificationStartDt
            ret.CertificationStartDtAsSaved = value.CertificationStartDt
            ret.CertificationStartDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("CertificationStartDt", ret.CertificationStartDt)
        ret.CertTypeCd = value.CertTypeCd
        CType(ret, cWICBusinessObject).OriginalValues.Add("CertTypeCd", value.CertTypeCd)
        ret.CertificationCategoryCd = value.CertificationCategoryCd
        CType(ret, cWICBusinessObject).OriginalValues.Add("CertificationCategoryCd", value.CertificationCategoryCd)
        ret.City = value.City
        CType(ret, cWICBusinessObject).OriginalValues.Add("City", value.City)
        ret.CountyNm = value.CountyNm
        CType(ret, cWICBusinessObject).OriginalValues.Add("CountyNm", value.CountyNm)
        ' FAddEffectiveDt is the only date among the address fields. CountyNm before it and State,
        ' StreetAddrLine1 and ZipCode after it are copied as served.
        If (value.FAddEffectiveDt IsNot Nothing) Then
            ret.FAddEffectiveDt = value.FAddEffectiveDt.Value.ToLocalTime()
            ret.FAddEffectiveDtAsSaved = value.FAddEffectiveDt
            ret.FAddEffectiveDtDate = value.FAddEffectiveDt.Value.ToLocalTime.Date
        Else
            ret.FAddEffectiveDt = value.FAddEffectiveDt
            ret.FAddEffectiveDtAsSaved = value.FAddEffectiveDt
            ret.FAddEffectiveDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("FAddEffectiveDt", ret.FAddEffectiveDt)
        ret.State = value.State
        CType(ret, cWICBusinessObject).OriginalValues.Add("State", value.State)
        ret.StreetAddrLine1 = value.StreetAddrLine1
        CType(ret, cWICBusinessObject).OriginalValues.Add("StreetAddrLine1", value.StreetAddrLine1)
        ret.ZipCode = value.ZipCode
        CType(ret, cWICBusinessObject).OriginalValues.Add("ZipCode", value.ZipCode)
        ret.FFMemberID = value.FFMemberID
        CType(ret, cWICBusinessObject).OriginalValues.Add("FFMemberID", value.FFMemberID)
        ret.FirstName = value.FirstName
        CType(ret, cWICBusinessObject).OriginalValues.Add("FirstName", value.FirstName)
        ret.LastName = value.LastName
        CType(ret, cWICBusinessObject).OriginalValues.Add("LastName", value.LastName)
        ret.PGFirstName = value.PGFirstName
        CType(ret, cWICBusinessObject).OriginalValues.Add("PGFirstName", value.PGFirstName)
        ret.PGLastName = value.PGLastName
        CType(ret, cWICBusinessObject).OriginalValues.Add("PGLastName", value.PGLastName)
        ret.IncomeFamilyDesc = value.IncomeFamilyDesc
        CType(ret, cWICBusinessObject).OriginalValues.Add("IncomeFamilyDesc", value.IncomeFamilyDesc)
        ret.TotalYearlyIncomeAmt = value.TotalYearlyIncomeAmt
        CType(ret, cWICBusinessObject).OriginalValues.Add("TotalYearlyIncomeAmt", value.TotalYearlyIncomeAmt)
        ret.HouseholdSizeNr = value.HouseholdSizeNr
        CType(ret, cWICBusinessObject).OriginalValues.Add("HouseholdSizeNr", value.HouseholdSizeNr)
        ret.ProofOfAddressCd = value.ProofOfAddressCd
        CType(ret, cWICBusinessObject).OriginalValues.Add("ProofOfAddressCd", value.ProofOfAddressCd)
        ' IncDetailRecordedDt gets the local-time step. The income fields around it are recorded
        ' in OriginalValues exactly as served.
        If (value.IncDetailRecordedDt IsNot Nothing) Then
            ret.IncDetailRecordedDt = value.IncDetailRecordedDt.Value.ToLocalTime()
            ret.IncDetailRecordedDtAsSaved = value.IncDetailRecordedDt
            ret.IncDetailRecordedDtDate = value.IncDetailRecordedDt.Value.ToLocalTime.Date
        Else
            ret.IncDetailRecordedDt = value.IncDetailRecordedDt
            ret.IncDetailRecordedDtAsSaved = value.IncDetailRecordedDt
            ret.IncDetailRecordedDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("IncDetailRecordedDt", ret.IncDetailRecordedDt)
        ret.ProofOfIncCd = value.ProofOfIncCd
        CType(ret, cWICBusinessObject).OriginalValues.Add("ProofOfIncCd", value.ProofOfIncCd)
        ret.IncStfpID = value.IncStfpID
        CType(ret, cWICBusinessObject).OriginalValues.Add("IncStfpID", value.IncStfpID)
        ret.ApplyIn = value.ApplyIn
        CType(ret, cWICBusinessObject).OriginalValues.Add("ApplyIn", value.ApplyIn)
        ret.RegisterIn = value.RegisterIn
        CType(ret, cWICBusinessObject).OriginalValues.Add("RegisterIn", value.RegisterIn)
        If (value.MVRecordedDt IsNot Nothing) Then
            ret.MVRecordedDt = value.MVRecordedDt.Value.ToLocalTime()
            ret.MVRecordedDtAsSaved = value.MVRecordedDt
            ret.MVRecordedDtDate = value.MVRecordedDt.Value.ToLocalTime.Date
        Else
            ret.MVRecordedDt = value.MVRecordedDt
            ret.MVRecordedDtAsSaved = value.MVRecordedDt
            ret.MVRecordedDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("MVRecordedDt", ret.MVRecordedDt)
        ret.FIIssuanceCd = value.FIIssuanceCd
        CType(ret, cWICBusinessObject).OriginalValues.Add("FIIssuanceCd", value.FIIssuanceCd)
        ret.HispanicIn = value.HispanicIn
        CType(ret, cWICBusinessObject).OriginalValues.Add("HispanicIn", value.HispanicIn)
        ret.SexCd = value.SexCd
        CType(ret, cWICBusinessObject).OriginalValues.Add("SexCd", value.SexCd)
        ret.FoodStampIn = value.FoodStampIn
        CType(ret, cWICBusinessObject).OriginalValues.Add("FoodStampIn", value.FoodStampIn)
        ret.MedicalAssistanceIn = value.MedicalAssistanceIn
        CType(ret, cWICBusinessObject).OriginalValues.Add("MedicalAssistanceIn", value.MedicalAssistanceIn)
        ret.MedicalAssistanceID = value.MedicalAssistanceID
        CType(ret, cWICBusinessObject).OriginalValues.Add("MedicalAssistanceID", value.MedicalAssistanceID)
        ret.EligStfpID = value.EligStfpID
        CType(ret, cWICBusinessObject).OriginalValues.Add("EligStfpID", value.EligStfpID)
        ret.ParticipantTypeCd = value.ParticipantTypeCd
        CType(ret, cWICBusinessObject).OriginalValues.Add("ParticipantTypeCd", value.ParticipantTypeCd)
        ' If the served offset already equals the local offset at that instant, ToLocalTime leaves
        ' the clock time unchanged, and the Date twin is the served day.
        If (value.PTypRecordedDt IsNot Nothing) Then
            ret.PTypRecordedDt = value.PTypRecordedDt.Value.ToLocalTime()
            ret.PTypRecordedDtAsSaved = value.PTypRecordedDt
            ret.PTypRecordedDtDate = value.PTypRecordedDt.Value.ToLocalTime.Date
        Else
            ret.PTypRecordedDt = value.PTypRecordedDt
            ret.PTypRecordedDtAsSaved = value.PTypRecordedDt
            ret.PTypRecordedDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("PTypRecordedDt", ret.PTypRecordedDt)
        ret.PhysicallySeenCd = value.PhysicallySeenCd
        CType(ret, cWICBusinessObject).OriginalValues.Add("PhysicallySeenCd", value.PhysicallySeenCd)
        ret.ProofOfAdjunctEligCd = value.ProofOfAdjunctEligCd
        CType(ret, cWICBusinessObject).OriginalValues.Add("ProofOfAdjunctEligCd", value.ProofOfAdjunctEligCd)
        ret.ProofOfIdentityCd = value.ProofOfIdentityCd
        CType(ret, cWICBusinessObject).OriginalValues.Add("ProofOfIdentityCd", value.ProofOfIdentityCd)
        ret.IDStfpID = value.IDStfpID
        CType(ret, cWICBusinessObject).OriginalValues.Add("IDStfpID", value.IDStfpID)
        If (value.EligRecordedDt IsNot Nothing) Then
            ret.EligRecordedDt = value.EligRecordedDt.Value.ToLocalTime()
            ret.EligRecordedDtAsSaved = value.EligRecordedDt
            ret.EligRecordedDtDate = value.EligRecordedDt.Value.ToLocalTime.Date
        Else
            ret.EligRecordedDt = value.EligRecordedDt
            ret.EligRecordedDtAsSaved = value.EligRecordedDt
            ret.EligRecordedDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("EligRecordedDt", ret.EligRecordedDt)
        ret.TANFIn = value.TANFIn
        CType(ret, cWICBusinessObject).OriginalValues.Add("TANFIn", value.TANFIn)
        If (value.ActualDeliveryDt IsNot Nothing) Then
            ret.ActualDeliveryDt = value.ActualDeliveryDt.Value.ToLocalTime()
            ret.ActualDeliveryDtAsSaved = value.ActualDeliveryDt
            ret.ActualDeliveryDtDate = value.ActualDeliveryDt.Value.ToLocalTime.Date
        Else
            ret.ActualDeliveryDt = value.ActualDeliveryDt
            ret.ActualDeliveryDtAsSaved = value.ActualDeliveryDt
            ret.ActualDeliveryDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("ActualDeliveryDt", ret.ActualDeliveryDt)
        ' PregEffectiveDt is converted on its own, like the delivery dates on either side of it.
        ' No relation among the three is checked on load.
        If (value.PregEffectiveDt IsNot Nothing) Then
            ret.PregEffectiveDt = value.PregEffectiveDt.Value.ToLocalTime()
            ret.PregEffectiveDtAsSaved = value.PregEffectiveDt
            ret.PregEffectiveDtDate = value.PregEffectiveDt.Value.ToLocalTime.Date
        Else
            ret.PregEffectiveDt = value.PregEffectiveDt
            ret.PregEffectiveDtAsSaved = value.PregEffectiveDt
            ret.PregEffectiveDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("PregEffectiveDt", ret.PregEffectiveDt)
        If (value.ExpectedDeliveryDt IsNot Nothing) Then
            ret.ExpectedDeliveryDt = value.ExpectedDeliveryDt.Value.ToLocalTime()
            ret.ExpectedDeliveryDtAsSaved = value.ExpectedDeliveryDt
            ret.ExpectedDeliveryDtDate = value.ExpectedDeliveryDt.Value.ToLocalTime.Date
        Else
            ret.ExpectedDeliveryDt = value.ExpectedDeliveryDt
            ret.ExpectedDeliveryDtAsSaved = value.ExpectedDeliveryDt
            ret.ExpectedDeliveryDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("ExpectedDeliveryDt", ret.ExpectedDeliveryDt)
        ret.PrepregnancyWtLB = value.PrepregnancyWtLB
        CType(ret, cWICBusinessObject).OriginalValues.Add("PrepregnancyWtLB", value.PrepregnancyWtLB)
        ret.PregnancyWeightGain = value.PregnancyWeightGain
        CType(ret, cWICBusinessObject).OriginalValues.Add("PregnancyWeightGain", value.PregnancyWeightGain)
        If (value.RiskRecordedDt IsNot Nothing) Then
            ret.RiskRecordedDt = value.RiskRecordedDt.Value.ToLocalTime()
            ret.RiskRecordedDtAsSaved = value.RiskRecordedDt
            ret.RiskRecordedDtDate = value.RiskRecordedDt.Value.ToLocalTime.Date
        Else
            ret.RiskRecordedDt = value.RiskRecordedDt
            ret.RiskRecordedDtAsSaved = value.RiskRecordedDt
            ret.RiskRecordedDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("RiskRecordedDt", ret.RiskRecordedDt)
        ret.Risks = value.Risks
        CType(ret, cWICBusinessObject).OriginalValues.Add("Risks", value.Risks)
        ret.HighRiskIn = value.HighRiskIn
        CType(ret, cWICBusinessObject).OriginalValues.Add("HighRiskIn", value.HighRiskIn)
        ret.Priority = value.Priority
        CType(ret, cWICBusinessObject).OriginalValues.Add("Priority", value.Priority)
        ret.Races = value.Races
        CType(ret, cWICBusinessObject).OriginalValues.Add("Races", value.Races)
        ret.ModelRxName = value.ModelRxName
        CType(ret, cWICBusinessObject).OriginalValues.Add("ModelRxName", value.ModelRxName)
        ' InsertStfpID and InsertDt are the only fields BusinessToService may replace. Loading
        ' them here as served lets a record not flagged new send them back unchanged.
        ret.InsertStfpID = value.InsertStfpID
        CType(ret, cWICBusinessObject).OriginalValues.Add("InsertStfpID", value.InsertStfpID)
        ret.InsertDt = value.InsertDt
        CType(ret, cWICBusinessObject).OriginalValues.Add("InsertDt", value.InsertDt)
        ' There is no empty check here because ToLocalTime is called on InsertDt directly, so
        ' InsertDt always holds a value on the service side. InsertDt itself stays as served, and
        ' only LocalInsertDt carries the local-time copy. This lets an existing record send
        ' InsertDt back untouched from BusinessToService.
        CType(ret, cWICBusinessObject).LocalInsertDt = value.InsertDt.ToLocalTime()
        If (value.ResidencyRecordedDt IsNot Nothing) Then
            ret.ResidencyRecordedDt = value.ResidencyRecordedDt.Value.ToLocalTime()
            ret.ResidencyRecordedDtAsSaved = value.ResidencyRecordedDt
            ret.ResidencyRecordedDtDate = value.ResidencyRecordedDt.Value.ToLocalTime.Date
        Else
            ret.ResidencyRecordedDt = value.ResidencyRecordedDt
            ret.ResidencyRecordedDtAsSaved = value.ResidencyRecordedDt
            ret.ResidencyRecordedDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("ResidencyRecordedDt", ret.ResidencyRecordedDt)
        If (value.BFRecordedDt IsNot Nothing) Then
            ret.BFRecordedDt = value.BFRecordedDt.Value.ToLocalTime()
            ret.BFRecordedDtAsSaved = value.BFRecordedDt
            ret.BFRecordedDtDate = value.BFRecordedDt.Value.ToLocalTime.Date
        Else
            ret.BFRecordedDt = value.BFRecordedDt
            ret.BFRecordedDtAsSaved = value.BFRecordedDt
            ret.BFRecordedDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("BFRecordedDt", ret.BFRecordedDt)
        ' LastMenstrualPeriod is converted like the other dates. Example: served as 00:00 +00:00
        ' and viewed at UTC-5, it shows 19:00 -05:00, and its Date twin holds the previous day.
        If (value.LastMenstrualPeriod IsNot Nothing) Then
            ret.LastMenstrualPeriod = value.LastMenstrualPeriod.Value.ToLocalTime()
            ret.LastMenstrualPeriodAsSaved = value.LastMenstrualPeriod
            ret.LastMenstrualPeriodDate = value.LastMenstrualPeriod.Value.ToLocalTime.Date
        Else
            ret.LastMenstrualPeriod = value.LastMenstrualPeriod
            ret.LastMenstrualPeriodAsSaved = value.LastMenstrualPeriod
            ret.LastMenstrualPeriodDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("LastMenstrualPeriod", ret.LastMenstrualPeriod)
        ' A birth date served at midnight in its own offset can show on an earlier or later day
        ' locally. BirthDtDate holds that local day.
        If (value.BirthDt IsNot Nothing) Then
            ret.BirthDt = value.BirthDt.Value.ToLocalTime()
            ret.BirthDtAsSaved = value.BirthDt
            ret.BirthDtDate = value.BirthDt.Value.ToLocalTime.Date
        Else
            ret.BirthDt = value.BirthDt
            ret.BirthDtAsSaved = value.BirthDt
            ret.BirthDtDate = Nothing
        End If
        CType(ret, cWICBusinessObject).OriginalValues.Add("BirthDt", ret.BirthDt)
        ' GestationalAgeAdjustmentWeek is the last value loaded and recorded. OriginalValues ends
        ' with one entry for each main property assigned in this method; the AsSaved twins, the
        ' Date twins and LocalInsertDt get no entries of their own.
        ret.GestationalAgeAdjustmentWeek = value.GestationalAgeAdjustmentWeek
        CType(ret, cWICBusinessObject).OriginalValues.Add("GestationalAgeAdjustmentWeek", value.GestationalAgeAdjustmentWeek)

        ' value is only read here, never changed. Every result lives on the new screen object.
        Return ret
    End Function

End Class
End Namespace
