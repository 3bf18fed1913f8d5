' Stand-in for the clinic web service: an in-process server keeping its data in memory, seeded from a data file.
Imports System.IO
Imports Newtonsoft.Json
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace TALMEBEX.ClinicProxyService

    ''' <summary>
    ''' Answers the calls of the clinic web service from data held in memory: one benefit family
    ''' dataset per family, the clinics and the statewide list, loaded from the seed data file at
    ''' creation. Results are copies, and saves change only the server's own data. The delivery
    ''' flags the family calls carry (EBT state, history read, farmers' market state) select
    ''' nothing here: each family is kept once and returned whole.
    ''' </summary>
    Public Class InProcessClinicProxyService
        Implements IClinicProxyService

#Region " Private Members "
        ''' <summary>WIC appointment type and the appointment status codes the data module compares against.</summary>
        Private Const WICAppointmentType As String = "0"
        Private Const SeenStatus As String = "2"

        Private ReadOnly _families As List(Of BenefitFamilyDatasetEntity)
        Private ReadOnly _clinics As SeedClinic()
        Private ReadOnly _statewideList As StatewideList()
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Loads the seed data file Data\ClinicServerSeed.json next to this assembly.
        ''' </summary>
        Public Sub New()
            Me.New(Path.Combine(Path.GetDirectoryName(GetType(InProcessClinicProxyService).Assembly.Location), "Data", "ClinicServerSeed.json"))
        End Sub

        ''' <summary>
        ''' Loads the given seed data file and moves its dates by the days from its reference date
        ''' to today.
        ''' </summary>
        ''' <param name="seedFilePath">Path of the seed data file (JSON)</param>
        Public Sub New(ByVal seedFilePath As String)
            Dim seed = JsonConvert.DeserializeObject(Of ClinicServerSeed)(File.ReadAllText(seedFilePath))
            Dim days = (Date.Today - seed.ReferenceDate.Date).Days
            For Each family In seed.Families
                ShiftDates(family, days)
            Next
            For Each entry In seed.StatewideList
                ShiftDates(entry, days)
            Next
            _families = seed.Families.ToList()
            _clinics = seed.Clinics
            _statewideList = seed.StatewideList
        End Sub
#End Region

#Region " Benefit Family "
        Public Function GetBenefitFamilyById(ByVal id As Guid, ByVal isEBTState As Boolean, ByVal isHistorical As Boolean, ByVal isFarmersMarketState As Boolean) As BenefitFamilyDatasetEntity Implements IClinicProxyService.GetBenefitFamilyById
            Return Load(FindDataset(Function(f) f.ID = id))
        End Function

        Public Function GetBenefitFamilyByFFFamilyId(ByVal ffFamilyId As Integer, ByVal isEBTState As Boolean, ByVal isHistorical As Boolean, ByVal isFarmersMarketState As Boolean) As BenefitFamilyDatasetEntity Implements IClinicProxyService.GetBenefitFamilyByFFFamilyId
            Return Load(FindDataset(Function(f) f.FFFamilyID = ffFamilyId))
        End Function

        Public Function SaveBenefitFamily(ByVal dataset As BenefitFamilyDatasetEntity, ByVal isEBTState As Boolean, ByVal isHistorical As Boolean, ByVal isFarmersMarketState As Boolean) As BenefitFamilyDatasetEntity Implements IClinicProxyService.SaveBenefitFamily
            Dim familyId = Store(dataset)
            Return Load(FindDataset(Function(f) f.ID = familyId))
        End Function

        Public Function RetrieveParticipants(ByVal dataset As BenefitFamilyDatasetEntity, ByVal ffMemberIds As String, ByVal stfpId As Guid, ByVal isEBTState As Boolean, ByVal isHistorical As Boolean, ByVal isFarmersMarketState As Boolean) As BenefitFamilyDatasetEntity Implements IClinicProxyService.RetrieveParticipants
            Dim familyId = Store(dataset)
            Dim targetDataset = FindDataset(Function(f) f.ID = familyId)
            Dim target = targetDataset.BenefitFamilyList.First()
            Dim messages As New List(Of String)

            For Each ffMemberId In SplitList(ffMemberIds)
                Dim sourceDataset = _families.FirstOrDefault(Function(d) Rows(Of FamilyMember)(d).Any(Function(m) m.FFMemberID.ToString() = ffMemberId))
                If sourceDataset Is Nothing Then
                    messages.Add(String.Format("Member {0} was not found.", ffMemberId))
                    Continue For
                End If
                Dim source = sourceDataset.BenefitFamilyList.First(Function(f) f.FamilyMemberList.Any(Function(m) m.FFMemberID.ToString() = ffMemberId))
                If source.ID = familyId Then
                    messages.Add(String.Format("Member {0} already belongs to family {1}.", ffMemberId, target.FFFamilyID))
                    Continue For
                End If

                Dim member = source.FamilyMemberList.First(Function(m) m.FFMemberID.ToString() = ffMemberId)
                Dim clinic = ClinicOf(source)
                Dim guardian = source.FamilyMemberList.FirstOrDefault(Function(m) m.ParentGuardianIn)
                For Each participant In member.ParticipantList
                    participant.ParticipantRetrievalList = participant.ParticipantRetrievalList.Concat({New ParticipantRetrieval With {
                        .ID = Guid.NewGuid(), .Part_ID = participant.ID, .FFFamilyID = source.FFFamilyID,
                        .FFClinicID = If(clinic Is Nothing, 0, clinic.FFClinicID), .FFLocalAgencyID = If(clinic Is Nothing, 0S, clinic.FFLocalAgencyID),
                        .PGFullName = If(guardian Is Nothing, Nothing, guardian.FirstName & " " & guardian.LastName), .EndDt = DateTimeOffset.Now,
                        .InsertStfpID = stfpId, .InsertDt = Date.UtcNow, .ModifyStfpID = stfpId, .ModifyDt = Date.UtcNow}}).ToArray()
                Next
                member.BFam_ID = familyId
                member.ModifyStfpID = stfpId
                member.ModifyDt = Date.UtcNow
                source.FamilyMemberList = source.FamilyMemberList.Where(Function(m) m IsNot member).ToArray()
                target.FamilyMemberList = target.FamilyMemberList.Concat({member}).ToArray()

                ' The member's certification snapshots follow it to its new family.
                Dim snapshots = sourceDataset.CertificationSnapshotList.Where(Function(s) s.FMem_ID.Equals(member.ID)).ToArray()
                sourceDataset.CertificationSnapshotList = sourceDataset.CertificationSnapshotList.Except(snapshots).ToArray()
                targetDataset.CertificationSnapshotList = targetDataset.CertificationSnapshotList.Concat(snapshots).ToArray()
            Next

            Dim result = Load(targetDataset)
            result.ServiceMessages = messages.ToArray()
            Return result
        End Function

        Public Function GetLightBenefitFamily(ByVal id As Guid, ByVal isHistorical As Boolean) As LightBenefitFamilyDatasetEntity Implements IClinicProxyService.GetLightBenefitFamily
            Dim family = AllRows(Of BenefitFamily)().FirstOrDefault(Function(f) f.ID = id)
            Dim result As New LightBenefitFamilyDatasetEntity
            If family IsNot Nothing Then
                result.LightFamilyMemberList = family.FamilyMemberList.Select(Function(m) New LightFamilyMember With {
                    .ID = m.ID, .Name = String.Join(" ", {m.FirstName, m.MiddleName, m.LastName}.Where(Function(n) Not String.IsNullOrWhiteSpace(n))),
                    .proxyin = m.ProxyIn, .parentguardianIn = m.ParentGuardianIn, .parentguardian2In = m.ParentGuardian2In}).ToArray()
            End If
            Return result
        End Function

        Public Function GetScannedDocument(ByVal id As Guid) As ScannedDocumentDatasetEntity Implements IClinicProxyService.GetScannedDocument
            Dim document = AllRows(Of ScannedDocument)().FirstOrDefault(Function(d) d.ID = id)
            If document Is Nothing Then
                ' A participant's document has the same fields.
                Dim participantDocument = AllRows(Of ParticipantScannedDocument)().FirstOrDefault(Function(d) d.ID = id)
                If participantDocument IsNot Nothing Then
                    document = JsonConvert.DeserializeObject(Of ScannedDocument)(JsonConvert.SerializeObject(participantDocument))
                End If
            End If
            Dim result As New ScannedDocumentDatasetEntity
            If document IsNot Nothing Then result.ScannedDocumentList = {Copy(document)}
            Return result
        End Function
#End Region

#Region " Certification Snapshots "
        Public Function GetCertificationSnapshotByFamilyMemberId(ByVal familyMemberId As Guid) As CertificationSnapshotDataSetEntity Implements IClinicProxyService.GetCertificationSnapshotByFamilyMemberId
            Return New CertificationSnapshotDataSetEntity With {
                .CertificationSnapshotList = Copy(AllRows(Of CertificationSnapshot)().Where(Function(s) s.FMem_ID.Equals(familyMemberId)).ToArray())}
        End Function

        Public Function SaveCertificationSnapshot(ByVal dataset As CertificationSnapshotDataSetEntity) As CertificationSnapshotDataSetEntity Implements IClinicProxyService.SaveCertificationSnapshot
            dataset = Copy(dataset)
            ' Each family keeps the snapshots of its own members.
            For Each family In _families
                Dim memberIds = Rows(Of FamilyMember)(family).Select(Function(m) m.ID).ToList()
                Merge(family, New BenefitFamilyDatasetEntity With {
                    .CertificationSnapshotList = dataset.CertificationSnapshotList.Where(Function(s) s.FMem_ID.HasValue AndAlso memberIds.Contains(s.FMem_ID.Value)).ToArray(),
                    .CertificationSnapshotDeletedList = dataset.CertificationSnapshotDeletedList})
            Next
            Dim member = dataset.CertificationSnapshotList.Concat(dataset.CertificationSnapshotDeletedList).Select(Function(s) s.FMem_ID).FirstOrDefault()
            Return GetCertificationSnapshotByFamilyMemberId(member.GetValueOrDefault())
        End Function
#End Region

#Region " Manual FIs "
        Public Function GetManualFIByFINumbers(ByVal fiNumbers As String) As ManualFIDataSetEntity Implements IClinicProxyService.GetManualFIByFINumbers
            Dim numbers = SplitList(fiNumbers)
            Dim result As New ManualFIDataSetEntity
            Dim containers As New List(Of ProductContainer)
            For Each family In _families
                Dim fis = Rows(Of FI)(family).Where(Function(fi) fi.FI_Nr IsNot Nothing AndAlso numbers.Contains(fi.FI_Nr.Trim())).ToArray()
                result.FIList = result.FIList.Concat(Copy(fis)).ToArray()
                ' The containers printed on those FIs, from their state FIs.
                For Each fi In fis
                    For Each content In family.StateFIList.Where(Function(s) s.ID = fi.SFI_ID).SelectMany(Function(s) s.SFIContentsList)
                        Dim item = family.FIFoodItemList.FirstOrDefault(Function(f) f.SFI_ID = fi.SFI_ID AndAlso f.ContainerID = content.PCon_ID)
                        containers.Add(New ProductContainer With {.ID = content.PCon_ID, .ItemQt = CShort(content.ItemQt), .FIDc = If(item Is Nothing, Nothing, item.FIDc)})
                    Next
                Next
            Next
            result.ProductContainerList = containers.ToArray()
            Return result
        End Function

        Public Function ManualFIUpdate(ByVal dataset As ManualFIDataSetEntity) As ManualFIDataSetEntity Implements IClinicProxyService.ManualFIUpdate
            dataset = Copy(dataset)
            ' An FI belongs to its participant's FI list.
            For Each participant In AllRows(Of Participant)().ToList()
                Merge(participant, New Participant With {
                    .FIList = dataset.FIList.Where(Function(fi) fi.Part_ID.Equals(participant.ID) OrElse participant.FIList.Any(Function(s) s.ID = fi.ID)).ToArray(),
                    .FIDeletedList = dataset.FIDeletedList})
            Next
            Return GetManualFIByFINumbers(String.Join(",", dataset.FIList.Select(Function(fi) fi.FI_Nr)))
        End Function
#End Region

#Region " EBT Cards and Benefits "
        Public Function GetEBTCardByCardNumber(ByVal cardNumber As Decimal) As EBTCardDataSetEntity Implements IClinicProxyService.GetEBTCardByCardNumber
            Return New EBTCardDataSetEntity With {.EBTCardList = Copy(AllRows(Of EBTCard)().Where(Function(c) c.CardNr = cardNumber).ToArray())}
        End Function

        Public Function GetEBTCardByCardNumber(ByVal cardNumber1 As Decimal, ByVal cardNumber2 As Decimal) As EBTCardDataSetEntity Implements IClinicProxyService.GetEBTCardByCardNumber
            Return New EBTCardDataSetEntity With {.EBTCardList = Copy(AllRows(Of EBTCard)().Where(Function(c) c.CardNr = cardNumber1 OrElse c.CardNr = cardNumber2).ToArray())}
        End Function

        Public Function SaveEBTCard(ByVal dataset As EBTCardDataSetEntity) As EBTCardDataSetEntity Implements IClinicProxyService.SaveEBTCard
            dataset = Copy(dataset)
            ' A card belongs to its income family's card list.
            For Each income In AllRows(Of IncomeFamily)().ToList()
                Merge(income, New IncomeFamily With {
                    .EBTCardList = dataset.EBTCardList.Where(Function(c) c.IncF_ID.Equals(income.ID) OrElse income.EBTCardList.Any(Function(s) s.ID = c.ID)).ToArray(),
                    .EBTCardDeletedList = dataset.EBTCardDeletedList})
            Next
            Dim ids = dataset.EBTCardList.Select(Function(c) c.ID).ToList()
            Return New EBTCardDataSetEntity With {.EBTCardList = Copy(AllRows(Of EBTCard)().Where(Function(c) ids.Contains(c.ID)).ToArray())}
        End Function

        Public Function GetClinicIdByEconmicUnitNumber(ByVal economicUnitNumber As Long) As Guid? Implements IClinicProxyService.GetClinicIdByEconmicUnitNumber
            Dim family = AllRows(Of BenefitFamily)().FirstOrDefault(Function(f) f.IncomeFamilyList.Any(Function(i) i.EconomicUnitNr = economicUnitNumber))
            Dim familyClinic = If(family Is Nothing, Nothing, CurrentFamilyClinic(family))
            Return If(familyClinic Is Nothing, Guid.Empty, familyClinic.Cln_ID)
        End Function

        ''' <summary>
        ''' Economic units whose EBT cards hold issued food not past its last use date, with the
        ''' family's clinic, phone and card. Each filter that is set narrows the list: local agency
        ''' and clinic of the family, staff member who issued, economic unit number.
        ''' </summary>
        Public Function GetBenefitsAvailable(ByVal laId As Guid?, ByVal clinicId As Guid?, ByVal stfpId As Guid?, ByVal economicUnitNumber As String) As BenefitsAvailableDataSetEntity Implements IClinicProxyService.GetBenefitsAvailable
            Dim result As New List(Of BenefitsAvailable)
            For Each family In AllRows(Of BenefitFamily)()
                Dim familyClinic = CurrentFamilyClinic(family)
                Dim clinic = ClinicOf(family)
                If clinicId.HasValue AndAlso (familyClinic Is Nothing OrElse familyClinic.Cln_ID <> clinicId.Value) Then Continue For
                If laId.HasValue AndAlso (clinic Is Nothing OrElse clinic.LA_ID <> laId.Value) Then Continue For

                For Each income In family.IncomeFamilyList
                    If Not String.IsNullOrWhiteSpace(economicUnitNumber) AndAlso income.EconomicUnitNr.ToString() <> economicUnitNumber.Trim() Then Continue For
                    Dim available = income.EBTCardList.SelectMany(Function(c) c.EBTIssuanceList).
                        Where(Function(i) Not stfpId.HasValue OrElse i.InsertStfpID = stfpId.Value).
                        SelectMany(Function(i) i.EBTIssuedFoodList).Any(Function(f) f.LastUseDt.Date >= Date.Today)
                    If Not available Then Continue For

                    result.Add(New BenefitsAvailable With {
                        .EconomicUnitNr = income.EconomicUnitNr, .EconomicUnitName = income.Description,
                        .FFclinicId = If(clinic Is Nothing, CType(Nothing, Short?), clinic.FFClinicID),
                        .FFlocalAgencyID = If(clinic Is Nothing, CType(Nothing, Short?), clinic.FFLocalAgencyID),
                        .HomePhoneAreaCd = family.HomePhoneAreaCd, .HomePhoneNumber = family.HomePhoneNr,
                        .ActiveCardNumber = If(income.CardNr = 0, CType(Nothing, Decimal?), income.CardNr),
                        .DoNotCallIn = family.DoNotCallIn, .DoNotMailIn = family.DoNotMailIn})
                Next
            Next
            Return New BenefitsAvailableDataSetEntity With {.BenefitsAvailableList = result.ToArray()}
        End Function

        Public Function GetStatewideListByFFMemberId(ByVal ffMemberId As Integer) As StatewideListDataSetEntity Implements IClinicProxyService.GetStatewideListByFFMemberId
            Return New StatewideListDataSetEntity With {.StatewideListList = Copy(_statewideList.Where(Function(s) s.FFMemberID = ffMemberId).ToArray())}
        End Function
#End Region

#Region " Appointments, Waiting List, BFPC "
        ''' <summary>
        ''' Sets today's WIC appointments of the family that are scheduled ("0") or confirmed
        ''' ("1"), and their participants, to seen ("2").
        ''' </summary>
        Public Sub UpdateAppointmentForTodayToSeen(ByVal benefitFamilyId As Guid, ByVal stfpId As Guid?) Implements IClinicProxyService.UpdateAppointmentForTodayToSeen
            For Each appointment In _families.SelectMany(Function(f) f.AppointmentList)
                If appointment.BFam_ID = benefitFamilyId AndAlso appointment.StartTime.LocalDateTime.Date = Date.Today AndAlso
                   appointment.AppointmentTypeCd.Trim() = WICAppointmentType AndAlso {"0", "1"}.Contains(appointment.AppointmentStatusCd.Trim()) Then
                    appointment.AppointmentStatusCd = SeenStatus
                    appointment.ModifyStfpID = stfpId.GetValueOrDefault(appointment.ModifyStfpID)
                    appointment.ModifyDt = Date.UtcNow
                    For Each appointmentParticipant In appointment.AppointmentParticipantList
                        appointmentParticipant.AppointmentStatusCd = SeenStatus
                        appointmentParticipant.ModifyStfpId = appointment.ModifyStfpID
                        appointmentParticipant.ModifyDt = appointment.ModifyDt
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Action "Add" (or "Create") puts a participant on the waiting list when not on it yet,
        ''' "Update" (or "Modify") renews the priority of its entries, "Cancel" (or "Delete",
        ''' "Remove") takes it off. The priority is the highest (lowest number) of the
        ''' participant's latest risk assessment.
        ''' </summary>
        Public Sub WaitingListUpdate(ByVal participants As List(Of WaitingListUpdateParticipant), ByVal stfpId As Guid) Implements IClinicProxyService.WaitingListUpdate
            For Each update In participants
                Dim participant = AllRows(Of Participant)().First(Function(p) p.ID = update.Part_ID)
                Select Case update.Action.Trim().ToUpperInvariant()
                    Case "ADD", "CREATE"
                        If participant.ParticipantWaitlistList.Length = 0 Then
                            participant.ParticipantWaitlistList = {New ParticipantWaitlist With {
                                .ID = Guid.NewGuid(), .Part_ID = participant.ID, .ExpectedPriorityNr = PriorityOf(participant),
                                .EffectiveDt = DateTimeOffset.Now, .InsertStfpID = stfpId, .InsertDt = Date.UtcNow, .ModifyStfpID = stfpId, .ModifyDt = Date.UtcNow}}
                        End If
                    Case "UPDATE", "MODIFY"
                        For Each entry In participant.ParticipantWaitlistList
                            entry.ExpectedPriorityNr = PriorityOf(participant)
                            entry.ModifyStfpID = stfpId
                            entry.ModifyDt = Date.UtcNow
                        Next
                    Case "CANCEL", "DELETE", "REMOVE"
                        participant.ParticipantWaitlistList = {}
                    Case Else
                        Throw New ArgumentException("Unknown waiting list action: " & update.Action)
                End Select
            Next
        End Sub

        Public Sub BFPCAssignment(ByVal assignments As List(Of BFPCAssignment), ByVal stfpId As Guid) Implements IClinicProxyService.BFPCAssignment
            For Each assignment In assignments
                Dim family = AllRows(Of BenefitFamily)().First(Function(f) f.ID = assignment.BFam_ID)
                family.BFPC_ID = assignment.BFPC_ID
                family.ModifyStfpID = stfpId
                family.ModifyDt = Date.UtcNow
            Next
        End Sub
#End Region

#Region " Private Methods "
        Private Function AllRows(Of T As Class)() As IEnumerable(Of T)
            Return _families.SelectMany(Function(f) Rows(Of T)(f))
        End Function

        Private Function FindDataset(ByVal match As Func(Of BenefitFamily, Boolean)) As BenefitFamilyDatasetEntity
            Return _families.FirstOrDefault(Function(d) d.BenefitFamilyList.Any(match))
        End Function

        Private Shared Function SplitList(ByVal text As String) As List(Of String)
            Return If(text, "").Split(","c).Select(Function(s) s.Trim()).Where(Function(s) s.Length > 0).ToList()
        End Function

        ''' <summary>
        ''' Keeps what a client sent for one family and returns the family's id. A new family gets
        ''' a dataset of its own; new families and members get the next FF numbers; a family in
        ''' the deleted list is dropped.
        ''' </summary>
        Private Function Store(ByVal dataset As BenefitFamilyDatasetEntity) As Guid
            dataset = Copy(dataset)
            Dim familyId = dataset.BenefitFamilyList.Concat(dataset.BenefitFamilyDeletedList).Select(Function(f) f.ID).DefaultIfEmpty(dataset.FamilyId).First()
            Dim stored = FindDataset(Function(f) f.ID = familyId)
            If stored Is Nothing Then
                stored = New BenefitFamilyDatasetEntity
                _families.Add(stored)
            End If
            Merge(stored, dataset)

            For Each family In stored.BenefitFamilyList.Where(Function(f) f.FFFamilyID = 0)
                family.FFFamilyID = AllRows(Of BenefitFamily)().Max(Function(f) f.FFFamilyID) + 1
            Next
            For Each member In Rows(Of FamilyMember)(stored).Where(Function(m) m.FFMemberID = 0).ToList()
                member.FFMemberID = AllRows(Of FamilyMember)().Max(Function(m) m.FFMemberID) + 1
            Next
            ' The appointment history is made from the appointments on each load.
            For Each family In stored.BenefitFamilyList
                family.AppointmentHistoryReadOnlyList = {}
            Next
            If stored.BenefitFamilyList.Length = 0 Then _families.Remove(stored)
            Return familyId
        End Function

        ''' <summary>
        ''' A family dataset as the client receives it: a copy with its appointment history, or an
        ''' empty dataset when there is no such family.
        ''' </summary>
        Private Function Load(ByVal stored As BenefitFamilyDatasetEntity) As BenefitFamilyDatasetEntity
            If stored Is Nothing Then Return New BenefitFamilyDatasetEntity
            Dim result = Copy(stored)
            For Each family In result.BenefitFamilyList
                family.AppointmentHistoryReadOnlyList = AppointmentHistory(result, family)
            Next
            Return result
        End Function

        ''' <summary>
        ''' One history row per participant of each appointment of the family.
        ''' </summary>
        Private Shared Function AppointmentHistory(ByVal dataset As BenefitFamilyDatasetEntity, ByVal family As BenefitFamily) As AppointmentHistoryReadOnly()
            Return (From appointment In dataset.AppointmentList Where appointment.BFam_ID = family.ID
                    From appointmentParticipant In appointment.AppointmentParticipantList
                    From member In family.FamilyMemberList
                    From participant In member.ParticipantList Where participant.ID = appointmentParticipant.Part_ID
                    Let type = participant.ParticipantTypeList.OrderBy(Function(t) t.RecordedDt).LastOrDefault()
                    Select New AppointmentHistoryReadOnly With {
                        .ID = appointmentParticipant.ID, .BFam_ID = family.ID, .Part_ID = participant.ID, .Cln_ID = appointment.Cln_ID,
                        .FFMemberID = member.FFMemberID, .FirstName = member.FirstName, .MiddleName = member.MiddleName,
                        .LastName = member.LastName, .LastNameSuffix = member.LastNameSuffix,
                        .ParticipantTypeCd = If(type Is Nothing, "", type.ParticipantTypeCD),
                        .AppointmentTypeCd = appointment.AppointmentTypeCd, .WICAppointmentTypeCd = appointment.AppointmentTypeCd,
                        .AppointmentStatusCd = appointmentParticipant.AppointmentStatusCd,
                        .AppointmentParticipantAppointmentTypeCd = appointmentParticipant.AppointmentTypeCd,
                        .StartTime = appointment.StartTime,
                        .DisplayText = appointment.StartTime.LocalDateTime.ToString("g") & " " & appointmentParticipant.AppointmentTypeCd,
                        .ModifyStfpID = appointmentParticipant.ModifyStfpId, .ModifyDt = appointmentParticipant.ModifyDt}).ToArray()
        End Function

        ''' <summary>
        ''' The family's clinic in effect today: started, not ended before today, latest start.
        ''' </summary>
        Private Shared Function CurrentFamilyClinic(ByVal family As BenefitFamily) As FamilyClinic
            Return family.FamilyClinicList.
                Where(Function(c) c.EffectiveDt.Date <= Date.Today AndAlso (Not c.EndDt.HasValue OrElse c.EndDt.Value.Date >= Date.Today)).
                OrderBy(Function(c) c.EffectiveDt).LastOrDefault()
        End Function

        Private Function ClinicOf(ByVal family As BenefitFamily) As SeedClinic
            Dim familyClinic = CurrentFamilyClinic(family)
            Return If(familyClinic Is Nothing, Nothing, _clinics.FirstOrDefault(Function(c) c.ID = familyClinic.Cln_ID))
        End Function

        Private Shared Function PriorityOf(ByVal participant As Participant) As Byte
            Dim latest = participant.RiskHeaderList.OrderBy(Function(r) r.RecordedDt).LastOrDefault()
            Dim priorities = If(latest Is Nothing, {}, latest.RiskDetList.Where(Function(d) d.ParticipantRiskPrtyNr.HasValue).Select(Function(d) CByte(d.ParticipantRiskPrtyNr.Value)).ToArray())
            Return If(priorities.Length = 0, CByte(0), priorities.Min())
        End Function
#End Region

    End Class

End Namespace
