' Converts certification termination records between the client business entity and the service
' object, in both directions. BusinessToService builds the outgoing object. For each date it
' chooses between the value as loaded and the edited local value, and it stamps the insert and
' modify audit fields from the current staff id and the UTC clock. ServiceToBusiness turns each
' stored date into a local value and keeps the stored value and a local day-only copy beside it.
' It also records the loaded values in OriginalValues. The staff id and user names come from the
' constructor when given, and otherwise from a login service on demand.
Imports Newtonsoft.Json
Imports TALMEBEX
Imports TALMEBEX.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.Infrastructure
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators

Namespace EntityTranslators

	Public Class CertificationTerminationTranslator : Inherits EntityMapperTranslator(Of BusinessEntities.cCertificationTermination, ClinicServices.BusinessObjects.CertificationTermination)
#Region " Data Members "
		''' <summary>
		''' Staff id stamped on new and changed records; Guid.Empty makes GetStfpID ask the login
		''' service instead.
		''' </summary>
		Private _stfpId As Guid
		''' <summary>
		''' Map from staff id to display name, loaded lazily by GetUserName when the constructor did
		''' not supply one.
		''' </summary>
		Private _users As Dictionary(Of Guid, String)
#End Region
#Region " Constructors "
		Public Sub New()
		End Sub
		Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
			_stfpId = stfpId
			_users = users
		End Sub
#End Region
#Region " References "
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _StfpId = value
            End Set
        End Property
		''' <summary>
		''' Returns the set staff id, or asks a newly created login service when it is empty;
		''' nothing is cached, so saving a new record makes two such calls.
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
		''' Loads the name map on first use and keeps it for later calls; an id not in the map, or a
		''' map the service leaves as Nothing, yields an empty string.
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
		Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As BusinessEntities.cCertificationTermination) As ClinicServices.BusinessObjects.CertificationTermination
			Dim sv As New ClinicServices.BusinessObjects.CertificationTermination()
			sv.isNew = value.isNew
			sv.isChanged = value.isChanged

			'map from business object to service presentation object
			sv.Id = value.Id
			sv.Cert_ID = value.Cert_ID
			sv.CertTermReasonCd = value.CertTermReasonCd
			' An unedited date goes back exactly as stored: if the stored value read as local time
			' still equals the current value, the stored one is sent. For example, stored 14:00
			' UTC is shown as 09:00 at UTC-5; left untouched, 14:00 UTC is sent. Edited to 10:00,
			' the value 10:00 is sent as held, with no conversion here.
			If (value.RecordedDtAsSaved.ToLocalTime = value.RecordedDt) Then
				sv.RecordedDt = value.RecordedDtAsSaved
			Else
				sv.RecordedDt = value.RecordedDt
			End If
			If (value.EffectiveDtAsSaved.ToLocalTime = value.EffectiveDt) Then
				sv.EffectiveDt = value.EffectiveDtAsSaved
			Else
				sv.EffectiveDt = value.EffectiveDt
			End If
			sv.Stfp_ID = value.Stfp_ID
			sv.ReinstateReasonCd = value.ReinstateReasonCd
			' Same rule for the nullable date: if both values are set and equal, or both are
			' empty, the stored value is sent. Clearing or newly setting the date sends the
			' current one, so a cleared date goes out as Nothing.
			If ((value.ReinstateDt.HasValue AndAlso value.ReinstateDtAsSaved.HasValue AndAlso value.ReinstateDtAsSaved.Value.ToLocalTime = value.ReinstateDt.Value) _
				OrElse (Not value.ReinstateDt.HasValue AndAlso Not value.ReinstateDtAsSaved.HasValue)) Then
				sv.ReinstateDt = value.ReinstateDtAsSaved
			Else
				sv.ReinstateDt = value.ReinstateDt
			End If
			sv.ReinstateStfpID = value.ReinstateStfpID
			' Insert stamps are set only for new records; existing ones carry theirs over, so this
			' translator does not rewrite who created the row or when.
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
			' Any new or changed record gets a fresh modifier id and UTC time; an untouched one
			' passes its stamps through.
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
			Return sv
		End Function
#End Region
#Region " Translate Service Object to Business Object "
		Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As ClinicServices.BusinessObjects.CertificationTermination) As BusinessEntities.cCertificationTermination
			Dim bo As New BusinessEntities.cCertificationTermination
			' Cleared first so it holds only the snapshot entries added below, one per field name.
			bo.OriginalValues.Clear()

			'map from service object to business entity
			bo.Id = value.ID
			bo.OriginalValues.Add("ID", value.ID)
			bo.Cert_ID = value.Cert_ID
			bo.OriginalValues.Add("Cert_ID", value.Cert_ID)
			bo.CertTermReasonCd = value.CertTermReasonCd
			bo.OriginalValues.Add("CertTermReasonCd", value.CertTermReasonCd)
			bo.RecordedDt = value.RecordedDt.ToLocalTime
			bo.RecordedDtAsSaved = value.RecordedDt
			' Taken from the local value, not the saved one: 02:00 UTC reads 21:00 the previous
			' day at UTC-5, and this holds that previous day.
			bo.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
			' Dates are recorded in their local form, the same value as the property, while the
			' other fields record the raw service value.
			bo.OriginalValues.Add("RecordedDt", bo.RecordedDt)
			bo.EffectiveDt = value.EffectiveDt.ToLocalTime
			bo.EffectiveDtAsSaved = value.EffectiveDt
			bo.EffectiveDtDate = value.EffectiveDt.ToLocalTime.Date
			bo.OriginalValues.Add("EffectiveDt", bo.EffectiveDt)
			bo.Stfp_ID = value.Stfp_ID
			bo.OriginalValues.Add("Stfp_ID", value.Stfp_ID)
			bo.ReinstateReasonCd = value.ReinstateReasonCd
			bo.OriginalValues.Add("ReinstateReasonCd", value.ReinstateReasonCd)
			If (value.ReinstateDt.HasValue) Then
				bo.ReinstateDt = value.ReinstateDt.Value.ToLocalTime
				bo.ReinstateDtAsSaved = value.ReinstateDt
				bo.ReinstateDtDate = value.ReinstateDt.Value.ToLocalTime.Date
			Else
				bo.ReinstateDt = value.ReinstateDt
				bo.ReinstateDtAsSaved = value.ReinstateDt
				bo.ReinstateDtDate = Nothing
			End If
			bo.OriginalValues.Add("ReinstateDt", bo.ReinstateDt)
			bo.ReinstateStfpID = value.ReinstateStfpID
			bo.OriginalValues.Add("ReinstateStfpID", value.ReinstateStfpID)
			bo.InsertStfpID = value.InsertStfpID
			bo.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
			bo.InsertDt = value.InsertDt
			bo.OriginalValues.Add("InsertDt", value.InsertDt)
            bo.LocalInsertDt = value.InsertDt.ToLocalTime
			bo.ModifyStfpID = value.ModifyStfpID
			bo.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
			bo.ModifiedUserName = GetUserName(value.ModifyStfpID)
			bo.ModifyDt = value.ModifyDt
			bo.OriginalValues.Add("ModifyDt", value.ModifyDt)
			bo.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            bo.LocalModifiedDt = value.ModifyDt.ToLocalTime
            bo.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
			Return bo

		End Function
#End Region

	End Class
End Namespace
