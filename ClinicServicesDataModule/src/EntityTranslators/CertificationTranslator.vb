' Converts certifications between the client business entity and the service object, carrying
' their termination rows with them. Each certification date is sent back as stored when the user
' left it untouched, and as the current value otherwise. On load, each stored date becomes a local
' value, plus the stored value and a local day-only copy. On save, audit stamps are filled from
' the current staff id and the UTC clock; on load, the modifier's display name is looked up.
' Termination rows, both current and deleted, are converted through the translator service in each
' direction.
Imports Newtonsoft.Json
Imports TALMEBEX
Imports TALMEBEX.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.Infrastructure
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators

Namespace EntityTranslators

	Public Class CertificationTranslator : Inherits EntityMapperTranslator(Of BusinessEntities.cCertification, ClinicServices.BusinessObjects.Certification)
#Region " Data Members "
		''' <summary>
		''' Used when stamping saved records; an empty value makes GetStfpID ask the login service.
		''' </summary>
		Private _stfpId As Guid
		Private _users As Dictionary(Of Guid, String)
#End Region
#Region " Constructors "
		Public Sub New()
		End Sub
		''' <summary>
		''' Supplying both values keeps every stamp and name lookup off the login service.
		''' </summary>
		Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
			_stfpId = stfpId
			_users = users
		End Sub
#End Region
#Region " References "
        ''' <summary>
        ''' Setting this after construction changes the staff id used by later saves.
        ''' </summary>
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _StfpId = value
            End Set
        End Property
		''' <summary>
		''' Creates a new login service on each call while the id is empty; the result is not
		''' cached.
		''' </summary>
		Private Function GetStfpID() As Guid
			Dim sId As Guid = Guid.Empty
			If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
				Dim loginService As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService
				sId = loginService.GetStfpID
			Else
				sId = _stfpId
			End If
			Return sId
		End Function
		''' <summary>
		''' The first call with no map loads one from the login service and keeps it; unknown ids
		''' give an empty string.
		''' </summary>
		Private Function GetUserName(id As Guid) As String
			Dim nm As String = String.Empty
			If (_users Is Nothing) Then
				Dim loginService As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService
				_users = loginService.GetUserNames
			End If
			If (Not _users Is Nothing AndAlso _users.ContainsKey(id)) Then nm = _users(id)
			Return nm
		End Function
#End Region
#Region " Translate Business Object To Service "
		Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As BusinessEntities.cCertification) As ClinicServices.BusinessObjects.Certification
			Dim sv As New ClinicServices.BusinessObjects.Certification()
			sv.isNew = value.isNew
			sv.isChanged = value.isChanged

			'map from business object to service presentation object
			sv.Id = value.Id
			' The stored value is sent when it still reads, in local time, as the current value,
			' so an untouched date is not rewritten; an edited date sends the current value as
			' held.
			If (value.StartDtAsSaved.ToLocalTime = value.StartDt) Then
				sv.StartDt = value.StartDtAsSaved
			Else
				sv.StartDt = value.StartDt
			End If
			If (value.CategoricalEligibilityEndDtAsSaved.ToLocalTime = value.CategoricalEligibilityEndDt) Then
				sv.CategoricalEligibilityEndDt = value.CategoricalEligibilityEndDtAsSaved
			Else
				sv.CategoricalEligibilityEndDt = value.CategoricalEligibilityEndDt
			End If
			sv.ApplicationTypeCd = value.ApplicationTypeCd
			sv.App_ID = value.App_ID
			sv.SI_ID = value.SI_ID
			' New records get a creator and creation time; existing ones keep theirs.
			If (value.isNew) Then
				sv.InsertStfpID = GetStfpID()
			Else
				sv.InsertStfpID = value.InsertStfpID
			End If
			If (value.isNew) Then
				sv.InsertDt = DateTime.UtcNow
			Else
				sv.InsertDt = value.InsertDt
			End If
			' Modify stamps are renewed only for new or changed records.
			If (value.isChanged Or value.isNew) Then
				sv.ModifyStfpID = GetStfpID()
			Else
				sv.ModifyStfpID = value.ModifyStfpID
			End If
			If (value.isChanged Or value.isNew) Then
				sv.ModifyDt = DateTime.UtcNow
			Else
				sv.ModifyDt = value.ModifyDt
			End If
			If (value.CertificationEndDtAsSaved.ToLocalTime = value.CertificationEndDt) Then
				sv.CertificationEndDt = value.CertificationEndDtAsSaved
			Else
				sv.CertificationEndDt = value.CertificationEndDt
			End If
			If (value.OriginalCEDtAsSaved.ToLocalTime = value.OriginalCEDt) Then
				sv.OriginalCEDt = value.OriginalCEDtAsSaved
			Else
				sv.OriginalCEDt = value.OriginalCEDt
			End If
			' Each row is translated through the service individually. The deleted list is
			' translated too, so removed terminations reach the service together with their
			' parent.
			sv.CertificationTerminationList = service.Translate(Of ClinicServices.BusinessObjects.CertificationTermination())(value.cCertificationTerminationList.ToArray())
			sv.CertificationTerminationDeletedList = service.Translate(Of ClinicServices.BusinessObjects.CertificationTermination())(value.cCertificationTerminationDeletedList.ToArray())
			Return sv
		End Function
#End Region
#Region " Translate Service Object to Business Object "
		Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As ClinicServices.BusinessObjects.Certification) As BusinessEntities.cCertification
            Dim bo As New BusinessEntities.cCertification
            ' Cleared so the snapshot holds only the entries added below.
            bo.OriginalValues.Clear()

            bo.Id = value.ID
            bo.OriginalValues.Add("ID", value.ID)
            bo.StartDt = value.StartDt.ToLocalTime
            bo.StartDtAsSaved = value.StartDt
            ' The Date fields hold the local day, matching the local values shown.
            bo.StartDtDate = value.StartDt.ToLocalTime.Date
            ' Records the local value, matching the property, rather than the stored one.
            bo.OriginalValues.Add("StartDt", bo.StartDt)
            bo.CategoricalEligibilityEndDt = value.CategoricalEligibilityEndDt.ToLocalTime
            bo.CategoricalEligibilityEndDtAsSaved = value.CategoricalEligibilityEndDt
            bo.CategoricalEligibilityEndDtDate = value.CategoricalEligibilityEndDt.ToLocalTime.Date
            bo.OriginalValues.Add("CategoricalEligibilityEndDt", bo.CategoricalEligibilityEndDt)
            bo.ApplicationTypeCd = value.ApplicationTypeCd
            bo.OriginalValues.Add("ApplicationTypeCd", value.ApplicationTypeCd)
            bo.App_ID = value.App_ID
            bo.OriginalValues.Add("App_ID", value.App_ID)
            bo.SI_ID = value.SI_ID
            bo.OriginalValues.Add("SI_ID", value.SI_ID)
            bo.InsertStfpID = value.InsertStfpID
            bo.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            bo.InsertDt = value.InsertDt
            bo.OriginalValues.Add("InsertDt", value.InsertDt)
            bo.LocalInsertDt = value.InsertDt.ToLocalTime
            bo.ModifyStfpID = value.ModifyStfpID
            bo.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Display name from the cached map, or empty when the id is not found.
            bo.ModifiedUserName = GetUserName(value.ModifyStfpID)
            bo.ModifyDt = value.ModifyDt
            bo.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' Formats the day of the raw stamp, whereas LocalModifiedDate uses the local day; the
            ' slash follows the current culture's date separator.
            bo.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            bo.LocalModifiedDt = value.ModifyDt.ToLocalTime
            bo.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
			bo.CertificationEndDt = value.CertificationEndDt.ToLocalTime
			bo.CertificationEndDtAsSaved = value.CertificationEndDt
			bo.CertificationEndDtDate = value.CertificationEndDt.ToLocalTime.Date
			bo.OriginalValues.Add("CertificationEndDt", bo.CertificationEndDt)
			bo.OriginalCEDt = value.OriginalCEDt.ToLocalTime
			bo.OriginalCEDtAsSaved = value.OriginalCEDt
			bo.OriginalCEDtDate = value.OriginalCEDt.ToLocalTime.Date
			bo.OriginalValues.Add("OriginalCEDt", bo.OriginalCEDt)

            'Certification Termination
            Dim ctl As BusinessEntities.cCertificationTermination() = service.Translate(Of BusinessEntities.cCertificationTermination())(value.CertificationTerminationList)
            ' Wraps the translated rows in a client list; the deleted rows get a separate list so
            ' they stay apart from the live ones.
            bo.cCertificationTerminationList = New Infrastructure.Interface.BusinessEntities.ClientList(Of BusinessEntities.cCertificationTermination)(ctl)
            Dim ctdl As BusinessEntities.cCertificationTermination() = service.Translate(Of BusinessEntities.cCertificationTermination())(value.CertificationTerminationDeletedList)
            bo.cCertificationTerminationDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of BusinessEntities.cCertificationTermination)(ctdl)

			Return bo

		End Function
#End Region

	End Class
End Namespace
