' Converts breastfeeding interview records in both directions between the client-side
' cInterviewPPBF entity and the service-side InterviewPPBF object, through the two overrides of
' the base mapper. Going to the service, it copies every field and stamps the insert and modify
' audit fields according to the entity's new and changed flags. The staff id for those stamps
' comes from the constructor or property, or else from the login service. Coming back, it records
' each field's value in OriginalValues, derives local-time and display values, and looks up the
' modifying user's name in a user dictionary that is loaded on first use. Child risk lists go
' through the same translator service that was passed in.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators

Namespace EntityTranslators
    ''' <summary>
    ''' Holds two per-instance values: a staff id for audit stamps and a user-name lookup. An
    ''' instance that is reused keeps both values across translations.
    ''' </summary>
    Public Class InterviewPPBFTranslator
        Inherits EntityMapperTranslator(Of [Interface].BusinessEntities.cInterviewPPBF, TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewPPBF)

        ''' <summary>
        ''' Staff id written into InsertStfpID and ModifyStfpID. When it is empty, GetStfpID asks
        ''' the login service again on every call and does not store the answer here.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Maps staff ids to user names. A value of Nothing means it has not been loaded yet;
        ''' GetUserName fills it on first use, and it is not refreshed after that.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Leaves both fields at their defaults, so the staff id and the user names both come from
        ''' the login service.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Passing a staff id and a user map in advance avoids calls to the login service. The
        ''' dictionary is used as given and is never reloaded.
        ''' </summary>
        Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' Setting this to Guid.Empty makes GetStfpID fall back to the login service again.
        ''' </summary>
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(value As Guid)
                _stfpId = value
            End Set
        End Property

        Private Function GetStfpID() As Guid
            Dim rv As Guid = Guid.Empty

            ' A Guid cannot be null, and Nothing converts to Guid.Empty. So this branch runs
            ' exactly when no staff id was supplied.
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                ' A new LoginService is created for each call. With Insert and Modify both
                ' stamped, a new entity can cause two lookups.
                Dim ls As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService()
                rv = ls.GetStfpID()
            Else
                rv = _stfpId
            End If

            Return rv
        End Function

        Private Function GetUserName(id As Guid) As String
            Dim rv As String = String.Empty
            ' Loads the map only once. If the service returns Nothing, the load is tried again on
            ' the next call, and the name comes back empty in the meantime.
            If _users Is Nothing Then
                Dim ls As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService()
                _users = ls.GetUserNames()
            End If

            If _users IsNot Nothing Then
                ' An id that is not in the map, such as Guid.Empty for a record nobody has
                ' modified, yields an empty string rather than an error.
                If _users.ContainsKey(id) Then
                    rv = _users(id)
                End If
            End If

            Return rv
        End Function

        ''' <summary>
        ''' Builds a new service object instead of changing an existing one. Fields are copied one
        ''' for one, except for the audit fields and RecordedDt, which are chosen below, and the
        ''' child lists, which are translated.
        ''' </summary>
        Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As [Interface].BusinessEntities.cInterviewPPBF) As TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewPPBF
            Dim obj As New TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewPPBF
            ' The flags are passed along as well as used below to decide which audit values are
            ' stamped and which are kept.
            obj.isNew = value.isNew
            obj.isChanged = value.isChanged

            obj.ID = value.ID
            obj.Part_ID = value.Part_ID
            obj.BFSupportTextbox1 = value.BFSupportTextbox1
            obj.BFSupportTextbox2 = value.BFSupportTextbox2
            obj.BFSupportTextbox3 = value.BFSupportTextbox3
            obj.WorkIn = value.WorkIn
            obj.BFSupportTextbox4 = value.BFSupportTextbox4
            obj.HealthMedicalTextbox1 = value.HealthMedicalTextbox1
            obj.BFPCInterestIn = value.BFPCInterestIn
            obj.HealthMedicalTextbox2 = value.HealthMedicalTextbox2
            obj.MedicalConditionIn = value.MedicalConditionIn
            obj.FirstPregnancyIn = value.FirstPregnancyIn
            obj.PreviousPregnancyNr = value.PreviousPregnancyNr
            obj.PreviousLiveBirthNr = value.PreviousLiveBirthNr
            obj.Pregnancy20WeekNr = value.Pregnancy20WeekNr
            obj.ComplicationsIn = value.ComplicationsIn
            obj.HealthMedicalTextbox3 = value.HealthMedicalTextbox3
            obj.NutritionPracticesTextbox1 = value.NutritionPracticesTextbox1
            obj.NutritionPracticesTextbox2 = value.NutritionPracticesTextbox2
            obj.NutritionPracticesTextbox3 = value.NutritionPracticesTextbox3
            obj.NutritionPracticesTextbox4 = value.NutritionPracticesTextbox4
            obj.CigarettesPerDayBeforeNr = value.CigarettesPerDayBeforeNr
            obj.CigarettesPerDayDuringNr = value.CigarettesPerDayDuringNr
            obj.CigarettesPerDayNowNr = value.CigarettesPerDayNowNr
            obj.HouseholdSmokeIn = value.HouseholdSmokeIn
            obj.DrinksPerWeekBeforeNr = value.DrinksPerWeekBeforeNr
            obj.DrinksPerWeekDuringNr = value.DrinksPerWeekDuringNr
            obj.DrinkingNowIn = value.DrinkingNowIn
            obj.DrinksPerWeekNowNr = value.DrinksPerWeekNowNr
            obj.LifeStyleTextbox1 = value.LifeStyleTextbox1
            obj.SocialEnvironmentTextbox1 = value.SocialEnvironmentTextbox1
            ' For a new entity, InsertStfpID and ModifyStfpID both get the current staff id and
            ' InsertDt and ModifyDt both get the current time. For a changed entity, the insert
            ' values are kept and the modify values are stamped again. An unchanged entity keeps
            ' all four as they were loaded.
            If value.isNew Then obj.InsertStfpID = GetStfpID() Else obj.InsertStfpID = value.InsertStfpID
            ' Stamps are taken in UTC, which matches ServiceToBusiness converting these values
            ' with ToLocalTime when they are read back.
            If value.isNew Then obj.InsertDt = Date.UtcNow Else obj.InsertDt = value.InsertDt
            If value.isChanged Or value.isNew Then obj.ModifyStfpID = GetStfpID() Else obj.ModifyStfpID = value.ModifyStfpID
            If value.isChanged Or value.isNew Then obj.ModifyDt = Date.UtcNow Else obj.ModifyDt = value.ModifyDt
            obj.ParticipantTypeCd = value.ParticipantTypeCd
            ' ServiceToBusiness put the local time in RecordedDt and the raw stored value in
            ' RecordedDtAsSaved. If converting the saved value still equals RecordedDt, the field
            ' was not edited, so the stored value goes back exactly as it was. Example: with a
            ' UTC-5 offset, a stored 14:00 is shown as 09:00 and, left alone, is sent back as
            ' 14:00. If the user enters 10:00, that edited value is sent as it stands.
            If value.RecordedDtAsSaved.ToLocalTime.Equals(value.RecordedDt) Then
                obj.RecordedDt = value.RecordedDtAsSaved
            Else
                obj.RecordedDt = value.RecordedDt
            End If

            obj.HealthCareProviderIn = value.HealthCareProviderIn
            obj.HealthCareProvider = value.HealthCareProvider
            obj.NoHCPIn = value.NoHCPIn
            obj.DrinksPerDayNowNr = value.DrinksPerDayNowNr
            obj.BingeDrinkingIn = value.BingeDrinkingIn
            obj.TobaccoUseIn = value.TobaccoUseIn
            ' Each child risk is translated by the shared service. The deleted list is carried
            ' separately from the live list. ToArray needs both client lists to exist.
            obj.PPBFInterviewRiskList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.PPBFInterviewRisk())(value.cPPBFInterviewRiskList.ToArray())
            obj.PPBFInterviewRiskDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.PPBFInterviewRisk())(value.cPPBFInterviewRiskDeletedList.ToArray())
            Return obj
        End Function

        ''' <summary>
        ''' Builds a new client entity and records each service value in OriginalValues under the
        ''' property's name, so that later edits can be compared with what was loaded.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewPPBF) As [Interface].BusinessEntities.cInterviewPPBF
            Dim obj As New [Interface].BusinessEntities.cInterviewPPBF()
            '-- build the original values dictionary during translation
            obj.OriginalValues.Clear()

            ' The same pattern follows for every field: assign it, then record the service value
            ' under the matching key. The key names must match the property names for the
            ' comparisons to work.
            obj.ID = value.ID
            obj.OriginalValues.Add("ID", value.ID)

            obj.Part_ID = value.Part_ID
            obj.OriginalValues.Add("Part_ID", value.Part_ID)

            obj.BFSupportTextbox1 = value.BFSupportTextbox1
            obj.OriginalValues.Add("BFSupportTextbox1", value.BFSupportTextbox1)

            obj.BFSupportTextbox2 = value.BFSupportTextbox2
            obj.OriginalValues.Add("BFSupportTextbox2", value.BFSupportTextbox2)

            obj.BFSupportTextbox3 = value.BFSupportTextbox3
            obj.OriginalValues.Add("BFSupportTextbox3", value.BFSupportTextbox3)

            obj.WorkIn = value.WorkIn
            obj.OriginalValues.Add("WorkIn", value.WorkIn)

            obj.BFSupportTextbox4 = value.BFSupportTextbox4
            obj.OriginalValues.Add("BFSupportTextbox4", value.BFSupportTextbox4)

            obj.HealthMedicalTextbox1 = value.HealthMedicalTextbox1
            obj.OriginalValues.Add("HealthMedicalTextbox1", value.HealthMedicalTextbox1)

            obj.BFPCInterestIn = value.BFPCInterestIn
            obj.OriginalValues.Add("BFPCInterestIn", value.BFPCInterestIn)

            obj.HealthMedicalTextbox2 = value.HealthMedicalTextbox2
            obj.OriginalValues.Add("HealthMedicalTextbox2", value.HealthMedicalTextbox2)

            obj.MedicalConditionIn = value.MedicalConditionIn
            obj.OriginalValues.Add("MedicalConditionIn", value.MedicalConditionIn)

            obj.FirstPregnancyIn = value.FirstPregnancyIn
            obj.OriginalValues.Add("FirstPregnancyIn", value.FirstPregnancyIn)

            obj.PreviousPregnancyNr = value.PreviousPregnancyNr
            obj.OriginalValues.Add("PreviousPregnancyNr", value.PreviousPregnancyNr)

            obj.PreviousLiveBirthNr = value.PreviousLiveBirthNr
            obj.OriginalValues.Add("PreviousLiveBirthNr", value.PreviousLiveBirthNr)

            obj.Pregnancy20WeekNr = value.Pregnancy20WeekNr
            obj.OriginalValues.Add("Pregnancy20WeekNr", value.Pregnancy20WeekNr)

            obj.ComplicationsIn = value.ComplicationsIn
            obj.OriginalValues.Add("ComplicationsIn", value.ComplicationsIn)

            obj.HealthMedicalTextbox3 = value.HealthMedicalTextbox3
            obj.OriginalValues.Add("HealthMedicalTextbox3", value.HealthMedicalTextbox3)

            obj.NutritionPracticesTextbox1 = value.NutritionPracticesTextbox1
            obj.OriginalValues.Add("NutritionPracticesTextbox1", value.NutritionPracticesTextbox1)

            obj.NutritionPracticesTextbox2 = value.NutritionPracticesTextbox2
            obj.OriginalValues.Add("NutritionPracticesTextbox2", value.NutritionPracticesTextbox2)

            obj.NutritionPracticesTextbox3 = value.NutritionPracticesTextbox3
            obj.OriginalValues.Add("NutritionPracticesTextbox3", value.NutritionPracticesTextbox3)

            obj.NutritionPracticesTextbox4 = value.NutritionPracticesTextbox4
            obj.OriginalValues.Add("NutritionPracticesTextbox4", value.NutritionPracticesTextbox4)

            obj.CigarettesPerDayBeforeNr = value.CigarettesPerDayBeforeNr
            obj.OriginalValues.Add("CigarettesPerDayBeforeNr", value.CigarettesPerDayBeforeNr)

            obj.CigarettesPerDayDuringNr = value.CigarettesPerDayDuringNr
            obj.OriginalValues.Add("CigarettesPerDayDuringNr", value.CigarettesPerDayDuringNr)

            obj.CigarettesPerDayNowNr = value.CigarettesPerDayNowNr
            obj.OriginalValues.Add("CigarettesPerDayNowNr", value.CigarettesPerDayNowNr)

            obj.HouseholdSmokeIn = value.HouseholdSmokeIn
            obj.OriginalValues.Add("HouseholdSmokeIn", value.HouseholdSmokeIn)

            obj.DrinksPerWeekBeforeNr = value.DrinksPerWeekBeforeNr
            obj.OriginalValues.Add("DrinksPerWeekBeforeNr", value.DrinksPerWeekBeforeNr)

            obj.DrinksPerWeekDuringNr = value.DrinksPerWeekDuringNr
            obj.OriginalValues.Add("DrinksPerWeekDuringNr", value.DrinksPerWeekDuringNr)

            obj.DrinkingNowIn = value.DrinkingNowIn
            obj.OriginalValues.Add("DrinkingNowIn", value.DrinkingNowIn)

            obj.DrinksPerWeekNowNr = value.DrinksPerWeekNowNr
            obj.OriginalValues.Add("DrinksPerWeekNowNr", value.DrinksPerWeekNowNr)

            obj.LifeStyleTextbox1 = value.LifeStyleTextbox1
            obj.OriginalValues.Add("LifeStyleTextbox1", value.LifeStyleTextbox1)

            obj.SocialEnvironmentTextbox1 = value.SocialEnvironmentTextbox1
            obj.OriginalValues.Add("SocialEnvironmentTextbox1", value.SocialEnvironmentTextbox1)

            obj.InsertStfpID = value.InsertStfpID
            obj.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            obj.InsertDt = value.InsertDt
            obj.OriginalValues.Add("InsertDt", value.InsertDt)
            ' Only the display copy is converted to local time. InsertDt keeps the stored value,
            ' so BusinessToService can send it back unchanged.
            obj.LocalInsertDt = value.InsertDt.ToLocalTime()

            obj.ModifyStfpID = value.ModifyStfpID
            obj.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' On the first translation by this instance, this call can load the whole user map
            ' from the login service.
            obj.ModifiedUserName = GetUserName(value.ModifyStfpID)

            obj.ModifyDt = value.ModifyDt
            obj.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate formats the stored value without conversion, while LocalModifiedDate
            ' converts it first, so the two can fall on different days. Example: 02:00 on 03/05 at
            ' UTC-5 gives ModifiedDate 03/05 and LocalModifiedDate 03/04. The "/" in the format is
            ' the culture's date separator.
            obj.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            obj.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            obj.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")

            obj.ParticipantTypeCd = value.ParticipantTypeCd
            obj.OriginalValues.Add("ParticipantTypeCd", value.ParticipantTypeCd)

            ' ClientBackend.ClientTCQManager.UpdateMostRecentInteraction() needs the RecordedDt in the local time 
            obj.RecordedDt = value.RecordedDt.ToLocalTime()
            ' The cInterview validation rule ValidatePostCloseRecInteractionDate() needs the RecordedDt inArgs to be the RecordedDt when the interview was last saved 
            obj.RecordedDtAsSaved = value.RecordedDt
            ' RecordedDtDate is the date part of the local value, the same day as the RecordedDt set
            ' above.
            obj.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
            ' The value in Original Values for RecordedDt must match the value for cInterview RecordedDt
            obj.OriginalValues.Add("RecordedDt", obj.RecordedDt)

            ' The fields after RecordedDt follow the same assign-and-record pattern.
            obj.HealthCareProviderIn = value.HealthCareProviderIn
            obj.OriginalValues.Add("HealthCareProviderIn", value.HealthCareProviderIn)

            obj.HealthCareProvider = value.HealthCareProvider
            obj.OriginalValues.Add("HealthCareProvider", value.HealthCareProvider)

            obj.NoHCPIn = value.NoHCPIn
            obj.OriginalValues.Add("NoHCPIn", value.NoHCPIn)

            obj.DrinksPerDayNowNr = value.DrinksPerDayNowNr
            obj.OriginalValues.Add("DrinksPerDayNowNr", value.DrinksPerDayNowNr)

            obj.BingeDrinkingIn = value.BingeDrinkingIn
            obj.OriginalValues.Add("BingeDrinkingIn", value.BingeDrinkingIn)

            obj.TobaccoUseIn = value.TobaccoUseIn
            obj.OriginalValues.Add("TobaccoUseIn", value.TobaccoUseIn)

            ' The translated array becomes the initial contents of a ClientList. Both the live and
            ' deleted lists are rebuilt, so the entity starts with what the service returned.
            Dim temp1 = service.Translate(Of [Interface].BusinessEntities.cPPBFInterviewRisk())(value.PPBFInterviewRiskList)
            obj.cPPBFInterviewRiskList = New ClientList(Of [Interface].BusinessEntities.cPPBFInterviewRisk)(temp1)

            Dim temp2 = service.Translate(Of [Interface].BusinessEntities.cPPBFInterviewRisk())(value.PPBFInterviewRiskDeletedList)
            obj.cPPBFInterviewRiskDeletedList = New ClientList(Of [Interface].BusinessEntities.cPPBFInterviewRisk)(temp2)

            ' The OriginalValues recorded above describe this entity as it was loaded. Editing
            ' fields afterwards does not change them.
            Return obj
        End Function


    End Class
End Namespace
