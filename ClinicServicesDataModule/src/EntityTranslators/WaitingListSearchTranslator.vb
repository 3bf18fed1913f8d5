' Converts waiting-list search rows between the business object cWaitingListSearch and the service
' entity WaitingListSearch. ServiceToBusiness copies each field and records the originals in
' OriginalValues. It turns EffectiveDt and EndDate into local time, keeping the service value in
' EffectiveDtAsSaved and EndDateAsSaved and the local date in EffectiveDtDate and EndDateDate.
' BusinessToService copies the fields back. For the two dates it returns the saved service value
' when the displayed one still matches it, so an unedited date goes back exactly as loaded. The
' staff id and user-name helpers follow the same fallback rules as in the adjunct-eligibility
' translator.
Option Strict Off

Imports System.Collections.Generic
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators

    Public Class WaitingListSearchTranslator
        Inherits EntityMapperTranslator(Of cWaitingListSearch, WaitingListSearch)

        ''' <summary>
        ''' Staff id returned by GetStfpID; Guid.Empty makes GetStfpID ask LoginService instead.
        ''' </summary>
        Private _stfpId As Guid
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal Value As Guid)
                _stfpId = Value
            End Set
        End Property
        ''' <summary>
        ''' Returns the stored staff id, or a fresh one from a new LoginService on each call while
        ''' the stored id is empty.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim retId As Guid
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim service As ILoginService
                service = New LoginService
                retId = service.GetStfpID()
            Else
                retId = _stfpId
            End If
            Return retId
        End Function

        ''' <summary>
        ''' Loads the _users map from LoginService while it is Nothing, and returns String.Empty for
        ''' an id the map doesn't hold.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim userName As String = String.Empty
            If _users Is Nothing Then
                Dim service As ILoginService
                service = New LoginService
                _users = service.GetUserNames()
            End If

            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                userName = _users(id)
            End If

            Return userName
        End Function

        ''' <summary>
        ''' Map from staff id to user name, shared across calls on this instance; a filled map
        ''' passed to the constructor avoids the service lookup.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub
        Public Sub New()

        End Sub
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cWaitingListSearch) As WaitingListSearch

            Dim retValue As New WaitingListSearch
            retValue.isNew = value.isNew
            retValue.isChanged = value.isChanged

            retValue.BfamId = value.BfamId
            retValue.PartID = value.PartID
            retValue.FFFamilyID = value.FFFamilyID
            retValue.FFclinicId = value.FFclinicId
            retValue.FFLocalAgencyID = value.FFLocalAgencyID
            retValue.FFmemberID = value.FFmemberID
            retValue.Firstname = value.Firstname
            retValue.Lastname = value.Lastname
            retValue.Middlename = value.Middlename
            retValue.Lastnamesuffix = value.Lastnamesuffix
            retValue.Participanttypecd = value.Participanttypecd
            retValue.Priority = value.Priority
            ' The saved service value goes back when its local form equals the current
            ' EffectiveDt, or when both are empty. Otherwise the current value goes as it stands,
            ' with no conversion to UTC. Example at UTC-5: a saved 02:00 UTC on the 5th shows as
            ' 21:00 on the 4th. Left alone, 02:00 UTC is sent; changed to 22:00 on the 4th, 22:00
            ' is sent. If only one side has a value, the current one is sent, so a cleared date
            ' goes as Nothing.
            If ((value.EffectiveDt.HasValue AndAlso value.EffectiveDtAsSaved.HasValue AndAlso value.EffectiveDtAsSaved.Value.ToLocalTime.Equals(value.EffectiveDt.Value)) _
                        OrElse (Not value.EffectiveDt.HasValue AndAlso Not value.EffectiveDtAsSaved.HasValue)) Then
                retValue.EffectiveDt = value.EffectiveDtAsSaved
            Else
                retValue.EffectiveDt = value.EffectiveDt
            End If
            ' Same rule as for EffectiveDt: an unchanged EndDate sends EndDateAsSaved, while an
            ' edited, newly set or cleared one sends EndDate itself.
            If ((value.EndDate.HasValue AndAlso value.EndDateAsSaved.HasValue AndAlso value.EndDateAsSaved.Value.ToLocalTime.Equals(value.EndDate.Value)) _
                        OrElse (Not value.EndDate.HasValue AndAlso Not value.EndDateAsSaved.HasValue)) Then
                retValue.EndDate = value.EndDateAsSaved
            Else
                retValue.EndDate = value.EndDate
            End If
            retValue.DeceasedIn = value.DeceasedIn
            retValue.OverageIn = value.OverageIn
            retValue.ResultCount = value.ResultCount
            retValue.BFam_InvestigatorCd = value.BFam_InvestigatorCd
            retValue.VOC = value.VOC

            Return retValue

        End Function
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As WaitingListSearch) As cWaitingListSearch

            Dim retValue As New cWaitingListSearch
            ' Each field is recorded below as loaded, except that the two dates are recorded in
            ' their local form.
            retValue.OriginalValues.Clear()

            retValue.BfamId = value.BfamId
            retValue.OriginalValues.Add("BfamId", value.BfamId)

            retValue.PartID = value.PartID
            retValue.OriginalValues.Add("PartID", value.PartID)

            retValue.FFFamilyID = value.FFFamilyID
            retValue.OriginalValues.Add("FFFamilyID", value.FFFamilyID)

            retValue.FFclinicId = value.FFclinicId
            retValue.OriginalValues.Add("FFclinicId", value.FFclinicId)

            retValue.FFLocalAgencyID = value.FFLocalAgencyID
            retValue.OriginalValues.Add("FFLocalAgencyID", value.FFLocalAgencyID)

            retValue.FFmemberID = value.FFmemberID
            retValue.OriginalValues.Add("FFmemberID", value.FFmemberID)

            retValue.Firstname = value.Firstname
            retValue.OriginalValues.Add("Firstname", value.Firstname)

            retValue.Lastname = value.Lastname
            retValue.OriginalValues.Add("Lastname", value.Lastname)

            retValue.Middlename = value.Middlename
            retValue.OriginalValues.Add("Middlename", value.Middlename)

            retValue.Lastnamesuffix = value.Lastnamesuffix
            retValue.OriginalValues.Add("Lastnamesuffix", value.Lastnamesuffix)

            retValue.Participanttypecd = value.Participanttypecd
            retValue.OriginalValues.Add("Participanttypecd", value.Participanttypecd)

            retValue.Priority = value.Priority
            retValue.OriginalValues.Add("Priority", value.Priority)

            ' EffectiveDtAsSaved holds the service value for the comparison in BusinessToService.
            ' EffectiveDtDate is the date of the converted value, so it matches the
            ' local date. For example, 02:00 UTC on the 5th shows as 21:00 on the 4th at UTC-5,
            ' and EffectiveDtDate is the 4th too.
            If value.EffectiveDt.HasValue Then
                retValue.EffectiveDt = value.EffectiveDt.Value.ToLocalTime()
                retValue.EffectiveDtAsSaved = value.EffectiveDt
                retValue.EffectiveDtDate = value.EffectiveDt.Value.ToLocalTime.Date
            Else
                retValue.EffectiveDt = value.EffectiveDt
                retValue.EffectiveDtAsSaved = value.EffectiveDt
                retValue.EffectiveDtDate = Nothing
            End If
            ' The original recorded here is the local value the object now holds, not the raw
            ' service value, which is kept only in EffectiveDtAsSaved.
            retValue.OriginalValues.Add("EffectiveDt", retValue.EffectiveDt)

            If value.EndDate.HasValue Then
                retValue.EndDate = value.EndDate.Value.ToLocalTime()
                retValue.EndDateAsSaved = value.EndDate
                retValue.EndDateDate = value.EndDate.Value.ToLocalTime.Date
            Else
                retValue.EndDate = value.EndDate
                retValue.EndDateAsSaved = value.EndDate
                retValue.EndDateDate = Nothing
            End If
            ' EndDate follows the same pattern: the local value goes into EndDate and
            ' OriginalValues, the service value into EndDateAsSaved and the local date into
            ' EndDateDate.
            retValue.OriginalValues.Add("EndDate", retValue.EndDate)

            retValue.DeceasedIn = value.DeceasedIn
            retValue.OriginalValues.Add("DeceasedIn", value.DeceasedIn)

            retValue.OverageIn = value.OverageIn
            retValue.OriginalValues.Add("OverageIn", value.OverageIn)

            retValue.ResultCount = value.ResultCount
            retValue.OriginalValues.Add("ResultCount", value.ResultCount)

            retValue.BFam_InvestigatorCd = value.BFam_InvestigatorCd
            retValue.OriginalValues.Add("BFam_InvestigatorCd", value.BFam_InvestigatorCd)

            retValue.VOC = value.VOC
            retValue.OriginalValues.Add("VOC", value.VOC)

            Return retValue

        End Function

    End Class

End Namespace
