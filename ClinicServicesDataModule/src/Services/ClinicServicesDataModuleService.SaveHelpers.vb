' Adjusts and inspects the loaded benefit family and the service's cached lists around a save: it
' clears breastfeeding records, marks today's appointments when nutrition-education data changed,
' drops unsaved SFI food items, unassigns the family's BF PC, detects breast-pump edits, keeps a
' most-recent-first list of opened families, and registers the light translators. Most helpers
' walk the family member, participant and pregnancy or nutrition-education tree and read the
' isNew, isChanged and OriginalValues tracking. Their results are only meaningful while that
' tracking still reflects unsaved edits. Shared state includes BenefitFamily, Appointments,
' _bpumpValueChanged, _recentlyReadFamilies and _translator.
Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Library.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.EntityTranslators
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services

Namespace Services
	Partial Public Class ClinicServicesDataModuleService
		Implements IClinicServicesDataModuleService, IDisposable

        ''' <summary>
        ''' Empties the breastfeeding list of every participant in the family; BenefitFamily is
        ''' dereferenced without a null check, so it must be loaded first.
        ''' </summary>
        Private Sub RemoveBreastfeedingRecords()
            For Each oParticipant As cParticipant In BenefitFamily.AllParticipants
                oParticipant.cBreastfeedingList.Clear()
            Next
        End Sub

        ''' <summary>
        ''' Marks today's qualifying appointments with status "2", but only when a completed
        ''' nutrition-education record, one of its counseling points or one of its pamphlets is new
        ''' or changed.
        ''' </summary>
        Private Sub UpdateAppointmentStatus()
            Dim oAppointmentParticipants As New ClientList(Of cAppointmentParticipant)
            ' Set to True as soon as any new or changed record is found anywhere in the family; it
            ' then gates the appointment update below.
            Dim stategued As Boolean = False
            'Check if there are new changes.
            If Not BenefitFamily Is Nothing Then
                For Each oFamilyMember As cFamilyMember In BenefitFamily.cFamilyMemberList
                    For Each oParticipant As cParticipant In oFamilyMember.cParticipantList
                        For Each oCompletedNtrEd As cCompletedNtrEd In oParticipant.cCompletedNtrEdList
                            If oCompletedNtrEd.isNew OrElse oCompletedNtrEd.isChanged Then
                                stategued = True
                                Exit For
                            End If
                            ' Exit For here leaves only the counseling-point loop, so the pamphlet
                            ' loop and later records still run; the flag is what finally stops the
                            ' participant and member loops.
                            For Each oParticipantCounselingPoint As cParticipantCounselingPoint In oCompletedNtrEd.cParticipantCounselingPointList
                                If oParticipantCounselingPoint.isNew OrElse oParticipantCounselingPoint.isChanged Then
                                    stategued = True
                                    Exit For
                                End If
                            Next
                            For Each oParticipantPamphlet As cParticipantPamphlet In oCompletedNtrEd.cParticipantPamphletList
                                If oParticipantPamphlet.isNew OrElse oParticipantPamphlet.isChanged Then
                                    stategued = True
                                    Exit For
                                End If
                            Next
                        Next
                        ' Once the flag is set, stop scanning this member's remaining
                        ' participants.
                        If stategued = True Then Exit For
                    Next
                    If stategued = True Then
                        Exit For
                    End If
                Next
            End If

            If Not BenefitFamily Is Nothing Then
                'oCompletedNtrEd comparison
                If stategued = True Then
                    ' An appointment qualifies when it starts today, its trimmed status code is
                    ' "0" or "1", and its trimmed type code is "0". For example, today's type "0"
                    ' appointment with status "1" becomes "2", while yesterday's is left as it is.
                    For Each dr As cAppointment In Appointments
                        If dr.StartTime.Date.Equals(Date.Now.Date) AndAlso (dr.AppointmentStatusCd.Trim.Equals("0") Or dr.AppointmentStatusCd.Trim.Equals("1")) AndAlso (dr.AppointmentTypeCd.Trim.Equals("0")) Then
                            dr.AppointmentStatusCd = "2"
                            ' Each participant row of the appointment gets the same status, so the
                            ' rows agree with their parent.
                            For Each oAppPart As cAppointmentParticipant In dr.cAppointmentParticipantList
                                oAppPart.AppointmentStatusCd = "2"

                            Next
                        End If

                    Next
                End If
            End If
        End Sub

        Private Sub RemoveNewSFIFoodItems()
            ' Only items flagged isNew are removed; items that were already loaded stay in the
            ' list.
            _benefitFamilyDatasetEntity.cSFIFoodItemList.RemoveAll(Function(o) o.isNew)
        End Sub

        ''' <summary>
        ''' Decides whether every participant with a pregnancy record has left the BF PC, and if so,
        ''' clears the family's BF PC after the user acknowledges a message.
        ''' </summary>
        Private Sub UpdateFamilyBFPC()
            'Update family's BFPC if the BFPC's Exit date is filled.
            Dim AllParticipantInactive As Nullable(Of Boolean) = Nothing
            ' The flag is tri-state: Nothing means no participant had a pregnancy record, True
            ' means all such participants are inactive, and False means at least one is still
            ' active. Participants without a latest pregnancy record do not affect it.
            For Each oParticipant As cParticipant In BenefitFamily.AllParticipants
                Dim oPregnancy As cPregnancy = oParticipant.LatestPregnancyRecord
                If Not oPregnancy Is Nothing Then
                    If oPregnancy.BFPCExitDt.HasValue Then
                        If AllParticipantInactive.HasValue Then
                            ' And-ing with True keeps any earlier False, so one active participant
                            ' cannot be overridden by later inactive ones.
                            AllParticipantInactive = AllParticipantInactive.Value And True
                        Else
                            AllParticipantInactive = True
                        End If
                    ElseIf oParticipant.IsBreastfeeding AndAlso oParticipant.IsTerminatedStatus Then
                        ' A breastfeeding, terminated participant gets an exit date stamped now
                        ' only if the pregnancy has BF PC contacts. Either way, she counts as
                        ' inactive.
                        If oPregnancy.cBFPCContactList.Count > 0 Then
                            oPregnancy.BFPCExitDt = DateTimeOffset.Now
                        End If
                        If AllParticipantInactive.HasValue Then
                            AllParticipantInactive = AllParticipantInactive.Value And True
                        Else
                            AllParticipantInactive = True
                        End If
                    Else
                        ' Any other participant with a pregnancy (no exit date and not
                        ' breastfeeding-and-terminated) makes the family active.
                        AllParticipantInactive = False
                    End If
                End If
            Next
            ' Example: one participant with an exit date and one terminated breastfeeding
            ' participant give True, so the BF PC is unassigned. Adding a third, active
            ' participant gives False, so nothing changes.
            If AllParticipantInactive.HasValue AndAlso AllParticipantInactive.Value Then
                If Not BenefitFamily.BFPC_ID Is Nothing Then
                    If Not BenefitFamily.BFPC_ID.Equals(Guid.Empty) Then
                        ' The text comes from error message 10502 of the error message service,
                        ' and BFPC_ID is cleared only when the dialog returns OK. The True passed
                        ' to Get makes the lookup fail rather than return Nothing if the service
                        ' is absent.
                        If MessageBox.Show(_rootWorkItem.Services.Get(Of ErrorMessageController.Interface.Services.IErrorMessageService)(True).GetErrorMessage(10502).PublicErrorDc, "Family's BF PC Unassigned", MessageBoxButtons.OK).Equals(Windows.Forms.DialogResult.OK) Then
                            BenefitFamily.BFPC_ID = Nothing
                        End If
                    End If
                End If
            End If
        End Sub
		
        ''' <summary>
        ''' Returns True when a changed breast pump has lost a previously issued SI/IH item. It also
        ''' leaves _bpumpValueChanged set when any pump, deleted pump or BF supply is new or
        ''' changed.
        ''' </summary>
        Private Function UpdateSerializedInventoryItem() As Boolean
            'Recall and retire SI/IH item if it is unassigned from different participant's breast pump or is deleted from the breast pump
            Dim bDeleteSIIH As Boolean = False
            ' The field is reset on every call, so it reflects only the current family state.
            _bpumpValueChanged = False
            For Each oFamilyMember As cFamilyMember In BenefitFamily.cFamilyMemberList
                For Each oParticipant As cParticipant In oFamilyMember.cParticipantList
                    For Each oPregnancy As cPregnancy In oParticipant.cPregnancyList
                        For Each oBreastPump As cBreastPump In oPregnancy.cBreastPumpList
                            ' This pass never exits early, because every pump must be checked for
                            ' a lost SI/IH item, not just the first change.
                            If oBreastPump.isNew OrElse oBreastPump.isChanged Then
                                _bpumpValueChanged = True
                                If oBreastPump.isChanged Then
                                    ' A pump that still holds a non-empty issued ID has not lost
                                    ' its item, so skip it.
                                    If (oBreastPump.SIIHIssued_ID IsNot Nothing AndAlso Not oBreastPump.SIIHIssued_ID.Value.Equals(Guid.Empty)) Then
                                        Continue For
                                    End If
                                    ' The value before editing tells whether an item had been
                                    ' issued. A non-empty original Guid together with a now-empty
                                    ' or missing current ID sets the return flag.
                                    Dim originValue As Object = oBreastPump.OriginalValues("SIIHIssued_ID")
                                    If originValue IsNot Nothing Then
                                        If Not CType(originValue, Guid).Equals(Guid.Empty) Then
                                            bDeleteSIIH = True
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            Next
            ' If no pump itself changed, a pregnancy with deleted pumps still counts as a
            ' breast-pump change; deletions do not set the return flag.
            If _bpumpValueChanged = False Then
                For Each oFamilyMember As cFamilyMember In BenefitFamily.cFamilyMemberList
                    For Each oParticipant As cParticipant In oFamilyMember.cParticipantList
                        For Each oPregnancy As cPregnancy In oParticipant.cPregnancyList
                            If oPregnancy.cBreastPumpDeletedList.Count > 0 Then
                                _bpumpValueChanged = True
                                Exit For
                            End If
                        Next
                    Next
                    If _bpumpValueChanged Then
                        Exit For
                    End If
                Next
            End If
            ' As a last check, any new or changed BF supply under any pump also counts as a
            ' change.
            If _bpumpValueChanged = False Then
                For Each oFamilyMember As cFamilyMember In BenefitFamily.cFamilyMemberList
                    For Each oParticipant As cParticipant In oFamilyMember.cParticipantList
                        For Each oPregnancy As cPregnancy In oParticipant.cPregnancyList
                            For Each oBreastPump As cBreastPump In oPregnancy.cBreastPumpList
                                For Each oBFSupply As cBFSupply In oBreastPump.cBFSupplyList
                                    If oBFSupply.isNew OrElse oBFSupply.isChanged Then
                                        _bpumpValueChanged = True
                                        Exit For
                                    End If
                                Next
                            Next
                            If _bpumpValueChanged = True Then
                                Exit For
                            End If
                        Next
                        If _bpumpValueChanged = True Then
                            Exit For
                        End If
                    Next
                    If _bpumpValueChanged = True Then
                        Exit For
                    End If
                Next
            End If
            ' Only the lost-item flag is returned; callers must read _bpumpValueChanged
            ' separately.
            Return bDeleteSIIH
        End Function

        ''' <summary>
        ''' Removes each given entry from RecentlyReadFamilies; entries not in that list are passed
        ''' to Remove regardless.
        ''' </summary>
        Public Sub DeleteFromRecentFamilyList(ByVal recentfamilies As ClientList(Of RecentlyReadFamily)) Implements IClinicServicesDataModuleService.DeleteFromRecentFamilyList
            For Each recentfamily As RecentlyReadFamily In recentfamilies
                RecentlyReadFamilies.Remove(recentfamily)
            Next
        End Sub

        ''' <summary>
        ''' Moves the current family to the front of the recent list without duplicates, then trims
        ''' the list to the configured length.
        ''' </summary>
        Private Sub AddToRecentlyReadFamilies()
            If Not BenefitFamily Is Nothing Then
                Dim searchhash As New Hashtable
                searchhash.Add("BenefitFamilyId", BenefitFamily.ID)
                ' The lookup matches on BenefitFamilyId, so the family's earlier entry is dropped
                ' before the fresh one is inserted.
                _recentlyReadFamilies.Remove(_recentlyReadFamilies.FindFirstInTheList(searchhash)) 'remove family from list if it exists

                ' The display text is the FF family ID, " - ", then the endorser's full name.
                _recentlyReadFamilies.Insert(0, New RecentlyReadFamily(BenefitFamily.ID, _
                                                                     BenefitFamily.LocalAgencyId, _
                                                                     BenefitFamily.ClinicId, _
                                                                     BenefitFamily.FFFamilyID.ToString & " - " & BenefitFamily.EndorserFirstMiddleAndLastName, _
                                                                     BenefitFamily.InvestigatorCd))

                ' Example: with a limit of 10 and 11 entries after insertion, RemoveRange(10, 1)
                ' drops the oldest entry at the end.
                If _recentlyReadFamilies.Count > _numberOfRecentFamilesToShow Then
                    _recentlyReadFamilies.RemoveRange(_numberOfRecentFamilesToShow, _recentlyReadFamilies.Count - _numberOfRecentFamilesToShow)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Builds the light dataset and family member translators from the current login, registers
        ''' each with _translator, and returns the same instances in registration order.
        ''' </summary>
        Private Function RegisterLightBenefitFamilyEntityTranslators() As List(Of IEntityTranslator)
            ' The login service supplies the session ID for the dataset translator, and the staff
            ' ID and user-name map for the family member translator.
            Dim loginService As LoginController.Interface.Services.ILoginService = _rootWorkItem.Services.Get(Of LoginController.Interface.Services.ILoginService)(True)
            Dim employeeStfpId As Guid = loginService.GetStfpID()
            Dim sessionId As Guid = loginService.GetSessionID()
            Dim userNames As Dictionary(Of Guid, String) = loginService.GetUserNames()

            'FamilyMember Translator
            'Benefit Family Dataset Translator
            Dim entityTranslators As New List(Of IEntityTranslator)
            With _translator
                Dim et As IEntityTranslator

                et = New LightBenefitFamilyDatasetTranslator(sessionId)
                entityTranslators.Add(et)
                .RegisterEntityTranslator(et)

                et = New LightFamilyMemberTranslator(employeeStfpId, userNames)
                entityTranslators.Add(et)
                .RegisterEntityTranslator(et)

            End With

            ' The caller receives exactly the instances registered above.
            Return entityTranslators
        End Function

    End Class

End Namespace
