' Converts a benefit family record between the business-side cBenefitFamily and the service-side
' BenefitFamily, including its child collections, by overriding the two mapping methods of
' EntityMapperTranslator. Going to the service, BusinessToService copies each field and stamps the
' audit columns with a staff id and the current UTC time, based on the isNew and isChanged flags.
' Coming back, ServiceToBusiness copies each field, records each stored value in OriginalValues,
' and derives display fields such as local times, formatted dates and the modifying user's name.
' The staff id and the user-name dictionary are instance state. They are either passed to the
' constructor or fetched from a LoginService the first time they are needed. Child lists are
' passed to the IEntityTranslatorService given to each call, one element type at a time.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators
''' <summary>
''' One instance can translate many records; the user-name dictionary it loads stays with it for its
''' lifetime.
''' </summary>
Public Class BenefitFamilyTranslator
    Inherits EntityMapperTranslator(Of cBenefitFamily, BenefitFamily)

    ''' <summary>
    ''' Staff id written into the audit columns; Guid.Empty, the default, makes GetStfpID ask the
    ''' login service instead.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Leaves the staff id empty and the user dictionary Nothing, so both are looked up through
    ''' LoginService on first use.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Lets the caller supply the staff id and a map from staff id to user name, so translation
    ''' needs no login lookups. Passing Guid.Empty or Nothing still falls back to the lookup.
    ''' </summary>
    Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
        _stfpId = stfpId
        _users = users
    End Sub
    ''' <summary>
    ''' Changing this between calls changes the id stamped on records translated afterwards; setting
    ''' it back to Guid.Empty restores the login-service fallback.
    ''' </summary>
    Public Overridable Property StfpID() As Guid
        Get
            Return _stfpId
        End Get
        Set
            _stfpId = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the configured id when one is set, otherwise the id reported by a newly created
    ''' LoginService. The fallback result is not stored, so each call with an empty id asks the
    ''' login service again; for a new record BusinessToService makes two such calls.
    ''' </summary>
    Private Function GetStfpID() As Guid
        Dim StaffId As Guid = Guid.Empty
        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            Dim _lsi As ILoginService = New LoginService()
            StaffId = _lsi.GetStfpID()
        Else
            StaffId = _stfpId
        End If

        Return StaffId
    End Function

    ''' <summary>
    ''' Cache of user names keyed by staff id, shared by every ServiceToBusiness call on this
    ''' instance.
    ''' </summary>
    Dim _users As Dictionary(Of Guid, String)
    ''' <summary>
    ''' Returns the name for a staff id, or an empty string when the id is not in the dictionary.
    ''' The dictionary is loaded once and reused; if that load yields Nothing, the next call tries
    ''' again.
    ''' </summary>
    Private Function GetUserName(id As Guid) As String
        Dim result As String = String.Empty
        If _users Is Nothing Then
            Dim _lsi As ILoginService = New LoginService()
            ' Loaded on first need and then kept, so later records translated by this instance
            ' reuse these names even if the user list changes in the meantime.
            _users = _lsi.GetUserNames()
        End If
        ' The ContainsKey check keeps an unknown id from reaching the indexer, which would throw
        ' KeyNotFoundException.
        If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
            result = _users(id)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds the object sent to the service. The isNew and isChanged flags are copied unchanged,
    ''' and they also decide how the audit columns below are filled.
    ''' </summary>
    Protected Overloads Overrides Function BusinessToService(
    ByVal service As IEntityTranslatorService,
    ByVal value As cBenefitFamily) As BenefitFamily

        Dim retVal As New BenefitFamily()

        retVal.isNew = value.isNew
        retVal.isChanged = value.isChanged


        retVal.ID = value.ID
        retVal.FFFamilyID = value.FFFamilyID
        retVal.HomePhoneAreaCd = value.HomePhoneAreaCd
        retVal.HomePhoneNr = value.HomePhoneNr
        retVal.EmailAddress = value.EmailAddress
        retVal.DoNotCallIn = value.DoNotCallIn
        retVal.DoNotMailIn = value.DoNotMailIn
        retVal.AltPhoneAreaCd = value.AltPhoneAreaCd
        retVal.AltPhoneNr = value.AltPhoneNr
        retVal.AltPhoneOwnerCd = value.AltPhoneOwnerCd
        retVal.InvestigatorCd = value.InvestigatorCd
        retVal.OutputLanguageCd = value.OutputLanguageCd
        retVal.MotherEducationCd = value.MotherEducationCd
        retVal.SpokenLanguageCd = value.SpokenLanguageCd
        retVal.Educator_ID = value.Educator_ID
        retVal.BFPC_ID = value.BFPC_ID
        retVal.NeedInterpreterIn = value.NeedInterpreterIn
        retVal.RefOrg_ID = value.RefOrg_ID
        retVal.ReferralOther = value.ReferralOther
        retVal.PreferredAppointmentTimeCd = value.PreferredAppointmentTimeCd
        retVal.PreferredAppointmentDayCd = value.PreferredAppointmentDayCd
        retVal.PreferredStaffPerson = value.PreferredStaffPerson
        ' Insert columns are stamped only for a new record; an existing record keeps its stored
        ' inserter and insert time, so a later save does not overwrite who created it.
        If (value.isNew) Then
            retVal.InsertStfpID = GetStfpID()
        Else
            retVal.InsertStfpID = value.InsertStfpID
        End If
        If (value.isNew) Then
            ' Stored times are UTC; ServiceToBusiness converts them back with ToLocalTime for
            ' display.
            retVal.InsertDt = DateTime.UtcNow
        Else
            retVal.InsertDt = value.InsertDt
        End If
        ' Modify columns are restamped when the record is new or changed. A new record therefore
        ' gets the same staff id in both its insert and modify fields, while an unchanged existing
        ' record passes its stored values through untouched.
        If (value.isChanged Or value.isNew) Then
            retVal.ModifyStfpID = GetStfpID()
        Else
            retVal.ModifyStfpID = value.ModifyStfpID
        End If
        If (value.isChanged Or value.isNew) Then
            ' Read separately from the InsertDt stamp, so for a new record ModifyDt can be a few
            ' ticks later than InsertDt instead of equal to it.
            retVal.ModifyDt = DateTime.UtcNow
        Else
            retVal.ModifyDt = value.ModifyDt
        End If
        retVal.ReferredToWICCd = value.ReferredToWICCd
        retVal.OrganizationTypeCd = value.OrganizationTypeCd
        retVal.HomePhoneTypeIn = value.HomePhoneTypeIn
        retVal.DoNotTextHomeIn = value.DoNotTextHomeIn
        retVal.AltPhoneTypeIn = value.AltPhoneTypeIn
        retVal.DoNotCallAlternateIn = value.DoNotCallAlternateIn
        retVal.DoNotTextAlternateIn = value.DoNotTextAlternateIn
        ' Each child collection is turned into an array and passed to the translator service,
        ' which maps every element to its service type. Each list must exist, because ToArray is
        ' called on it directly. Removed children travel in their own Deleted arrays next to the
        ' live ones.
        retVal.FamilyClinicList = service.Translate(Of FamilyClinic())(value.cFamilyClinicList.ToArray())
        retVal.FamilyClinicDeletedList = service.Translate(Of FamilyClinic())(value.cFamilyClinicDeletedList.ToArray())
        retVal.FamilyReferralList = service.Translate(Of FamilyReferral())(value.cFamilyReferralList.ToArray())
        retVal.FamilyReferralDeletedList = service.Translate(Of FamilyReferral())(value.cFamilyReferralDeletedList.ToArray())
        retVal.FamilyAddressList = service.Translate(Of FamilyAddress())(value.cFamilyAddressList.ToArray())
        retVal.FamilyAddressDeletedList = service.Translate(Of FamilyAddress())(value.cFamilyAddressDeletedList.ToArray())
        retVal.FamilyCarePlanList = service.Translate(Of FamilyCarePlan())(value.cFamilyCarePlanList.ToArray())
        retVal.FamilyCarePlanDeletedList = service.Translate(Of FamilyCarePlan())(value.cFamilyCarePlanDeletedList.ToArray())
        retVal.FamilyMemberList = service.Translate(Of FamilyMember())(value.cFamilyMemberList.ToArray())
        retVal.FamilyMemberDeletedList = service.Translate(Of FamilyMember())(value.cFamilyMemberDeletedList.ToArray())
        retVal.CustomerServiceList = service.Translate(Of CustomerService())(value.cCustomerServiceList.ToArray())
        retVal.CustomerServiceDeletedList = service.Translate(Of CustomerService())(value.cCustomerServiceDeletedList.ToArray())
        retVal.IncomeFamilyList = service.Translate(Of IncomeFamily())(value.cIncomeFamilyList.ToArray())
        retVal.IncomeFamilyDeletedList = service.Translate(Of IncomeFamily())(value.cIncomeFamilyDeletedList.ToArray())
        retVal.MotorVoterList = service.Translate(Of MotorVoter())(value.cMotorVoterList.ToArray())
        retVal.MotorVoterDeletedList = service.Translate(Of MotorVoter())(value.cMotorVoterDeletedList.ToArray())
        retVal.ResidencyList = service.Translate(Of Residency())(value.cResidencyList.ToArray())
        retVal.ResidencyDeletedList = service.Translate(Of Residency())(value.cResidencyDeletedList.ToArray())
        retVal.SignatureImageList = service.Translate(Of SignatureImage())(value.cSignatureImageList.ToArray())
        retVal.SignatureImageDeletedList = service.Translate(Of SignatureImage())(value.cSignatureImageDeletedList.ToArray())
        retVal.AppointmentHistoryReadOnlyList = service.Translate(Of AppointmentHistoryReadOnly())(value.cAppointmentHistoryReadOnlyList.ToArray())
        retVal.AppointmentHistoryReadOnlyDeletedList = service.Translate(Of AppointmentHistoryReadOnly())(value.cAppointmentHistoryReadOnlyDeletedList.ToArray())
        retVal.ScannedDocumentList = service.Translate(Of ScannedDocument())(value.cScannedDocumentList.ToArray())
        retVal.ScannedDocumentDeletedList = service.Translate(Of ScannedDocument())(value.cScannedDocumentDeletedList.ToArray())

        ' The result carries 24 child arrays, a live one and a deleted one for each of 12 child
        ' kinds, matching the 24 ClientList properties that ServiceToBusiness fills.
        Return retVal

    End Function

    ''' <summary>
    ''' Builds the business object from service data. Each stored field is set and also recorded in
    ''' OriginalValues under its property name, which gives the object a baseline of loaded values.
    ''' isNew and isChanged are not assigned here, so they keep whatever the cBenefitFamily
    ''' constructor gives them.
    ''' </summary>
    Protected Overloads Overrides Function ServiceToBusiness(
    ByVal service As IEntityTranslatorService,
    ByVal value As BenefitFamily) As cBenefitFamily

        Dim retVal As New ClinicServicesDataModule.Interface.BusinessEntities.cBenefitFamily()
        ' Clearing first means OriginalValues ends up with one entry for each field added below
        ' and nothing left over from construction; no name is added twice.
        retVal.OriginalValues.Clear()
        retVal.ID = value.ID
        retVal.OriginalValues.Add("ID", value.ID)
        retVal.FFFamilyID = value.FFFamilyID
        retVal.OriginalValues.Add("FFFamilyID", value.FFFamilyID)
        retVal.HomePhoneAreaCd = value.HomePhoneAreaCd
        retVal.OriginalValues.Add("HomePhoneAreaCd", value.HomePhoneAreaCd)
        retVal.HomePhoneNr = value.HomePhoneNr
        retVal.OriginalValues.Add("HomePhoneNr", value.HomePhoneNr)
        retVal.EmailAddress = value.EmailAddress
        retVal.OriginalValues.Add("EmailAddress", value.EmailAddress)
        retVal.DoNotCallIn = value.DoNotCallIn
        retVal.OriginalValues.Add("DoNotCallIn", value.DoNotCallIn)
        retVal.DoNotMailIn = value.DoNotMailIn
        retVal.OriginalValues.Add("DoNotMailIn", value.DoNotMailIn)
        retVal.AltPhoneAreaCd = value.AltPhoneAreaCd
        retVal.OriginalValues.Add("AltPhoneAreaCd", value.AltPhoneAreaCd)
        retVal.AltPhoneNr = value.AltPhoneNr
        retVal.OriginalValues.Add("AltPhoneNr", value.AltPhoneNr)
        retVal.AltPhoneOwnerCd = value.AltPhoneOwnerCd
        retVal.OriginalValues.Add("AltPhoneOwnerCd", value.AltPhoneOwnerCd)
        retVal.InvestigatorCd = value.InvestigatorCd
        retVal.OriginalValues.Add("InvestigatorCd", value.InvestigatorCd)
        retVal.OutputLanguageCd = value.OutputLanguageCd
        retVal.OriginalValues.Add("OutputLanguageCd", value.OutputLanguageCd)
        retVal.MotherEducationCd = value.MotherEducationCd
        retVal.OriginalValues.Add("MotherEducationCd", value.MotherEducationCd)
        retVal.SpokenLanguageCd = value.SpokenLanguageCd
        retVal.OriginalValues.Add("SpokenLanguageCd", value.SpokenLanguageCd)
        retVal.Educator_ID = value.Educator_ID
        retVal.OriginalValues.Add("Educator_ID", value.Educator_ID)
        retVal.BFPC_ID = value.BFPC_ID
        retVal.OriginalValues.Add("BFPC_ID", value.BFPC_ID)
        retVal.NeedInterpreterIn = value.NeedInterpreterIn
        retVal.OriginalValues.Add("NeedInterpreterIn", value.NeedInterpreterIn)
        retVal.RefOrg_ID = value.RefOrg_ID
        retVal.OriginalValues.Add("RefOrg_ID", value.RefOrg_ID)
        retVal.ReferralOther = value.ReferralOther
        retVal.OriginalValues.Add("ReferralOther", value.ReferralOther)
        retVal.PreferredAppointmentTimeCd = value.PreferredAppointmentTimeCd
        retVal.OriginalValues.Add("PreferredAppointmentTimeCd", value.PreferredAppointmentTimeCd)
        retVal.PreferredAppointmentDayCd = value.PreferredAppointmentDayCd
        retVal.OriginalValues.Add("PreferredAppointmentDayCd", value.PreferredAppointmentDayCd)
        retVal.PreferredStaffPerson = value.PreferredStaffPerson
        retVal.OriginalValues.Add("PreferredStaffPerson", value.PreferredStaffPerson)
        retVal.InsertStfpID = value.InsertStfpID
        retVal.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
        retVal.InsertDt = value.InsertDt
        retVal.OriginalValues.Add("InsertDt", value.InsertDt)
        ' Display-only values such as this one are not added to OriginalValues, so only stored
        ' columns form the baseline. ToLocalTime treats a value of Unspecified kind as UTC, which
        ' matches the UtcNow stamps written by BusinessToService.
        retVal.LocalInsertDt = value.InsertDt.ToLocalTime()

        retVal.ModifyStfpID = value.ModifyStfpID
        retVal.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
        ' Looks up the modifier's name in the cached dictionary; an id with no entry gives an
        ' empty string instead of an error.
        retVal.ModifiedUserName = GetUserName(value.ModifyStfpID)
        retVal.ModifyDt = value.ModifyDt
        retVal.OriginalValues.Add("ModifyDt", value.ModifyDt)
        ' ModifiedDate formats the UTC value and LocalModifiedDate formats the local one, so the
        ' two can show different days. A change at 02:00 UTC shows the UTC day here, but on a
        ' machine five hours behind UTC it is 21:00 of the previous day below. The slash in a
        ' custom format is replaced by the current culture's date separator.
        retVal.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
        retVal.LocalModifiedDt = value.ModifyDt.ToLocalTime()
        retVal.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")
        retVal.ReferredToWICCd = value.ReferredToWICCd
        retVal.OriginalValues.Add("ReferredToWICCd", value.ReferredToWICCd)
        retVal.OrganizationTypeCd = value.OrganizationTypeCd
        retVal.OriginalValues.Add("OrganizationTypeCd", value.OrganizationTypeCd)
        retVal.HomePhoneTypeIn = value.HomePhoneTypeIn
        retVal.OriginalValues.Add("HomePhoneTypeIn", value.HomePhoneTypeIn)
        retVal.DoNotTextHomeIn = value.DoNotTextHomeIn
        retVal.OriginalValues.Add("DoNotTextHomeIn", value.DoNotTextHomeIn)
        retVal.AltPhoneTypeIn = value.AltPhoneTypeIn
        retVal.OriginalValues.Add("AltPhoneTypeIn", value.AltPhoneTypeIn)
        retVal.DoNotCallAlternateIn = value.DoNotCallAlternateIn
        retVal.OriginalValues.Add("DoNotCallAlternateIn", value.DoNotCallAlternateIn)
        retVal.DoNotTextAlternateIn = value.DoNotTextAlternateIn
        retVal.OriginalValues.Add("DoNotTextAlternateIn", value.DoNotTextAlternateIn)
        ' Each child array from the service is translated element by element and wrapped in a
        ' ClientList, the collection type the business object exposes. The Deleted arrays are
        ' handled the same way, so pending removals survive the round trip.
        Dim FamilyClinicList() As cFamilyClinic = service.Translate(Of cFamilyClinic())(value.FamilyClinicList)
        retVal.cFamilyClinicList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFamilyClinic)(FamilyClinicList)
        Dim FamilyClinicDeletedList() As cFamilyClinic = service.Translate(Of cFamilyClinic())(value.FamilyClinicDeletedList)
        retVal.cFamilyClinicDeletedList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFamilyClinic)(FamilyClinicDeletedList)
        Dim FamilyReferralList() As cFamilyReferral = service.Translate(Of cFamilyReferral())(value.FamilyReferralList)
        retVal.cFamilyReferralList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFamilyReferral)(FamilyReferralList)
        Dim FamilyReferralDeletedList() As cFamilyReferral = service.Translate(Of cFamilyReferral())(value.FamilyReferralDeletedList)
        retVal.cFamilyReferralDeletedList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFamilyReferral)(FamilyReferralDeletedList)
        Dim FamilyAddressList() As cFamilyAddress = service.Translate(Of cFamilyAddress())(value.FamilyAddressList)
        retVal.cFamilyAddressList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFamilyAddress)(FamilyAddressList)
        Dim FamilyAddressDeletedList() As cFamilyAddress = service.Translate(Of cFamilyAddress())(value.FamilyAddressDeletedList)
        retVal.cFamilyAddressDeletedList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFamilyAddress)(FamilyAddressDeletedList)
        Dim FamilyCarePlanList() As cFamilyCarePlan = service.Translate(Of cFamilyCarePlan())(value.FamilyCarePlanList)
        retVal.cFamilyCarePlanList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFamilyCarePlan)(FamilyCarePlanList)
        Dim FamilyCarePlanDeletedList() As cFamilyCarePlan = service.Translate(Of cFamilyCarePlan())(value.FamilyCarePlanDeletedList)
        retVal.cFamilyCarePlanDeletedList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFamilyCarePlan)(FamilyCarePlanDeletedList)
        Dim FamilyMemberList() As cFamilyMember = service.Translate(Of cFamilyMember())(value.FamilyMemberList)
        retVal.cFamilyMemberList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFamilyMember)(FamilyMemberList)
        Dim FamilyMemberDeletedList() As cFamilyMember = service.Translate(Of cFamilyMember())(value.FamilyMemberDeletedList)
        retVal.cFamilyMemberDeletedList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cFamilyMember)(FamilyMemberDeletedList)
        Dim CustomerServiceList() As cCustomerService = service.Translate(Of cCustomerService())(value.CustomerServiceList)
        retVal.cCustomerServiceList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCustomerService)(CustomerServiceList)
        Dim CustomerServiceDeletedList() As cCustomerService = service.Translate(Of cCustomerService())(value.CustomerServiceDeletedList)
        retVal.cCustomerServiceDeletedList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cCustomerService)(CustomerServiceDeletedList)
        Dim IncomeFamilyList() As cIncomeFamily = service.Translate(Of cIncomeFamily())(value.IncomeFamilyList)
        retVal.cIncomeFamilyList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cIncomeFamily)(IncomeFamilyList)
        Dim IncomeFamilyDeletedList() As cIncomeFamily = service.Translate(Of cIncomeFamily())(value.IncomeFamilyDeletedList)
        retVal.cIncomeFamilyDeletedList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cIncomeFamily)(IncomeFamilyDeletedList)
        Dim MotorVoterList() As cMotorVoter = service.Translate(Of cMotorVoter())(value.MotorVoterList)
        retVal.cMotorVoterList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cMotorVoter)(MotorVoterList)
        Dim MotorVoterDeletedList() As cMotorVoter = service.Translate(Of cMotorVoter())(value.MotorVoterDeletedList)
        retVal.cMotorVoterDeletedList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cMotorVoter)(MotorVoterDeletedList)
        Dim ResidencyList() As cResidency = service.Translate(Of cResidency())(value.ResidencyList)
        retVal.cResidencyList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cResidency)(ResidencyList)
        Dim ResidencyDeletedList() As cResidency = service.Translate(Of cResidency())(value.ResidencyDeletedList)
        retVal.cResidencyDeletedList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cResidency)(ResidencyDeletedList)
        Dim SignatureImageList() As cSignatureImage = service.Translate(Of cSignatureImage())(value.SignatureImageList)
        retVal.cSignatureImageList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cSignatureImage)(SignatureImageList)
        Dim SignatureImageDeletedList() As cSignatureImage = service.Translate(Of cSignatureImage())(value.SignatureImageDeletedList)
        retVal.cSignatureImageDeletedList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cSignatureImage)(SignatureImageDeletedList)
        ' The read-only appointment history follows the same live-plus-deleted pattern as the
        ' other child kinds.
        Dim AppointmentHistoryReadOnlyList() As cAppointmentHistoryReadOnly = service.Translate(Of cAppointmentHistoryReadOnly())(value.AppointmentHistoryReadOnlyList)
        retVal.cAppointmentHistoryReadOnlyList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cAppointmentHistoryReadOnly)(AppointmentHistoryReadOnlyList)
        Dim AppointmentHistoryReadOnlyDeletedList() As cAppointmentHistoryReadOnly = service.Translate(Of cAppointmentHistoryReadOnly())(value.AppointmentHistoryReadOnlyDeletedList)
        retVal.cAppointmentHistoryReadOnlyDeletedList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cAppointmentHistoryReadOnly)(AppointmentHistoryReadOnlyDeletedList)
        Dim ScannedDocumentList() As cScannedDocument = service.Translate(Of cScannedDocument())(value.ScannedDocumentList)
        retVal.cScannedDocumentList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cScannedDocument)(ScannedDocumentList)
        Dim ScannedDocumentDeletedList() As cScannedDocument = service.Translate(Of cScannedDocument())(value.ScannedDocumentDeletedList)
        retVal.cScannedDocumentDeletedList =
            New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cScannedDocument)(ScannedDocumentDeletedList)

        ' Each ClientList here is a new instance built from the translated array, not the array
        ' the service sent.
        Return retVal

    End Function

End Class
End Namespace
