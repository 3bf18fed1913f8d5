' Converts clinic interview records in both directions between client business objects (the
' c-prefixed types) and service entities, for infant interview risks and for child interviews.
' BusinessToService copies the fields and fills the audit fields: insert staff ID and UTC time
' only for new records, and modify staff ID and UTC time for new or changed records; otherwise the
' stored values pass through. ServiceToBusiness copies the fields, records each one in
' OriginalValues under its property name, and derives local-time values, "MM/dd/yyyy" display
' strings and the modifying user's name. Each translator takes a staff ID and a user-name map from
' its constructor and falls back to a LoginService when they are absent. Child interview risk
' lists are translated by the IEntityTranslatorService passed into each call.
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities.cWICBusinessObject
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Services
Imports TALMEBEX.Services.ClinicServices
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities

Namespace EntityTranslators

	''' <summary>
	''' Maps a single interview risk row, using the same audit stamping and original-value tracking
	''' as InterviewChildTranslator below.
	''' </summary>
	Public Class InfantInterviewRiskTranslator : Inherits EntityMapperTranslator(Of cInfantInterviewRisk, InfantInterviewRisk)

		''' <summary>
		''' Staff ID written into the audit fields. Guid.Empty, which the parameterless constructor
		''' leaves, makes every stamp ask the LoginService instead.
		''' </summary>
		Private _stfpId As Guid
		''' <summary>
		''' Maps user IDs to display names. Nothing means the map is loaded lazily on the first name
		''' lookup.
		''' </summary>
		Private _users As Dictionary(Of Guid, String)

		Public Sub New()
		End Sub

		Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
			Me._stfpId = stfpId
			Me._users = users
		End Sub

		Public Overridable Property StfpID As Guid
			Get
				Return Me._stfpId
			End Get
			Set(ByVal value As Guid)
				Me._stfpId = value
			End Set
		End Property

		''' <summary>
		''' Not cached: while the field is empty, each call creates a new LoginService and queries
		''' it. BusinessToService calls this twice for a new record.
		''' </summary>
		Private Function GetStfpID() As Guid

			Dim id As Guid = Guid.Empty

			' For a Guid structure, Nothing converts to Guid.Empty, so both tests are true only
			' when the field holds the empty Guid.
			If _stfpId.Equals(Nothing) OrElse (_stfpId.Equals(Guid.Empty)) Then
				Dim service As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService()
				id = service.GetStfpID
			Else
				id = _stfpId
			End If

			Return id

		End Function

		''' <summary>
		''' Returns String.Empty when the ID is not in the map or no map could be obtained, so
		''' callers never receive Nothing from the map path.
		''' </summary>
		Private Function GetUserName(ByVal [id] As Guid) As String

			Dim result As String = String.Empty

			' The map is kept once a lookup returns one. If the service returns Nothing, the next
			' call queries it again.
			If Me._users Is Nothing Then
				Dim service As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService()
				Me._users = service.GetUserNames
			End If

			If Me._users IsNot Nothing AndAlso Me._users.ContainsKey([id]) Then
				result = Me._users([id])

			End If

			Return result

		End Function

		''' <summary>
		''' Copies the client object into a new service entity and fills the audit fields from the
		''' isNew and isChanged flags, which are also carried over.
		''' </summary>
		Protected Overrides Function BusinessToService(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As cInfantInterviewRisk) As InfantInterviewRisk
			Dim t As New InfantInterviewRisk()

			t.isNew = value.isNew
			t.isChanged = value.isChanged

			t.ID = value.ID
			t.II_ID = value.II_ID
			t.PRC_ID = value.PRC_ID
			t.RiskCd = value.RiskCd
			t.RiskList = value.RiskList

			' For a new record, both insert and modify get the current staff ID and time. For a
			' changed existing record, only modify is refreshed. For an unchanged record, all four
			' audit values pass through untouched.
			If value.isNew Then
				t.InsertStfpID = GetStfpID()
			Else
				t.InsertStfpID = value.InsertStfpID
			End If

			If value.isNew Then
				' InsertDt and ModifyDt come from separate UtcNow calls, so on a new record they
				' may differ by a few ticks.
				t.InsertDt = DateTime.UtcNow
			Else
				t.InsertDt = value.InsertDt
			End If

			If value.isChanged Or value.isNew Then
				t.ModifyStfpID = GetStfpID()
			Else
				t.ModifyStfpID = value.ModifyStfpID
			End If

			If value.isChanged Or value.isNew Then
				t.ModifyDt = DateTime.UtcNow
			Else
				t.ModifyDt = value.ModifyDt
			End If

			Return t
		End Function

		''' <summary>
		''' Builds a client object from a service entity and fills OriginalValues so the client can
		''' later compare current values against what was loaded.
		''' </summary>
		Protected Overrides Function ServiceToBusiness(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As InfantInterviewRisk) As cInfantInterviewRisk
			Dim t As New cInfantInterviewRisk()

			' Starts OriginalValues empty, so it holds only the keys added below, one per copied
			' stored field.
			t.OriginalValues.Clear()

			t.ID = value.ID
			t.OriginalValues.Add("ID", value.ID)
			t.II_ID = value.II_ID
			t.OriginalValues.Add("II_ID", value.II_ID)
			t.PRC_ID = value.PRC_ID
			t.OriginalValues.Add("PRC_ID", value.PRC_ID)
			t.RiskCd = value.RiskCd
			t.OriginalValues.Add("RiskCd", value.RiskCd)
			t.RiskList = value.RiskList
			t.OriginalValues.Add("RiskList", value.RiskList)
			t.InsertStfpID = value.InsertStfpID
			t.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
			t.InsertDt = value.InsertDt
			t.OriginalValues.Add("InsertDt", value.InsertDt)
			' Derived display values such as LocalInsertDt are not added to OriginalValues.
			t.LocalInsertDt = value.InsertDt.ToLocalTime
			t.ModifyStfpID = value.ModifyStfpID
			t.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
			' Resolves the name through the map, which may trigger the lazy LoginService load. An
			' unknown ID yields an empty name.
			t.ModifiedUserName = GetUserName(value.ModifyStfpID)
			t.ModifyDt = value.ModifyDt
			t.OriginalValues.Add("ModifyDt", value.ModifyDt)
			' ModifiedDate formats the raw ModifyDt, while LocalModifiedDate formats the local
			' time. Near midnight they can differ by a day: 02:00 UTC in a UTC-5 zone becomes
			' 21:00 on the previous day.
			t.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
			t.LocalModifiedDt = value.ModifyDt.ToLocalTime
			t.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

			Return t
		End Function

	End Class

	''' <summary>
	''' Maps a child interview, including its risk lists and the special handling of RecordedDt,
	''' between the client and service shapes.
	''' </summary>
	Public Class InterviewChildTranslator : Inherits EntityMapperTranslator(Of cInterviewChild, InterviewChild)

		''' <summary>
		''' Staff ID used for audit stamping. When it is Guid.Empty, GetStfpID asks the LoginService
		''' instead.
		''' </summary>
		Private _stfpId As Guid
		''' <summary>
		''' ID-to-name map, loaded lazily by GetUserName when Nothing.
		''' </summary>
		Private _users As Dictionary(Of Guid, String)

		Public Sub New()
		End Sub

		Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
			Me._stfpId = stfpId
			Me._users = users
		End Sub

		Public Overridable Property StfpID As Guid
			Get
				Return Me._stfpId
			End Get
			Set(ByVal value As Guid)
				Me._stfpId = value
			End Set
		End Property

		''' <summary>
		''' Same fallback as in InfantInterviewRiskTranslator: it is not cached and creates a new
		''' LoginService per call while the field is empty.
		''' </summary>
		Private Function GetStfpID() As Guid

			Dim id As Guid = Guid.Empty

			If _stfpId.Equals(Nothing) OrElse (_stfpId.Equals(Guid.Empty)) Then
				Dim service As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService()
				id = service.GetStfpID
			Else
				id = _stfpId
			End If

			Return id

		End Function

		''' <summary>
		''' Returns String.Empty for unknown IDs or when no map is available.
		''' </summary>
		Private Function GetUserName(ByVal [id] As Guid) As String

			Dim result As String = String.Empty

			If Me._users Is Nothing Then
				Dim service As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService()
				Me._users = service.GetUserNames
			End If

			If Me._users IsNot Nothing AndAlso Me._users.ContainsKey([id]) Then
				result = Me._users([id])

			End If

			Return result

		End Function

		''' <summary>
		''' Copies every interview field, stamps the audit fields, resolves RecordedDt against its
		''' saved value, and translates both risk lists through the shared service.
		''' </summary>
		Protected Overrides Function BusinessToService(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As cInterviewChild) As InterviewChild
			Dim t As New InterviewChild()

			t.isNew = value.isNew
			t.isChanged = value.isChanged

			t.ID = value.ID
			t.Part_ID = value.Part_ID
			t.BFActionCd = value.BFActionCd
			t.BFTermWeekNr = value.BFTermWeekNr
			t.BFTermRsnCd = value.BFTermRsnCd
			t.BFEverIn = value.BFEverIn
			t.NutritionPracticesTextbox1 = value.NutritionPracticesTextbox1
			t.NutritionPracticesTextbox2 = value.NutritionPracticesTextbox2
			t.HealthMedicalTextbox1 = value.HealthMedicalTextbox1
			t.MedicalConditionIn = value.MedicalConditionIn
			t.MomCurrentWeightLBS = value.MomCurrentWeightLBS
			t.MomHeightInches = value.MomHeightInches
			t.DadWeightLBS = value.DadWeightLBS
			t.DadHeightInches = value.DadHeightInches
			t.ShotRecordDiscussIn = value.ShotRecordDiscussIn
			t.ShotRecordViewIn = value.ShotRecordViewIn
			t.DtaPNr = value.DtaPNr
			t.OralHealthTextbox1 = value.OralHealthTextbox1
			t.LifeStyleTextbox1 = value.LifeStyleTextbox1
			t.TVHourNr = value.TVHourNr
			t.HouseholdSmokeIn = value.HouseholdSmokeIn
			t.SocialEnvironmentTextbox1 = value.SocialEnvironmentTextbox1

			' The audit rules match the risk translator: insert values are set only when isNew,
			' and modify values when isNew or isChanged.
			If value.isNew Then
				t.InsertStfpID = GetStfpID()
			Else
				t.InsertStfpID = value.InsertStfpID
			End If

			If value.isNew Then
				t.InsertDt = DateTime.UtcNow
			Else
				t.InsertDt = value.InsertDt
			End If

			If value.isChanged Or value.isNew Then
				t.ModifyStfpID = GetStfpID()
			Else
				t.ModifyStfpID = value.ModifyStfpID
			End If

			If value.isChanged Or value.isNew Then
				t.ModifyDt = DateTime.UtcNow
			Else
				t.ModifyDt = value.ModifyDt
			End If

			' ServiceToBusiness stores RecordedDt as local time and keeps the raw value in
			' RecordedDtAsSaved. If converting the saved value to local time still equals
			' RecordedDt, the user left it unchanged, and the exact stored value is sent back.
			' Otherwise the edited RecordedDt is sent as is, without conversion.
			If value.RecordedDtAsSaved.ToLocalTime.Equals(value.RecordedDt) Then
				t.RecordedDt = value.RecordedDtAsSaved
			Else
				t.RecordedDt = value.RecordedDt
			End If

			t.DentistIn = value.DentistIn
			t.HealthCareProviderIn = value.HealthCareProviderIn
			t.HealthCareProvider = value.HealthCareProvider
			t.OtherIntroducedWeekNr = value.OtherIntroducedWeekNr
			t.OtherIntroducedRegWeekNr = value.OtherIntroducedRegWeekNr
			t.FormulaIntroducedWeekNr = value.FormulaIntroducedWeekNr
			t.NoHCPIn = value.NoHCPIn
			t.FromBF = value.FromBF
			t.BreastMilkOtherCd = value.BreastMilkOtherCd
			t.BreastMilkOtherIn = value.BreastMilkOtherIn
			t.VitaminsIn = value.VitaminsIn
			t.OtherFoodIntroducedWeekNr = value.OtherFoodIntroducedWeekNr
			t.FormulaAmountCd = value.FormulaAmountCd
			t.FormulaIntroducedRegWeekNr = value.FormulaIntroducedRegWeekNr

			' Both lists go through the injected translator service, which is expected to map
			' cChildInterviewRisk to ChildInterviewRisk. The deleted list is carried along so
			' removals reach the service side.
			t.ChildInterviewRiskList = service.Translate(Of ChildInterviewRisk())(value.cChildInterviewRiskList.ToArray)
			t.ChildInterviewRiskDeletedList = service.Translate(Of ChildInterviewRisk())(value.cChildInterviewRiskDeletedList.ToArray)

			Return t
		End Function

		''' <summary>
		''' Mirrors BusinessToService: it copies fields, records OriginalValues, derives local and
		''' display values, and rebuilds the risk lists as ClientList instances.
		''' </summary>
		Protected Overrides Function ServiceToBusiness(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As InterviewChild) As cInterviewChild
			Dim t As New cInterviewChild()

			t.OriginalValues.Clear()

			t.ID = value.ID
			t.OriginalValues.Add("ID", value.ID)
			t.Part_ID = value.Part_ID
			t.OriginalValues.Add("Part_ID", value.Part_ID)
			t.BFActionCd = value.BFActionCd
			t.OriginalValues.Add("BFActionCd", value.BFActionCd)
			t.BFTermWeekNr = value.BFTermWeekNr
			t.OriginalValues.Add("BFTermWeekNr", value.BFTermWeekNr)
			t.BFTermRsnCd = value.BFTermRsnCd
			t.OriginalValues.Add("BFTermRsnCd", value.BFTermRsnCd)
			t.BFEverIn = value.BFEverIn
			t.OriginalValues.Add("BFEverIn", value.BFEverIn)
			t.NutritionPracticesTextbox1 = value.NutritionPracticesTextbox1
			t.OriginalValues.Add("NutritionPracticesTextbox1", value.NutritionPracticesTextbox1)
			t.NutritionPracticesTextbox2 = value.NutritionPracticesTextbox2
			t.OriginalValues.Add("NutritionPracticesTextbox2", value.NutritionPracticesTextbox2)
			t.HealthMedicalTextbox1 = value.HealthMedicalTextbox1
			t.OriginalValues.Add("HealthMedicalTextbox1", value.HealthMedicalTextbox1)
			t.MedicalConditionIn = value.MedicalConditionIn
			t.OriginalValues.Add("MedicalConditionIn", value.MedicalConditionIn)
			t.MomCurrentWeightLBS = value.MomCurrentWeightLBS
			t.OriginalValues.Add("MomCurrentWeightLBS", value.MomCurrentWeightLBS)
			t.MomHeightInches = value.MomHeightInches
			t.OriginalValues.Add("MomHeightInches", value.MomHeightInches)
			t.DadWeightLBS = value.DadWeightLBS
			t.OriginalValues.Add("DadWeightLBS", value.DadWeightLBS)
			t.DadHeightInches = value.DadHeightInches
			t.OriginalValues.Add("DadHeightInches", value.DadHeightInches)
			t.ShotRecordDiscussIn = value.ShotRecordDiscussIn
			t.OriginalValues.Add("ShotRecordDiscussIn", value.ShotRecordDiscussIn)
			t.ShotRecordViewIn = value.ShotRecordViewIn
			t.OriginalValues.Add("ShotRecordViewIn", value.ShotRecordViewIn)
			t.DtaPNr = value.DtaPNr
			t.OriginalValues.Add("DtaPNr", value.DtaPNr)
			t.OralHealthTextbox1 = value.OralHealthTextbox1
			t.OriginalValues.Add("OralHealthTextbox1", value.OralHealthTextbox1)
			t.LifeStyleTextbox1 = value.LifeStyleTextbox1
			t.OriginalValues.Add("LifeStyleTextbox1", value.LifeStyleTextbox1)
			t.TVHourNr = value.TVHourNr
			t.OriginalValues.Add("TVHourNr", value.TVHourNr)
			t.HouseholdSmokeIn = value.HouseholdSmokeIn
			t.OriginalValues.Add("HouseholdSmokeIn", value.HouseholdSmokeIn)
			t.SocialEnvironmentTextbox1 = value.SocialEnvironmentTextbox1
			t.OriginalValues.Add("SocialEnvironmentTextbox1", value.SocialEnvironmentTextbox1)
			t.InsertStfpID = value.InsertStfpID
			t.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
			t.InsertDt = value.InsertDt
			t.OriginalValues.Add("InsertDt", value.InsertDt)
			t.LocalInsertDt = value.InsertDt.ToLocalTime
			t.ModifyStfpID = value.ModifyStfpID
			t.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
			t.ModifiedUserName = GetUserName(value.ModifyStfpID)
			t.ModifyDt = value.ModifyDt
			t.OriginalValues.Add("ModifyDt", value.ModifyDt)
			t.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
			t.LocalModifiedDt = value.ModifyDt.ToLocalTime
			t.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

			' RecordedDt is exposed in local time, and the raw service value is kept in
			' RecordedDtAsSaved for the comparison BusinessToService makes when saving.
			t.RecordedDt = value.RecordedDt.ToLocalTime
			t.RecordedDtAsSaved = value.RecordedDt
			' RecordedDtDate takes the date of the local-time RecordedDt, not of the raw service
			' value.
			t.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
			' Unlike the other date keys, this original value is the local-time RecordedDt, so it
			' matches the property the client edits rather than the raw service value.
			t.OriginalValues.Add("RecordedDt", t.RecordedDt)
			t.DentistIn = value.DentistIn
			t.OriginalValues.Add("DentistIn", value.DentistIn)
			t.HealthCareProviderIn = value.HealthCareProviderIn
			t.OriginalValues.Add("HealthCareProviderIn", value.HealthCareProviderIn)
			t.HealthCareProvider = value.HealthCareProvider
			t.OriginalValues.Add("HealthCareProvider", value.HealthCareProvider)
			t.OtherIntroducedWeekNr = value.OtherIntroducedWeekNr
			t.OriginalValues.Add("OtherIntroducedWeekNr", value.OtherIntroducedWeekNr)
			t.OtherIntroducedRegWeekNr = value.OtherIntroducedRegWeekNr
			t.OriginalValues.Add("OtherIntroducedRegWeekNr", value.OtherIntroducedRegWeekNr)
			t.FormulaIntroducedWeekNr = value.FormulaIntroducedWeekNr
			t.OriginalValues.Add("FormulaIntroducedWeekNr", value.FormulaIntroducedWeekNr)
			t.NoHCPIn = value.NoHCPIn
			t.OriginalValues.Add("NoHCPIn", value.NoHCPIn)
			t.FromBF = value.FromBF
			t.OriginalValues.Add("FromBF", value.FromBF)
			t.BreastMilkOtherCd = value.BreastMilkOtherCd
			t.OriginalValues.Add("BreastMilkOtherCd", value.BreastMilkOtherCd)
			t.BreastMilkOtherIn = value.BreastMilkOtherIn
			t.OriginalValues.Add("BreastMilkOtherIn", value.BreastMilkOtherIn)
			t.VitaminsIn = value.VitaminsIn
			t.OriginalValues.Add("VitaminsIn", value.VitaminsIn)
			t.OtherFoodIntroducedWeekNr = value.OtherFoodIntroducedWeekNr
			t.OriginalValues.Add("OtherFoodIntroducedWeekNr", value.OtherFoodIntroducedWeekNr)
			t.FormulaAmountCd = value.FormulaAmountCd
			t.OriginalValues.Add("FormulaAmountCd", value.FormulaAmountCd)
			t.FormulaIntroducedRegWeekNr = value.FormulaIntroducedRegWeekNr
			t.OriginalValues.Add("FormulaIntroducedRegWeekNr", value.FormulaIntroducedRegWeekNr)

			' The service translates the raw array, and the result is wrapped in a ClientList
			' because the client object exposes its lists in that form.
			Dim r1 As cChildInterviewRisk() = service.Translate(Of cChildInterviewRisk())(value.ChildInterviewRiskList)
			t.cChildInterviewRiskList = New ClientList(Of cChildInterviewRisk)(r1)

			' The deleted risks are rebuilt the same way, so a later BusinessToService can send
			' them back in ChildInterviewRiskDeletedList.
			Dim r2 As cChildInterviewRisk() = service.Translate(Of cChildInterviewRisk())(value.ChildInterviewRiskDeletedList)
			t.cChildInterviewRiskDeletedList = New ClientList(Of cChildInterviewRisk)(r2)

			Return t
		End Function

	End Class

End Namespace
