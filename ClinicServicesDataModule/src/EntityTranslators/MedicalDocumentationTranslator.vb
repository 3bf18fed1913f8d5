' Converts medical documentation records between the client-side cMedicalDocumentation and the
' service-side MedicalDocumentation. Incoming records get local-time copies of their dates, with
' the stored effective and renewal dates kept aside as the AsSaved values, and the modifier's name
' looked up through a lazily loaded user map. Outgoing records stamp the insert and modify audit
' fields from the resolved staff ID and UTC now. A date is sent back exactly as saved unless the
' user changed it, which relies on the pairing that ServiceToBusiness sets up.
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

Public Class MedicalDocumentationTranslator
    Inherits EntityMapperTranslator(Of cMedicalDocumentation, MedicalDocumentation)

    ''' <summary>
    ''' Staff ID stamped into audit fields; Guid.Empty means use the logged-in user's ID.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Staff ID to user name map used for ModifiedUserName, supplied or loaded on first lookup.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
        _stfpId = stfpId
        _users = users
    End Sub
#End Region

#Region "Properties"
    Public Overridable Property StfpID() As Guid
        Get
            Return _stfpId
        End Get
        Set(ByVal value As Guid)
            _stfpId = value
        End Set
    End Property

    'If the stfpID is not specified use the current user's stfpID
    Private Function GetStfpID() As Guid
        Dim retID As Guid = Guid.Empty
        ' Nothing equals Guid.Empty for a Guid, so an unset ID falls back to a new LoginService on
        ' each call.
        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            Dim svc As ILoginService = New LoginService
            retID = svc.GetStfpID()
        Else
            retID = _stfpId
        End If
        Return retID
    End Function

    Private Function GetUserName(ByVal id As Guid) As String
        Dim retString As String = String.Empty
        ' Fetched once and reused; if the service returns Nothing, the next call tries again.
        If _users Is Nothing Then
            Dim svc As ILoginService = New LoginService
            _users = svc.GetUserNames
        End If
        If Not _users Is Nothing AndAlso
           _users.ContainsKey(id) Then
            retString = _users.Item(id)
        End If
        Return retString

    End Function
#End Region

#Region "Translator"
    Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cMedicalDocumentation) As MedicalDocumentation
        Dim retProduct As New MedicalDocumentation
        retProduct.isNew = value.isNew
        retProduct.isChanged = value.isChanged
        retProduct.ID = value.ID
        retProduct.DocumentationIDNr = value.DocumentationIDNr
        retProduct.PRx_ID = value.PRx_ID
        retProduct.ReligiousNeedIn = value.ReligiousNeedIn
        retProduct.MedicalDocumentationIn = value.MedicalDocumentationIn
        retProduct.MedicalDiagCd = value.MedicalDiagCd
        retProduct.MedicalDetail = value.MedicalDetail
        retProduct.ApprovedByNm = value.ApprovedByNm
        retProduct.PrescribingAuthNm = value.PrescribingAuthNm
        ' Insert fields are stamped only for new records; existing ones keep the values loaded
        ' with them.
        If value.isNew Then
            retProduct.InsertStfpID = GetStfpID()
        Else
            retProduct.InsertStfpID = value.InsertStfpID
        End If
        If value.isNew Then
            retProduct.InsertDt = DateTime.UtcNow
        Else
            retProduct.InsertDt = value.InsertDt
        End If
        ' Modify fields are stamped for both new and changed records, so a new record names the
        ' same staff ID as inserter and modifier; untouched records keep their loaded values.
        If value.isChanged Or value.isNew Then
            retProduct.ModifyStfpID = GetStfpID()
        Else
            retProduct.ModifyStfpID = value.ModifyStfpID
        End If
        If value.isChanged Or value.isNew Then
            retProduct.ModifyDt = DateTime.UtcNow
        Else
            retProduct.ModifyDt = value.ModifyDt
        End If
        ' EffectiveDtAsSaved holds the stored value and EffectiveDt its local conversion, both set
        ' by ServiceToBusiness. If the saved value converted to local time still equals
        ' EffectiveDt, the user did not edit it and the saved value goes back unchanged; otherwise
        ' the edited value is sent. For example, a value saved as 14:00 +00:00 and shown as 09:00
        ' -05:00 goes back as 14:00 +00:00 when untouched.
        Dim check As DateTimeOffset = value.EffectiveDtAsSaved
        check = check.ToLocalTime
        If check.Equals(value.EffectiveDt) Then
            retProduct.EffectiveDt = value.EffectiveDtAsSaved
        Else
            retProduct.EffectiveDt = value.EffectiveDt
        End If
        ' Same rule for the optional renewal date. The saved value is sent when both values exist
        ' and match after local conversion, or when neither exists. If the user set, changed or
        ' cleared it, the current value is sent, so clearing it sends Nothing.
        If (value.SpclForRenewDt.HasValue AndAlso
            value.SpclForRenewDtAsSaved.HasValue AndAlso
            (value.SpclForRenewDtAsSaved.Value.ToLocalTime).Equals(value.SpclForRenewDt.Value)) OrElse
            (Not value.SpclForRenewDt.HasValue AndAlso Not value.SpclForRenewDtAsSaved.HasValue) Then
            retProduct.SpclForRenewDt = value.SpclForRenewDtAsSaved
        Else
            retProduct.SpclForRenewDt = value.SpclForRenewDt
        End If
        Return retProduct
    End Function

    Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As MedicalDocumentation) As cMedicalDocumentation
        Dim retProduct As New cMedicalDocumentation
        ' Cleared first so it holds only the values loaded here, keyed by property name.
        retProduct.OriginalValues.Clear()
        retProduct.ID = value.ID
        retProduct.OriginalValues.Add("ID", value.ID)
        retProduct.DocumentationIDNr = value.DocumentationIDNr
        retProduct.OriginalValues.Add("DocumentationIDNr", value.DocumentationIDNr)
        retProduct.PRx_ID = value.PRx_ID
        retProduct.OriginalValues.Add("PRx_ID", value.PRx_ID)
        retProduct.ReligiousNeedIn = value.ReligiousNeedIn
        retProduct.OriginalValues.Add("ReligiousNeedIn", value.ReligiousNeedIn)
        retProduct.MedicalDocumentationIn = value.MedicalDocumentationIn
        retProduct.OriginalValues.Add("MedicalDocumentationIn", value.MedicalDocumentationIn)
        retProduct.MedicalDiagCd = value.MedicalDiagCd
        retProduct.OriginalValues.Add("MedicalDiagCd", value.MedicalDiagCd)
        retProduct.MedicalDetail = value.MedicalDetail
        retProduct.OriginalValues.Add("MedicalDetail", value.MedicalDetail)
        retProduct.ApprovedByNm = value.ApprovedByNm
        retProduct.OriginalValues.Add("ApprovedByNm", value.ApprovedByNm)
        retProduct.PrescribingAuthNm = value.PrescribingAuthNm
        retProduct.OriginalValues.Add("PrescribingAuthNm", value.PrescribingAuthNm)
        retProduct.InsertStfpID = value.InsertStfpID
        retProduct.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
        retProduct.InsertDt = value.InsertDt
        retProduct.OriginalValues.Add("InsertDt", value.InsertDt)
        retProduct.LocalInsertDt = value.InsertDt.ToLocalTime
        retProduct.ModifyStfpID = value.ModifyStfpID
        retProduct.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
        ' Looks up the modifier's name in the user map, loading the map from the login service on
        ' first use; an unknown ID gives an empty name.
        retProduct.ModifiedUserName = GetUserName(value.ModifyStfpID)
        retProduct.ModifyDt = value.ModifyDt
        retProduct.OriginalValues.Add("ModifyDt", value.ModifyDt)
        ' ModifiedDate formats the stored value without local conversion, while LocalModifiedDate
        ' formats the local one, so near midnight the two dates can differ by a day.
        retProduct.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
        retProduct.LocalModifiedDt = value.ModifyDt.ToLocalTime
        retProduct.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
        ' EffectiveDt holds the local form for display, while EffectiveDtAsSaved keeps the stored
        ' value for BusinessToService to compare against.
        retProduct.EffectiveDt = value.EffectiveDt.ToLocalTime
        retProduct.EffectiveDtAsSaved = value.EffectiveDt
        ' The date part is taken after local conversion, so it matches the local date
        ' shown in EffectiveDt.
        retProduct.EffectiveDtDate = value.EffectiveDt.ToLocalTime.Date
        ' Unlike most fields, the original recorded here is the local value, so it matches what
        ' EffectiveDt holds.
        retProduct.OriginalValues.Add("EffectiveDt", retProduct.EffectiveDt)
        ' With no renewal date, all three renewal fields stay empty, and if it stays empty
        ' BusinessToService sees both values absent and sends Nothing back.
        If value.SpclForRenewDt.HasValue Then
            retProduct.SpclForRenewDt = value.SpclForRenewDt.Value.ToLocalTime
            retProduct.SpclForRenewDtAsSaved = value.SpclForRenewDt
            retProduct.SpclForRenewDtDate = value.SpclForRenewDt.Value.ToLocalTime.Date
        Else
            retProduct.SpclForRenewDt = value.SpclForRenewDt
            retProduct.SpclForRenewDtAsSaved = value.SpclForRenewDt
            retProduct.SpclForRenewDtDate = Nothing
        End If
        ' Recorded as the local value, like EffectiveDt, or Nothing when there is no renewal date.
        retProduct.OriginalValues.Add("SpclForRenewDt", retProduct.SpclForRenewDt)
        Return retProduct
    End Function
#End Region

End Class
End Namespace
