' Converts a risk header between cRiskHeader and RiskHeader, including its active and deleted
' lists of risk details, which are handed to the translator service for conversion. Audit stamping
' follows the same rules as the detail translator: a constructor-supplied staff ID or
' LoginService, and a lazily loaded user-name dictionary. RecordedDt and HRResolvedDt go to the
' client as local times alongside their raw "AsSaved" values. On the way back, the raw value is
' resent when the client copy still equals its local conversion. Only an edited date is sent in
' its client form, so unedited dates reach the service exactly as they were read.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators
    Public Class RiskHeaderTranslator
        Inherits EntityMapperTranslator(Of cRiskHeader, RiskHeader)

#Region "Private Instance Variables"

        ''' <summary>
        ''' Staff ID for audit stamps; Guid.Empty makes GetStfpID fall back to LoginService.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Staff ID to display name map, loaded on first use if not passed in.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

#End Region

#Region "Constructors"

        Public Sub New()

        End Sub

        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

#End Region

#Region "Public Instance Properties"

        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

#End Region

#Region "Private Instance Functions"

        ''' <summary>
        ''' Falls back to the login service's staff ID whenever the field is empty, querying it on
        ''' each such call.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim stfpID As Guid = Guid.Empty

            If Me._stfpId.Equals(Nothing) OrElse _
                Me._stfpId.Equals(Guid.Empty) Then

                stfpID = DirectCast(New LoginService, ILoginService).GetStfpID()

            Else
                stfpID = Me._stfpId
            End If

            Return stfpID
        End Function

        ''' <summary>
        ''' Returns an empty string when the ID is absent or no dictionary could be loaded; a
        ''' Nothing result from GetUserNames leaves the dictionary unset so later calls retry.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim name As String = String.Empty

            If _users Is Nothing Then
                Dim loginService As ILoginService = New LoginService
                _users = loginService.GetUserNames()
            End If

            If _users IsNot Nothing Then
                If _users.ContainsKey(id) Then
                    name = _users(id)
                End If
            End If

            Return name
        End Function

#End Region

#Region "Overriden Instance Methods"

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cRiskHeader) As RiskHeader
            Dim result As New RiskHeader

            result.isNew = value.isNew
            result.isChanged = value.isChanged
            result.ID = value.ID
            result.HighRiskIn = value.HighRiskIn
            result.Part_ID = value.Part_ID
            result.MoreAssessmentIn = value.MoreAssessmentIn
            result.HRResolvedIn = value.HRResolvedIn
            result.HRResolvedStfpID = value.HRResolvedStfpID
            result.Cert_ID = value.Cert_ID
            ' Insert stamps are set only for new headers; Modify stamps for new or changed ones,
            ' otherwise the stored values pass through.
            If value.isNew Then
                result.InsertStfpID = GetStfpID()
            Else
                result.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                result.InsertDt = DateTime.UtcNow()
            Else
                result.InsertDt = value.InsertDt
            End If
            If value.isChanged Or value.isNew Then
                result.ModifyStfpID = GetStfpID()
            Else
                result.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                result.ModifyDt = DateTime.UtcNow()
            Else
                result.ModifyDt = value.ModifyDt
            End If
            ' DateTime.Equals compares ticks only. For example, with RecordedDt saved at 14:00 and
            ' a local offset of -5 hours, the client holds 09:00. If it is still 09:00, the saved
            ' 14:00 is sent back; if the user changed it to 10:00, 10:00 is sent.
            If value.RecordedDtAsSaved.ToLocalTime.Equals(value.RecordedDt) Then
                result.RecordedDt = value.RecordedDtAsSaved
            Else
                result.RecordedDt = value.RecordedDt
            End If
            ' Resends the saved value when both dates exist and match after local conversion, or
            ' when both are empty (sending Nothing). A date that was added, cleared or edited on
            ' the client is sent as the client holds it.
            If (value.HRResolvedDt.HasValue AndAlso value.HRResolvedDtAsSaved.HasValue AndAlso _
                value.HRResolvedDtAsSaved.Value.ToLocalTime.Equals(value.HRResolvedDt.Value)) OrElse _
                ((Not value.HRResolvedDt.HasValue) AndAlso (Not value.HRResolvedDtAsSaved.HasValue)) Then

                result.HRResolvedDt = value.HRResolvedDtAsSaved
            Else
                result.HRResolvedDt = value.HRResolvedDt
            End If
            ' Update stamps are passed through unchanged; this method never sets them.
            result.UpdateDt = value.UpdateDt
            result.UpdateStfpID = value.UpdateStfpID
            ' ToArray on each client list means both lists must be non-Nothing before translation.
            result.RiskDetList = service.Translate(Of RiskDet())(value.cRiskDetList.ToArray)
            result.RiskDetDeletedList = service.Translate(Of RiskDet())(value.cRiskDetDeletedList.ToArray)

            Return result
        End Function

        ''' <summary>
        ''' Builds the OriginalValues snapshot from scratch, one entry per field under its property
        ''' name.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, _
                                                       ByVal value As RiskHeader) As cRiskHeader
            Dim result As New cRiskHeader
            Dim riskDetList() As cRiskDet
            Dim riskDetDeletedList() As cRiskDet

            ' Set the Primary Key fields
            result.OriginalValues.Clear()
            result.ID = value.ID
            result.OriginalValues.Add("ID", value.ID)

            ' Set the other properties
            result.HighRiskIn = value.HighRiskIn
            result.OriginalValues.Add("HighRiskIn", value.HighRiskIn)
            result.Part_ID = value.Part_ID
            result.OriginalValues.Add("Part_ID", value.Part_ID)
            result.MoreAssessmentIn = value.MoreAssessmentIn
            result.OriginalValues.Add("MoreAssessmentIn", value.MoreAssessmentIn)
            result.HRResolvedIn = value.HRResolvedIn
            result.OriginalValues.Add("HRResolvedIn", value.HRResolvedIn)
            result.HRResolvedStfpID = value.HRResolvedStfpID
            result.OriginalValues.Add("HRResolvedStfpID", value.HRResolvedStfpID)

            result.Cert_ID = value.Cert_ID
            result.OriginalValues.Add("Cert_ID", value.Cert_ID)

            result.InsertStfpID = value.InsertStfpID
            result.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            result.InsertDt = value.InsertDt
            result.OriginalValues.Add("InsertDt", value.InsertDt)
            result.LocalInsertDt = value.InsertDt.ToLocalTime()
            result.ModifyStfpID = value.ModifyStfpID
            result.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            result.ModifiedUserName = GetUserName(value.ModifyStfpID)
            result.ModifyDt = value.ModifyDt
            result.OriginalValues.Add("ModifyDt", value.ModifyDt)
            result.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            result.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            result.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            ' The client edits the local value; the raw service value is kept in RecordedDtAsSaved
            ' so BusinessToService can detect an unedited date.
            result.RecordedDt = value.RecordedDt.ToLocalTime
            result.RecordedDtAsSaved = value.RecordedDt
            ' The date part is cut from the local value, so it matches the day of the local
            ' RecordedDt.
            result.RecordedDtDate = value.RecordedDt.ToLocalTime.Date()
            ' The snapshot records the local value, matching what the client compares against
            ' after edits.
            result.OriginalValues.Add("RecordedDt", result.RecordedDt)

            ' A present resolution date is split into local value, raw saved value and local date
            ' part; an absent one leaves all three empty.
            If value.HRResolvedDt.HasValue Then
                result.HRResolvedDt = value.HRResolvedDt.Value.ToLocalTime
                result.HRResolvedDtAsSaved = value.HRResolvedDt
                result.HRResolvedDtDate = value.HRResolvedDt.Value.ToLocalTime.Date()
            Else
                result.HRResolvedDt = value.HRResolvedDt
                result.HRResolvedDtAsSaved = value.HRResolvedDt
                result.HRResolvedDtDate = Nothing
            End If
            result.OriginalValues.Add("HRResolvedDt", result.HRResolvedDt)
            result.UpdateDt = value.UpdateDt
            result.OriginalValues.Add("UpdateDt", value.UpdateDt)
            result.UpdateStfpID = value.UpdateStfpID
            result.OriginalValues.Add("UpdateStfpID", value.UpdateStfpID)
            ' A missing UpdateStfpID becomes Guid.Empty, which normally yields an empty name
            ' unless the dictionary has that key.
            result.UpdatedUserName = GetUserName(value.UpdateStfpID.GetValueOrDefault)
            ' Detail lists are converted through the translator service and wrapped in new
            ' ClientList instances.
            riskDetList = service.Translate(Of cRiskDet())(value.RiskDetList)
            result.cRiskDetList = New ClientList(Of cRiskDet)(riskDetList)
            riskDetDeletedList = service.Translate(Of cRiskDet())(value.RiskDetDeletedList)
            result.cRiskDetDeletedList = New ClientList(Of cRiskDet)(riskDetDeletedList)
            Return result
        End Function

#End Region

    End Class
End Namespace
