' Converts signature capture records between the client entity cSignatureImage and the service
' object SignatureImage. Going out, the image, person, reason and identity fields are copied, and
' isNew decides whether the insert user and insert time are stamped now or kept from the loaded
' record. Coming back, the fields are recorded in OriginalValues and the UTC insert and capture
' times are converted to local time. The untouched service capture time is kept in
' CaptureDtAsSaved. On the next trip out, that saved value is compared with the local CaptureDt to
' decide which of the two is sent.
Option Strict On

Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators

    Public Class SignatureImageTranslator
        Inherits EntityMapperTranslator(Of cSignatureImage, SignatureImage)

        ''' <summary>
        ''' User id to display name map, either passed to the constructor or loaded from
        ''' LoginService.GetUserNames on the first GetUserName call and then reused.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

#Region " Public Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Supplying the user id and name map here spares translation from creating a LoginService
        ''' to get them.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            Me.New()
            _stfpId = stfpId
            _users = users
        End Sub

#End Region

#Region " Public Properties "

        Private _stfpId As Guid
        Public Overridable Property StfpID As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Returns StfpID unless it is Guid.Empty, in which case a new LoginService is asked. The
        ''' result is not cached, so each new record translated with an empty StfpID repeats the
        ''' call.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim idResult As Guid = Guid.Empty

            If Me._stfpId.Equals(Nothing) Or Me._stfpId.Equals(Guid.Empty) Then
                Dim loginService As LoginController.Interface.Services.ILoginService = New LoginController.Services.LoginService
                idResult = loginService.GetStfpID
            Else
                idResult = Me._stfpId
            End If

            Return idResult
        End Function

        ''' <summary>
        ''' Returns an empty string when the id is not in the map or when no map could be obtained.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim result As String = String.Empty

            If _users Is Nothing Then
                Dim loginservice As ILoginService = New LoginService
                _users = loginservice.GetUserNames
            End If

            If Not _users Is Nothing AndAlso _users.ContainsKey(id) Then
                result = _users.Item(id)
            End If

            Return result
        End Function

#End Region

#Region " Translator "

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cSignatureImage) As SignatureImage
            Dim result As New SignatureImage
            result.isNew = value.IsNew
            result.isChanged = value.isChanged

            '  ID
            result.ID = value.ID
            '  State Agency Identifier (TC 429)
            result.BFam_ID = value.BFam_ID
            '  CapturedImage
            result.CapturedImage = value.CapturedImage
            '  Participant Electronic Signature/Print Name (TC 412)
            result.SPP_ID = value.SPP_ID
            '  UserText
            result.UserText = value.UserText
            '  No Signature Reason
            result.NoSignatureReasonCd = value.NoSignatureReasonCd
            '  Owner Type
            result.PersonType = value.PersonType
            '  PersonID (TC 410)
            result.fMem_ID = value.FMem_ID
            '  Proof of Identity
            result.ProofofIdentityCd = value.ProofofIdentityCd

            ' insert user
            '  InsertStfpId
            If value.IsNew Then
                ' An existing record keeps its recorded inserter, so an edit never replaces who
                ' created the signature.
                result.InsertStfpId = GetStfpId()
            Else
                result.InsertStfpId = value.InsertStfpId
            End If

            '  InsertDt
            If value.IsNew Then
                ' Stamped in UTC, matching the ToLocalTime conversion applied to InsertDt when the
                ' record comes back.
                result.InsertDt = DateTime.UtcNow
            Else
                result.InsertDt = value.InsertDt
            End If

            '  Date/Time of Signature Capture (TC 413)
            '  Signature Capture Date/Time Captured (TC 413)
            If value.CaptureDt.HasValue AndAlso value.CaptureDtAsSaved.HasValue _
                    AndAlso value.CaptureDtAsSaved.Value.ToLocalTime.Equals(value.CaptureDt.Value) _
                   OrElse Not value.CaptureDt.HasValue AndAlso Not value.CaptureDtAsSaved.HasValue Then
                ' AndAlso binds tighter than OrElse, so this branch covers two cases: both times
                ' are set and the local view of the saved time equals CaptureDt, or both are
                ' empty. For example, a saved 14:00 UTC appears as 09:00 local at UTC-5; if
                ' CaptureDt is still 09:00, the original 14:00 value is sent back unchanged. When
                ' both are empty, Nothing is sent.
                result.CaptureDt = value.CaptureDtAsSaved
            Else
                ' Reached when the user changed the capture time or only one of the two values is
                ' set; CaptureDt is sent exactly as held on the client.
                result.CaptureDt = value.CaptureDt
            End If

            Return result
        End Function
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As SignatureImage) As cSignatureImage
            Dim result As New cSignatureImage
            ' Cleared first so only the values loaded here are in OriginalValues.
            result.OriginalValues.Clear()
            '  ID
            result.ID = value.ID
            result.OriginalValues.Add("ID", value.ID)
            '  State Agency Identifier (TC 429)
            result.BFam_ID = value.BFam_ID
            result.OriginalValues.Add("BFam_ID", value.BFam_ID)
            '  CapturedImage
            result.CapturedImage = value.CapturedImage
            result.OriginalValues.Add("CapturedImage", value.CapturedImage)
            '  Participant Electronic Signature/Print Name (TC 412)
            result.SPP_ID = value.SPP_ID
            result.OriginalValues.Add("SPP_ID", value.SPP_ID)
            '  UserText
            result.UserText = value.UserText
            result.OriginalValues.Add("UserText", value.UserText)
            '  No Signature Reason
            result.NoSignatureReasonCd = value.NoSignatureReasonCd
            result.OriginalValues.Add("NoSignatureReasonCd", value.NoSignatureReasonCd)
            '  Owner Type
            result.PersonType = value.PersonType
            result.OriginalValues.Add("PersonType", value.PersonType)
            '  PersonID (TC 410)
            result.FMem_ID = value.FMem_ID
            result.OriginalValues.Add("FMem_ID", value.FMem_ID)
            '  Proof of Identity
            result.ProofofIdentityCd = value.ProofofIdentityCd
            result.OriginalValues.Add("ProofofIdentityCd", value.ProofofIdentityCd)

            '  InsertStfpId
            result.InsertStfpId = value.InsertStfpId
            result.OriginalValues.Add("InsertStfpId", value.InsertStfpId)

            '  InsertDt
            result.InsertDt = value.InsertDt
            result.OriginalValues.Add("InsertDt", value.InsertDt)

            result.LocalInsertDt = value.InsertDt.ToLocalTime

            '  Date/Time of Signature Capture (TC 413)
            If value.CaptureDt.HasValue Then
                ' The service value is shown as local time for editing, while CaptureDtAsSaved
                ' keeps the raw value that BusinessToService compares against.
                result.CaptureDt = value.CaptureDt.Value.ToLocalTime
                result.CaptureDtAsSaved = value.CaptureDt
                ' The date comes from the local value, so it matches the local capture time shown.
                result.CaptureDtDate = value.CaptureDt.Value.ToLocalTime.Date
            Else
                result.CaptureDt = value.CaptureDt
                result.CaptureDtAsSaved = value.CaptureDt
                ' Without a capture time there is no date part, so CaptureDtDate is left empty to
                ' match.
                result.CaptureDtDate = Nothing
            End If
            ' Unlike the other fields, this records the local value held in result.CaptureDt
            ' rather than the raw service value.
            result.OriginalValues.Add("CaptureDt", result.CaptureDt)

            Return result
        End Function

#End Region

    End Class

End Namespace
