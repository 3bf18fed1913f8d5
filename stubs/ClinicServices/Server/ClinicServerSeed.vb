' Stand-in for the clinic web service: the seed data file its in-process server starts from.
Imports TALMEBEX.Services.ClinicServices.BusinessObjects

Namespace TALMEBEX.ClinicProxyService

    ''' <summary>
    ''' Content of the seed data file (JSON). Every date in it is written as of ReferenceDate;
    ''' the server moves them all by the days between ReferenceDate and today when it loads them,
    ''' so ages, certification periods and today's appointment stay as seeded.
    ''' </summary>
    Friend Class ClinicServerSeed
        Public Property ReferenceDate As Date
        Public Property Clinics As SeedClinic() = {}
        Public Property Families As BenefitFamilyDatasetEntity() = {}
        Public Property StatewideList As StatewideList() = {}
    End Class

    ''' <summary>
    ''' A clinic as the server knows it: its FF numbers and its local agency.
    ''' </summary>
    Friend Class SeedClinic
        Public Property ID As Guid
        Public Property FFClinicID As Short
        Public Property LA_ID As Guid
        Public Property FFLocalAgencyID As Short
    End Class

End Namespace
