' Groups this module's string and integer constants by topic, and re-exposes the infrastructure
' constant classes under this module's namespace by inheriting them with empty bodies, so the base
' names can be reached through the module's own class names. Nothing here computes anything;
' callers compare stored or incoming values against these constants, so each string must match
' exactly, including case, spaces and punctuation.
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX

Namespace Global.TALMEBEX.ClinicServicesDataModule.Interface.Constants

    Public Class CommandNames
        Inherits TALMEBEX.Infrastructure.[Interface].Constants.CommandNames

    End Class


    Public Class UIExtensionSiteNames
        Inherits TALMEBEX.Infrastructure.[Interface].Constants.UIExtensionSiteNames

    End Class

    Public Class EventTopicNames
        Inherits TALMEBEX.Infrastructure.[Interface].Constants.EventTopicNames

    End Class


    Public Class WorkspaceNames
        Inherits TALMEBEX.Infrastructure.[Interface].Constants.WorkspaceNames

    End Class

    ''' <summary>
    ''' The Protected constructor blocks direct instantiation while still allowing subclasses.
    ''' </summary>
    Public Class Constants

        Public Const NONFI_COLUMNS_IN_PKG_RX_DS As Integer = 13

        Protected Sub New()
        End Sub

    End Class

    ' Declare the values used in Gestational calculations
    Public NotInheritable Class Gestation

        Public Const GESTATION_POINT As Integer = 38        ' Number of weeks where Breastfeeding Supplement is given to Pregnant participant
        Public Const GESTATION_37_WEEKS As Integer = 37        ' Number of weeks where Ovolactotactarian package selected
        Public Const GESTATION_39_WEEKS As Integer = 39        ' Number of weeks where Pallet of Abott or Enfamil is selected
        Public Const DAYS_IN_WEEK As Integer = 7			' Represents the days in a week

        ''' <summary>
        ''' Equals WEEKS_NORMAL_GEST times DAYS_IN_WEEK: 40 × 7 = 280.
        ''' </summary>
        Public Const DAYS_NORMAL_GEST As Integer = 280		' Represents the days in normal pregnancy
        ''' <summary>
        ''' The negative form of DAYS_NORMAL_GEST, so adding it as a day offset moves a date 280
        ''' days, or 40 weeks, earlier.
        ''' </summary>
        Public Const MINUS_DAYS_NORMAL_GEST As Integer = -280		' Represents the days in normal pregnancy
        Public Const WEEKS_NORMAL_GEST As Integer = 40           ' Represent weeks in normal pregnancy
        ''' <summary>
        ''' Six weeks longer than WEEKS_NORMAL_GEST: 46 − 40 = 6.
        ''' </summary>
        Public Const WEEKS_NORMAL_GEST_CED As Integer = 46		' Represents weeks in normal pregnancy for Families with Confirmed or High Risk Maternal Conditions


    End Class

    ''' <summary>
    ''' The values carry commas and mixed case, so only an exact string comparison matches them; the
    ''' Protected constructor prevents direct instantiation.
    ''' </summary>
    Public Class RiskEligibilityStatus
        Public Const IneligibleWithCertification As String = "Ineligible, with Certification"
        Public Const IneligibleNoCertification As String = "Ineligible, no Certification"
        Public Const EligibleForWaitingList As String = "Eligible for Waiting List"

        Protected Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Every code is four characters wide, and Add keeps that width with a trailing space, so a
    ''' value trimmed to "ADD" will not equal Add.
    ''' </summary>
    Public Class EBTCardTransactionType
        Public Const Add As String = "ADD "
        Public Const ReAdd As String = "RADD"
        Public Const Destroyed As String = "DEST"
        Public Const Damaged As String = "DAMG"
        Public Const Lost As String = "LOST"
        Public Const Stolen As String = "STOL"
        Public Const Other As String = "OTHR"
        Public Const Shipped As String = "SHIP"
        Public Const Received As String = "RECV"
        Public Const Unlock As String = "UNLK"
        Public Const ChangePIN As String = "CPIN"
        Public Const ForgottenPIN As String = "FPIN"
        Public Const Setup As String = "SETP"
        Public Const HotCard As String = "HOTC"
        Public Const Reinstate As String = "REIN"
        Public Const ReplaceSetup As String = "REPL"
    End Class

    ''' <summary>
    ''' Unlike the card transaction codes, these vary in length from five to eight characters, and
    ''' Reissue contains a hyphen.
    ''' </summary>
    Public Class EBTissuanceType
        Public Const Issue As String = "ISSUE"
        Public Const Reissue As String = "RE-ISSUE"
        Public Const Reload As String = "RELOAD"
        Public Const Remove As String = "REMOVE"
        Public Const TransferBenefits As String = "TRANSFER"
    End Class


    Public Class PhoneCallIn
        Public Const DonotCall As String = "Do Not Call"
        Public Const NotAvailable As String = "NA"

    End Class

    ''' <summary>
    ''' Each value is spelled exactly like its constant name, so the name and the stored text can be
    ''' used interchangeably.
    ''' </summary>
    Public Class BenefitValidationResult
        Public Const NotValidated As String = "NotValidated"
        Public Const ValidatedBenefitsFixed As String = "ValidatedBenefitsFixed"
        Public Const ValidatedStructureFixed As String = "ValidatedStructureFixed"
        Public Const NotValidatedBenefitsSave As String = "NotValidatedBenefitsSave"
        Public Const NotValidatedStructureSave As String = "NotValidatedStructureSave"
        Public Const PreviouslyNotValidated As String = "PreviouslyNotValidated"
    End Class

End Namespace
