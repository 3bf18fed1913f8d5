' Defines the Integer- and Byte-backed enumerations for eligibility check kinds, proration
' reasons, package amounts and package dataset column positions.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX

Namespace Global.TALMEBEX.ClinicServicesDataModule.Interface.Enumerations

    Public Enum EligibilityCheckType As Integer
        Income = 0
        ParticipantCategory = 1
        Risk = 2
    End Enum

    Public Enum ProrationReason As Byte
        NoProration = 0
        LatePickup = 1
        FamilyTransfer = 2
        MemberTransfer = 3
        MidMonthCertification = 4
        EndCertification = 5
        Termination = 6
        PrevioulyProrated = 7
    End Enum

    ''' <summary>
    ''' The values count thirds of a full package, from 0 for None to 3 for Full, so TwoThirds is 2
    ''' of 3.
    ''' </summary>
    Public Enum PackageAmount As Byte
        None = 0
        OneThird = 1
        TwoThirds = 2
        Full = 3
    End Enum

    ''' <summary>
    ''' The members number the columns 0 through 15 without gaps, so each value can index a column
    ''' by position.
    ''' </summary>
    Public Enum PackageDSColumn As Integer
        CategoryID = 0
        CategoryDescription = 1
        ContainerID = 2
        FIDc = 3
        OddEven = 4
        Total = 5
        DirectShip = 6
        CanDirectShip = 7
        UOM = 8
        ContainerSizeCode = 9
        MedDocId = 10
        MedDocNr = 11
        CVV = 12
        ContainerDuplicationNr = 13
        FI1 = 14
        FI2 = 15
    End Enum

End Namespace
