' Stand-in for the clinic web service: data contract of the dataset containers sent and returned by each call.
Imports TALMEBEX.Services.Base.BusinessObjects

Namespace TALMEBEX.Services.ClinicServices.BusinessObjects

    Public Class BenefitFamilyDatasetEntity
        Public Property SessionID As Guid
        Public Property ServiceMessages As String() = {}
        Public Property FFMemberIds As String
        Public Property StfpId As Guid
        Public Property FamilyId As Guid
        Public Property BenefitFamilyList As BenefitFamily() = {}
        Public Property BenefitFamilyDeletedList As BenefitFamily() = {}
        Public Property StateRxList As StateRx() = {}
        Public Property StateRxDeletedList As StateRx() = {}
        Public Property StateFIList As StateFI() = {}
        Public Property StateFIDeletedList As StateFI() = {}
        Public Property CertificationSnapshotList As CertificationSnapshot() = {}
        Public Property CertificationSnapshotDeletedList As CertificationSnapshot() = {}
        Public Property FIFoodItemList As FIFoodItem() = {}
        Public Property FIFoodItemDeletedList As FIFoodItem() = {}
        Public Property AppointmentList As Appointment() = {}
        Public Property AppointmentDeletedList As Appointment() = {}
        Public Property SFIFoodItemList As SFIFoodItem() = {}
        Public Property SFIFoodItemDeletedList As SFIFoodItem() = {}
    End Class

    Public Class LightBenefitFamilyDatasetEntity
        Public Property SessionID As Guid
        Public Property LightFamilyMemberList As LightFamilyMember() = {}
        Public Property LightFamilyMemberDeletedList As LightFamilyMember() = {}
        Public Property ServiceMessages As String() = {}
    End Class

    Public Class CertificationSnapshotDataSetEntity
        Public Property SessionID As Guid
        Public Property CertificationSnapshotList As CertificationSnapshot() = {}
        Public Property CertificationSnapshotDeletedList As CertificationSnapshot() = {}
        Public Property ServiceMessages As String() = {}
    End Class

    Public Class EBTCardDataSetEntity
        Public Property SessionID As Guid
        Public Property EBTCardList As EBTCard() = {}
        Public Property EBTCardDeletedList As EBTCard() = {}
    End Class

    Public Class ManualFIDataSetEntity
        Public Property SessionID As Guid
        Public Property ProductContainerList As ProductContainer() = {}
        Public Property ProductContainerDeletedList As ProductContainer() = {}
        Public Property FIList As FI() = {}
        Public Property FIDeletedList As FI() = {}
    End Class

    Public Class BenefitsAvailableDataSetEntity
        Public Property SessionID As Guid
        Public Property BenefitsAvailableList As BenefitsAvailable() = {}
        Public Property BenefitsAvailableDeletedList As BenefitsAvailable() = {}
    End Class

    Public Class StatewideListDataSetEntity
        Public Property SessionID As Guid
        Public Property StatewideListList As StatewideList() = {}
        Public Property StatewideListDeletedList As StatewideList() = {}
        Public Property ServiceMessages As String() = {}
    End Class

    Public Class ScannedDocumentDatasetEntity
        Public Property SessionID As Guid
        Public Property ScannedDocumentList As ScannedDocument() = {}
        Public Property ScannedDocumentDeletedList As ScannedDocument() = {}
        Public Property ServiceMessages As String() = {}
    End Class

    Public Class BFPCCaseloadSearchDatasetEntity
        Public Property SessionID As Guid
        Public Property BFPCCaseloadSearchList As BFPCCaseloadSearch() = {}
        Public Property BFPCCaseloadSearchDeletedList As BFPCCaseloadSearch() = {}
        Public Property ServiceMessages As String() = {}
    End Class

    Public Class DualParticipantSearchDatasetEntity
        Public Property SessionID As Guid
        Public Property DualParticipantSearchList As DualParticipantSearch() = {}
        Public Property DualParticipantSearchDeletedList As DualParticipantSearch() = {}
        Public Property ServiceMessages As String() = {}
    End Class

    Public Class WaitingListSearchDatasetEntity
        Public Property SessionID As Guid
        Public Property WaitingListSearchList As WaitingListSearch() = {}
        Public Property WaitingListSearchDeletedList As WaitingListSearch() = {}
        Public Property ServiceMessages As String() = {}
    End Class

    Public Class FamilyRosterDatasetEntity
        Public Property SessionID As Guid
        Public Property ClinicRosterFamilyList As ClinicRosterFamily() = {}
        Public Property ClinicRosterFamilyDeletedList As ClinicRosterFamily() = {}
        Public Property EntityException As Exception
    End Class

    Public Class MemberRosterDatasetEntity
        Public Property SessionID As Guid
        Public Property ClinicRosterMemberList As ClinicRosterMember() = {}
        Public Property ClinicRosterMemberDeletedList As ClinicRosterMember() = {}
        Public Property EntityException As Exception
    End Class

End Namespace
