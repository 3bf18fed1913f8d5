' Converts completed-NtrEd records between the client business entity cCompletedNtrEd and the
' service object CompletedNtrEd, in both directions. BusinessToService stamps the insert and
' modify audit fields with the current staff id and UTC time, sends back the saved RecordedDt when
' the user left it unchanged, and hands the four child lists to the supplied translator service.
' ServiceToBusiness converts dates to local time and records each loaded value in OriginalValues.
' Both directions share _stfpId and _users; these come from the constructor or are fetched on
' demand from a new LoginService.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators

    ''' <summary>
    ''' A translator class to map between a BusinessEntity and ServiceObject with the same properties and property names.
    ''' </summary>
    Public Class CompletedNtrEdTranslator
        Inherits Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of cCompletedNtrEd, TALMEBEX.Services.ClinicServices.BusinessObjects.CompletedNtrEd)

#Region " Class Properties and Constructor "

        ''' <summary>
        ''' With this constructor _stfpId stays Guid.Empty and _users stays Nothing, so the staff id
        ''' and user names always come from LoginService.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Supplying the staff id and name map up front avoids the LoginService calls. Passing
        ''' Guid.Empty still makes GetStfpID fall back to LoginService, and passing Nothing makes
        ''' GetUserName load the names itself.
        ''' </summary>
        Public Sub New(stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub

        ''' <summary>
        ''' Returns the stored staff id when one is set and otherwise asks LoginService. The fetched
        ''' id is not cached, so each call made while _stfpId is empty creates a new LoginService.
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
        ''' Loads the id-to-name map from LoginService on the first call only if none was supplied,
        ''' then keeps it in _users for later calls on this instance. An id missing from the map, or
        ''' a map that is still Nothing, yields String.Empty.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String

            Dim result As String = String.Empty

            If _users Is Nothing Then

                Dim loginSvc As ILoginService = New LoginService
                _users = loginSvc.GetUserNames()

            End If

            If Not _users Is Nothing AndAlso _users.ContainsKey(id) Then

                result = _users(id)
            End If

            Return result

        End Function

        ''' <summary>
        ''' Backing field for StfpID. GetStfpID treats Guid.Empty here as "not set".
        ''' </summary>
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

        ''' <summary>
        ''' Map of staff id to display name used for ModifiedUserName. It is either supplied by the
        ''' constructor or filled lazily by GetUserName.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

#End Region

        ''' <summary>
        ''' Supply the overriding mapping method to translate a Business Entity to a Service Object
        ''' </summary>
        ''' <param name="service">An instance of the translator service.  Used to translate
        ''' any related objects to other service objects.</param>
        ''' <param name="value">The Business Entity to translate</param>
        ''' <returns>A Service Object</returns>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cCompletedNtrEd) As TALMEBEX.Services.ClinicServices.BusinessObjects.CompletedNtrEd

            Dim returnValue As New TALMEBEX.Services.ClinicServices.BusinessObjects.CompletedNtrEd()

            returnValue.isNew = value.isNew
            returnValue.isChanged = value.isChanged

            returnValue.ID = value.ID
            returnValue.Part_ID = value.Part_ID
            returnValue.HighRiskFollowUpIn = value.HighRiskFollowUpIn
            returnValue.RefusedIn = value.RefusedIn
            ' The modify audit fields are restamped for new or changed records, while unchanged
            ' records keep their stored values. Each stamp calls GetStfpID, so one translation may
            ' call LoginService twice.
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
            ' The insert audit fields are set only for new records, so editing an existing record
            ' never alters who created it or when.
            If value.isNew Then
                returnValue.InsertStfpID = GetStfpID
            Else
                returnValue.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                returnValue.InsertDt = DateTime.UtcNow
            Else
                returnValue.InsertDt = value.InsertDt
            End If
            returnValue.LA_ID = value.LA_ID
            ' If the saved value and the current RecordedDt are the same instant, the saved value
            ' is sent back with its original offset. For example, saved 10:00 +00:00 shown as
            ' 05:00 -05:00 and left untouched sends 10:00 +00:00. If it was edited to 06:00
            ' -05:00, the instants differ and the edited value is sent.
            Dim dtoFix As DateTimeOffset = value.RecordedDtAsSaved
            dtoFix = dtoFix.ToLocalTime
            If dtoFix.Equals(value.RecordedDt) Then
                returnValue.RecordedDt = value.RecordedDtAsSaved
            Else
                returnValue.RecordedDt = value.RecordedDt
            End If

            ' Both the live and the deleted child lists are sent, so removals made on the client
            ' reach the service side. Each list is turned into an array, so these lists must not
            ' be Nothing.
            returnValue.ParticipantCounselingPointList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantCounselingPoint())(value.cParticipantCounselingPointList.ToArray)      'One-to-children
            returnValue.ParticipantCounselingPointDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantCounselingPoint())(value.cParticipantCounselingPointDeletedList.ToArray)      'One-to-children
            returnValue.ParticipantPamphletList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantPamphlet())(value.cParticipantPamphletList.ToArray)      'One-to-children
            returnValue.ParticipantPamphletDeletedList = service.Translate(Of TALMEBEX.Services.ClinicServices.BusinessObjects.ParticipantPamphlet())(value.cParticipantPamphletDeletedList.ToArray)      'One-to-children

            Return returnValue

        End Function

        ''' <summary>
        ''' Supply the overriding mapping method to translate a Service Object to a Business Entity
        ''' </summary>
        ''' <param name="service">An instance of the translator service.  Used to translate
        ''' any related objects to other service objects.</param>
        ''' <param name="value">The Service Object to translate</param>
        ''' <returns>A Business Entity</returns>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TALMEBEX.Services.ClinicServices.BusinessObjects.CompletedNtrEd) As cCompletedNtrEd

            ' Builds a fresh entity and fills OriginalValues, keyed by property name, alongside
            ' each mapped property.
            Dim returnValue As New cCompletedNtrEd()

            returnValue.OriginalValues.Clear()

            returnValue.ID = value.ID
            returnValue.OriginalValues.Add("ID", value.ID)

            returnValue.Part_ID = value.Part_ID
            returnValue.OriginalValues.Add("Part_ID", value.Part_ID)

            returnValue.HighRiskFollowUpIn = value.HighRiskFollowUpIn
            returnValue.OriginalValues.Add("HighRiskFollowUpIn", value.HighRiskFollowUpIn)

            returnValue.RefusedIn = value.RefusedIn
            returnValue.OriginalValues.Add("RefusedIn", value.RefusedIn)

            returnValue.ModifyStfpID = value.ModifyStfpID
            returnValue.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Falls back to an empty name when the modifier id is not in the map.
            returnValue.ModifiedUserName = GetUserName(value.ModifyStfpID)

            returnValue.ModifyDt = value.ModifyDt
            returnValue.OriginalValues.Add("ModifyDt", value.ModifyDt)

            ' ModifiedDate is formatted in ModifyDt's own offset, while the Local* values are
            ' converted first, so the two dates can differ. For example, 23:30 +00:00 read in a
            ' +09:00 zone becomes 08:30 on the next day.
            returnValue.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            returnValue.LocalModifiedDt = value.ModifyDt.ToLocalTime
            returnValue.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")
            returnValue.InsertStfpID = value.InsertStfpID
            returnValue.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            returnValue.InsertDt = value.InsertDt
            returnValue.OriginalValues.Add("InsertDt", value.InsertDt)
            returnValue.LocalInsertDt = value.InsertDt.ToLocalTime
            returnValue.LA_ID = value.LA_ID
            returnValue.OriginalValues.Add("LA_ID", value.LA_ID)

            ' The entity holds local time for display, while RecordedDtAsSaved keeps the service
            ' value for the comparison in BusinessToService. OriginalValues records the local
            ' value.
            returnValue.RecordedDt = value.RecordedDt.ToLocalTime
            returnValue.RecordedDtAsSaved = value.RecordedDt
            returnValue.RecordedDtDate = value.RecordedDt.ToLocalTime.Date
            returnValue.OriginalValues.Add("RecordedDt", returnValue.RecordedDt)

            ' Each child array is translated by the service and wrapped in a ClientList, mirroring
            ' the four lists sent out in BusinessToService.
            Dim cParticipantCounselingPointList() As cParticipantCounselingPoint = service.Translate(Of cParticipantCounselingPoint())(value.ParticipantCounselingPointList)         'One-to-children
            returnValue.cParticipantCounselingPointList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantCounselingPoint)(cParticipantCounselingPointList)
            Dim cParticipantCounselingPointDeletedList() As cParticipantCounselingPoint = service.Translate(Of cParticipantCounselingPoint())(value.ParticipantCounselingPointDeletedList)         'One-to-children
            returnValue.cParticipantCounselingPointDeletedList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantCounselingPoint)(cParticipantCounselingPointDeletedList)
            Dim cParticipantPamphletList() As cParticipantPamphlet = service.Translate(Of cParticipantPamphlet())(value.ParticipantPamphletList)         'One-to-children
            returnValue.cParticipantPamphletList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantPamphlet)(cParticipantPamphletList)
            Dim cParticipantPamphletDeletedList() As cParticipantPamphlet = service.Translate(Of cParticipantPamphlet())(value.ParticipantPamphletDeletedList)         'One-to-children
            returnValue.cParticipantPamphletDeletedList = New TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantPamphlet)(cParticipantPamphletDeletedList)

            Return returnValue

        End Function

    End Class

End Namespace
