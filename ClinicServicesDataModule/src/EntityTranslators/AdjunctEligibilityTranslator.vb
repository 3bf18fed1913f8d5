' Converts adjunct-eligibility records between the business object cAdjunctEligibility and the
' service entity AdjunctEligibility through the two EntityMapperTranslator overrides.
' BusinessToService copies the data fields and sets the audit stamps. Insert stamps are set only
' for new records and modify stamps for new or changed ones, using the staff id from the
' constructor or StfpID property, or else one from a new LoginService. ServiceToBusiness copies
' each field and records it in OriginalValues. It also adds local-time and text forms of the audit
' times, and turns the modifying staff id into a user name through the _users map.
Option Strict Off

Imports System.Collections.Generic
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Services.ClinicServices.BusinessObjects
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.LoginController.Interface.Services

Namespace EntityTranslators

    Public Class AdjunctEligibilityTranslator
        Inherits EntityMapperTranslator(Of cAdjunctEligibility, AdjunctEligibility)

        ''' <summary>
        ''' Staff id written into the audit stamps; while it is Guid.Empty, GetStfpID asks
        ''' LoginService instead.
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
        ''' Returns the stored staff id, or a fresh one from a new LoginService when it is empty.
        ''' The result isn't cached, so a new record can cause two service calls in
        ''' BusinessToService, one for each stamp.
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
        ''' Loads the _users map from LoginService whenever it is Nothing, then looks the id up;
        ''' gives String.Empty when the map is still Nothing or has no entry for the id.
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
        ''' Map from staff id to user name, shared by every ServiceToBusiness call on this instance;
        ''' passing a filled map to the constructor avoids the LoginService lookup.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            _stfpId = stfpId
            _users = users
        End Sub
        ''' <summary>
        ''' Leaves the staff id empty and the map Nothing, so the id comes from LoginService on each
        ''' need and the map on first use.
        ''' </summary>
        Public Sub New()

        End Sub
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cAdjunctEligibility) As AdjunctEligibility

            Dim retValue As New AdjunctEligibility
            retValue.isNew = value.isNew
            retValue.isChanged = value.isChanged

            retValue.ID = value.ID
            retValue.IncD_ID = value.IncD_ID
            retValue.Part_ID = value.Part_ID
            retValue.TANFIn = value.TANFIn
            retValue.FoodStampIn = value.FoodStampIn
            retValue.MedicalAssistanceIn = value.MedicalAssistanceIn
            retValue.MedicalAssistanceID = value.MedicalAssistanceID
            retValue.ProofOfAdjunctEligCd = value.ProofOfAdjunctEligCd
            retValue.StateProgramIn = value.StateProgramIn

            ' Example: a new record gets InsertStfpID from GetStfpID and InsertDt as the current
            ' UTC time, while an existing one keeps the stamps it was loaded with.
            If value.isNew Then
                retValue.InsertStfpID = GetStfpID()
            Else
                retValue.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                retValue.InsertDt = DateTime.UtcNow
            Else
                retValue.InsertDt = value.InsertDt
            End If

            ' Or evaluates both flags; only an untouched existing record keeps its loaded
            ' ModifyStfpID and ModifyDt, and every other record gets fresh ones.
            If value.isChanged Or value.isNew Then
                retValue.ModifyStfpID = GetStfpID()
            Else
                retValue.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                retValue.ModifyDt = DateTime.UtcNow
            Else
                retValue.ModifyDt = value.ModifyDt
            End If


            Return retValue


        End Function
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As AdjunctEligibility) As cAdjunctEligibility

            Dim retValue As New cAdjunctEligibility
            retValue.OriginalValues.Clear()

            retValue.ID = value.ID
            retValue.OriginalValues.Add("ID", value.ID)

            retValue.IncD_ID = value.IncD_ID
            retValue.OriginalValues.Add("IncD_ID", value.IncD_ID)

            retValue.Part_ID = value.Part_ID
            retValue.OriginalValues.Add("Part_ID", value.Part_ID)

            retValue.TANFIn = value.TANFIn
            retValue.OriginalValues.Add("TANFIn", value.TANFIn)

            retValue.FoodStampIn = value.FoodStampIn
            retValue.OriginalValues.Add("FoodStampIn", value.FoodStampIn)

            retValue.MedicalAssistanceIn = value.MedicalAssistanceIn
            retValue.OriginalValues.Add("MedicalAssistanceIn", value.MedicalAssistanceIn)

            retValue.MedicalAssistanceID = value.MedicalAssistanceID
            retValue.OriginalValues.Add("MedicalAssistanceID", value.MedicalAssistanceID)

            retValue.ProofOfAdjunctEligCd = value.ProofOfAdjunctEligCd
            retValue.OriginalValues.Add("ProofOfAdjunctEligCd", value.ProofOfAdjunctEligCd)

            retValue.StateProgramIn = value.StateProgramIn
            retValue.OriginalValues.Add("StateProgramIn", value.StateProgramIn)

            retValue.InsertStfpID = value.InsertStfpID
            retValue.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            retValue.InsertDt = value.InsertDt
            retValue.OriginalValues.Add("InsertDt", value.InsertDt)
            ' BusinessToService writes UtcNow, so ToLocalTime gives the display value; a value of
            ' unspecified kind is also treated as UTC.
            retValue.LocalInsertDt = value.InsertDt.ToLocalTime

            retValue.ModifyStfpID = value.ModifyStfpID
            retValue.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            retValue.ModifiedUserName = GetUserName(value.ModifyStfpID)

            retValue.ModifyDt = value.ModifyDt
            retValue.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate formats the UTC value but LocalModifiedDate formats the local one, so
            ' they can differ near midnight: 02:00 UTC on the 5th gives the 5th here but the 4th
            ' at UTC-5. The slash takes the current culture's date separator.
            retValue.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            retValue.LocalModifiedDt = value.ModifyDt.ToLocalTime
            retValue.LocalModifiedDate = value.ModifyDt.ToLocalTime.ToString("MM/dd/yyyy")

            Return retValue

        End Function

    End Class

End Namespace
