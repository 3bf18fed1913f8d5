' Converts family care plan records between cFamilyCarePlan and the service FamilyCarePlan object.
' BusinessToService copies the note, goal and plan fields. It also sets the insert and modify
' audit stamps from isNew and isChanged, getting the staff id through GetStfpID. ServiceToBusiness
' copies the fields back and fills OriginalValues with each loaded value. It also turns RecordedDt
' into local time while keeping the stored value in RecordedDtAsSaved. That saved copy is what
' BusinessToService checks to tell whether the recorded date was edited.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.LoginController.Interface.Services
Namespace EntityTranslators
    Public Class FamilyCarePlanTranslator
        Inherits EntityMapperTranslator(Of cFamilyCarePlan, TALMEBEX.Services.ClinicServices.BusinessObjects.FamilyCarePlan)
        ''' <summary>
        ''' Preset staff id for audit stamps. Guid.Empty means GetStfpID falls back to LoginService.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Map from staff id to name, used by GetUserName. Nothing means it is fetched on the first
        ''' lookup.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)
        Sub New()
        End Sub

        ''' <summary>
        ''' Supplying a staff id and a loaded name map avoids LoginService calls. Guid.Empty or
        ''' Nothing still triggers them.
        ''' </summary>
        Sub New(ByVal stfpId As Guid, users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' Changing this changes which staff id is stamped on later saves. Setting Guid.Empty
        ''' restores the lookup.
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
        ''' The result is not cached. Each call without a preset id creates a LoginService and asks
        ''' again, so a new record makes two calls.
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

        ''' <summary>
        ''' Returns an empty string for any id missing from the map, including when the map could
        ''' not be loaded.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim usersName As String = String.Empty

            ' The loaded map is kept on the instance, so later records reuse it. A Nothing result
            ' is retried on the next call.
            If _users Is Nothing Then
                Dim loginService As ILoginService = New LoginService
                _users = loginService.GetUserNames()
            End If

            If (Not _users Is Nothing) AndAlso (_users.ContainsKey(id)) Then
                usersName = _users(id)
            End If

            Return usersName
        End Function

        ''' <summary>
        ''' Maps the client entity to the service object for saving. Only the audit fields and
        ''' RecordedDt are chosen by rule; the rest are copied.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cFamilyCarePlan) As TALMEBEX.Services.ClinicServices.BusinessObjects.FamilyCarePlan
            Dim returnValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.FamilyCarePlan
            returnValue.isNew = value.isNew
            returnValue.isChanged = value.isChanged

            returnValue.ID = value.ID

            returnValue.BFam_ID = value.BFam_ID

            returnValue.Subjective = value.Subjective

            returnValue.Objective = value.Objective

            returnValue.Assessment = value.Assessment

            returnValue.Topics = value.Topics

            returnValue.Pamphlets = value.Pamphlets

            returnValue.Goal1 = value.Goal1

            returnValue.Goal2 = value.Goal2

            returnValue.Goal3 = value.Goal3

            returnValue.PlanTx = value.PlanTx

            ' Insert stamps are set only for new records. Existing records send back the insert
            ' values they were loaded with.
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

            ' New and changed records both receive the current staff id and UTC time as the modify
            ' stamp. When both flags are false, the loaded stamp is kept.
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

            returnValue.Referrals = value.Referrals

            ' If the saved value converted to local time still equals RecordedDt, the user left it
            ' alone and the stored value is returned untouched. Any edit makes the new RecordedDt
            ' go out instead.
            If value.RecordedDtAsSaved.ToLocalTime.Equals(value.RecordedDt) Then
                returnValue.RecordedDt = value.RecordedDtAsSaved
            Else
                returnValue.RecordedDt = value.RecordedDt
            End If

            returnValue.CEUserSupplied = value.CEUserSupplied

            Return returnValue
        End Function
        ''' <summary>
        ''' Maps a loaded service object to the client entity. It keeps the original values for
        ''' comparison and adds local-time and display fields.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.FamilyCarePlan) As cFamilyCarePlan
            Dim returnValue As New cFamilyCarePlan

            ' Clears any existing entries before adding one per field, keyed by property name.
            returnValue.OriginalValues.Clear()

            returnValue.ID = value.ID
            returnValue.OriginalValues.Add("ID", value.ID)

            returnValue.BFam_ID = value.BFam_ID
            returnValue.OriginalValues.Add("BFam_ID", value.BFam_ID)

            returnValue.Subjective = value.Subjective
            returnValue.OriginalValues.Add("Subjective", value.Subjective)

            returnValue.Objective = value.Objective
            returnValue.OriginalValues.Add("Objective", value.Objective)

            returnValue.Assessment = value.Assessment
            returnValue.OriginalValues.Add("Assessment", value.Assessment)

            returnValue.Topics = value.Topics
            returnValue.OriginalValues.Add("Topics", value.Topics)

            returnValue.Pamphlets = value.Pamphlets
            returnValue.OriginalValues.Add("Pamphlets", value.Pamphlets)

            returnValue.Goal1 = value.Goal1
            returnValue.OriginalValues.Add("Goal1", value.Goal1)

            returnValue.Goal2 = value.Goal2
            returnValue.OriginalValues.Add("Goal2", value.Goal2)

            returnValue.Goal3 = value.Goal3
            returnValue.OriginalValues.Add("Goal3", value.Goal3)

            returnValue.PlanTx = value.PlanTx
            returnValue.OriginalValues.Add("PlanTx", value.PlanTx)

            returnValue.InsertStfpID = value.InsertStfpID
            returnValue.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            returnValue.InsertDt = value.InsertDt
            returnValue.OriginalValues.Add("InsertDt", value.InsertDt)
            ' Local insert time for display. Only the stored InsertDt goes into OriginalValues.
            returnValue.LocalInsertDt = value.InsertDt.ToLocalTime

            returnValue.ModifyStfpID = value.ModifyStfpID
            returnValue.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)

            ' Empty string when the modifier's id has no entry in the name map.
            returnValue.ModifiedUserName = GetUserName(value.ModifyStfpID)

            returnValue.ModifyDt = value.ModifyDt
            returnValue.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' Formatted from the stored value, so near midnight it can show a different day than
            ' LocalModifiedDate. The "/" follows the current culture's date separator.
            returnValue.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            returnValue.LocalModifiedDt = value.ModifyDt.ToLocalTime
            returnValue.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            returnValue.Referrals = value.Referrals
            returnValue.OriginalValues.Add("Referrals", value.Referrals)

            returnValue.RecordedDt = CType(value.RecordedDt.ToLocalTime, DateTimeOffset)
            returnValue.RecordedDtAsSaved = CType(value.RecordedDt, DateTimeOffset)
            ' Uses the day of the local value, matching the local RecordedDt.
            returnValue.RecordedDtDate = CType(value.RecordedDt.ToLocalTime.Date, Date)
            ' Holds the local RecordedDt, matching what the property now holds rather than
            ' RecordedDtAsSaved.
            returnValue.OriginalValues.Add("RecordedDt", returnValue.RecordedDt)

            returnValue.CEUserSupplied = value.CEUserSupplied
            returnValue.OriginalValues.Add("CEUserSupplied", value.CEUserSupplied)

            Return returnValue
        End Function
    End Class
End Namespace
