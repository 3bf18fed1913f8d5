Imports System.Guid
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.Translators
Imports TALMEBEX.Services.ClinicServices.Interface.Services
Imports TALMEBEX.Services.Base.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities


Namespace EntityTranslators

    ''' <summary>
    ''' Translates breastfeeding records between the client entity and the service object. Times
    ''' from the service are shown in local time, and saving stamps the insert and modify details.
    ''' </summary>
    Public Class BreastfeedingTranslator
        Inherits EntityMapperTranslator(Of cBreastfeeding, TALMEBEX.Services.ClinicServices.BusinessObjects.Breastfeeding)

        ''' <summary>
        ''' Set default contructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

            ' With the default constructor, the staff id and user names are left unset and are
            ' fetched from LoginService on first use.
            MyBase.New()

        End Sub

        ''' <summary>
        ''' Set constructor to pass current stfp id 
        ''' and the Users dictionary
        ''' </summary>
        ''' <param name="stfpId"></param>
        ''' <param name="users"></param>
        ''' <remarks></remarks>
        Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))

            ' A non-empty id and a non-null dictionary are used as given, so LoginService is not
            ' asked for them.
            Me._stfpId = stfpId
            Me._users = users

        End Sub

#Region "Translator properties and methods"

        Private _stfpId As Guid
        ''' <summary>
        ''' Set a property to store the current user id
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Property StfpID As Guid
            Get
                Return _stfpId
            End Get
            Set(value As Guid)
                _stfpId = value
            End Set
        End Property


        ''' <summary>
        ''' Returns the current StfpID.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetStfpID() As Guid

            Dim stfpId As Guid = Guid.Empty

            ' For a Guid, Nothing converts to Guid.Empty, so both tests catch an id never
            ' supplied. Each such call creates a new LoginService to read the id.
            If Me._stfpId.Equals(Nothing) OrElse Me._stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginService()
                stfpId = loginService.GetStfpID()
            Else
                stfpId = Me._stfpId
            End If

            Return stfpId

        End Function

        ''' <summary>
        ''' Users dictionary that transfers the user name from the
        ''' stfp id in the business object to the business entity
        ''' </summary>
        ''' <remarks></remarks>
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Return the current username
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetUserName(id As Guid) As String

            Dim userName As String = String.Empty

            ' If we haven't retrieved the dictionary of id/usernames, get it now.
            If Me._users Is Nothing Then
                Dim loginService As ILoginService = New LoginService()
                Me._users = loginService.GetUserNames()
            End If

            If Me._users IsNot Nothing AndAlso Me._users.ContainsKey(id) Then
                userName = _users.Item(id)
            End If

            Return userName

        End Function

#End Region


        ''' <summary>
        ''' Translate from a Breastfeeding Business Entity into a
        ''' Breastfeeding business object
        ''' </summary>
        ''' <param name="service"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cBreastfeeding) As TALMEBEX.Services.ClinicServices.BusinessObjects.Breastfeeding

            Dim translation As New TALMEBEX.Services.ClinicServices.BusinessObjects.Breastfeeding

            translation.isNew = value.isNew
            translation.isChanged = value.isChanged
            translation.ID = value.ID
            translation.Part_ID = value.Part_ID
            ' When the local form of the saved universal time still equals the shown value, the
            ' saved value is returned exactly, so an unedited time is not shifted. Otherwise the
            ' edited value is sent unchanged.
            If value.RecordedDtAsSaved.ToLocalTime().Equals(value.RecordedDt) Then
                translation.RecordedDt = value.RecordedDtAsSaved
            Else
                translation.RecordedDt = value.RecordedDt
            End If
            translation.FromBF = value.FromBF
            translation.BreastMilkOtherCd = value.BreastMilkOtherCd
            translation.BreastMilkOtherIn = value.BreastMilkOtherIn
            translation.FormulaAmountCd = value.FormulaAmountCd
            translation.OtherIntroducedWeekNr = value.OtherIntroducedWeekNr
            translation.OtherFoodIntroducedWeekNr = value.OtherFoodIntroducedWeekNr
            translation.OtherIntroducedRegWeekNr = value.OtherIntroducedRegWeekNr
            translation.FormulaIntroducedWeekNr = value.FormulaIntroducedWeekNr
            translation.FormulaIntroducedRegWeekNr = value.FormulaIntroducedRegWeekNr
            translation.BFTermRsnCd = value.BFTermRsnCd
            translation.BFActionCd = value.BFActionCd
            ' The insert stamp is set only on creation. Existing records keep the stamp read from
            ' the service.
            If value.isNew Then
                translation.InsertStfpID = GetStfpID() ' Will always be the same as 'ModifyStfpId'.
            Else
                translation.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                translation.InsertDt = Date.UtcNow  ' Will always be the same as 'ModifyDt'.
            Else
                translation.InsertDt = value.InsertDt
            End If
            ' New records get a modify stamp as well as an insert stamp. Records flagged neither
            ' new nor changed keep the stored modify stamp.
            If value.isChanged Or value.isNew Then
                translation.ModifyStfpID = GetStfpID()
            Else
                translation.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                translation.ModifyDt = Date.UtcNow
            Else
                translation.ModifyDt = value.ModifyDt
            End If
            translation.BFTermWeekNr = value.BFTermWeekNr

            Return translation

        End Function

        ''' <summary>
        ''' Translate from a Breastfeeding Busines Object into a
        ''' Breastfeeding business entity
        ''' </summary>
        ''' <param name="service"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.Breastfeeding) As cBreastfeeding

            Dim translation As New cBreastfeeding

            ' Clearing first means the original values contain only what this load supplied.
            translation.OriginalValues.Clear()

            translation.ID = value.ID
            translation.OriginalValues.Add("ID", value.ID)
            translation.Part_ID = value.Part_ID
            translation.OriginalValues.Add("Part_ID", value.Part_ID)
            translation.RecordedDt = value.RecordedDt.ToLocalTime()
            translation.RecordedDtAsSaved = value.RecordedDt
            ' The date part comes from the local value. For example, 02:00 universal seen at
            ' UTC-5 is 21:00 locally on the previous day, and this date is that previous day.
            translation.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
            ' The original is kept in local time, the same form as the shown value, so change
            ' tracking compares matching times. The raw value stays in RecordedDtAsSaved for the
            ' save path.
            translation.OriginalValues.Add("RecordedDt", translation.RecordedDt)
            translation.FromBF = value.FromBF
            translation.OriginalValues.Add("FromBF", value.FromBF)
            translation.BreastMilkOtherCd = value.BreastMilkOtherCd
            translation.OriginalValues.Add("BreastMilkOtherCd", value.BreastMilkOtherCd)
            translation.BreastMilkOtherIn = value.BreastMilkOtherIn
            translation.OriginalValues.Add("BreastMilkOtherIn", value.BreastMilkOtherIn)
            translation.FormulaAmountCd = value.FormulaAmountCd
            translation.OriginalValues.Add("FormulaAmountCd", value.FormulaAmountCd)
            translation.OtherIntroducedWeekNr = value.OtherIntroducedWeekNr
            translation.OriginalValues.Add("OtherIntroducedWeekNr", value.OtherIntroducedWeekNr)
            translation.OtherFoodIntroducedWeekNr = value.OtherFoodIntroducedWeekNr
            translation.OriginalValues.Add("OtherFoodIntroducedWeekNr", value.OtherFoodIntroducedWeekNr)
            translation.OtherIntroducedRegWeekNr = value.OtherIntroducedRegWeekNr
            translation.OriginalValues.Add("OtherIntroducedRegWeekNr", value.OtherIntroducedRegWeekNr)
            translation.FormulaIntroducedWeekNr = value.FormulaIntroducedWeekNr
            translation.OriginalValues.Add("FormulaIntroducedWeekNr", value.FormulaIntroducedWeekNr)
            translation.FormulaIntroducedRegWeekNr = value.FormulaIntroducedRegWeekNr
            translation.OriginalValues.Add("FormulaIntroducedRegWeekNr", value.FormulaIntroducedRegWeekNr)
            translation.BFTermRsnCd = value.BFTermRsnCd
            translation.OriginalValues.Add("BFTermRsnCd", value.BFTermRsnCd)
            translation.BFActionCd = value.BFActionCd
            translation.OriginalValues.Add("BFActionCd", value.BFActionCd)
            translation.InsertStfpID = value.InsertStfpID
            translation.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            translation.InsertDt = value.InsertDt
            translation.OriginalValues.Add("InsertDt", value.InsertDt)
            ' Convert back to local time, because "date-only" formats get messed up when converted to UTC, due to timezone differences.
            translation.LocalInsertDt = value.InsertDt.ToLocalTime()
            translation.ModifyStfpID = value.ModifyStfpID
            translation.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Added ModifiedUserName logic to translation
            translation.ModifiedUserName = GetUserName(value.ModifyStfpID)
            translation.ModifyDt = value.ModifyDt
            translation.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' Make sure the UTC conversion doesn't go past midnight so that the date stays correct.
            translation.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            ' LocalModifiedDate can differ by a day from ModifiedDate when the local offset
            ' crosses midnight. The "/" in the format uses the current culture's date separator.
            translation.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            translation.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")
            translation.BFTermWeekNr = value.BFTermWeekNr
            translation.OriginalValues.Add("BFTermWeekNr", value.BFTermWeekNr)

            Return translation

        End Function

    End Class

End Namespace
