' Converts application records between the client cApplication entity and the Application service
' object in both directions, together with their participant status and certification child lists.
' BusinessToService stamps insert fields on new records and modify fields on new or changed ones,
' using the constructor-supplied user id or one from a LoginService. ServiceToBusiness fills the
' entity, records loaded values in OriginalValues and looks up the modifying user's name from a
' dictionary cached on the instance. Each of the six dates is held on the entity as a local copy
' plus the stored value and is sent back as stored unless the local copy changed. Child lists,
' current and deleted, are converted through the IEntityTranslatorService passed into each method,
' so their result depends on what that service maps those types to.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.Base
Imports TALMEBEX.Services.Base.BusinessObjects

Namespace EntityTranslators

    ''' <summary>
    ''' _stfpId and _users are shared by both directions; a loaded user dictionary stays on the
    ''' instance for every later ServiceToBusiness call.
    ''' </summary>
    Public Class ApplicationTranslator
        Inherits TALMEBEX.Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cApplication, TALMEBEX.Services.ClinicServices.BusinessObjects.Application)

#Region " Private Class Members "
        ''' <summary>
        ''' Private member for the STFP_ID of the user doing the save
        ''' </summary>
        Private _stfpId As Guid

        ''' <summary>
        ''' Private dictionary of user names
        ''' </summary>
        Private _users As Dictionary(Of System.Guid, String)

#End Region

#Region " Constructors "
        ''' <summary>
        ''' Class Constructor
        ''' </summary>
        Public Sub New()

            ' Leaves _stfpId as Guid.Empty and _users as Nothing, so the user id and names come
            ' from LoginService when first needed.
            MyBase.New()

        End Sub

        ''' <summary>
        ''' Overloaded constructor. Gives the option to provide a user business entity, ID or other information
        ''' that is needed by the translator.
        ''' </summary>
        ''' <param name="stfpId">ID of the logged in user</param>
        ''' <param name="users">List of users</param>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of System.Guid, String))

            MyBase.New()

            ' A supplied dictionary is never refreshed; passing Nothing defers loading to the
            ' first GetUserName call.
            _stfpId = stfpId: _users = users

        End Sub

#End Region

#Region " Public Properties "
        ''' <summary>
        ''' Public STFP_ID member
        ''' </summary>
        ''' <value>ID as GUID</value>
        ''' <returns>ID as GUID</returns>
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                ' GetStfpID reads the field on each call, so a change here affects only records
                ' translated afterwards.
                _stfpId = value
            End Set
        End Property
#End Region

#Region " Private Methods "
        ''' <summary>
        ''' Gets the STFP_ID of the user doing the save, from the login service when none was provided
        ''' </summary>
        ''' <returns>Returns a StfpID as Guid</returns>
        Private Function GetStfpID() As System.Guid
            Dim currentStfpId As System.Guid = System.Guid.Empty

            ' An id still equal to Guid.Empty means none was supplied, so the current user is
            ' fetched from a new LoginService on every call.
            If Me._stfpId.Equals(New System.Guid) OrElse Me._stfpId.Equals(System.Guid.Empty) Then
                Dim tmpStfpId As ILoginService = New LoginService()
                currentStfpId = tmpStfpId.GetStfpID()
            Else
                currentStfpId = _stfpId
            End If

            Return currentStfpId
        End Function

        ''' <summary>
        ''' Maps User StfpId and User Name when present.
        ''' </summary>
        ''' <param name="id">User STFP_ID</param>
        ''' <returns>User Name</returns>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim UserName As String = String.Empty

            ' Get a dictionary of users if one was not already passed
            If (_users Is Nothing) Then
                Dim lLoginService As ILoginService = New LoginService()
                ' Cached for later calls; a Nothing result makes the next call try loading again.
                _users = lLoginService.GetUserNames
            End If

            ' Get the User Name given the User ID
            If _users IsNot Nothing AndAlso
               _users.ContainsKey(id) Then

                ' An unknown id, or no dictionary, returns String.Empty.
                UserName = _users(id)
            End If

            Return UserName
        End Function
#End Region

#Region " Overridden Methods "
        ''' <summary>
        ''' Translates from Application business entity to Application service contract
        ''' </summary>
        ''' <param name="service">Translator Service to establish context</param>
        ''' <param name="value">Application Business Entity</param>
        ''' <returns>Application Service Contract</returns>
        Protected Overrides Function BusinessToService(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As cApplication) As TALMEBEX.Services.ClinicServices.BusinessObjects.Application

            Dim tmpSC As New TALMEBEX.Services.ClinicServices.BusinessObjects.Application

#Region "Contract Set"

            ' These flags decide the audit stamping below and travel with the record to the
            ' service side.
            tmpsc.isNew = value.isNew
            tmpsc.isChanged = value.isChanged

            tmpSC.ID = value.ID
            tmpSC.Part_ID = value.Part_ID
            tmpSC.ApplicationTypeCd = value.ApplicationTypeCd
            ' Only a new record takes the current user and UtcNow as inserter and insert time;
            ' existing records keep what they were loaded with.
            If value.isNew Then
                tmpSC.InsertStfpID = GetStfpID()
            Else
                tmpSC.InsertStfpID = value.InsertStfpID
            End If

            If value.isNew Then
                tmpSC.InsertDt = DateTime.UtcNow
            Else
                tmpSC.InsertDt = value.InsertDt
            End If

            ' A record that is neither new nor changed returns its loaded modifier and time, so
            ' translating it does not restamp it.
            If value.isChanged Or value.isNew Then
                tmpSC.ModifyStfpID = GetStfpID()
            Else
                tmpSC.ModifyStfpID = value.ModifyStfpID
            End If

            If value.isChanged Or value.isNew Then
                tmpSC.ModifyDt = DateTime.UtcNow
            Else
                tmpSC.ModifyDt = value.ModifyDt
            End If
            ' ApplicationDtAsSaved is the stored value and ApplicationDt its local copy; if
            ' converting the stored value to local time still gives ApplicationDt, the stored
            ' value goes back untouched, otherwise the edited value is sent. Example: stored 14:00
            ' UTC loaded in a zone five hours behind UTC shows 09:00; left alone it returns 14:00
            ' UTC, moved to 11:00 it returns 11:00.
            If value.ApplicationDtAsSaved.ToLocalTime().Equals(value.ApplicationDt) Then
                tmpSC.ApplicationDt = value.ApplicationDtAsSaved
            Else
                tmpSC.ApplicationDt = value.ApplicationDt
            End If

            ' For nullable dates: both present and matching sends the stored value; either present
            ' sends the edited one, so clearing a loaded date sends Nothing; neither present sends
            ' Nothing.
            If value.VOCLastCertBegDt.HasValue AndAlso value.VOCLastCertBegDtAsSaved.HasValue AndAlso value.VOCLastCertBegDtAsSaved.Value.ToLocalTime().Equals(value.VOCLastCertBegDt.Value) Then
                tmpSC.VOCLastCertBegDt = value.VOCLastCertBegDtAsSaved
            ElseIf value.VOCLastCertBegDt.HasValue OrElse value.VOCLastCertBegDtAsSaved.HasValue Then
                tmpSC.VOCLastCertBegDt = value.VOCLastCertBegDt
            Else
                tmpSC.VOCLastCertBegDt = value.VOCLastCertBegDtAsSaved
            End If
            ' VOCLastCertEndDt follows the same three-way rule as VOCLastCertBegDt.
            If value.VOCLastCertEndDt.HasValue AndAlso value.VOCLastCertEndDtAsSaved.HasValue AndAlso value.VOCLastCertEndDtAsSaved.Value.ToLocalTime().Equals(value.VOCLastCertEndDt.Value) Then
                tmpSC.VOCLastCertEndDt = value.VOCLastCertEndDtAsSaved
            ElseIf value.VOCLastCertEndDt.HasValue OrElse value.VOCLastCertEndDtAsSaved.HasValue Then
                tmpSC.VOCLastCertEndDt = value.VOCLastCertEndDt
            Else
                tmpSC.VOCLastCertEndDt = value.VOCLastCertEndDtAsSaved
            End If
            ' VOCBenefitStartDt follows the same three-way rule.
            If value.VOCBenefitStartDt.HasValue AndAlso value.VOCBenefitStartDtAsSaved.HasValue AndAlso value.VOCBenefitStartDtAsSaved.Value.ToLocalTime().Equals(value.VOCBenefitStartDt.Value) Then
                tmpSC.VOCBenefitStartDt = value.VOCBenefitStartDtAsSaved
            ElseIf value.VOCBenefitStartDt.HasValue OrElse value.VOCBenefitStartDtAsSaved.HasValue Then
                tmpSC.VOCBenefitStartDt = value.VOCBenefitStartDt
            Else
                tmpSC.VOCBenefitStartDt = value.VOCBenefitStartDtAsSaved
            End If
            ' VOCBenefitEndDt follows the same three-way rule.
            If value.VOCBenefitEndDt.HasValue AndAlso value.VOCBenefitEndDtAsSaved.HasValue AndAlso value.VOCBenefitEndDtAsSaved.Value.ToLocalTime().Equals(value.VOCBenefitEndDt.Value) Then
                tmpSC.VOCBenefitEndDt = value.VOCBenefitEndDtAsSaved
            ElseIf value.VOCBenefitEndDt.HasValue OrElse value.VOCBenefitEndDtAsSaved.HasValue Then
                tmpSC.VOCBenefitEndDt = value.VOCBenefitEndDt
            Else
                tmpSC.VOCBenefitEndDt = value.VOCBenefitEndDtAsSaved
            End If
            ' ApplicationEndDt follows the same rule; an entity that never had an end date sends
            ' Nothing.
            If value.ApplicationEndDt.HasValue AndAlso value.ApplicationEndDtAsSaved.HasValue AndAlso value.ApplicationEndDtAsSaved.Value.ToLocalTime().Equals(value.ApplicationEndDt.Value) Then
                tmpSC.ApplicationEndDt = value.ApplicationEndDtAsSaved
            ElseIf value.ApplicationEndDt.HasValue OrElse value.ApplicationEndDtAsSaved.HasValue Then
                tmpSC.ApplicationEndDt = value.ApplicationEndDt
            Else
                tmpSC.ApplicationEndDt = value.ApplicationEndDtAsSaved
            End If

            ' Each entity list is cast to List, copied to an array and handed to the translator
            ' service, which converts it element by element; the cast requires the property to be
            ' a non-null List of that element type, or the cast or ToArray throws.
            tmpSC.ParticipantStatusList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantStatus())(CType(value.cParticipantStatusList, List(Of cParticipantStatus)).ToArray())
            ' Deleted children are translated separately from current ones, so the service side
            ' receives removals as their own list rather than inferring them.
            tmpSC.ParticipantStatusDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantStatus())(CType(value.cParticipantStatusDeletedList, List(Of cParticipantStatus)).ToArray())
            tmpSC.CertificationList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.Certification())(CType(value.cCertificationList, List(Of cCertification)).ToArray())
            tmpSC.CertificationDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.Certification())(CType(value.cCertificationDeletedList, List(Of cCertification)).ToArray())
#End Region

            Return tmpSC
        End Function

        ''' <summary>
        ''' Translates from Application service contract to Application business entity
        ''' </summary>
        ''' <param name="service">Translator Service to establish context</param>
        ''' <param name="value">Application Service Contract</param>
        ''' <returns>Application Business Entity</returns>
        Protected Overrides Function ServiceToBusiness(ByVal service As TALMEBEX.Infrastructure.Interface.Services.IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.Application) As cApplication

            Dim tmpBO As New cApplication

#Region "Business Set"

            ' Cleared first so OriginalValues holds only what this call loads, keyed by property
            ' name.
            tmpBO.OriginalValues.Clear()

            tmpBO.ID = value.ID
            tmpBO.OriginalValues.Add("ID", value.ID)
            tmpBO.Part_ID = value.Part_ID
            tmpBO.OriginalValues.Add("Part_ID", value.Part_ID)
            tmpBO.ApplicationTypeCd = value.ApplicationTypeCd
            tmpBO.OriginalValues.Add("ApplicationTypeCd", value.ApplicationTypeCd)
            tmpBO.InsertStfpID = value.InsertStfpID
            tmpBO.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            tmpBO.InsertDt = value.InsertDt
            tmpBO.OriginalValues.Add("InsertDt", value.InsertDt)
            ' The raw InsertDt is what gets saved and recorded; LocalInsertDt is a local-time copy
            ' only.
            tmpBO.LocalInsertDt = value.InsertDt.ToLocalTime
            tmpBO.ModifyStfpID = value.ModifyStfpID
            tmpBO.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' The name comes from the cached dictionary, loading it on the first call; an unknown
            ' modifier gives an empty name.
            tmpBO.ModifiedUserName = GetUserName(value.ModifyStfpID)
            tmpBO.ModifyDt = value.ModifyDt
            tmpBO.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate formats the raw value and LocalModifiedDate the local one, so they can
            ' differ by a day near midnight; "/" in these formats becomes the culture's date
            ' separator.
            tmpBO.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")

            tmpBO.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            tmpBO.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")

            tmpBO.ApplicationDt = value.ApplicationDt.ToLocalTime
            ' Kept as received so BusinessToService can detect whether the user changed
            ' ApplicationDt.
            tmpBO.ApplicationDtAsSaved = value.ApplicationDt
            ' This is the date of the local copy, so it matches the day ApplicationDt shows.
            tmpBO.ApplicationDtDate = value.ApplicationDt.ToLocalTime.Date
            ' OriginalValues records the local copy, matching the ApplicationDt property rather
            ' than the stored value.
            tmpBO.OriginalValues.Add("ApplicationDt", tmpBO.ApplicationDt)
            ' With a value, the local copy, the stored value and the local date are all filled.
            ' Without one, all three are Nothing.
            If value.VOCLastCertBegDt.HasValue Then
                ' The AsSaved value set on the next line is what BusinessToService compares
                ' against this local copy.
                tmpBO.VOCLastCertBegDt = value.VOCLastCertBegDt.Value.ToLocalTime()
                tmpBO.VOCLastCertBegDtAsSaved = value.VOCLastCertBegDt
                tmpBO.VOCLastCertBegDtDate = value.VOCLastCertBegDt.Value.ToLocalTime.Date
            Else
                tmpBO.VOCLastCertBegDt = value.VOCLastCertBegDt
                tmpBO.VOCLastCertBegDtAsSaved = value.VOCLastCertBegDt
                tmpBO.VOCLastCertBegDtDate = Nothing
            End If
            ' Each nullable date records its local copy, or Nothing, in OriginalValues.
            tmpBO.OriginalValues.Add("VOCLastCertBegDt", tmpBO.VOCLastCertBegDt)
            If value.VOCLastCertEndDt.HasValue Then
                tmpBO.VOCLastCertEndDt = value.VOCLastCertEndDt.Value.ToLocalTime()
                tmpBO.VOCLastCertEndDtAsSaved = value.VOCLastCertEndDt
                tmpBO.VOCLastCertEndDtDate = value.VOCLastCertEndDt.Value.ToLocalTime.Date
            Else
                tmpBO.VOCLastCertEndDt = value.VOCLastCertEndDt
                tmpBO.VOCLastCertEndDtAsSaved = value.VOCLastCertEndDt
                tmpBO.VOCLastCertEndDtDate = Nothing
            End If
            tmpBO.OriginalValues.Add("VOCLastCertEndDt", tmpBO.VOCLastCertEndDt)
            If value.VOCBenefitStartDt.HasValue Then
                tmpBO.VOCBenefitStartDt = value.VOCBenefitStartDt.Value.ToLocalTime()
                tmpBO.VOCBenefitStartDtAsSaved = value.VOCBenefitStartDt
                tmpBO.VOCBenefitStartDtDate = value.VOCBenefitStartDt.Value.ToLocalTime.Date
            Else
                tmpBO.VOCBenefitStartDt = value.VOCBenefitStartDt
                tmpBO.VOCBenefitStartDtAsSaved = value.VOCBenefitStartDt
                tmpBO.VOCBenefitStartDtDate = Nothing
            End If
            tmpBO.OriginalValues.Add("VOCBenefitStartDt", tmpBO.VOCBenefitStartDt)
            If value.VOCBenefitEndDt.HasValue Then
                tmpBO.VOCBenefitEndDt = value.VOCBenefitEndDt.Value.ToLocalTime()
                tmpBO.VOCBenefitEndDtAsSaved = value.VOCBenefitEndDt
                tmpBO.VOCBenefitEndDtDate = value.VOCBenefitEndDt.Value.ToLocalTime.Date
            Else
                tmpBO.VOCBenefitEndDt = value.VOCBenefitEndDt
                tmpBO.VOCBenefitEndDtAsSaved = value.VOCBenefitEndDt
                tmpBO.VOCBenefitEndDtDate = Nothing
            End If
            ' Recorded after the branch so the entry reflects the value just set, including
            ' Nothing.
            tmpBO.OriginalValues.Add("VOCBenefitEndDt", tmpBO.VOCBenefitEndDt)
            If value.ApplicationEndDt.HasValue Then
                tmpBO.ApplicationEndDt = value.ApplicationEndDt.Value.ToLocalTime()
                tmpBO.ApplicationEndDtAsSaved = value.ApplicationEndDt
                tmpBO.ApplicationEndDtDate = value.ApplicationEndDt.Value.ToLocalTime.Date
            Else
                tmpBO.ApplicationEndDt = value.ApplicationEndDt
                tmpBO.ApplicationEndDtAsSaved = value.ApplicationEndDt
                tmpBO.ApplicationEndDtDate = Nothing
            End If
            ' ApplicationEndDt is recorded like the other nullable dates.
            tmpBO.OriginalValues.Add("ApplicationEndDt", tmpBO.ApplicationEndDt)

            ' The service returns an array of entities, which is wrapped in a new ClientList so
            ' the entity holds its own list type.
            tmpBO.cParticipantStatusList = New Infrastructure.Interface.BusinessEntities.ClientList(Of [Interface].BusinessEntities.cParticipantStatus)(service.Translate(Of [Interface].BusinessEntities.cParticipantStatus())(value.ParticipantStatusList))
            tmpBO.cParticipantStatusDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of [Interface].BusinessEntities.cParticipantStatus)(service.Translate(Of [Interface].BusinessEntities.cParticipantStatus())(value.ParticipantStatusDeletedList))
            tmpBO.cCertificationList = New Infrastructure.Interface.BusinessEntities.ClientList(Of [Interface].BusinessEntities.cCertification)(service.Translate(Of [Interface].BusinessEntities.cCertification())(value.CertificationList))
            ' Deleted certifications are wrapped the same way, keeping current and deleted
            ' children in separate lists as on the service side.
            tmpBO.cCertificationDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of [Interface].BusinessEntities.cCertification)(service.Translate(Of [Interface].BusinessEntities.cCertification())(value.CertificationDeletedList))

#End Region

            Return tmpBO
        End Function
#End Region

    End Class

End Namespace
