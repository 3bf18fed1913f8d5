' Maps a participant's scanned document between cParticipantScannedDocument and the service's
' ParticipantScannedDocument. BusinessToService copies the content fields and stamps who inserted
' or modified the record and when, based on the isNew and isChanged flags. ServiceToBusiness
' copies every field, snapshots it into OriginalValues, adds local-time and formatted date
' variants, and resolves the modifier's name through the user map. ScannedDtTmAsSaved carries the
' value as loaded, so an unedited scan time can be sent back with its original offset.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators
	Public Class ParticipantScannedDocumentTranslator
		Inherits EntityMapperTranslator(Of cParticipantScannedDocument, TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantScannedDocument)

		''' <summary>
		''' With no staff id or user map supplied, both are taken from a LoginService when first
		''' needed.
		''' </summary>
		Sub New()
			MyBase.New()
		End Sub

		Private _stfpId As Guid
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' An empty stfpId here still falls back to the login service when a stamp is needed.
        ''' </summary>
        Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' Changing this alters the staff id stamped on records translated afterwards. Guid.Empty
        ''' brings back the login-service fallback.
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
        ''' Treats an empty _stfpId as not set and asks the login service instead. A set _stfpId is
        ''' returned unchanged.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim currentStfpID As Guid = Guid.Empty
            If _stfpId.Equals(New Guid()) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginController.Services.LoginService()
                currentStfpID = loginService.GetStfpID()
            Else
                currentStfpID = _stfpId
            End If
            Return currentStfpID
        End Function

        ''' <summary>
        ''' Returns an empty string for any id the map lacks. The map is loaded lazily only when
        ''' _users is Nothing.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim name As String = String.Empty
            If _users Is Nothing Then
                ' shouldnt happen but just in case
                Dim loginService As ILoginService = New LoginController.Services.LoginService()
                ' Stored in _users, so the service is called once per translator unless it returns
                ' Nothing.
                _users = loginService.GetUserNames()
            End If

            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                name = _users(id)
            End If
            Return name
        End Function

        Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cParticipantScannedDocument) As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantScannedDocument
            Dim ret As New TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantScannedDocument()
            ' copy isNew to apply it to services isNew
            ret.isNew = value.isNew
            ret.isChanged = value.isChanged

            ret.ID = value.ID
            ret.Description = value.Description
            ' The image is assigned as it is; any change to the document goes out with it.
            ret.DocumentImage = value.DocumentImage
            ' The insert stamp is written only for new documents. Existing ones keep the loaded
            ' InsertStfpID and InsertDt.
            If value.isNew Then
                ret.InsertStfpID = GetStfpID()
            Else
                ret.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                ret.InsertDt = DateTime.UtcNow
            Else
                ret.InsertDt = value.InsertDt
            End If
            ' A document that is either new or changed gets a fresh modifier and UTC time.
            ' Otherwise the loaded values pass through.
            If (value.isChanged Or value.isNew) Then
                ret.ModifyStfpID = GetStfpID()
            Else
                ret.ModifyStfpID = value.ModifyStfpID
            End If
            If (value.isChanged Or value.isNew) Then
                ret.ModifyDt = DateTime.UtcNow
            Else
                ret.ModifyDt = value.ModifyDt
            End If
            ' IMPORTANT: wcf serialization does not preserve original datetimeoffset, so check if the local computer datetimeoffset is the same. if so, use 
            '  original datetimeoffset else use new datetimeoffset which has the same date and time but different offset
            If value.ScannedDtTmAsSaved.ToLocalTime().Equals(value.ScannedDtTm) Then
                ' For an untouched scan time, ScannedDtTmAsSaved converted to local time equals
                ' ScannedDtTm, so the saved value and its offset are sent back. An edited time
                ' fails the check and goes out in local time.
                ret.ScannedDtTm = value.ScannedDtTmAsSaved
            Else
                ret.ScannedDtTm = value.ScannedDtTm
            End If
            ret.BFam_ID = value.BFam_ID
            ret.Part_Id = value.Part_Id
            ret.FileExtension = value.FileExtension
            ret.Vend_ID = value.Vend_ID

            Return ret
        End Function

        Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantScannedDocument) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantScannedDocument
            Dim ret As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cParticipantScannedDocument()
            ' Cleared so that OriginalValues reflects only this load.
            ret.OriginalValues.Clear()
            ret.ID = value.ID
            ret.OriginalValues.Add("ID", value.ID)
            ret.Description = value.Description
            ret.OriginalValues.Add("Description", value.Description)
            ret.DocumentImage = value.DocumentImage
            ' The image itself is kept in the snapshot, alongside the other fields.
            ret.OriginalValues.Add("DocumentImage", value.DocumentImage)
            ret.InsertStfpID = value.InsertStfpID
            ret.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            ret.InsertDt = value.InsertDt
            ret.OriginalValues.Add("InsertDt", value.InsertDt)
            ret.LocalInsertDt = value.InsertDt.ToLocalTime()
            ret.ModifyStfpID = value.ModifyStfpID
            ret.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Resolved through GetUserName, so a missing id shows as an empty name.
            ret.ModifiedUserName = GetUserName(value.ModifyStfpID)
            ret.ModifyDt = value.ModifyDt
            ret.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' Formatted from ModifyDt in its own offset, while LocalModifiedDate uses local time,
            ' so the two can name different days.
            ret.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            ret.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            ret.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")
            ' ScannedDtTm is local for editing, ScannedDtTmAsSaved keeps the value as returned for
            ' BusinessToService, and ScannedDtTmDate is the date in local time.
            ret.ScannedDtTm = value.ScannedDtTm.ToLocalTime()
            ret.ScannedDtTmAsSaved = value.ScannedDtTm
            ret.ScannedDtTmDate = value.ScannedDtTm.ToLocalTime.Date
            ' The snapshot keeps the local ScannedDtTm, the form the user sees and edits.
            ret.OriginalValues.Add("ScannedDtTm", ret.ScannedDtTm)
            ' The remaining ids and FileExtension are copied and snapshotted without conversion.
            ret.BFam_ID = value.BFam_ID
            ret.OriginalValues.Add("BFam_ID", value.BFam_ID)
            ret.Part_Id = value.Part_Id
            ret.OriginalValues.Add("Part_Id", value.Part_Id)
            ret.FileExtension = value.FileExtension
            ret.OriginalValues.Add("FileExtension", value.FileExtension)
            ret.Vend_ID = value.Vend_ID
            ret.OriginalValues.Add("Vend_ID", value.Vend_ID)

            Return ret
        End Function
    End Class
End Namespace
