Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators

    ''' <summary>
    ''' A translator class to map between a BusinessEntity and ServiceObject with the same properties and property names.
    ''' </summary>
    Public Class CustomerServiceTranslator
        Inherits Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of cCustomerService, TALMEBEX.Services.ClinicServices.BusinessObjects.CustomerService)

#Region " Class Properties and Constructor "

        ''' <summary>
        ''' With no arguments, the employee id is empty and the name map unset, and both come from
        ''' LoginService on demand.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' A non-empty stfpId is used for all audit stamps, and a given users map is used instead
        ''' of loading names.
        ''' </summary>
        Public Sub New(stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' Returns the employee to stamp. An empty id means a new LoginService is queried on every
        ''' call, so a new record queries twice.
        ''' </summary>
        Private Function GetStfpID() As Guid

            Dim stfp As Guid = Guid.Empty

            'Simple assign to the current employee
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then

                Dim loginSvc As ILoginService = New LoginService
                stfp = loginSvc.GetStfpID

            Else

                stfp = _stfpId

            End If

            Return stfp

        End Function

        ''' <summary>
        ''' Any id not found gives an empty string, including when no map could be loaded.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String

            Dim result As String = String.Empty

            ' The map is fetched once and kept for the rest of this translator's records. If the
            ' fetch yields Nothing it is retried on the next call.
            If _users Is Nothing Then

                Dim loginSvc As ILoginService = New LoginService
                _users = loginSvc.GetUserNames()

            End If

            If Not _users Is Nothing AndAlso _users.ContainsKey(id) Then

                result = _users(id)
            End If

            Return result

        End Function

        Private _stfpId As Guid

        ''' <summary>
        ''' This is the currently logged in employee.
        ''' We cheat here, by passing this as a property here, when we really need it in
        ''' the Participant but this is easier than passing this into the participant method.
        ''' </summary>
        ''' <value>Currently logged in employee Guid</value>
        ''' <returns>Currently logged in employee Guid</returns>
        ''' <remarks>This will be loaded by the participant translator</remarks>
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

        Private _users As Dictionary(Of Guid, String)

#End Region

        ''' <summary>
        ''' Supply the overriding mapping method to translate a Business Entity to a Service Object
        ''' </summary>
        ''' <param name="service">An instance of the translator service.  Used to translate
        ''' any related objects to other service objects.</param>
        ''' <param name="value">The Business Entity to translate</param>
        ''' <returns>A Service Object</returns>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cCustomerService) As TALMEBEX.Services.ClinicServices.BusinessObjects.CustomerService

            Dim returnValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.CustomerService()

            ' The flags are also what decide the audit stamps set below.
            returnValue.isNew = value.isNew
            returnValue.isChanged = value.isChanged

            returnValue.ID = value.ID
            returnValue.BFam_ID = value.BFam_ID
            ' RecordedDtAsSaved is the stored value and RecordedDt its local-time copy. If the
            ' copy still equals the stored value in local time, the stored value is sent with its
            ' original offset; otherwise the edited one is sent. Example: 14:00 +00:00 shown on a
            ' UTC-5 machine as 09:00 -05:00 goes back as 14:00 +00:00 if untouched.
            Dim dtoFix As DateTimeOffset = value.RecordedDtAsSaved
            dtoFix = dtoFix.ToLocalTime
            If dtoFix.Equals(value.RecordedDt) Then
                returnValue.RecordedDt = value.RecordedDtAsSaved
            Else
                returnValue.RecordedDt = value.RecordedDt
            End If
            returnValue.ServiceTypeCd = value.ServiceTypeCd
            returnValue.Description = value.Description
            returnValue.CivilRightsIn = value.CivilRightsIn
            returnValue.Resolution = value.Resolution
            returnValue.ReferredToCd = value.ReferredToCd
            ' Insert stamps are written only for a new record, so editing a case never changes who
            ' opened it or when.
            If value.isNew Then
                returnValue.InsertStfpID = GetStfpID
            Else
                returnValue.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                ' Stamps are UTC, and local copies are made only when reading back.
                returnValue.InsertDt = DateTime.UtcNow
            Else
                returnValue.InsertDt = value.InsertDt
            End If
            ' A new or changed case is restamped with the current employee and time, and an
            ' unchanged one resends what was read.
            If value.isChanged Or value.isNew Then
                returnValue.ModifyStfpID = GetStfpID
            Else
                returnValue.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                returnValue.ModifyDt = DateTime.UtcNow
            Else
                returnValue.ModifyDt = value.ModifyDt
            End If
            ' The recorded-date rule is applied only when both the edited and the saved close date
            ' have a value.
            If value.ClosedDt.HasValue AndAlso value.ClosedDtAsSaved.HasValue Then
                dtoFix = value.ClosedDtAsSaved.Value
                dtoFix = dtoFix.ToLocalTime
                If dtoFix.Equals(value.ClosedDt.Value) Then
                    returnValue.ClosedDt = value.ClosedDtAsSaved
                Else
                    returnValue.ClosedDt = value.ClosedDt
                End If
            ElseIf value.ClosedDt.HasValue OrElse value.ClosedDtAsSaved.HasValue Then
                returnValue.ClosedDt = value.ClosedDt
            Else
                ' Neither side has a value, so Nothing is sent.
                returnValue.ClosedDt = value.ClosedDtAsSaved
            End If

            Return returnValue

        End Function

        ''' <summary>
        ''' Supply the overriding mapping method to translate a Service Object to a Business Entity
        ''' </summary>
        ''' <param name="service">An instance of the translator service.  Used to translate
        ''' any related objects to other service objects.</param>
        ''' <param name="value">The Service Object to translate</param>
        ''' <returns>A Business Entity</returns>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.CustomerService) As cCustomerService

            Dim returnValue As New cCustomerService()

            ' Cleared so the originals match this read exactly, which change checks depend on.
            returnValue.OriginalValues.Clear()

            returnValue.ID = value.ID
            returnValue.OriginalValues.Add("ID", value.ID)

            returnValue.BFam_ID = value.BFam_ID
            returnValue.OriginalValues.Add("BFam_ID", value.BFam_ID)

            returnValue.RecordedDt = value.RecordedDt.ToLocalTime
            returnValue.RecordedDtAsSaved = value.RecordedDt
            returnValue.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
            ' The original is stored in local time, the same form as the editable RecordedDt.
            returnValue.OriginalValues.Add("RecordedDt", returnValue.RecordedDt)

            returnValue.ServiceTypeCd = value.ServiceTypeCd
            returnValue.OriginalValues.Add("ServiceTypeCd", value.ServiceTypeCd)

            returnValue.Description = value.Description
            returnValue.OriginalValues.Add("Description", value.Description)

            returnValue.CivilRightsIn = value.CivilRightsIn
            returnValue.OriginalValues.Add("CivilRightsIn", value.CivilRightsIn)

            returnValue.Resolution = value.Resolution
            returnValue.OriginalValues.Add("Resolution", value.Resolution)

            returnValue.ReferredToCd = value.ReferredToCd
            returnValue.OriginalValues.Add("ReferredToCd", value.ReferredToCd)

            returnValue.InsertStfpID = value.InsertStfpID
            returnValue.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            returnValue.InsertDt = value.InsertDt
            returnValue.OriginalValues.Add("InsertDt", value.InsertDt)
            returnValue.LocalInsertDt = value.InsertDt.ToLocalTime

            returnValue.ModifyStfpID = value.ModifyStfpID
            returnValue.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' An unmapped modifier id leaves the name empty.
            returnValue.ModifiedUserName = GetUserName(value.ModifyStfpID)

            returnValue.ModifyDt = value.ModifyDt
            returnValue.OriginalValues.Add("ModifyDt", value.ModifyDt)
            returnValue.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            returnValue.LocalModifiedDt = value.ModifyDt.ToLocalTime
            returnValue.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            ' An open case with no close date keeps all three fields Nothing and records Nothing
            ' as the original.
            If value.ClosedDt.HasValue Then
                returnValue.ClosedDt = value.ClosedDt.Value.ToLocalTime
                returnValue.ClosedDtAsSaved = value.ClosedDt
                returnValue.ClosedDtDate = value.ClosedDt.Value.ToLocalTime.Date
            Else
                returnValue.ClosedDt = value.ClosedDt
                returnValue.ClosedDtAsSaved = value.ClosedDt
                returnValue.ClosedDtDate = Nothing
            End If
            returnValue.OriginalValues.Add("ClosedDt", returnValue.ClosedDt)

            Return returnValue

        End Function

    End Class

End Namespace
