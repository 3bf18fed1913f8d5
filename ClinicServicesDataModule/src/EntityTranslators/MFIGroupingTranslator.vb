' Converts grouping rows between the client-side cMFIGrouping and the service-side MFIGrouping. On
' the way out, BusinessToService copies the keys and sequence number and stamps the insert audit
' fields for new rows, taking the staff ID from the instance or, when unset, from the login
' service. On the way in, ServiceToBusiness copies every field, records each in OriginalValues,
' and adds a local-time copy of the insert date.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators

Public Class MFIGroupingTranslator
    Inherits EntityMapperTranslator(Of cMFIGrouping, MFIGrouping)

    ''' <summary>
    ''' Staff ID stamped as inserter on new rows; Guid.Empty means take the logged-in user's ID.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Cache of staff ID to user name, filled from the constructor or on the first GetUserName
    ''' call.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)

#Region "Constructors"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Supplying both values lets translation run without asking the login service.
    ''' </summary>
    Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
        _stfpId = stfpId
        _users = users
    End Sub
#End Region

#Region "Properties"
    Public Overridable Property StfpID() As Guid
        Get
            Return _stfpId
        End Get
        Set(ByVal value As Guid)
            _stfpId = value
        End Set
    End Property

    'If the stfpID is not specified use the current user's stfpID
    Private Function GetStfpID() As Guid
        Dim retID As Guid = Guid.Empty
        ' Nothing and Guid.Empty are the same Guid value, so an unset ID falls back to the current
        ' user's ID from a new LoginService.
        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            Dim svc As ILoginService = New LoginService
            retID = svc.GetStfpID()
        Else
            retID = _stfpId
        End If
        Return retID
    End Function

    Private Function GetUserName(ByVal id As Guid) As String
        Dim retString As String = String.Empty
        ' Loaded once on first use and reused; a Nothing result is retried on the next call, and
        ' unknown IDs give String.Empty.
        If _users Is Nothing Then
            Dim svc As ILoginService = New LoginService
            _users = svc.GetUserNames
        End If
        If Not _users Is Nothing AndAlso
           _users.ContainsKey(id) Then
            retString = _users.Item(id)
        End If
        Return retString

    End Function
#End Region

#Region "Translator"
    Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cMFIGrouping) As MFIGrouping
        Dim retProduct As New MFIGrouping
        retProduct.isNew = value.isNew
        retProduct.isChanged = value.isChanged
        retProduct.ID = value.ID
        retProduct.FI_ID = value.FI_ID
        retProduct.MRx_ID = value.MRx_ID
        retProduct.GroupID = value.GroupID
        retProduct.SequenceNR = value.SequenceNR
        ' New rows get the resolved staff ID as inserter; existing rows keep the inserter they
        ' were loaded with, so saving never rewrites who created the row.
        If value.isNew Then
            retProduct.InsertStfpID = GetStfpID()
        Else
            retProduct.InsertStfpID = value.InsertStfpID
        End If
        If value.isNew Then
            ' Taken in UTC at translation time, so a new row's insert date is the moment it is
            ' sent, not when it was created on the client.
            retProduct.InsertDt = DateTime.UtcNow
        Else
            retProduct.InsertDt = value.InsertDt
        End If
        Return retProduct
    End Function

    Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As MFIGrouping) As cMFIGrouping
        Dim retProduct As New cMFIGrouping
        ' Cleared first so it holds only the values loaded here, keyed by property name.
        retProduct.OriginalValues.Clear()
        retProduct.ID = value.ID
        retProduct.OriginalValues.Add("ID", value.ID)
        retProduct.FI_ID = value.FI_ID
        retProduct.OriginalValues.Add("FI_ID", value.FI_ID)
        retProduct.MRx_ID = value.MRx_ID
        retProduct.OriginalValues.Add("MRx_ID", value.MRx_ID)
        retProduct.GroupID = value.GroupID
        retProduct.OriginalValues.Add("GroupID", value.GroupID)
        retProduct.SequenceNR = value.SequenceNR
        retProduct.OriginalValues.Add("SequenceNR", value.SequenceNR)
        retProduct.InsertStfpID = value.InsertStfpID
        retProduct.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
        retProduct.InsertDt = value.InsertDt
        retProduct.OriginalValues.Add("InsertDt", value.InsertDt)
        ' A display copy in local time, not recorded in OriginalValues.
        retProduct.LocalInsertDt = value.InsertDt.ToLocalTime
        Return retProduct
    End Function
#End Region

End Class
End Namespace
