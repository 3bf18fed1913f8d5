' Converts a pregnancy interview record between the client entity cInterviewPregnant and the
' service object InterviewPregnant, in both directions. BusinessToService copies each field
' across, fills the insert and modify audit fields according to isNew and isChanged, and for the
' two date fields picks either the value as saved or the edited value. ServiceToBusiness builds a
' fresh entity, records each loaded field in OriginalValues, converts stored times to local time
' and fills display-only fields such as the modifying user's name. Both methods pass the child
' risk lists, including the deleted list, to the supplied translator service. The ID and the
' user-name lookup come from the constructor or, when absent, from a LoginService created at the
' time of the call.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects


Namespace EntityTranslators


    Public Class InterviewPregnantTranslator
        Inherits TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cInterviewPregnant, TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewPregnant)

        ''' <summary>
        ''' ID written into InsertStfpID and ModifyStfpID; while it holds the empty Guid, GetStfpID
        ''' asks LoginService on every call instead.
        ''' </summary>
        Private _stfpId As System.Guid
        ''' <summary>
        ''' ID-to-name lookup used for ModifiedUserName; when Nothing, it is loaded from
        ''' LoginService on the first lookup and then reused by this instance.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Leaves the ID empty and the lookup Nothing, so both are fetched from LoginService when
        ''' first needed.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Supplies the ID and name lookup up front, so translation needs no LoginService calls
        ''' unless an empty ID or a Nothing dictionary is passed.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        Public Overridable Property StfpID() As System.Guid
            Get
                Return Me._stfpId
            End Get
            Set(ByVal value As System.Guid)
                Me._stfpId = value
            End Set
        End Property

        ''' <summary>
        ''' The two tests check the same empty value. The result is not stored back in _stfpId, so
        ''' with an empty field each call creates a new LoginService; a new record calls this twice,
        ''' once for the insert ID and once for the modify ID.
        ''' </summary>
        Private Function GetStfpID() As System.Guid
            Dim tStfpId As Guid = System.Guid.Empty
            If (Me._stfpId.Equals(New Guid()) OrElse Me._stfpId.Equals(System.Guid.Empty)) Then
                Dim loginservice As ILoginService = New LoginController.Services.LoginService()
                tStfpId = loginservice.GetStfpID()
            Else
                tStfpId = _stfpId
            End If

            Return tStfpId
        End Function

        ''' <summary>
        ''' Returns an empty string when the ID has no entry. If the load returns Nothing, _users
        ''' stays Nothing and the next call tries LoginService again.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim value As String = String.Empty
            If _users Is Nothing Then
                Dim loginservice As ILoginService = New LoginController.Services.LoginService()
                _users = loginservice.GetUserNames()
            End If

            If Not _users Is Nothing AndAlso _users.ContainsKey(id) Then
                value = _users(id)
            End If

            Return value
        End Function

        ''' <summary>
        ''' Builds a new service object from the entity. The audit fields and the two date fields
        ''' are chosen by rule rather than copied, and both child lists go through the supplied
        ''' translator service.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As [Interface].BusinessEntities.cInterviewPregnant) As TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewPregnant

            '  map the values
            Dim serviceValue As InterviewPregnant = New InterviewPregnant()

            serviceValue.isNew = value.isNew
            serviceValue.isChanged = value.isChanged
            serviceValue.ID = value.ID
            serviceValue.Part_ID = value.Part_ID
            serviceValue.HealthMedicalTextbox1 = value.HealthMedicalTextbox1
            serviceValue.FirstPregnancyIn = value.FirstPregnancyIn
            serviceValue.PreviousPregnancyNr = value.PreviousPregnancyNr
            serviceValue.PreviousLiveBirthNr = value.PreviousLiveBirthNr
            serviceValue.Pregnancy20WeekNr = value.Pregnancy20WeekNr
            serviceValue.PregnancyFeelingCd = value.PregnancyFeelingCd
            serviceValue.FeelingNoAnswerCd = value.FeelingNoAnswerCd
            serviceValue.PrenatalCareBeganIn = value.PrenatalCareBeganIn
            serviceValue.CareAfter13WeekIn = value.CareAfter13WeekIn
            serviceValue.MedicalConditionIn = value.MedicalConditionIn
            serviceValue.HealthMedicalTextbox2 = value.HealthMedicalTextbox2
            serviceValue.NutritionPracticesTextbox1 = value.NutritionPracticesTextbox1
            serviceValue.VitaminBeforeCd = value.VitaminBeforeCd
            serviceValue.VitaminNowCd = value.VitaminNowCd
            serviceValue.HerbNowCd = value.HerbNowCd
            serviceValue.NutritionPracticesTextbox2 = value.NutritionPracticesTextbox2
            serviceValue.CigarettesPerDayBeforeNr = value.CigarettesPerDayBeforeNr
            serviceValue.CigarettesPerDayNowNr = value.CigarettesPerDayNowNr
            serviceValue.HouseholdSmokeIn = value.HouseholdSmokeIn
            serviceValue.DrinksPerWeekBeforeNr = value.DrinksPerWeekBeforeNr
            serviceValue.DrinkingNowIn = value.DrinkingNowIn
            serviceValue.DrinksPerWeekNowNr = value.DrinksPerWeekNowNr
            serviceValue.LifeStyleTextbox1 = value.LifeStyleTextbox1
            serviceValue.BFPreparationTextbox1 = value.BFPreparationTextbox1
            serviceValue.BFInterestIn = value.BFInterestIn
            serviceValue.BFPreviousIn = value.BFPreviousIn
            serviceValue.BFMonthNr = value.BFMonthNr
            serviceValue.BFTermReasonCd = value.BFTermReasonCd
            serviceValue.BFPreparationTextbox2 = value.BFPreparationTextbox2
            serviceValue.BFPCInterestIn = value.BFPCInterestIn
            serviceValue.SocialEnvironmentTextbox1 = value.SocialEnvironmentTextbox1

            ' A new record is stamped with the current ID and the UTC time of this call, while an
            ' existing record keeps its stored creator and creation time so saving never
            ' overwrites them.
            If value.isNew Then
                serviceValue.InsertStfpID = GetStfpID()
            Else
                serviceValue.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                serviceValue.InsertDt = DateTime.UtcNow
            Else
                serviceValue.InsertDt = value.InsertDt
            End If

            ' The modify fields are restamped when the record is new or changed. An unchanged
            ' record sends back the values it was loaded with.
            If (value.isChanged Or value.isNew) Then
                serviceValue.ModifyStfpID = GetStfpID()
            Else
                serviceValue.ModifyStfpID = value.ModifyStfpID
            End If
            If (value.isChanged Or value.isNew) Then
                serviceValue.ModifyDt = DateTime.UtcNow
            Else
                serviceValue.ModifyDt = value.ModifyDt
            End If
            ' If the edited value still equals the saved value converted to local time, the saved
            ' value is sent back untouched. The same path runs when both are empty. Example: a
            ' value saved at 02:00 +00:00 is shown as 21:00 -05:00; if the user leaves it alone,
            ' the 02:00 +00:00 original is returned. If only one of the pair has a value, the
            ' edited value is sent, which is Nothing when the user cleared the field.
            If ((value.LastPregnancyEndDt.HasValue AndAlso value.LastPregnancyEndDtAsSaved.HasValue AndAlso value.LastPregnancyEndDtAsSaved.Value.ToLocalTime().Equals(value.LastPregnancyEndDt.Value)) OrElse
                     (Not value.LastPregnancyEndDt.HasValue AndAlso Not value.LastPregnancyEndDtAsSaved.HasValue)) Then
                serviceValue.LastPregnancyEndDt = value.LastPregnancyEndDtAsSaved
            Else
                serviceValue.LastPregnancyEndDt = value.LastPregnancyEndDt
            End If
            serviceValue.ExclusiveBFIn = value.ExclusiveBFIn
            ' Same rule as LastPregnancyEndDt, with no empty case, because both values are read
            ' directly without a HasValue check.
            If (value.RecordedDtAsSaved.ToLocalTime().Equals(value.RecordedDt)) Then
                serviceValue.RecordedDt = value.RecordedDtAsSaved
            Else
                serviceValue.RecordedDt = value.RecordedDt
            End If
            serviceValue.HealthCareProviderIn = value.HealthCareProviderIn
            serviceValue.HealthCareProvider = value.HealthCareProvider
            serviceValue.NoHCPIn = value.NoHCPIn
            serviceValue.BFPreparationTextbox3 = value.BFPreparationTextbox3
            serviceValue.TobaccoUseIn = value.TobaccoUseIn

            ' map the child lists
            serviceValue.PregnantInterviewRiskList = service.Translate(Of PregnantInterviewRisk())(value.cPregnantInterviewRiskList.ToArray())
            ' Both lists are read with ToArray, so neither may be Nothing. The deleted list is
            ' sent as well, so the service receives removed risk rows alongside the current ones.
            serviceValue.PregnantInterviewRiskDeletedList = service.Translate(Of PregnantInterviewRisk())(value.cPregnantInterviewRiskDeletedList.ToArray())

            Return serviceValue

        End Function


        ''' <summary>
        ''' Builds a client entity from a service object. Each field is set and then added to
        ''' OriginalValues under its property name, which gives a snapshot of the values as loaded.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.InterviewPregnant) As [Interface].BusinessEntities.cInterviewPregnant

            ' create the business object
            Dim businessObject As cInterviewPregnant = New cInterviewPregnant()
            ' Clears the snapshot first, so it holds only the values added by this load.
            businessObject.OriginalValues.Clear()

            ' map the values
            businessObject.ID = value.ID
            ' Most keys store the service value as received. The two date keys further down store
            ' the local-time value held by the property instead.
            businessObject.OriginalValues.Add("ID", value.ID)
            businessObject.Part_ID = value.Part_ID
            businessObject.OriginalValues.Add("Part_ID", value.Part_ID)
            businessObject.HealthMedicalTextbox1 = value.HealthMedicalTextbox1
            businessObject.OriginalValues.Add("HealthMedicalTextbox1", value.HealthMedicalTextbox1)
            businessObject.FirstPregnancyIn = value.FirstPregnancyIn
            businessObject.OriginalValues.Add("FirstPregnancyIn", value.FirstPregnancyIn)
            businessObject.PreviousPregnancyNr = value.PreviousPregnancyNr
            businessObject.OriginalValues.Add("PreviousPregnancyNr", value.PreviousPregnancyNr)
            businessObject.PreviousLiveBirthNr = value.PreviousLiveBirthNr
            businessObject.OriginalValues.Add("PreviousLiveBirthNr", value.PreviousLiveBirthNr)
            businessObject.Pregnancy20WeekNr = value.Pregnancy20WeekNr
            businessObject.OriginalValues.Add("Pregnancy20WeekNr", value.Pregnancy20WeekNr)
            businessObject.PregnancyFeelingCd = value.PregnancyFeelingCd
            businessObject.OriginalValues.Add("PregnancyFeelingCd", value.PregnancyFeelingCd)
            businessObject.FeelingNoAnswerCd = value.FeelingNoAnswerCd
            businessObject.OriginalValues.Add("FeelingNoAnswerCd", value.FeelingNoAnswerCd)
            businessObject.PrenatalCareBeganIn = value.PrenatalCareBeganIn
            businessObject.OriginalValues.Add("PrenatalCareBeganIn", value.PrenatalCareBeganIn)
            businessObject.CareAfter13WeekIn = value.CareAfter13WeekIn
            businessObject.OriginalValues.Add("CareAfter13WeekIn", value.CareAfter13WeekIn)
            businessObject.MedicalConditionIn = value.MedicalConditionIn
            businessObject.OriginalValues.Add("MedicalConditionIn", value.MedicalConditionIn)
            businessObject.HealthMedicalTextbox2 = value.HealthMedicalTextbox2
            businessObject.OriginalValues.Add("HealthMedicalTextbox2", value.HealthMedicalTextbox2)
            businessObject.NutritionPracticesTextbox1 = value.NutritionPracticesTextbox1
            businessObject.OriginalValues.Add("NutritionPracticesTextbox1", value.NutritionPracticesTextbox1)
            businessObject.VitaminBeforeCd = value.VitaminBeforeCd
            businessObject.OriginalValues.Add("VitaminBeforeCd", value.VitaminBeforeCd)
            businessObject.VitaminNowCd = value.VitaminNowCd
            businessObject.OriginalValues.Add("VitaminNowCd", value.VitaminNowCd)
            businessObject.HerbNowCd = value.HerbNowCd
            businessObject.OriginalValues.Add("HerbNowCd", value.HerbNowCd)
            businessObject.NutritionPracticesTextbox2 = value.NutritionPracticesTextbox2
            businessObject.OriginalValues.Add("NutritionPracticesTextbox2", value.NutritionPracticesTextbox2)
            businessObject.CigarettesPerDayBeforeNr = value.CigarettesPerDayBeforeNr
            businessObject.OriginalValues.Add("CigarettesPerDayBeforeNr", value.CigarettesPerDayBeforeNr)
            businessObject.CigarettesPerDayNowNr = value.CigarettesPerDayNowNr
            businessObject.OriginalValues.Add("CigarettesPerDayNowNr", value.CigarettesPerDayNowNr)
            businessObject.HouseholdSmokeIn = value.HouseholdSmokeIn
            businessObject.OriginalValues.Add("HouseholdSmokeIn", value.HouseholdSmokeIn)
            businessObject.DrinksPerWeekBeforeNr = value.DrinksPerWeekBeforeNr
            businessObject.OriginalValues.Add("DrinksPerWeekBeforeNr", value.DrinksPerWeekBeforeNr)
            businessObject.DrinkingNowIn = value.DrinkingNowIn
            businessObject.OriginalValues.Add("DrinkingNowIn", value.DrinkingNowIn)
            businessObject.DrinksPerWeekNowNr = value.DrinksPerWeekNowNr
            businessObject.OriginalValues.Add("DrinksPerWeekNowNr", value.DrinksPerWeekNowNr)
            businessObject.LifeStyleTextbox1 = value.LifeStyleTextbox1
            businessObject.OriginalValues.Add("LifeStyleTextbox1", value.LifeStyleTextbox1)
            businessObject.BFPreparationTextbox1 = value.BFPreparationTextbox1
            businessObject.OriginalValues.Add("BFPreparationTextbox1", value.BFPreparationTextbox1)
            businessObject.BFInterestIn = value.BFInterestIn
            businessObject.OriginalValues.Add("BFInterestIn", value.BFInterestIn)
            businessObject.BFPreviousIn = value.BFPreviousIn
            businessObject.OriginalValues.Add("BFPreviousIn", value.BFPreviousIn)
            businessObject.BFMonthNr = value.BFMonthNr
            businessObject.OriginalValues.Add("BFMonthNr", value.BFMonthNr)
            businessObject.BFTermReasonCd = value.BFTermReasonCd
            businessObject.OriginalValues.Add("BFTermReasonCd", value.BFTermReasonCd)
            businessObject.BFPreparationTextbox2 = value.BFPreparationTextbox2
            businessObject.OriginalValues.Add("BFPreparationTextbox2", value.BFPreparationTextbox2)
            businessObject.BFPCInterestIn = value.BFPCInterestIn
            businessObject.OriginalValues.Add("BFPCInterestIn", value.BFPCInterestIn)
            businessObject.SocialEnvironmentTextbox1 = value.SocialEnvironmentTextbox1
            businessObject.OriginalValues.Add("SocialEnvironmentTextbox1", value.SocialEnvironmentTextbox1)

            ' The insert fields are stored raw; LocalInsertDt is a display copy and is not added
            ' to OriginalValues.
            businessObject.InsertStfpID = value.InsertStfpID
            businessObject.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            businessObject.InsertDt = value.InsertDt
            businessObject.OriginalValues.Add("InsertDt", value.InsertDt)
            businessObject.LocalInsertDt = value.InsertDt.ToLocalTime()
            businessObject.ModifyStfpID = value.ModifyStfpID
            businessObject.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Display name of the modifying user, or an empty string if the ID is unknown. This
            ' may trigger the one-time load of the name lookup.
            businessObject.ModifiedUserName = GetUserName(value.ModifyStfpID)
            businessObject.ModifyDt = value.ModifyDt
            businessObject.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate formats the stored offset's clock, while LocalModifiedDate formats
            ' local time, so the two can differ by a day. Example: 02:00 +00:00 viewed at -05:00
            ' is 21:00 on the previous day. The "/" in the format is replaced by the current
            ' culture's date separator.
            businessObject.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            businessObject.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            businessObject.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")
            ' When there is no value, all three fields stay empty, so BusinessToService later sees
            ' both halves of the pair empty and keeps the saved value.
            If (value.LastPregnancyEndDt.HasValue) Then
                ' The business value is converted to local time, and AsSaved keeps the service
                ' value for the comparison in BusinessToService. The Date part comes from the
                ' local value, not the saved one, so it matches the local date.
                businessObject.LastPregnancyEndDt = New Nullable(Of DateTimeOffset)(value.LastPregnancyEndDt.Value.ToLocalTime())
                businessObject.LastPregnancyEndDtAsSaved = value.LastPregnancyEndDt
                businessObject.LastPregnancyEndDtDate = value.LastPregnancyEndDt.Value.ToLocalTime.Date
            Else
                businessObject.LastPregnancyEndDt = value.LastPregnancyEndDt
                businessObject.LastPregnancyEndDtAsSaved = value.LastPregnancyEndDt
                businessObject.LastPregnancyEndDtDate = Nothing
            End If
            ' Records the local value held by the property, matching what the user sees and edits.
            businessObject.OriginalValues.Add("LastPregnancyEndDt", businessObject.LastPregnancyEndDt)
            businessObject.ExclusiveBFIn = value.ExclusiveBFIn
            businessObject.OriginalValues.Add("ExclusiveBFIn", value.ExclusiveBFIn)
            ' Always has a value. The same local value, saved original and local Date pattern is
            ' used as for LastPregnancyEndDt, without the empty branch.
            businessObject.RecordedDt = value.RecordedDt.ToLocalTime()
            businessObject.RecordedDtAsSaved = value.RecordedDt
            businessObject.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
            ' Like LastPregnancyEndDt, the snapshot stores the local value.
            businessObject.OriginalValues.Add("RecordedDt", businessObject.RecordedDt)
            businessObject.HealthCareProviderIn = value.HealthCareProviderIn
            businessObject.OriginalValues.Add("HealthCareProviderIn", value.HealthCareProviderIn)
            businessObject.HealthCareProvider = value.HealthCareProvider
            businessObject.OriginalValues.Add("HealthCareProvider", value.HealthCareProvider)
            businessObject.NoHCPIn = value.NoHCPIn
            businessObject.OriginalValues.Add("NoHCPIn", value.NoHCPIn)
            businessObject.BFPreparationTextbox3 = value.BFPreparationTextbox3
            businessObject.OriginalValues.Add("BFPreparationTextbox3", value.BFPreparationTextbox3)
            businessObject.TobaccoUseIn = value.TobaccoUseIn
            businessObject.OriginalValues.Add("TobaccoUseIn", value.TobaccoUseIn)
            ' map the child lists
            Dim cPregnantInterviewRiskList As cPregnantInterviewRisk() = service.Translate(Of cPregnantInterviewRisk())(value.PregnantInterviewRiskList)
            businessObject.cPregnantInterviewRiskList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cPregnantInterviewRisk)(cPregnantInterviewRiskList)
            Dim cPregnantInterviewRiskDeletedList As cPregnantInterviewRisk() = service.Translate(Of cPregnantInterviewRisk())(value.PregnantInterviewRiskDeletedList)
            businessObject.cPregnantInterviewRiskDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cPregnantInterviewRisk)(cPregnantInterviewRiskDeletedList)
            Return businessObject
        End Function

    End Class

End Namespace
