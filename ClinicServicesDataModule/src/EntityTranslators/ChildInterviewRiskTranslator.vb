' Converts child interview risk records between the client business entity and the service object.
' Fields are copied straight across in both directions; only the audit fields get extra logic. On
' save they are stamped from the current staff id and the UTC clock, and on load they are paired
' with local-time copies and the modifier's display name. The staff id and names come from the
' constructor, or failing that, from a login service.
Imports Newtonsoft.Json
Imports TALMEBEX
Imports TALMEBEX.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.Infrastructure
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace EntityTranslators

	Public Class ChildInterviewRiskTranslator : Inherits EntityMapperTranslator(Of BusinessEntities.cChildInterviewRisk, ClinicServices.BusinessObjects.ChildInterviewRisk)
#Region " Data Members "
		''' <summary>
		''' An empty value here sends GetStfpID to the login service.
		''' </summary>
		Private _stfpId As Guid
		Private _users As Dictionary(Of Guid, String)
#End Region
#Region " Constructors "
		''' <summary>
		''' Leaves both fields empty, so stamping and name lookup go to the login service.
		''' </summary>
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
		''' A new login service is created each time the id is empty, and saving a new record
		''' triggers this twice.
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
		''' The map is loaded once and then reused; a missing id yields an empty string rather than
		''' an error.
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
		Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As BusinessEntities.cChildInterviewRisk) As ClinicServices.BusinessObjects.ChildInterviewRisk
			Dim sv As New ClinicServices.BusinessObjects.ChildInterviewRisk()
			sv.isNew = value.isNew
			sv.isChanged = value.isChanged

			'map from business object to service presentation object
			sv.Id = value.Id
			sv.IC_ID = value.IC_ID
			sv.PRC_ID = value.PRC_ID
			sv.RiskCd = value.RiskCd
			sv.RiskList = value.RiskList
			' For example, a new record gets the current staff id and UtcNow for both its insert
			' and modify stamps, while a loaded, unedited record passes all four stamps through
			' unchanged.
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
			' A changed existing record keeps its insert stamps but gets a fresh modifier id and
			' time.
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
		Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As ClinicServices.BusinessObjects.ChildInterviewRisk) As BusinessEntities.cChildInterviewRisk
            Dim bo As New BusinessEntities.cChildInterviewRisk
            ' Cleared so the snapshot holds only the field values added below.
            bo.OriginalValues.Clear()

            bo.Id = value.ID
            bo.OriginalValues.Add("ID", value.ID)
            bo.IC_ID = value.IC_ID
            bo.OriginalValues.Add("IC_ID", value.IC_ID)
            bo.PRC_ID = value.PRC_ID
            bo.OriginalValues.Add("PRC_ID", value.PRC_ID)
            bo.RiskCd = value.RiskCd
            bo.OriginalValues.Add("RiskCd", value.RiskCd)
            bo.RiskList = value.RiskList
            bo.OriginalValues.Add("RiskList", value.RiskList)
            bo.InsertStfpID = value.InsertStfpID
            bo.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            bo.InsertDt = value.InsertDt
            bo.OriginalValues.Add("InsertDt", value.InsertDt)
            bo.LocalInsertDt = value.InsertDt.ToLocalTime
            bo.ModifyStfpID = value.ModifyStfpID
            bo.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Empty string when the modifier is not in the name map.
            bo.ModifiedUserName = GetUserName(value.ModifyStfpID)
            bo.ModifyDt = value.ModifyDt
            bo.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' Formats the stored stamp, which saving sets from UtcNow, while LocalModifiedDate
            ' below formats the local one. Around midnight the two differ: for example, 03:00 UTC
            ' on the 5th shows the 5th here and the 4th at UTC-5.
            bo.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            bo.LocalModifiedDt = value.ModifyDt.ToLocalTime
            bo.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
            Return bo

		End Function
#End Region

	End Class
End Namespace
