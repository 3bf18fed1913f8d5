' Converts infant interview records between the client entity cInterviewInfant and the service
' object ClinicBO.InterviewInfant, in both directions. Outbound, BusinessToService copies the
' fields, stamps the insert and modify staff IDs and UTC times according to isNew and isChanged,
' and chooses which recorded date to send. Inbound, ServiceToBusiness copies the fields, saves a
' snapshot of each in OriginalValues, converts the UTC dates to local time and looks up the name
' of the modifying user. Both directions pass the risk lists to the supplied
' IEntityTranslatorService, which translates each risk. A caller can supply the staff ID and the
' user-name dictionary through the constructor; otherwise they are fetched from a new LoginService
' when first needed.
Imports System.Collections.Generic
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Enumerations
Imports ClinicBO = TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators
''' <summary>
''' Only the field-by-field mapping and the audit stamping are defined here; the generic dispatch
''' comes from EntityMapperTranslator.
''' </summary>
Public Class InterviewInfantTranslator
    Inherits EntityMapperTranslator(Of cInterviewInfant, ClinicBO.InterviewInfant)

#Region "Constructors"
    ''' <summary>
    ''' Leaves _stfpId empty and _users Nothing, so both are fetched from LoginService the first
    ''' time a translation needs them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Supplying the values up front lets a caller that translates many records reuse one staff ID
    ''' and one name dictionary instead of asking LoginService again.
    ''' </summary>
    Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
        MyBase.New()

        _stfpId = stfpId
        _users = users
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Guid.Empty here means no staff ID has been set, and GetStfpID then falls back to
    ''' LoginService.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' A value set here is stamped on every later new or changed record. Setting Guid.Empty brings
    ''' back the LoginService lookup.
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
    ''' The fetched ID is not stored in _stfpId, so each call made while the field is empty creates
    ''' a new LoginService. A new record triggers two such calls in BusinessToService.
    ''' </summary>
    Private Function GetStfpID() As Guid
        Dim retVal As Guid = Guid.Empty
        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            Dim loginService As ILoginService = New LoginService
            retVal = loginService.GetStfpID()
        Else
            retVal = _stfpId
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Maps a staff ID to a display name. It stays Nothing until it is passed in or loaded on the
    ''' first GetUserName call.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)
    ''' <summary>
    ''' Loads the whole name dictionary once and reuses it for every later lookup on this translator
    ''' instance. An unknown ID gives String.Empty.
    ''' </summary>
    Private Function GetUserName(ByVal id As Guid) As String
        Dim retVal As String = String.Empty

        'Pull all user names on first pass
        If _users Is Nothing Then
            Dim loginService As ILoginService = New LoginService
            ' If GetUserNames returns Nothing, _users stays Nothing and the next call tries the
            ' load again.
            _users = loginService.GetUserNames()
        End If

        'Return the requested user's name
        If Not _users Is Nothing Then
            ' The ContainsKey check keeps an unknown or empty ID from throwing
            ' KeyNotFoundException, so the caller gets the empty default instead.
            If _users.ContainsKey(id) Then retVal = _users(id)
        End If

        Return retVal
    End Function
#End Region

#Region "Protected Methods"
    ''' <summary>
    ''' The audit fields follow three cases. A new record gets its insert and modify IDs and times
    ''' stamped now, a changed record gets only its modify fields stamped, and an unchanged record
    ''' passes its stored values through. For example, with isNew False and isChanged True,
    ''' InsertStfpID and InsertDt are copied, while ModifyStfpID comes from GetStfpID and ModifyDt
    ''' is UtcNow.
    ''' </summary>
    Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cInterviewInfant) As ClinicBO.InterviewInfant
        Dim retVal As New ClinicBO.InterviewInfant

        retVal.isNew = value.isNew

        retVal.isChanged = value.isChanged

        retVal.ID = value.ID
        retVal.Part_ID = value.Part_ID
        retVal.NutritionPracticesTextbox2 = value.NutritionPracticesTextbox2
        retVal.BFActionCd = value.BFActionCd
        retVal.BFTermWeekNr = value.BFTermWeekNr
        retVal.BFTermRsnCd = value.BFTermRsnCd
        retVal.BFEverIn = value.BFEverIn
        retVal.NutritionPracticesTextbox1 = value.NutritionPracticesTextbox1
        retVal.HealthMedicalTextbox1 = value.HealthMedicalTextbox1
        retVal.MedicalConditionIn = value.MedicalConditionIn
        retVal.MomPrePregWeightLBS = value.MomPrePregWeightLBS
        retVal.MomCurrentWeightLBS = value.MomCurrentWeightLBS
        retVal.MomHeightInches = value.MomHeightInches
        retVal.DadWeightLBS = value.DadWeightLBS
        retVal.DadHeightInches = value.DadHeightInches
        retVal.ShotRecordDiscussIn = value.ShotRecordDiscussIn
        retVal.ShotRecordViewIn = value.ShotRecordViewIn
        retVal.DtaPNr = value.DtaPNr
        retVal.OralHealthTextbox1 = value.OralHealthTextbox1
        retVal.LifeStyleTextbox1 = value.LifeStyleTextbox1
        retVal.HouseholdSmokeIn = value.HouseholdSmokeIn
        retVal.MomOnWICIn = value.MomOnWICIn
        retVal.MomEligibleWICIn = value.MomEligibleWICIn

        'If value is new then we are inserting
        If value.isNew Then
            retVal.InsertStfpID = GetStfpID()
        Else
            retVal.InsertStfpID = value.InsertStfpID
        End If

        'If value is new then we are inserting
        If value.isNew Then
            ' The time is stored in UTC to match ServiceToBusiness, which treats stored dates as
            ' UTC and calls ToLocalTime on them for display.
            retVal.InsertDt = Date.UtcNow
        Else
            retVal.InsertDt = value.InsertDt
        End If

        'If value is changed or new then we are updating
        If value.isChanged Or value.isNew Then
            ' When the record is new, this calls GetStfpID a second time, separately from the
            ' insert stamp above.
            retVal.ModifyStfpID = GetStfpID()
        Else
            retVal.ModifyStfpID = value.ModifyStfpID
        End If

        'If value is changed or new then we are updating
        If value.isChanged Or value.isNew Then
            retVal.ModifyDt = Date.UtcNow
        Else
            retVal.ModifyDt = value.ModifyDt
        End If

        ' On load, RecordedDt holds the local form of the stored value and RecordedDtAsSaved holds
        ' the stored value itself. If converting the saved value to local time still equals
        ' RecordedDt, the user did not edit it, so the exact stored value goes back unchanged.
        ' Otherwise the edited RecordedDt is sent as the client holds it. For example, with 14:00
        ' UTC saved and an offset of -5, RecordedDt is 09:00; if it is still 09:00, 14:00 is sent.
        If value.RecordedDtAsSaved.ToLocalTime().Equals(value.RecordedDt) Then
            retVal.RecordedDt = value.RecordedDtAsSaved
        Else
            retVal.RecordedDt = value.RecordedDt
        End If
        retVal.BreastMilkOtherCd = value.BreastMilkOtherCd
        retVal.FormulaAmountCd = value.FormulaAmountCd
        retVal.HealthCareProviderIn = value.HealthCareProviderIn
        retVal.HealthCareProvider = value.HealthCareProvider
        retVal.LifeStyleTextBox2 = value.LifeStyleTextBox2
        retVal.NoHCPIn = value.NoHCPIn
        retVal.FromBF = value.FromBF
        retVal.BreastMilkOtherIn = value.BreastMilkOtherIn
        retVal.VitaminsIn = value.VitaminsIn
        retVal.OtherIntroducedWeekNr = value.OtherIntroducedWeekNr
        retVal.FormulaIntroducedWeekNr = value.FormulaIntroducedWeekNr
        retVal.OtherIntroducedRegWeekNr = value.OtherIntroducedRegWeekNr
        retVal.FormulaIntroducedRegWeekNr = value.FormulaIntroducedRegWeekNr
        retVal.OtherFoodIntroducedWeekNr = value.OtherFoodIntroducedWeekNr
        retVal.NutritionPracticesTextbox3 = value.NutritionPracticesTextbox3
        retVal.NutritionPracticesTextbox4 = value.NutritionPracticesTextbox4

        'Risks
        retVal.InfantInterviewRiskList = service.Translate(Of ClinicBO.InfantInterviewRisk())(value.cInfantInterviewRiskList.ToArray)
        retVal.InfantInterviewRiskDeletedList = service.Translate(Of ClinicBO.InfantInterviewRisk())(value.cInfantInterviewRiskDeletedList.ToArray)

        Return retVal
    End Function

    ''' <summary>
    ''' Builds a new client entity and records each copied field in OriginalValues under the
    ''' property's own name. OriginalValues is cleared first, so it holds only the values from this
    ''' load.
    ''' </summary>
    Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As ClinicBO.InterviewInfant) As cInterviewInfant
        Dim retVal As New cInterviewInfant

        'Load Original Values
        retVal.OriginalValues.Clear()

        retVal.ID = value.ID
        retVal.OriginalValues.Add("ID", value.ID)
        retVal.Part_ID = value.Part_ID
        retVal.OriginalValues.Add("Part_ID", value.Part_ID)
        retVal.NutritionPracticesTextbox2 = value.NutritionPracticesTextbox2
        retVal.OriginalValues.Add("NutritionPracticesTextbox2", value.NutritionPracticesTextbox2)
        retVal.BFActionCd = value.BFActionCd
        retVal.OriginalValues.Add("BFActionCd", value.BFActionCd)
        retVal.BFTermWeekNr = value.BFTermWeekNr
        retVal.OriginalValues.Add("BFTermWeekNr", value.BFTermWeekNr)
        retVal.BFTermRsnCd = value.BFTermRsnCd
        retVal.OriginalValues.Add("BFTermRsnCd", value.BFTermRsnCd)
        retVal.BFEverIn = value.BFEverIn
        retVal.OriginalValues.Add("BFEverIn", value.BFEverIn)
        retVal.NutritionPracticesTextbox1 = value.NutritionPracticesTextbox1
        retVal.OriginalValues.Add("NutritionPracticesTextbox1", value.NutritionPracticesTextbox1)
        retVal.HealthMedicalTextbox1 = value.HealthMedicalTextbox1
        retVal.OriginalValues.Add("HealthMedicalTextbox1", value.HealthMedicalTextbox1)
        retVal.MedicalConditionIn = value.MedicalConditionIn
        retVal.OriginalValues.Add("MedicalConditionIn", value.MedicalConditionIn)
        retVal.MomPrePregWeightLBS = value.MomPrePregWeightLBS
        retVal.OriginalValues.Add("MomPrePregWeightLBS", value.MomPrePregWeightLBS)
        retVal.MomCurrentWeightLBS = value.MomCurrentWeightLBS
        retVal.OriginalValues.Add("MomCurrentWeightLBS", value.MomCurrentWeightLBS)
        retVal.MomHeightInches = value.MomHeightInches
        retVal.OriginalValues.Add("MomHeightInches", value.MomHeightInches)
        retVal.DadWeightLBS = value.DadWeightLBS
        retVal.OriginalValues.Add("DadWeightLBS", value.DadWeightLBS)
        retVal.DadHeightInches = value.DadHeightInches
        retVal.OriginalValues.Add("DadHeightInches", value.DadHeightInches)
        retVal.ShotRecordDiscussIn = value.ShotRecordDiscussIn
        retVal.OriginalValues.Add("ShotRecordDiscussIn", value.ShotRecordDiscussIn)
        retVal.ShotRecordViewIn = value.ShotRecordViewIn
        retVal.OriginalValues.Add("ShotRecordViewIn", value.ShotRecordViewIn)
        retVal.DtaPNr = value.DtaPNr
        retVal.OriginalValues.Add("DtaPNr", value.DtaPNr)
        retVal.OralHealthTextbox1 = value.OralHealthTextbox1
        retVal.OriginalValues.Add("OralHealthTextbox1", value.OralHealthTextbox1)
        retVal.LifeStyleTextbox1 = value.LifeStyleTextbox1
        retVal.OriginalValues.Add("LifeStyleTextbox1", value.LifeStyleTextbox1)
        retVal.HouseholdSmokeIn = value.HouseholdSmokeIn
        retVal.OriginalValues.Add("HouseholdSmokeIn", value.HouseholdSmokeIn)
        retVal.MomOnWICIn = value.MomOnWICIn
        retVal.OriginalValues.Add("MomOnWICIn", value.MomOnWICIn)
        retVal.MomEligibleWICIn = value.MomEligibleWICIn
        retVal.OriginalValues.Add("MomEligibleWICIn", value.MomEligibleWICIn)
        retVal.InsertStfpID = value.InsertStfpID
        retVal.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
        retVal.InsertDt = value.InsertDt
        retVal.OriginalValues.Add("InsertDt", value.InsertDt)
        ' Only the UTC InsertDt goes into OriginalValues; the local copy exists for display.
        retVal.LocalInsertDt = value.InsertDt.ToLocalTime()
        retVal.ModifyStfpID = value.ModifyStfpID
        retVal.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)

        ' An unknown or empty ModifyStfpID gives an empty ModifiedUserName rather than an error.
        Dim userName As String = GetUserName(value.ModifyStfpID)
        retVal.ModifiedUserName = userName

        retVal.ModifyDt = value.ModifyDt
        retVal.OriginalValues.Add("ModifyDt", value.ModifyDt)
        ' ModifiedDate is formatted from the UTC value, while LocalModifiedDate uses local time.
        ' Near midnight the two can differ: at 02:00 UTC with an offset of -5, LocalModifiedDate
        ' falls on the previous day.
        retVal.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
        retVal.LocalModifiedDt = value.ModifyDt.ToLocalTime
        retVal.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
        ' RecordedDt gets the local form and RecordedDtAsSaved keeps the raw stored value.
        ' BusinessToService compares the two to tell whether the user edited the date.
        retVal.RecordedDt = value.RecordedDt.ToLocalTime
        retVal.RecordedDtAsSaved = value.RecordedDt
        ' The date part is taken from the local value, so it matches the day shown by RecordedDt.
        retVal.RecordedDtDate = retVal.RecordedDt.Date
        ' Unlike InsertDt and ModifyDt, the original value recorded for RecordedDt is the local
        ' form, matching what the client property holds.
        retVal.OriginalValues.Add("RecordedDt", retVal.RecordedDt)
        retVal.BreastMilkOtherCd = value.BreastMilkOtherCd
        retVal.OriginalValues.Add("BreastMilkOtherCd", value.BreastMilkOtherCd)
        retVal.FormulaAmountCd = value.FormulaAmountCd
        retVal.OriginalValues.Add("FormulaAmountCd", value.FormulaAmountCd)
        retVal.HealthCareProviderIn = value.HealthCareProviderIn
        retVal.OriginalValues.Add("HealthCareProviderIn", value.HealthCareProviderIn)
        retVal.HealthCareProvider = value.HealthCareProvider
        retVal.OriginalValues.Add("HealthCareProvider", value.HealthCareProvider)
        retVal.LifeStyleTextBox2 = value.LifeStyleTextBox2
        retVal.OriginalValues.Add("LifeStyleTextBox2", value.LifeStyleTextBox2)
        retVal.NoHCPIn = value.NoHCPIn
        retVal.OriginalValues.Add("NoHCPIn", value.NoHCPIn)
        retVal.FromBF = value.FromBF
        retVal.OriginalValues.Add("FromBF", value.FromBF)
        retVal.BreastMilkOtherIn = value.BreastMilkOtherIn
        retVal.OriginalValues.Add("BreastMilkOtherIn", value.BreastMilkOtherIn)
        retVal.VitaminsIn = value.VitaminsIn
        retVal.OriginalValues.Add("VitaminsIn", value.VitaminsIn)
        retVal.OtherIntroducedWeekNr = value.OtherIntroducedWeekNr
        retVal.OriginalValues.Add("OtherIntroducedWeekNr", value.OtherIntroducedWeekNr)
        retVal.FormulaIntroducedWeekNr = value.FormulaIntroducedWeekNr
        retVal.OriginalValues.Add("FormulaIntroducedWeekNr", value.FormulaIntroducedWeekNr)
        retVal.OtherIntroducedRegWeekNr = value.OtherIntroducedRegWeekNr
        retVal.OriginalValues.Add("OtherIntroducedRegWeekNr", value.OtherIntroducedRegWeekNr)
        retVal.FormulaIntroducedRegWeekNr = value.FormulaIntroducedRegWeekNr
        retVal.OriginalValues.Add("FormulaIntroducedRegWeekNr", value.FormulaIntroducedRegWeekNr)
        retVal.OtherFoodIntroducedWeekNr = value.OtherFoodIntroducedWeekNr
        retVal.OriginalValues.Add("OtherFoodIntroducedWeekNr", value.OtherFoodIntroducedWeekNr)
        retVal.NutritionPracticesTextbox3 = value.NutritionPracticesTextbox3
        retVal.OriginalValues.Add("NutritionPracticesTextbox3", value.NutritionPracticesTextbox3)
        retVal.NutritionPracticesTextbox4 = value.NutritionPracticesTextbox4
        retVal.OriginalValues.Add("NutritionPracticesTextbox4", value.NutritionPracticesTextbox4)

        'Risks
        Dim cInfantInterviewRiskList() As cInfantInterviewRisk = service.Translate(Of cInfantInterviewRisk())(value.InfantInterviewRiskList)
        retVal.cInfantInterviewRiskList = New ClientList(Of cInfantInterviewRisk)(cInfantInterviewRiskList)

        Dim cInfantInterviewRiskDeletedList() As cInfantInterviewRisk = service.Translate(Of cInfantInterviewRisk())(value.InfantInterviewRiskDeletedList)
        retVal.cInfantInterviewRiskDeletedList = New ClientList(Of cInfantInterviewRisk)(cInfantInterviewRiskDeletedList)

        Return retVal
    End Function
#End Region

End Class
End Namespace
