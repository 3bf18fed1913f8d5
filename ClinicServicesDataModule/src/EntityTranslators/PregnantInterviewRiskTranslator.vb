' Converts interview risk records between the view model cPregnantInterviewRisk and the service
' object BusinessObjects.PregnantInterviewRisk. BusinessToService copies the ids, risk code and
' risk list, and stamps the insert and modify audit fields from the stored staff id or, when none
' is set, from the login service. ServiceToBusiness copies the same fields and records each loaded
' value in OriginalValues. It also adds local and formatted forms of the audit dates and the
' modifier's name, taken from a user map fetched once per instance.
Imports TALMEBEX
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.ClinicServices

Namespace EntityTranslators

    ''' <summary>
    ''' Translate ClinicServicesDataModule.Interface.BusinessEntities.cPregnantInterviewRisk And ClinicServices.BusinessObjects.PregnantInterviewRisk
    ''' </summary>
    Public Class PregnantInterviewRiskTranslator
        Inherits Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of cPregnantInterviewRisk, BusinessObjects.PregnantInterviewRisk)

#Region " Fields "

        ''' <summary>
        ''' Staff id for the audit stamps. While it is Guid.Empty, GetStfpID asks the login service
        ''' instead.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Id-to-name map. It is loaded on the first GetUserName call if no constructor supplied
        ''' it, and then reused.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

#End Region

#Region " Constructors "

        Public Sub New()

        End Sub

        ''' <summary>
        ''' A preloaded id and name map spare the login-service calls when many records are
        ''' translated.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))

            _stfpId = stfpId
            _users = users

        End Sub

#End Region

#Region " Properties "

        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Returns the stored id, or the session user's id when none is stored. It runs once for
        ''' each stamped field.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim retval As Guid = Guid.Empty
            ' we expect a stfp ID but if it's not set then, get current user from session

            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                ' get current user from session
                Dim svc As ILoginService = New LoginService
                retval = svc.GetStfpID()
            Else
                retval = _stfpId
            End If
            Return retval
        End Function

        ''' <summary>
        ''' Returns an empty string for an id missing from the map, or when the login service
        ''' returned no map.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim retval As String = String.Empty

            If _users Is Nothing Then

                ' Get all user names from the login service
                Dim svc As ILoginService = New LoginService()
                _users = svc.GetUserNames()

            End If

            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then

                retval = _users.Item(id)

            End If

            Return retval

        End Function

#Region " From PregnantInterviewRisk ViewModel to PregnantInterviewRisk BO "

        ''' <summary>
        ''' Builds the service object for saving. The audit fields are the only values that are not
        ''' copied straight from the view model.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cPregnantInterviewRisk) _
            As BusinessObjects.PregnantInterviewRisk

            Dim retVal As BusinessObjects.PregnantInterviewRisk = New BusinessObjects.PregnantInterviewRisk

            retVal.isNew = value.isNew
            retVal.isChanged = value.isChanged

            retVal.ID = value.ID
            retVal.IP_ID = value.IP_ID
            retVal.PRC_ID = value.PRC_ID
            retVal.RiskCd = value.RiskCd
            retVal.RiskList = value.RiskList

            ' Insert id and time are set only for a new record, using the current UTC time. An
            ' existing record keeps its loaded values.
            If value.isNew Then
                retVal.InsertStfpID = Me.GetStfpID
            Else
                retVal.InsertStfpID = value.InsertStfpID
            End If

            If value.isNew Then
                retVal.InsertDt = Date.UtcNow
            Else
                retVal.InsertDt = value.InsertDt
            End If

            ' A new or changed record gets the current user and UTC time as its modify stamps. An
            ' unchanged record keeps its loaded ones.
            If value.isChanged Or value.isNew Then
                retVal.ModifyStfpID = Me.GetStfpID
            Else
                retVal.ModifyStfpID = value.ModifyStfpID
            End If

            If value.isChanged Or value.isNew Then
                retVal.ModifyDt = Date.UtcNow
            Else
                retVal.ModifyDt = value.ModifyDt
            End If

            Return retVal

        End Function

#End Region

#Region " From PregnantInterviewRisk BO to PregnantInterviewRisk ViewModel "

        ''' <summary>
        ''' Builds the view model and records each loaded field in OriginalValues under its own
        ''' name, after clearing it.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As BusinessObjects.PregnantInterviewRisk) _
            As cPregnantInterviewRisk

            Dim retVal As cPregnantInterviewRisk = New cPregnantInterviewRisk

            ' clear the original values
            retVal.OriginalValues.Clear()

            retVal.ID = value.ID
            ' save the original values
            retVal.OriginalValues.Add("ID", value.ID)

            retVal.IP_ID = value.IP_ID
            ' save the original values
            retVal.OriginalValues.Add("IP_ID", value.IP_ID)

            retVal.PRC_ID = value.PRC_ID
            ' save the original values
            retVal.OriginalValues.Add("PRC_ID", value.PRC_ID)

            retVal.RiskCd = value.RiskCd
            ' save the original values
            retVal.OriginalValues.Add("RiskCd", value.RiskCd)

            retVal.RiskList = value.RiskList
            ' save the original values
            retVal.OriginalValues.Add("RiskList", value.RiskList)

            retVal.InsertStfpID = value.InsertStfpID
            ' save the original values
            retVal.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            retVal.InsertDt = value.InsertDt
            ' save the original values
            retVal.OriginalValues.Add("InsertDt", value.InsertDt)

            ' Only the display copy is converted to local time. InsertDt stays as loaded so it can
            ' be sent back unchanged.
            retVal.LocalInsertDt = value.InsertDt.ToLocalTime

            retVal.ModifyStfpID = value.ModifyStfpID
            ' save the original values
            retVal.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)

            retVal.ModifiedUserName = GetUserName(value.ModifyStfpID)

            retVal.ModifyDt = value.ModifyDt
            ' save the original values
            retVal.OriginalValues.Add("ModifyDt", value.ModifyDt)

            ' ModifiedDate uses the stored value and LocalModifiedDate the local one, so the two
            ' can fall on different days near midnight.
            retVal.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            retVal.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            retVal.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")

            Return retVal

        End Function

#End Region


    End Class

End Namespace
