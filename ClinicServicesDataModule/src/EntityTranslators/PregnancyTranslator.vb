' Converts pregnancy records between the view model cPregnancy and the service object
' BusinessObjects.Pregnancy by overriding the two mapping hooks of EntityMapperTranslator.
' ServiceToBusiness shifts each date to local time for the view, keeps the loaded value in an
' AsSaved copy and records the loaded fields in OriginalValues. BusinessToService then sends a
' date back as its AsSaved value whenever the local form of that value still equals the view's
' value. Audit stamps come from the stored staff id or the login service, and the modifier's name
' comes from a user map that is loaded once per instance. The contact, breast pump and infant
' lists, both current and deleted, are handed to the same translator service in each direction.
Imports TALMEBEX
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.ClinicServices

Namespace EntityTranslators

    ''' <summary>
    ''' Translates pregnancy information
    ''' </summary>
    Public Class PregnancyTranslator
        Inherits Infrastructure.Library.EntityTranslators.EntityMapperTranslator(Of cPregnancy, BusinessObjects.Pregnancy)

#Region " Fields "


        ''' <summary>
        ''' Staff id used to stamp the audit fields. While it is Guid.Empty, each stamp asks the
        ''' login service for the current user instead.
        ''' </summary>
        Private _stfpId As Guid
        ''' <summary>
        ''' Map from staff id to display name. It stays Nothing until a constructor supplies it or
        ''' the first GetUserName call loads it, and it is then kept for the life of the instance.
        ''' </summary>
        Private _users As Dictionary(Of Guid, String)

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Both fields stay at their defaults, so every audit stamp and the first name lookup go to
        ''' the login service.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Lets a caller that translates many records pass the staff id and a preloaded name map
        ''' once, which skips those login-service calls. Passing Guid.Empty or Nothing falls back
        ''' exactly as the parameterless constructor does.
        ''' </summary>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))

            _stfpId = stfpId
            _users = users

        End Sub

#End Region


#Region " Properties "


        ''' <summary>
        ''' A value set here is used by later BusinessToService calls on the same instance.
        ''' </summary>
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Returns the stored id if one is set, otherwise the current user's id from a new
        ''' LoginService. It is called once for each stamped field, so with no stored id a new
        ''' record triggers two login-service calls and a changed one triggers one.
        ''' </summary>
        Private Function GetStfpID() As Guid
            Dim retval As Guid = Guid.Empty
            ' we expect a stfp ID but if it's not set then, get current user from session

            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                ' get current user from session
                Dim svc As ILoginService = New LoginService
                retval = svc.GetStfpID()
            Else
                retval = _stfpId
            End If
            Return retval
        End Function

        ''' <summary>
        ''' Returns the name mapped to the id, or an empty string when the id has no entry.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim retval As String = String.Empty

            If _users Is Nothing Then

                ' Get all user names from the login service
                Dim svc As ILoginService = New LoginService()
                _users = svc.GetUserNames()

            End If

            ' The map is tested again because the login service may return Nothing. In that case
            ' the map stays Nothing and the next call fetches the list again.
            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then

                retval = _users.Item(id)

            End If

            Return retval

        End Function

#Region " From Pregnancy ViewModel to Pregnancy BO "

        ''' <summary>
        ''' Builds the service object that is sent for saving. Flags, ids and plain values are
        ''' copied straight across, while the audit stamps and dates are chosen by the rules below.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cPregnancy) _
            As BusinessObjects.Pregnancy

            Dim retVal As BusinessObjects.Pregnancy = New BusinessObjects.Pregnancy

            retVal.isNew = value.isNew
            retVal.isChanged = value.isChanged

            retVal.ID = value.ID
            retVal.Part_ID = value.Part_ID

            retVal.PrepregnancyWtLB = value.PrepregnancyWtLB
            retVal.WeightGain = value.WeightGain

            retVal.MultifetalIn = value.MultifetalIn

            ' Insert stamps are created only for a new record, using the current user and the
            ' current UTC time. An existing record keeps the insert id and time it was loaded
            ' with.
            If value.isNew Then
                retVal.InsertStfpID = Me.GetStfpID
            Else
                retVal.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                retVal.InsertDt = Date.UtcNow
            Else
                retVal.InsertDt = value.InsertDt
            End If
            ' Modify stamps are renewed for a new or changed record. An unchanged record passes
            ' its loaded modify id and time through untouched.
            If value.isChanged Or value.isNew Then
                retVal.ModifyStfpID = Me.GetStfpID
            Else
                retVal.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                retVal.ModifyDt = Date.UtcNow
            Else
                retVal.ModifyDt = value.ModifyDt
            End If

            retVal.NoLiveBirthIn = value.NoLiveBirthIn

            ' If the saved value, converted to local time, still equals the view's value, the
            ' saved value is sent so that an unedited date goes back as loaded. Otherwise the
            ' edited view value is sent. For example, a saved 14:00 UTC shows as 09:00 in a zone
            ' five hours behind; if the user leaves it alone, the comparison matches and 14:00 UTC
            ' is returned.
            Dim dto As DateTimeOffset = value.EffectiveDtAsSaved
            dto = dto.ToLocalTime
            If dto.Equals(value.EffectiveDt) Then
                retVal.EffectiveDt = value.EffectiveDtAsSaved
            Else
                retVal.EffectiveDt = value.EffectiveDt
            End If
            ' Same rule for a nullable date. The saved copy is reused only when both values are
            ' present and match, and in every other case the view value is sent as is. A cleared
            ' date therefore goes back as Nothing, and a date newly entered where none was saved
            ' is sent as entered.
            If value.LastMenstrualPeriod.HasValue Then
                If value.LastMenstrualPeriodAsSaved.HasValue Then
                    dto = value.LastMenstrualPeriodAsSaved.Value
                    dto = dto.ToLocalTime
                    If dto.Equals(value.LastMenstrualPeriod.Value) Then
                        retVal.LastMenstrualPeriod = value.LastMenstrualPeriodAsSaved
                    Else
                        retVal.LastMenstrualPeriod = value.LastMenstrualPeriod
                    End If
                Else
                    retVal.LastMenstrualPeriod = value.LastMenstrualPeriod
                End If
            Else
                retVal.LastMenstrualPeriod = value.LastMenstrualPeriod
            End If
            ' Same saved-or-edited choice as LastMenstrualPeriod.
            If value.ExpectedDeliveryDt.HasValue Then
                If value.ExpectedDeliveryDtAsSaved.HasValue Then
                    dto = value.ExpectedDeliveryDtAsSaved.Value
                    dto = dto.ToLocalTime
                    If dto.Equals(value.ExpectedDeliveryDt.Value) Then
                        retVal.ExpectedDeliveryDt = value.ExpectedDeliveryDtAsSaved
                    Else
                        retVal.ExpectedDeliveryDt = value.ExpectedDeliveryDt
                    End If
                Else
                    retVal.ExpectedDeliveryDt = value.ExpectedDeliveryDt
                End If
            Else
                retVal.ExpectedDeliveryDt = value.ExpectedDeliveryDt
            End If
            If value.ActualDeliveryDt.HasValue Then
                If value.ActualDeliveryDtAsSaved.HasValue Then
                    dto = value.ActualDeliveryDtAsSaved.Value
                    dto = dto.ToLocalTime
                    If dto.Equals(value.ActualDeliveryDt.Value) Then
                        retVal.ActualDeliveryDt = value.ActualDeliveryDtAsSaved
                    Else
                        retVal.ActualDeliveryDt = value.ActualDeliveryDt
                    End If
                Else
                    retVal.ActualDeliveryDt = value.ActualDeliveryDt
                End If
            Else
                retVal.ActualDeliveryDt = value.ActualDeliveryDt
            End If
            ' Same choice again for the contact and exit dates below.
            If value.BFPCNextContactDt.HasValue Then
                If value.BFPCNextContactDtAsSaved.HasValue Then
                    dto = value.BFPCNextContactDtAsSaved.Value
                    dto = dto.ToLocalTime
                    If dto.Equals(value.BFPCNextContactDt.Value) Then
                        retVal.BFPCNextContactDt = value.BFPCNextContactDtAsSaved
                    Else
                        retVal.BFPCNextContactDt = value.BFPCNextContactDt
                    End If
                Else
                    retVal.BFPCNextContactDt = value.BFPCNextContactDt
                End If
            Else
                retVal.BFPCNextContactDt = value.BFPCNextContactDt
            End If
            If value.BFPCExitDt.HasValue Then
                If value.BFPCExitDtAsSaved.HasValue Then
                    dto = value.BFPCExitDtAsSaved.Value
                    dto = dto.ToLocalTime
                    If dto.Equals(value.BFPCExitDt.Value) Then
                        retVal.BFPCExitDt = value.BFPCExitDtAsSaved
                    Else
                        retVal.BFPCExitDt = value.BFPCExitDt
                    End If
                Else
                    retVal.BFPCExitDt = value.BFPCExitDt
                End If
            Else
                retVal.BFPCExitDt = value.BFPCExitDt
            End If

            retVal.ExpectedBabyNr = value.ExpectedBabyNr
            retVal.ActualBabyNr = value.ActualBabyNr


            ' ToArray turns each view-side ClientList into an array. The service then translates
            ' each element with the translator registered for its type, and the deleted lists are
            ' sent alongside the current ones.
            retVal.BFPCContactList = service.Translate(Of BusinessObjects.BFPCContact())(value.cBFPCContactList.ToArray())
            retVal.BFPCContactDeletedList = service.Translate(Of BusinessObjects.BFPCContact())(value.cBFPCContactDeletedList.ToArray())

            retVal.BreastPumpList = service.Translate(Of BusinessObjects.BreastPump())(value.cBreastPumpList.ToArray())
            retVal.BreastPumpDeletedList = service.Translate(Of BusinessObjects.BreastPump())(value.cBreastPumpDeletedList.ToArray())

            retVal.InfantBornList = service.Translate(Of BusinessObjects.InfantBorn())(value.cInfantBornList.ToArray())
            retVal.InfantBornDeletedList = service.Translate(Of BusinessObjects.InfantBorn())(value.cInfantBornDeletedList.ToArray())

            Return retVal

        End Function

#End Region

#Region " From Pregnancy BO to Pregnancy ViewModel "

        ''' <summary>
        ''' Builds the view model from a loaded service object. OriginalValues is cleared and then
        ''' given one entry per mapped field, keyed by the field's name.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As BusinessObjects.Pregnancy) _
            As cPregnancy

            Dim retVal As cPregnancy = New cPregnancy

            ' clear the original values
            retVal.OriginalValues.Clear()

            retVal.ID = value.ID
            ' save the original values
            retVal.OriginalValues.Add("ID", value.ID)

            retVal.Part_ID = value.Part_ID
            ' save the original values
            retVal.OriginalValues.Add("Part_ID", value.Part_ID)

            retVal.PrepregnancyWtLB = value.PrepregnancyWtLB
            ' save the original values
            retVal.OriginalValues.Add("PrepregnancyWtLB", value.PrepregnancyWtLB)

            retVal.WeightGain = value.WeightGain
            ' save the original values
            retVal.OriginalValues.Add("WeightGain", value.WeightGain)

            retVal.MultifetalIn = value.MultifetalIn
            ' save the original values
            retVal.OriginalValues.Add("MultifetalIn", value.MultifetalIn)

            retVal.InsertStfpID = value.InsertStfpID
            ' save the original values
            retVal.OriginalValues.Add("InsertStfpID", value.InsertStfpID)

            retVal.InsertDt = value.InsertDt
            ' save the original values
            retVal.OriginalValues.Add("InsertDt", value.InsertDt)
            ' Only the display copy is shifted to local time. InsertDt keeps the loaded value so
            ' BusinessToService can send it back unchanged for an existing record.
            retVal.LocalInsertDt = value.InsertDt.ToLocalTime

            retVal.ModifyStfpID = value.ModifyStfpID
            ' save the original values
            retVal.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Looks up the modifier's name. On the first call this may load the whole user list.
            retVal.ModifiedUserName = GetUserName(value.ModifyStfpID)

            retVal.ModifyDt = value.ModifyDt
            ' save the original values
            retVal.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' ModifiedDate formats the stored value, while LocalModifiedDate formats the local
            ' one. For example, 02:00 UTC on 03/15 in a zone five hours behind shows as 03/15 and
            ' 03/14 respectively.
            retVal.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            retVal.LocalModifiedDt = value.ModifyDt.ToLocalTime()
            retVal.LocalModifiedDate = value.ModifyDt.ToLocalTime().ToString("MM/dd/yyyy")

            retVal.NoLiveBirthIn = value.NoLiveBirthIn
            ' save the original values
            retVal.OriginalValues.Add("NoLiveBirthIn", value.NoLiveBirthIn)


            ' The view holds local time, and the AsSaved copy keeps the value as loaded for
            ' comparison on the way back. The Date copy takes the day from the local value, not
            ' the saved one.
            retVal.EffectiveDt = value.EffectiveDt.ToLocalTime()
            retVal.EffectiveDtAsSaved = value.EffectiveDt
            retVal.EffectiveDtDate = value.EffectiveDt.ToLocalTime.Date
            ' save the original values
            retVal.OriginalValues.Add("EffectiveDt", retVal.EffectiveDt)

            ' A present date gets a local-time view value, the loaded value as its AsSaved copy
            ' and the local calendar day as its Date copy, while a missing date sets all three to
            ' Nothing. For dates, OriginalValues stores the local-time view value, not the loaded
            ' one.
            If value.LastMenstrualPeriod.HasValue Then

                retVal.LastMenstrualPeriod = value.LastMenstrualPeriod.Value.ToLocalTime()
                retVal.LastMenstrualPeriodAsSaved = value.LastMenstrualPeriod
                retVal.LastMenstrualPeriodDate = value.LastMenstrualPeriod.Value.ToLocalTime.Date

            Else
                retVal.LastMenstrualPeriod = value.LastMenstrualPeriod
                retVal.LastMenstrualPeriodAsSaved = value.LastMenstrualPeriod
                retVal.LastMenstrualPeriodDate = Nothing
            End If

            ' save the original values
            retVal.OriginalValues.Add("LastMenstrualPeriod", retVal.LastMenstrualPeriod)

            If value.ExpectedDeliveryDt.HasValue Then

                retVal.ExpectedDeliveryDt = value.ExpectedDeliveryDt.Value.ToLocalTime()
                retVal.ExpectedDeliveryDtAsSaved = value.ExpectedDeliveryDt
                retVal.ExpectedDeliveryDtDate = value.ExpectedDeliveryDt.Value.ToLocalTime.Date

            Else
                retVal.ExpectedDeliveryDt = value.ExpectedDeliveryDt
                retVal.ExpectedDeliveryDtAsSaved = value.ExpectedDeliveryDt
                retVal.ExpectedDeliveryDtDate = Nothing
            End If

            ' save the original values
            retVal.OriginalValues.Add("ExpectedDeliveryDt", retVal.ExpectedDeliveryDt)

            If value.ActualDeliveryDt.HasValue Then

                retVal.ActualDeliveryDt = value.ActualDeliveryDt.Value.ToLocalTime()
                retVal.ActualDeliveryDtAsSaved = value.ActualDeliveryDt
                retVal.ActualDeliveryDtDate = value.ActualDeliveryDt.Value.ToLocalTime.Date

            Else
                retVal.ActualDeliveryDt = value.ActualDeliveryDt
                retVal.ActualDeliveryDtAsSaved = value.ActualDeliveryDt
                retVal.ActualDeliveryDtDate = Nothing
            End If

            ' save the original values
            retVal.OriginalValues.Add("ActualDeliveryDt", retVal.ActualDeliveryDt)

            If value.BFPCNextContactDt.HasValue Then

                retVal.BFPCNextContactDt = value.BFPCNextContactDt.Value.ToLocalTime()
                retVal.BFPCNextContactDtAsSaved = value.BFPCNextContactDt
                retVal.BFPCNextContactDtDate = value.BFPCNextContactDt.Value.ToLocalTime.Date

            Else
                retVal.BFPCNextContactDt = value.BFPCNextContactDt
                retVal.BFPCNextContactDtAsSaved = value.BFPCNextContactDt
                retVal.BFPCNextContactDtDate = Nothing
            End If

            ' save the original values
            retVal.OriginalValues.Add("BFPCNextContactDt", retVal.BFPCNextContactDt)

            If value.BFPCExitDt.HasValue Then

                retVal.BFPCExitDt = value.BFPCExitDt.Value.ToLocalTime()
                retVal.BFPCExitDtAsSaved = value.BFPCExitDt
                retVal.BFPCExitDtDate = value.BFPCExitDt.Value.ToLocalTime.Date

            Else
                retVal.BFPCExitDt = value.BFPCExitDt
                retVal.BFPCExitDtAsSaved = value.BFPCExitDt
                retVal.BFPCExitDtDate = Nothing
            End If
            ' save the original values
            retVal.OriginalValues.Add("BFPCExitDt", retVal.BFPCExitDt)

            retVal.ExpectedBabyNr = value.ExpectedBabyNr
            ' save the original values
            retVal.OriginalValues.Add("ExpectedBabyNr", value.ExpectedBabyNr)

            retVal.ActualBabyNr = value.ActualBabyNr
            ' save the original values
            retVal.OriginalValues.Add("ActualBabyNr", value.ActualBabyNr)


            ' Each service list is translated into view elements and wrapped in a new ClientList.
            ' The deleted lists are carried as well so that BusinessToService can send them back.
            Dim list() As cBFPCContact = service.Translate(Of cBFPCContact())(value.BFPCContactList)
            retVal.cBFPCContactList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cBFPCContact)(list)

            Dim deletedBfpccontactlist() As cBFPCContact = service.Translate(Of cBFPCContact())(value.BFPCContactDeletedList)
            retVal.cBFPCContactDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cBFPCContact)(deletedBfpccontactlist)

            Dim breastPumplist() As cBreastPump = service.Translate(Of cBreastPump())(value.BreastPumpList)
            retVal.cBreastPumpList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cBreastPump)(breastPumplist)

            Dim deletedBreastPumplist() As cBreastPump = service.Translate(Of cBreastPump())(value.BreastPumpDeletedList)
            retVal.cBreastPumpDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cBreastPump)(deletedBreastPumplist)

            Dim infantBornList() As cInfantBorn = service.Translate(Of cInfantBorn())(value.InfantBornList)
            retVal.cInfantBornList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cInfantBorn)(infantBornList)

            Dim deletedInfantBornList() As cInfantBorn = service.Translate(Of cInfantBorn())(value.InfantBornDeletedList)
            retVal.cInfantBornDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cInfantBorn)(deletedInfantBornList)

            Return retVal

        End Function

#End Region


    End Class

End Namespace
