' Converts records between cFamilyClinic and the service FamilyClinic object. Besides the audit
' fields, each record carries only Cln_ID, BFam_ID, an effective date and an optional end date.
' BusinessToService stamps the insert and modify audit fields from isNew and isChanged, using
' GetStfpID for the staff id. ServiceToBusiness fills OriginalValues, converts dates to local time
' and keeps the stored dates in the AsSaved properties. BusinessToService then compares against
' those properties to tell edited dates from untouched ones.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.LoginController.Interface.Services
Namespace EntityTranslators
    Public Class FamilyClinicTranslator
        Inherits EntityMapperTranslator(Of cFamilyClinic, TALMEBEX.Services.ClinicServices.BusinessObjects.FamilyClinic)
        ''' <summary>
        ''' Preset staff id for audit stamps. Guid.Empty makes GetStfpID ask LoginService instead.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Map from staff id to name. GetUserName fetches it on first use when none was given.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)
        Sub New()
        End Sub

        ''' <summary>
        ''' Passing a staff id and a loaded map skips the LoginService lookups. Passing Guid.Empty
        ''' or Nothing does not.
        ''' </summary>
        Sub New(ByVal stfpId As Guid, users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

        ''' <summary>
        ''' Each call with no preset id creates a new LoginService, so stamping a new record looks
        ''' the id up twice.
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

        Private Function GetUserName(ByVal id As Guid) As String
            Dim usersName As String = String.Empty

            ' Keeps the fetched map on the instance. A Nothing result leaves the field empty, and
            ' the fetch is tried again on the next call.
            If _users Is Nothing Then
                Dim loginService As ILoginService = New LoginService
                _users = loginService.GetUserNames()
            End If

            If (Not _users Is Nothing) AndAlso (_users.ContainsKey(id)) Then
                usersName = _users(id)
            End If

            Return usersName
        End Function

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cFamilyClinic) As TALMEBEX.Services.ClinicServices.BusinessObjects.FamilyClinic
            Dim returnValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.FamilyClinic
            returnValue.isNew = value.isNew
            returnValue.isChanged = value.isChanged

            returnValue.ID = value.ID

            returnValue.Cln_ID = value.Cln_ID

            returnValue.BFam_ID = value.BFam_ID

            ' Insert stamps are set only for new records, using the current staff id and UTC time.
            ' Existing records keep what was loaded.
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

            ' A modify stamp is written for new or changed records. Otherwise the loaded one is
            ' sent unchanged.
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

            ' Unchanged dates go back as the stored value. If the saved value in local time still
            ' equals EffectiveDt, EffectiveDtAsSaved is sent; otherwise the edited value is sent.
            If value.EffectiveDtAsSaved.ToLocalTime.Equals(value.EffectiveDt) Then
                returnValue.EffectiveDt = value.EffectiveDtAsSaved
            Else
                returnValue.EffectiveDt = value.EffectiveDt
            End If

            ' If both dates are present and match, the saved value is sent. If only one side has a
            ' value, or both are present but differ, EndDt is sent, so a cleared end date goes out
            ' as Nothing. With neither present, Nothing is sent.
            If value.EndDt.HasValue AndAlso value.EndDtAsSaved.HasValue AndAlso value.EndDtAsSaved.Value.ToLocalTime.Equals(value.EndDt.Value) Then
                returnValue.EndDt = value.EndDtAsSaved
            ElseIf value.EndDt.HasValue OrElse value.EndDtAsSaved.HasValue Then
                returnValue.EndDt = value.EndDt
            Else
                returnValue.EndDt = value.EndDtAsSaved
            End If

            Return returnValue
        End Function
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.FamilyClinic) As cFamilyClinic
            Dim returnValue As New cFamilyClinic

            ' Starts with no entries, then adds one per field keyed by property name.
            returnValue.OriginalValues.Clear()

            returnValue.ID = value.ID
            returnValue.OriginalValues.Add("ID", value.ID)

            returnValue.Cln_ID = value.Cln_ID
            returnValue.OriginalValues.Add("Cln_ID", value.Cln_ID)

            returnValue.BFam_ID = value.BFam_ID
            returnValue.OriginalValues.Add("BFam_ID", value.BFam_ID)

            returnValue.InsertStfpID = value.InsertStfpID
            returnValue.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            returnValue.InsertDt = value.InsertDt
            returnValue.OriginalValues.Add("InsertDt", value.InsertDt)
            returnValue.LocalInsertDt = value.InsertDt.ToLocalTime

            returnValue.ModifyStfpID = value.ModifyStfpID
            returnValue.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)

            returnValue.ModifiedUserName = GetUserName(value.ModifyStfpID)

            returnValue.ModifyDt = value.ModifyDt
            returnValue.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' Taken from the stored value, whereas LocalModifiedDate uses local time, so the two
            ' can name different days around midnight.
            returnValue.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            returnValue.LocalModifiedDt = value.ModifyDt.ToLocalTime
            returnValue.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            returnValue.EffectiveDt = CType(value.EffectiveDt.ToLocalTime, DateTimeOffset)
            returnValue.EffectiveDtAsSaved = CType(value.EffectiveDt, DateTimeOffset)
            ' Day of the local EffectiveDt, not of the stored value.
            returnValue.EffectiveDtDate = CType(value.EffectiveDt.ToLocalTime.Date, Date)
            ' The original kept is the local value held in EffectiveDt, not EffectiveDtAsSaved.
            returnValue.OriginalValues.Add("EffectiveDt", returnValue.EffectiveDt)

            ' When the end date is absent, EndDt and EndDtAsSaved are both Nothing, which
            ' BusinessToService treats as having no end date.
            If value.EndDt.HasValue Then
                returnValue.EndDt = CType(value.EndDt.Value.ToLocalTime, DateTimeOffset)
                returnValue.EndDtAsSaved = CType(value.EndDt, DateTimeOffset)
                returnValue.EndDtDate = CType(value.EndDt.Value.ToLocalTime.Date, Date)
            Else
                returnValue.EndDt = value.EndDt
                returnValue.EndDtAsSaved = value.EndDt
                returnValue.EndDtDate = Nothing
            End If
            returnValue.OriginalValues.Add("EndDt", returnValue.EndDt)

            Return returnValue
        End Function
    End Class
End Namespace
