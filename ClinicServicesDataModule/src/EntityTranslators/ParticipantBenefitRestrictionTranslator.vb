' Translates participant benefit restriction records both ways between the
' cParticipantBenefitRestriction entity and the ParticipantBenefitRestriction service object,
' through overrides of EntityMapperTranslator. BusinessToService copies the data fields and fills
' the insert and modify audit stamps from the isNew and isChanged flags, with the staff id from
' GetStfpID. ServiceToBusiness copies each field, records the service values in OriginalValues,
' and adds local-time and formatted display values plus the modifier's name from GetUserName.
' _stfpId feeds the audit stamps, and _users holds the name lookup once it is loaded.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators

Namespace EntityTranslators

Public Class ParticipantBenefitRestrictionTranslator
    Inherits EntityMapperTranslator(Of cParticipantBenefitRestriction, ParticipantBenefitRestriction)

#Region " Private Fields "

    ''' <summary>
    ''' Staff id written into audit stamps; while it is Guid.Empty, which is what the parameterless
    ''' constructor leaves, GetStfpID asks the login service instead.
    ''' </summary>
    Private _stfpId As Guid
    ''' <summary>
    ''' Staff id to user name map for ModifiedUserName; Nothing means GetUserName loads it on first
    ''' use and then keeps it.
    ''' </summary>
    Private _users As Dictionary(Of Guid, String)

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the ParticipantBenefitRestrictionTranslator class, configured for service -> business conversion
    ''' </summary>
    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the ParticipantBenefitRestrictionTranslator class, configured for business -> service conversion
    ''' </summary>
    Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
        _stfpId = stfpId
        _users = users
    End Sub

#End Region

#Region " Public Properties "

    Public Overridable Property StfpID As Guid
        Get
            Return _stfpId
        End Get
        Set(value As Guid)
            _stfpId = value
        End Set
    End Property

#End Region

#Region " Private Methods "

    Private Function GetStfpID() As Guid
        Dim currentStfpId As Guid = Guid.Empty

        ' For a Guid, Nothing equals Guid.Empty, so both tests catch the same case. The service
        ' result is not stored in _stfpId, so each stamp on a translator without an id makes a new
        ' login service call.
        If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
            currentStfpId = CType(New LoginController.Services.LoginService(), LoginController.Interface.Services.ILoginService).GetStfpID()
        Else
            currentStfpId = _stfpId

        End If

        Return currentStfpId
    End Function

    Private Function GetUserName(id As Guid) As String
        Dim userName As String = String.Empty

        ' Loads the names once per translator; if the service returns Nothing, the next call tries
        ' again.
        If _users Is Nothing Then
            Dim logonService As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService()
            _users = logonService.GetUserNames()
        End If

        ' An unknown id, or a map that could not be loaded, gives an empty string rather than an
        ' error.
        If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
            userName = _users(id)
        End If

        Return userName

    End Function
#End Region

#Region "Protected Overrides"
    ''' <summary>
    ''' Converts the specified business entity object to the corresponding service layer business object
    ''' </summary>
    ''' <param name="service">Provides reference to data provider methods</param>
    ''' <param name="value">The value to be converted</param>
    ''' <returns>The converted object</returns>
    Protected Overrides Function BusinessToService(service As IEntityTranslatorService, value As cParticipantBenefitRestriction) As ParticipantBenefitRestriction
        Dim benefitRestriction As New ParticipantBenefitRestriction()

        benefitRestriction.isNew = value.isNew
        benefitRestriction.isChanged = value.isChanged

        benefitRestriction.ID = value.ID
        benefitRestriction.Part_ID = value.Part_ID
        benefitRestriction.NoFoodIn = value.NoFoodIn
        benefitRestriction.Comment = value.Comment

        ' Insert stamps are set only for new records; existing ones pass through the values read
        ' from the service, so creator and creation time survive updates.
        If value.isNew Then
            benefitRestriction.InsertStfpID = GetStfpID()
        Else
            benefitRestriction.InsertStfpID = value.InsertStfpID
        End If

        If value.isNew Then
            benefitRestriction.InsertDt = Date.UtcNow
        Else
            benefitRestriction.InsertDt = value.InsertDt
        End If

        ' Modify stamps are refreshed for changed or new records. A changed existing record keeps
        ' its insert stamp but gets fresh modify ones, and an unchanged record passes all four
        ' stamps through.
        If value.isChanged Or value.isNew Then
            benefitRestriction.ModifyStfpID = GetStfpID()
        Else
            benefitRestriction.ModifyStfpID = value.ModifyStfpID
        End If

        If value.isChanged Or value.isNew Then
            benefitRestriction.ModifyDt = Date.UtcNow
        Else
            benefitRestriction.ModifyDt = value.ModifyDt
        End If

        Return CType(benefitRestriction, ParticipantBenefitRestriction)
    End Function

    ''' <summary>
    ''' Converts the specified service layer business object to the corresponding business entity object
    ''' </summary>
    ''' <param name="service">Provides reference to data provider methods</param>
    ''' <param name="value">The value to be converted</param>
    ''' <returns>The converted object</returns>
    Protected Overrides Function ServiceToBusiness(service As IEntityTranslatorService, value As ParticipantBenefitRestriction) As cParticipantBenefitRestriction
        Dim benefitRestriction As New cParticipantBenefitRestriction()

        'Remove all items from the original values.
        benefitRestriction.OriginalValues.Clear()

        benefitRestriction.ID = value.ID
        ' Each persisted field goes into OriginalValues under its property name with the service
        ' value; the derived display fields below are not added.
        benefitRestriction.OriginalValues.Add("ID", value.ID)

        benefitRestriction.Part_ID = value.Part_ID
        benefitRestriction.OriginalValues.Add("Part_ID", value.Part_ID)

        benefitRestriction.NoFoodIn = value.NoFoodIn
        benefitRestriction.OriginalValues.Add("NoFoodIn", value.NoFoodIn)

        benefitRestriction.Comment = value.Comment
        benefitRestriction.OriginalValues.Add("Comment", value.Comment)

        benefitRestriction.InsertStfpID = value.InsertStfpID
        benefitRestriction.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

        benefitRestriction.InsertDt = value.InsertDt
        benefitRestriction.OriginalValues.Add("InsertDt", value.InsertDt)
        benefitRestriction.LocalInsertDt = value.InsertDt.ToLocalTime()

        benefitRestriction.ModifyStfpID = value.ModifyStfpID
        benefitRestriction.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
        benefitRestriction.ModifiedUserName = GetUserName(value.ModifyStfpID)

        benefitRestriction.ModifyDt = value.ModifyDt
        benefitRestriction.OriginalValues.Add("ModifyDt", value.ModifyDt)
        ' ModifiedDate formats ModifyDt as read, while LocalModifiedDate formats its local
        ' conversion, so with a non-zero local offset the two can show different days near
        ' midnight.
        benefitRestriction.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
        benefitRestriction.LocalModifiedDt = value.ModifyDt.ToLocalTime()
        benefitRestriction.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

        Return benefitRestriction
    End Function

#End Region

End Class

End Namespace
