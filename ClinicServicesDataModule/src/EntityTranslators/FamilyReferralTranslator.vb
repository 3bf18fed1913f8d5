Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
    ''' <summary>
    ''' Maps cFamilyReferral to and from FamilyReferral. It follows the same audit stamping and
    ''' OriginalValues rules as the family member translator.
    ''' </summary>
    Public Class FamilyReferralTranslator
        Inherits EntityMapperTranslator(Of cFamilyReferral, FamilyReferral)

        Private _stfpId As Guid

        Private _users As Dictionary(Of Guid, String)

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Passing a staff id and a user name map here saves the LoginService calls made by
        ''' GetStfpID and GetUserName.
        ''' </summary>
        Public Sub New(stfpId As Guid, users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' A User Id Set on the translator, usually to avoid roundtrips to the db.
        ''' </summary>
        ''' <value></value>
        ''' <returns>System.Guid</returns>
        Public Overridable Property StfpID() As System.Guid
            Set(ByVal value As System.Guid)
                _stfpId = value
            End Set
            Get
                Return _stfpId
            End Get
        End Property

#End Region

        ''' <summary>
        ''' While _stfpId is empty, each call asks a new LoginService. A new record asks twice.
        ''' </summary>
        Private Function GetStfpID() As System.Guid
            Dim id As Guid = Guid.Empty
            If _stfpId.Equals(New System.Guid()) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginService
                id = loginService.GetStfpID()
            Else
                id = _stfpId
            End If
            Return id
        End Function

        ''' <summary>
        ''' The user map is loaded once and reused. If the load returns Nothing it is retried on the
        ''' next call. An unknown id gives an empty string.
        ''' </summary>
        Private Function GetUserName(id As System.Guid) As String
            Dim userName As String = String.Empty
            If Me._users Is Nothing Then
                Dim loginService As ILoginService = New LoginService
                Me._users = loginService.GetUserNames()
            End If
            If Me._users IsNot Nothing AndAlso Me._users.ContainsKey(id) Then
                userName = Me._users(id)
            End If
            Return userName
        End Function

        ''' <summary>
        ''' Writes Business values to Service entity.  Performs translation of basic datatypes.
        ''' </summary>
        ''' <param name="service">Service to use to translate named entities. Must implement 
        ''' <see cref="IEntityTranslatorService"/></param>
        ''' <param name="value">Business entity to translate from.</param>
        ''' <returns>New instance of the service entity.</returns>
        ''' <remarks>If Overridden, replaces base behavior entirely.  NonSerialized properties not translated.</remarks>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cFamilyReferral) As FamilyReferral
            Dim sv As New FamilyReferral
            sv.isNew = value.isNew
            sv.isChanged = value.isChanged

            sv.ID = value.ID
            sv.BFam_ID = value.BFam_ID
            sv.Org_ID = value.Org_ID
            sv.FollowupCd = value.FollowupCd
            sv.TypeCd = value.TypeCd
            sv.SI_ID = value.SI_ID

            ' Only new records get insert stamps. Existing ones keep the loaded values.
            If value.isNew Then
                sv.InsertStfpID = GetStfpID()
            Else
                sv.InsertStfpID = value.InsertStfpID
            End If

            If value.isNew Then
                sv.InsertDt = System.DateTime.UtcNow
            Else
                sv.InsertDt = value.InsertDt
            End If

            If value.isChanged Or value.isNew Then
                sv.ModifyStfpID = GetStfpID()
            Else
                sv.ModifyStfpID = value.ModifyStfpID
            End If

            If value.isChanged Or value.isNew Then
                sv.ModifyDt = System.DateTime.UtcNow
            Else
                sv.ModifyDt = value.ModifyDt
            End If
            ' If the shown local RecordedDt is unchanged from the saved value in local time, the
            ' saved value is sent back untouched, so the date does not drift through repeated
            ' local conversion. There is no empty case here because RecordedDt always holds a
            ' value.
            If value.RecordedDtAsSaved.ToLocalTime.Equals(value.RecordedDt) Then
                sv.RecordedDt = value.RecordedDtAsSaved
            Else
                sv.RecordedDt = value.RecordedDt
            End If

            Return sv
        End Function

        ''' <summary>
        ''' Writes Service values to Business entity.  Performs translation of basic datatypes.
        ''' </summary>
        ''' <param name="service">Service to use to translate named entities. Must implement 
        ''' <see cref="IEntityTranslatorService"/></param>
        ''' <param name="value">Service entity to translate from.</param>
        ''' <returns>New instance of the Business entity. </returns>
        ''' <remarks>If Overridden, replaces base behavior entirely.  NonSerialized properties not translated.</remarks>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As FamilyReferral) As cFamilyReferral
            Dim dr As New cFamilyReferral

            ' OriginalValues is cleared so it reflects this load only. Its keys are the property
            ' names.
            dr.OriginalValues.Clear()
            dr.ID = value.ID
            dr.OriginalValues.Add("ID", value.ID)
            dr.BFam_ID = value.BFam_ID
            dr.OriginalValues.Add("BFam_ID", value.BFam_ID)
            dr.Org_ID = value.Org_ID
            dr.OriginalValues.Add("Org_ID", value.Org_ID)
            dr.FollowupCd = value.FollowupCd
            dr.OriginalValues.Add("FollowupCd", value.FollowupCd)
            dr.TypeCd = value.TypeCd
            dr.OriginalValues.Add("TypeCd", value.TypeCd)
            dr.SI_ID = value.SI_ID
            dr.OriginalValues.Add("SI_ID", value.SI_ID)

            dr.InsertStfpID = value.InsertStfpID
            dr.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            dr.InsertDt = value.InsertDt
            dr.OriginalValues.Add("InsertDt", value.InsertDt)
            dr.LocalInsertDt = value.InsertDt.ToLocalTime

            dr.ModifyStfpID = value.ModifyStfpID
            dr.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            dr.ModifiedUserName = GetUserName(value.ModifyStfpID)

            dr.ModifyDt = value.ModifyDt
            dr.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate uses the UTC day and LocalModifiedDate the local day. They can disagree
            ' near midnight.
            dr.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            dr.LocalModifiedDt = value.ModifyDt.ToLocalTime
            dr.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            ' RecordedDtAsSaved keeps the raw value for the comparison on save. RecordedDtDate
            ' takes the local day, matching RecordedDt.
            dr.RecordedDt = value.RecordedDt.ToLocalTime
            dr.RecordedDtAsSaved = value.RecordedDt
            dr.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
            ' The local-time value is recorded, matching what the user sees and edits.
            dr.OriginalValues.Add("RecordedDt", dr.RecordedDt)

            Return dr
        End Function

    End Class

End Namespace
