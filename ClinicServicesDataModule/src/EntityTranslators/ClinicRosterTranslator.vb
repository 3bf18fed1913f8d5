' Converts clinic roster entries for families and for members between client entities and the
' clinic service's business objects, with one translator per kind and the same shape in both.
' Outbound, each translator copies the change flags and ids. It stamps the insert time with the
' current UTC time for new records and keeps the stored insert time for existing ones. Inbound,
' each fills an OriginalValues snapshot keyed by property name alongside the copied fields. Staff
' id and user name are resolved through the login service when needed.
Imports TALMEBEX.ClinicServicesDataModule.Interface
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators

Namespace EntityTranslators

    ''' <summary>
    ''' Family roster entry: pairs a clinic id with a family id, plus who inserted it and when.
    ''' </summary>
    Public Class ClinicRosterFamilyTranslator
        Inherits EntityMapperTranslator(Of cClinicRosterFamily, TALMEBEX.Services.ClinicServices.BusinessObjects.ClinicRosterFamily)

        ''' <summary>
        ''' Staff id given at construction or through StfpID; Guid.Empty makes GetStfpID ask the
        ''' login service instead.
        ''' </summary>
        Private _stfpId As Guid
        Public Sub New()

        End Sub
        Public Sub New(ByVal stfpId As Guid)
            Me._stfpId = stfpId
        End Sub


        Public Overridable Property StfpID() As Guid
            Get
                Return Me._stfpId
            End Get
            Set(ByVal value As Guid)
                Me._stfpId = value
            End Set
        End Property

        Private Function GetStfpID() As Guid

            Dim SessID As Guid = Guid.Empty
            If Me._stfpId.Equals(Nothing) OrElse Me._stfpId.Equals(Guid.Empty) Then
                Dim svc As ILoginService = New LoginController.Services.LoginService
                SessID = svc.GetStfpID()
            Else
                SessID = Me._stfpId
            End If
            Return SessID

        End Function

        ''' <summary>
        ''' Creates a new LoginService for every call and asks it for one name; unlike the caseload
        ''' search translator, nothing is cached, so each lookup is a separate service call.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String

            Dim Name As String = String.Empty

            Dim svc As ILoginService
            svc = New LoginController.Services.LoginService
            Name = svc.GetUserName(id)

            Return Name

        End Function

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cClinicRosterFamily) As TALMEBEX.Services.ClinicServices.BusinessObjects.ClinicRosterFamily

            Dim newValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.ClinicRosterFamily

            newValue.isNew = value.isNew
            newValue.isChanged = value.isChanged

            newValue.ID = value.ID

            newValue.Cln_ID = value.Cln_ID

            newValue.FFFamilyID = value.FFFamilyID

            newValue.InsertStfpID = value.InsertStfpID

            ' A new row is stamped with the current UTC time, so any insert time the client set is
            ' replaced. An existing row keeps its original insert time, so an update does not move
            ' it. InsertStfpID is copied as the client set it.
            If value.isNew Then
                newValue.InsertDt = DateTime.UtcNow
            Else
                newValue.InsertDt = value.InsertDt
            End If

            Return newValue
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.ClinicRosterFamily) As cClinicRosterFamily

            Dim newValue As New cClinicRosterFamily

            ' The snapshot is emptied first and then receives each copied field under its property
            ' name, InsertDt included, exactly as received from the service.
            newValue.OriginalValues.Clear()

            newValue.ID = value.ID
            newValue.OriginalValues.Add("ID", value.ID)
            newValue.Cln_ID = value.Cln_ID
            newValue.OriginalValues.Add("Cln_ID", value.Cln_ID)
            newValue.FFFamilyID = value.FFFamilyID
            newValue.OriginalValues.Add("FFFamilyID", value.FFFamilyID)

            newValue.InsertStfpID = value.InsertStfpID
            newValue.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            newValue.InsertDt = value.InsertDt
            newValue.OriginalValues.Add("InsertDt", value.InsertDt)

            Return newValue
        End Function

    End Class
    ''' <summary>
    ''' Member roster entry: same translation as the family translator, keyed by FFMemberID instead
    ''' of FFFamilyID.
    ''' </summary>
    Public Class ClinicRosterMemberTranslator
        Inherits EntityMapperTranslator(Of cClinicRosterMember, TALMEBEX.Services.ClinicServices.BusinessObjects.ClinicRosterMember)

        ''' <summary>
        ''' Same staff id fallback as in the family translator.
        ''' </summary>
        Private _stfpId As Guid
        Public Sub New()

        End Sub
        Public Sub New(ByVal stfpId As Guid)
            Me._stfpId = stfpId
        End Sub


        Public Overridable Property StfpID() As Guid
            Get
                Return Me._stfpId
            End Get
            Set(ByVal value As Guid)
                Me._stfpId = value
            End Set
        End Property

        Private Function GetStfpID() As Guid

            Dim SessID As Guid = Guid.Empty
            If Me._stfpId.Equals(Nothing) OrElse Me._stfpId.Equals(Guid.Empty) Then
                Dim svc As ILoginService = New LoginController.Services.LoginService
                SessID = svc.GetStfpID()
            Else
                SessID = Me._stfpId
            End If
            Return SessID

        End Function

        ''' <summary>
        ''' Same per-call LoginService lookup as in the family translator, with no caching.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String

            Dim Name As String = String.Empty

            Dim svc As ILoginService
            svc = New LoginController.Services.LoginService
            Name = svc.GetUserName(id)

            Return Name

        End Function

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cClinicRosterMember) As TALMEBEX.Services.ClinicServices.BusinessObjects.ClinicRosterMember

            Dim newValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.ClinicRosterMember

            newValue.isNew = value.isNew
            newValue.isChanged = value.isChanged

            newValue.ID = value.ID

            newValue.Cln_ID = value.Cln_ID

            newValue.FFMemberID = value.FFMemberID

            newValue.InsertStfpID = value.InsertStfpID

            ' Same insert-time rule: UtcNow for new rows, the stored value otherwise.
            If value.isNew Then
                newValue.InsertDt = DateTime.UtcNow
            Else
                newValue.InsertDt = value.InsertDt
            End If

            Return newValue
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.ClinicRosterMember) As cClinicRosterMember

            Dim newValue As New cClinicRosterMember

            ' The snapshot is rebuilt from scratch for each record, with one entry per copied
            ' field.
            newValue.OriginalValues.Clear()

            newValue.ID = value.ID
            newValue.OriginalValues.Add("ID", value.ID)
            newValue.Cln_ID = value.Cln_ID
            newValue.OriginalValues.Add("Cln_ID", value.Cln_ID)
            newValue.FFMemberID = value.FFMemberID
            newValue.OriginalValues.Add("FFMemberID", value.FFMemberID)

            newValue.InsertStfpID = value.InsertStfpID
            newValue.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            newValue.InsertDt = value.InsertDt
            newValue.OriginalValues.Add("InsertDt", value.InsertDt)

            Return newValue
        End Function

    End Class
End Namespace
