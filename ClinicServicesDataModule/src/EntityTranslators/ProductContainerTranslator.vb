' Converts product container records between the client entity cProductContainer and the service
' object ProductContainer, in both directions, through the two overrides of
' EntityMapperTranslator. BusinessToService builds a new service object and copies the isNew and
' isChanged flags plus four data fields. ServiceToBusiness builds a new client entity, copies the
' same four fields and records each one in OriginalValues under its property name. The staff id
' and user-name helpers share the two fields set by the second constructor, and they fill those
' fields from a LoginService when they are empty.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services


Namespace EntityTranslators
    Public Class ProductContainerTranslator
        Inherits EntityMapperTranslator(Of cProductContainer, ProductContainer)

        ''' <summary>
        ''' Stays Guid.Empty after the parameterless constructor, which makes GetStfpID ask the
        ''' login service for the id.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Maps staff ids to user names. Nothing means the map is loaded on the first GetUserName
        ''' call.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

        Public Sub New()
        End Sub

        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

        ' By default, the StfpID is that of the logged on user.
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

        Private Function GetStfpID() As Guid
            Dim id = Guid.Empty
            ' New Guid equals Guid.Empty, so both tests mean no id was supplied. That case creates
            ' a new LoginService on every call, and the result is not cached.
            If _stfpId.Equals(New Guid) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim s As ILoginService = New LoginService()
                id = s.GetStfpID()
            Else
                id = _stfpId
            End If
            Return id
        End Function

        Private Function GetUserName(ByVal id As Guid) As String
            Dim un = String.Empty
            If _users Is Nothing Then
                Dim loginSvc As ILoginService = New LoginService()
                ' Kept in _users so later lookups reuse it. If the service returns Nothing, the
                ' next call asks again.
                _users = loginSvc.GetUserNames
            End If
            If _users IsNot Nothing Then
                ' An unknown id gives String.Empty rather than an error.
                If _users.ContainsKey(id) Then
                    un = _users(id)
                End If
            End If

            Return un
        End Function

        Protected Overrides Function BusinessToService(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cProductContainer) As TALMEBEX.Services.ClinicServices.BusinessObjects.ProductContainer


            Dim tgt As New TALMEBEX.Services.ClinicServices.BusinessObjects.ProductContainer
            ' The flags are copied as they are. No insert or modify audit values are set for this
            ' entity.
            tgt.isNew = value.isNew
            tgt.isChanged = value.isChanged
            tgt.ID = value.ID
            tgt.ItemQt = value.ItemQt
            tgt.FIDc = value.FIDc
            tgt.OPCon_ID = value.OPCon_ID

            Return tgt
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.ProductContainer) As TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cProductContainer
            Dim tgt As New TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cProductContainer
            ' Cleared first so OriginalValues holds only the four values added below, keyed by
            ' their property names.
            tgt.OriginalValues.Clear()

            tgt.ID = value.ID
            tgt.OriginalValues.Add("ID", value.ID)
            tgt.ItemQt = value.ItemQt
            tgt.OriginalValues.Add("ItemQt", value.ItemQt)
            tgt.FIDc = value.FIDc
            tgt.OriginalValues.Add("FIDc", value.FIDc)
            tgt.OPCon_ID = value.OPCon_ID
            tgt.OriginalValues.Add("OPCon_ID", value.OPCon_ID)


            Return tgt
        End Function

    End Class
End Namespace
