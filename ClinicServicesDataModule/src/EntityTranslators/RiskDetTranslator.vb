' Converts one risk detail record between the client-side cRiskDet and the service-side RiskDet,
' running inside the shared EntityMapperTranslator framework. BusinessToService stamps insert and
' modify audit fields on new or changed records. It uses a staff ID held by the translator, or one
' fetched from LoginService when none was supplied. ServiceToBusiness copies every field and
' records each one in OriginalValues. It also derives local-time and display fields, and resolves
' the modifying user's name from a user dictionary that is loaded lazily and then reused by later
' calls on the same instance.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace EntityTranslators
    Public Class RiskDetTranslator
        Inherits EntityMapperTranslator(Of cRiskDet, RiskDet)

#Region "Private Instance Variables"

        ''' <summary>
        ''' Staff ID used for audit stamps; Guid.Empty means "ask LoginService at stamping time".
        ''' </summary>
        Private _stfpId As Guid

        ''' <summary>
        ''' Maps staff IDs to display names; Nothing until supplied by the constructor or first
        ''' loaded by GetUserName.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

#End Region

#Region "Constructors"

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Lets a caller supply both values up front so translation does not need to query
        ''' LoginService.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub

#End Region

#Region "Public Instance Properties"

        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

#End Region

#Region "Private Instance Functions"

        ''' <summary>
        ''' Returns the configured staff ID, or the login service's current ID when the field is
        ''' Guid.Empty (a Guid compared with Nothing is also Guid.Empty). Each call with an empty
        ''' field asks the service again, so one record may query it twice.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim stfpID As Guid = Guid.Empty

            If Me._stfpId.Equals(Nothing) OrElse _
                Me._stfpId.Equals(Guid.Empty) Then

                stfpID = DirectCast(New LoginService, ILoginService).GetStfpID()

            Else
                stfpID = Me._stfpId
            End If

            Return stfpID
        End Function

        ''' <summary>
        ''' Looks up a display name, returning an empty string for an unknown ID. If
        ''' LoginService.GetUserNames returns Nothing, the dictionary stays Nothing and the next
        ''' call queries the service again.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim name As String = String.Empty

            If _users Is Nothing Then
                Dim loginService As ILoginService = New LoginService
                _users = loginService.GetUserNames()
            End If

            If _users IsNot Nothing Then
                If _users.ContainsKey(id) Then
                    name = _users(id)
                End If
            End If

            Return name
        End Function

#End Region

#Region "Overriden Instance Methods"

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, _
                                                       ByVal value As cRiskDet) As RiskDet
            Dim result As New RiskDet()

            result.isNew = value.isNew
            result.isChanged = value.isChanged
            result.ID = value.ID
            result.ParticipantRiskCd = value.ParticipantRiskCd
            result.ParticipantRiskPrtyNr = value.ParticipantRiskPrtyNr
            result.ManuallyEnteredIn = value.ManuallyEnteredIn
            result.RskH_ID = value.RskH_ID
            ' Only new records take a fresh insert stamp; existing ones keep the values read from
            ' the service so the original creator and time are preserved.
            If value.isNew Then
                result.InsertStfpID = GetStfpID()
            Else
                result.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                result.InsertDt = DateTime.UtcNow()
            Else
                result.InsertDt = value.InsertDt
            End If
            ' Modify stamps are refreshed for both new and changed records. For example, an
            ' unchanged existing row passes its old ModifyStfpID and ModifyDt through untouched.
            If value.isChanged Or value.isNew Then
                result.ModifyStfpID = GetStfpID()
            Else
                result.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                result.ModifyDt = DateTime.UtcNow()
            Else
                result.ModifyDt = value.ModifyDt
            End If
            result.CopiedFromPreviousIn = value.CopiedFromPreviousIn
            Return result
        End Function

        ''' <summary>
        ''' Clears OriginalValues first so the snapshot holds exactly the values read here, keyed by
        ''' property name.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, _
                                                       ByVal value As RiskDet) As cRiskDet
            Dim result As New cRiskDet

            ' Set the Primary Key fields
            result.OriginalValues.Clear()
            result.ID = value.ID
            result.OriginalValues.Add("ID", value.ID)

            ' Set the other properties
            result.ParticipantRiskCd = value.ParticipantRiskCd
            result.OriginalValues.Add("ParticipantRiskCd", value.ParticipantRiskCd)
            result.ParticipantRiskPrtyNr = value.ParticipantRiskPrtyNr
            result.OriginalValues.Add("ParticipantRiskPrtyNr", value.ParticipantRiskPrtyNr)
            result.ManuallyEnteredIn = value.ManuallyEnteredIn
            result.OriginalValues.Add("ManuallyEnteredIn", value.ManuallyEnteredIn)
            result.RskH_ID = value.RskH_ID
            result.OriginalValues.Add("RskH_ID", value.RskH_ID)
            result.InsertStfpID = value.InsertStfpID
            result.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            ' Convert the UTC Date/Time values in the service object into
            ' local Date/Time values for the client.

            result.InsertDt = value.InsertDt
            result.OriginalValues.Add("InsertDt", value.InsertDt)
            ' ToLocalTime treats an Unspecified-kind value as UTC; InsertDt itself keeps the raw
            ' service value.
            result.LocalInsertDt = value.InsertDt.ToLocalTime()
            result.ModifyStfpID = value.ModifyStfpID
            result.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Resolving the name here may trigger the one-time user dictionary load.
            result.ModifiedUserName = GetUserName(value.ModifyStfpID)
            result.ModifyDt = value.ModifyDt
            result.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate is formatted from the raw service value, while LocalModifiedDate below
            ' is formatted after local conversion, so the two can show different days near
            ' midnight.
            result.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            result.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            result.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            result.CopiedFromPreviousIn = value.CopiedFromPreviousIn
            result.OriginalValues.Add("CopiedFromPreviousIn", value.CopiedFromPreviousIn)
            Return result
        End Function

#End Region

    End Class
End Namespace
