' Converts food-item records in both directions between the client entity and the clinic-services
' object, through the BusinessToService and ServiceToBusiness overrides of the
' EntityMapperTranslator base. Outbound, the isNew and isChanged flags and fifteen item fields are
' copied one to one, with no audit columns and no staff stamping. Inbound, the same fifteen fields
' are copied back, and each value is also recorded in OriginalValues under a key that spells its
' property name. The only instance state the mappings touch is nothing beyond the objects passed
' in, so one translator can convert many records in any order.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators

Public Class FIFoodItemTranslator
    Inherits EntityMapperTranslator(Of cFIFoodItem, TALMEBEX.Services.ClinicServices.BusinessObjects.FIFoodItem)

#Region "Instance Variables"
    ''' <summary>
    ''' Holds the staff id exposed through StfpID. The parameterless constructor leaves it as
    ''' Guid.Empty.
    ''' </summary>
    Private _stfpId As System.Guid
    Private _users As System.Collections.Generic.Dictionary(Of Guid, String)

#End Region
#Region "Constructors"
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Stores the given id and name map as they are. The mapping overrides read neither, so a
    ''' translator built either way converts records identically.
    ''' </summary>
    Public Sub New(ByVal stfpId As System.Guid, ByVal users As Generic.Dictionary(Of Guid, String))
        Me._stfpId = stfpId
        Me._users = users
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' If property is not set as public then simply assign private property to public property
    ''' </summary>
    Public Overridable Property StfpID() As System.Guid
        Get
            ' Returns whatever was last set or passed to the constructor, with no lookup or
            ' default applied.
            Return Me._stfpId
        End Get
        Set(ByVal value As System.Guid)
            Me._stfpId = value
        End Set
    End Property

    Private Function GetStfpID() As Guid
        Dim value As Guid = Guid.Empty
        If Me._stfpId.Equals(Nothing) OrElse Me._stfpId.Equals(Guid.Empty) Then
            Dim loginService As ILoginService = New LoginController.Services.LoginService()
            value = loginService.GetStfpID
        Else
            value = Me._stfpId
        End If
        Return value
    End Function

    Private Function GetUserName(id As Guid) As String
        Dim user As String = String.Empty
        If Me._users Is Nothing Then
            Dim loginService As ILoginService = New LoginController.Services.LoginService()
            Me._users = loginService.GetUserNames
        End If
        If Me._users IsNot Nothing AndAlso Me._users.ContainsKey(id) Then
            user = Me._users(id)
        End If
        Return user
    End Function
#End Region

#Region "Protected Methods"
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cFIFoodItem) As TALMEBEX.Services.ClinicServices.BusinessObjects.FIFoodItem
        Dim rtnValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.FIFoodItem()
        With value
            ' Copies the flags unchanged. Unlike the audited translators, this direction writes no
            ' insert or modify stamps, so the outbound object carries only what the entity already
            ' holds.
            rtnValue.isNew = .isNew
            rtnValue.isChanged = .isChanged

            ' Each field is a straight assignment with no conversion, so null strings and zero
            ' values travel through as they are.
            rtnValue.SRX_ID = .SRX_ID
            rtnValue.FoodCategoryID = .FoodCategoryID
            rtnValue.CategoryNr = .CategoryNr
            rtnValue.CategoryName = .CategoryName
            rtnValue.SubcategoryNr = .SubcategoryNr
            rtnValue.SubCategoryName = .SubCategoryName
            rtnValue.UOMCd = .UOMCd
            rtnValue.ContainerID = .ContainerID
            rtnValue.FIDc = .FIDc
            rtnValue.DirectShipCandidateIn = .DirectShipCandidateIn
            rtnValue.ContainerSizeCd = .ContainerSizeCd
            rtnValue.Status = .Status
            rtnValue.SFI_ID = .SFI_ID
            rtnValue.FISeqNr = .FISeqNr
            rtnValue.ItemQt = .ItemQt

        End With

        Return rtnValue

    End Function

    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As TALMEBEX.Services.ClinicServices.BusinessObjects.FIFoodItem) As cFIFoodItem
        Dim rtnValue As New cFIFoodItem()
        With rtnValue
            ' Cleared first so that it holds only the values read in this call, even if the
            ' entity's constructor had seeded it.
            .OriginalValues.Clear()

            ' Inside the With block, rtnValue and the leading dot name the same new object. Each
            ' assignment is therefore paired with an Add of the same value under that property's
            ' name.
            rtnValue.SRX_ID = value.SRX_ID
            .OriginalValues.Add("SRX_ID", value.SRX_ID)
            rtnValue.FoodCategoryID = value.FoodCategoryID
            .OriginalValues.Add("FoodCategoryID", value.FoodCategoryID)
            rtnValue.CategoryNr = value.CategoryNr
            .OriginalValues.Add("CategoryNr", value.CategoryNr)
            rtnValue.CategoryName = value.CategoryName
            .OriginalValues.Add("CategoryName", value.CategoryName)
            rtnValue.SubcategoryNr = value.SubcategoryNr
            .OriginalValues.Add("SubcategoryNr", value.SubcategoryNr)
            rtnValue.SubCategoryName = value.SubCategoryName
            .OriginalValues.Add("SubCategoryName", value.SubCategoryName)
            rtnValue.UOMCd = value.UOMCd
            ' The string key must match the property name exactly. Renaming a property without
            ' changing its key leaves OriginalValues under the old name.
            .OriginalValues.Add("UOMCd", value.UOMCd)
            rtnValue.ContainerID = value.ContainerID
            .OriginalValues.Add("ContainerID", value.ContainerID)
            rtnValue.FIDc = value.FIDc
            .OriginalValues.Add("FIDc", value.FIDc)
            rtnValue.DirectShipCandidateIn = value.DirectShipCandidateIn
            .OriginalValues.Add("DirectShipCandidateIn", value.DirectShipCandidateIn)
            rtnValue.ContainerSizeCd = value.ContainerSizeCd
            .OriginalValues.Add("ContainerSizeCd", value.ContainerSizeCd)
            rtnValue.Status = value.Status
            .OriginalValues.Add("Status", value.Status)
            rtnValue.SFI_ID = value.SFI_ID
            .OriginalValues.Add("SFI_ID", value.SFI_ID)
            rtnValue.FISeqNr = value.FISeqNr
            .OriginalValues.Add("FISeqNr", value.FISeqNr)
            rtnValue.ItemQt = value.ItemQt
            ' After this, OriginalValues has fifteen entries, one per copied field, all equal to
            ' the values just assigned.
            .OriginalValues.Add("ItemQt", value.ItemQt)

        End With

        Return rtnValue
    End Function

#End Region


End Class

End Namespace
