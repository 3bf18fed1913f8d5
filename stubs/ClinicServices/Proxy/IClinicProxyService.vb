' Stand-in for the clinic web service: the proxy interface the data module calls it through.
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace TALMEBEX.ClinicProxyService

    ''' <summary>
    ''' Calls of the clinic web service. Every result is the server's own copy of the data, as a
    ''' wire would deliver it; the argument objects are never kept by the server.
    ''' </summary>
    Public Interface IClinicProxyService

        ''' <summary>Loads the benefit family with the given id; an empty dataset when there is none.</summary>
        Function GetBenefitFamilyById(ByVal id As Guid, ByVal isEBTState As Boolean, ByVal isHistorical As Boolean, ByVal isFarmersMarketState As Boolean) As BenefitFamilyDatasetEntity

        ''' <summary>Loads the benefit family with the given FF family id; an empty dataset when there is none.</summary>
        Function GetBenefitFamilyByFFFamilyId(ByVal ffFamilyId As Integer, ByVal isEBTState As Boolean, ByVal isHistorical As Boolean, ByVal isFarmersMarketState As Boolean) As BenefitFamilyDatasetEntity

        ''' <summary>Saves the new, changed and deleted rows of a family and returns the family as stored.</summary>
        Function SaveBenefitFamily(ByVal dataset As BenefitFamilyDatasetEntity, ByVal isEBTState As Boolean, ByVal isHistorical As Boolean, ByVal isFarmersMarketState As Boolean) As BenefitFamilyDatasetEntity

        ''' <summary>Saves the family, then moves the members with the comma-separated FF member ids into it.</summary>
        Function RetrieveParticipants(ByVal dataset As BenefitFamilyDatasetEntity, ByVal ffMemberIds As String, ByVal stfpId As Guid, ByVal isEBTState As Boolean, ByVal isHistorical As Boolean, ByVal isFarmersMarketState As Boolean) As BenefitFamilyDatasetEntity

        ''' <summary>Names and roles of the members of a family.</summary>
        Function GetLightBenefitFamily(ByVal id As Guid, ByVal isHistorical As Boolean) As LightBenefitFamilyDatasetEntity

        ''' <summary>The scanned document with the given id, or an empty list.</summary>
        Function GetScannedDocument(ByVal id As Guid) As ScannedDocumentDatasetEntity

        ''' <summary>The certification snapshots of one family member.</summary>
        Function GetCertificationSnapshotByFamilyMemberId(ByVal familyMemberId As Guid) As CertificationSnapshotDataSetEntity

        ''' <summary>Saves certification snapshots and returns those of the member as stored.</summary>
        Function SaveCertificationSnapshot(ByVal dataset As CertificationSnapshotDataSetEntity) As CertificationSnapshotDataSetEntity

        ''' <summary>The FIs with the given comma-separated FI numbers and the containers they hold.</summary>
        Function GetManualFIByFINumbers(ByVal fiNumbers As String) As ManualFIDataSetEntity

        ''' <summary>Saves manual FIs and returns them as stored.</summary>
        Function ManualFIUpdate(ByVal dataset As ManualFIDataSetEntity) As ManualFIDataSetEntity

        ''' <summary>Economic units with EBT benefits still to be used, filtered by the given values that are set.</summary>
        Function GetBenefitsAvailable(ByVal laId As Guid?, ByVal clinicId As Guid?, ByVal stfpId As Guid?, ByVal economicUnitNumber As String) As BenefitsAvailableDataSetEntity

        ''' <summary>The statewide list entries of one FF member id.</summary>
        Function GetStatewideListByFFMemberId(ByVal ffMemberId As Integer) As StatewideListDataSetEntity

        ''' <summary>The EBT card with the given card number.</summary>
        Function GetEBTCardByCardNumber(ByVal cardNumber As Decimal) As EBTCardDataSetEntity

        ''' <summary>The EBT cards with either of the given card numbers.</summary>
        Function GetEBTCardByCardNumber(ByVal cardNumber1 As Decimal, ByVal cardNumber2 As Decimal) As EBTCardDataSetEntity

        ''' <summary>Saves EBT cards and returns them as stored.</summary>
        Function SaveEBTCard(ByVal dataset As EBTCardDataSetEntity) As EBTCardDataSetEntity

        ''' <summary>The current clinic of the family holding the economic unit; Guid.Empty when none is found.</summary>
        Function GetClinicIdByEconmicUnitNumber(ByVal economicUnitNumber As Long) As Guid?

        ''' <summary>Marks today's WIC appointment of a family, and its participants, as seen.</summary>
        Sub UpdateAppointmentForTodayToSeen(ByVal benefitFamilyId As Guid, ByVal stfpId As Guid?)

        ''' <summary>Creates, renews or cancels the waiting list entries of participants.</summary>
        Sub WaitingListUpdate(ByVal participants As List(Of WaitingListUpdateParticipant), ByVal stfpId As Guid)

        ''' <summary>Assigns breastfeeding peer counselors to families.</summary>
        Sub BFPCAssignment(ByVal assignments As List(Of BFPCAssignment), ByVal stfpId As Guid)

    End Interface

End Namespace
