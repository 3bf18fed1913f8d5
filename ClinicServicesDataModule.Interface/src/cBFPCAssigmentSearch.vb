' Represents one row of a BFPC assignment search. The row holds participant, staff and family
' identifiers, names, interest flags, dates and codes, stored as fields behind overridable get/set
' properties. The display properties further down compute text from those fields on every read and
' also write it into their own backing field: joined names, an agency–clinic pair, an age in whole
' years, a formatted EDD, Yes/No text and code descriptions looked up through a new CodeService.
' CheckIfSaveNeeded and RemoveUnchanged read the new/changed state inherited from
' cWICBusinessObject, and CloneMe copies the stored values into a fresh instance.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.CodeController.Services
Imports TALMEBEX.CodeController.Interface

''' <summary>
''' Serializable lets rows be serialized. HasSelfValidation marks the type for Enterprise Library
''' self-validation.
''' </summary>
<Serializable(), HasSelfValidation()> _
Public Class cBFPCAssigmentSearch
    Inherits cWICBusinessObject

#Region "Private Variables"
    ''' <summary>
    ''' Most stored values are Nullable so that an absent value stays distinct from zero, False or a
    ''' default date.
    ''' </summary>
    Private _PartID As Nullable(Of Guid)
    Private _BFPCID As Nullable(Of Guid)
    Private _Postpartummonths As Nullable(Of Integer)
    Private _FFclinicId As Nullable(Of Integer)
    Private _Firstname As String
    Private _Lastname As String
    Private _Middlename As String
    Private _lastnamesuffix As String
    Private _FFmemberID As Nullable(Of Integer)
    Private _stafffirstname As String
    Private _stafflastname As String
    Private _BFinterestin As Nullable(Of Boolean)
    Private _BFPreviousin As Nullable(Of Boolean)
    Private _BFPCInterestin As Nullable(Of Boolean)
    Private _Participanttypecd As String
    ''' <summary>
    ''' Each date is kept in three independent forms: an offset value, an AsSaved offset value and a
    ''' plain DateTime. No property here converts or synchronises one form from another.
    ''' </summary>
    Private _EDD As Nullable(Of DateTimeOffset)
    Private _EDDAsSaved As Nullable(Of DateTimeOffset)
    Private _EDDDate As Nullable(Of DateTime)
    Private _BFPCNextcontactDt As Nullable(Of DateTimeOffset)
    Private _BFPCNextcontactDtAsSaved As Nullable(Of DateTimeOffset)
    Private _BFPCNextcontactDtDate As Nullable(Of DateTime)
    Private _BFPCExitDt As Nullable(Of DateTimeOffset)
    Private _BFPCExitDtAsSaved As Nullable(Of DateTimeOffset)
    Private _BFPCExitDtDate As Nullable(Of DateTime)
    ''' <summary>
    ''' Unlike the other identifiers, this one is not nullable and reads 0 until set.
    ''' </summary>
    Private _FFFamilyID As Integer
    Private _Birthdt As Nullable(Of DateTime)
    Private _Spokenlanguagecd As String
    Private _donotcallin As Nullable(Of Boolean)
    Private _FFLocalAgencyID As Nullable(Of Short)
    Private _InvestigatorCd As String
    Private _BFam_ID As Guid
    ''' <summary>
    ''' These backing fields are overwritten by their property getters on each read. A value given
    ''' to the setter of BFPCName, PartNamefirst, PartNameLast, LAClinic or Age is therefore
    ''' replaced the next time the getter runs.
    ''' </summary>
    Private _BFPCName As String
    Private _phoneno As String
    Private _partname As String
    Private _partlastnamefirst As String
    Private _address As String
    Private _laClinic As String
    Private _age As String
    ''' <summary>
    ''' Scratch value recomputed from _BFPCID by the BFPCIDDisplay getter.
    ''' </summary>
    Dim _BFPCDisp As Guid
    ''' <summary>
    ''' Holds the last text produced by the BF getter.
    ''' </summary>
    Dim _Bf As String
    ''' <summary>
    ''' Plain flag that CloneMe does not copy, so a clone starts with False.
    ''' </summary>
    Private _canAccess As Boolean

#End Region

#Region "Public Properties"

    Public Overridable Property PartID() As Nullable(Of Guid)
        Get
            Return _PartID
        End Get
        Set(ByVal Value As Nullable(Of Guid))
            _PartID = Value
        End Set
    End Property

    Public Overridable Property BFPCID() As Nullable(Of Guid)
        Get
            Return _BFPCID
        End Get
        Set(ByVal Value As Nullable(Of Guid))
            _BFPCID = Value
        End Set
    End Property


    Public Overridable Property Postpartummonths() As Nullable(Of Integer)
        Get
            Return _Postpartummonths
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _Postpartummonths = Value
        End Set
    End Property

    Public Overridable Property FFclinicId() As Nullable(Of Integer)
        Get
            Return _FFclinicId
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _FFclinicId = Value
        End Set
    End Property

    Public Overridable Property Firstname() As String
        Get
            Return _Firstname
        End Get
        Set(ByVal Value As String)
            _Firstname = Value
        End Set
    End Property

    Public Overridable Property Lastname() As String
        Get
            Return _Lastname
        End Get
        Set(ByVal Value As String)
            _Lastname = Value
        End Set
    End Property

    Public Overridable Property Middlename() As String
        Get
            Return _Middlename
        End Get
        Set(ByVal Value As String)
            _Middlename = Value
        End Set
    End Property

    Public Overridable Property lastnamesuffix() As String
        Get
            Return _lastnamesuffix
        End Get
        Set(ByVal Value As String)
            _lastnamesuffix = Value
        End Set
    End Property

    Public Overridable Property FFmemberID() As Nullable(Of Integer)
        Get
            Return _FFmemberID
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            _FFmemberID = Value
        End Set
    End Property

    Public Overridable Property stafffirstname() As String
        Get
            Return _stafffirstname
        End Get
        Set(ByVal Value As String)
            _stafffirstname = Value
        End Set
    End Property

    Public Overridable Property stafflastname() As String
        Get
            Return _stafflastname
        End Get
        Set(ByVal Value As String)
            _stafflastname = Value
        End Set
    End Property

    Public Overridable Property BFinterestin() As Nullable(Of Boolean)
        Get
            Return _BFinterestin
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            _BFinterestin = Value
        End Set
    End Property

    Public Overridable Property BFPreviousin() As Nullable(Of Boolean)
        Get
            Return _BFPreviousin
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            _BFPreviousin = Value
        End Set
    End Property

    Public Overridable Property BFPCInterestin() As Nullable(Of Boolean)
        Get
            Return _BFPCInterestin
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            _BFPCInterestin = Value
        End Set
    End Property

    Public Overridable Property Participanttypecd() As String
        Get
            Return _Participanttypecd
        End Get
        Set(ByVal Value As String)
            _Participanttypecd = Value
        End Set
    End Property

    Public Overridable Property EDD() As Nullable(Of DateTimeOffset)
        Get
            Return _EDD
        End Get
        Set(ByVal Value As Nullable(Of DateTimeOffset))
            _EDD = Value
        End Set
    End Property

    Public Overridable Property EDDAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _EDDAsSaved
        End Get
        Set(ByVal Value As Nullable(Of DateTimeOffset))
            _EDDAsSaved = Value
        End Set
    End Property

    Public Overridable Property EDDDate() As Nullable(Of DateTime)
        Get
            Return _EDDDate
        End Get
        Set(ByVal Value As Nullable(Of DateTime))
            _EDDDate = Value
        End Set
    End Property

    Public Overridable Property BFPCNextcontactDt() As Nullable(Of DateTimeOffset)
        Get
            Return _BFPCNextcontactDt
        End Get
        Set(ByVal Value As Nullable(Of DateTimeOffset))
            _BFPCNextcontactDt = Value
        End Set
    End Property

    Public Overridable Property BFPCNextcontactDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _BFPCNextcontactDtAsSaved
        End Get
        Set(ByVal Value As Nullable(Of DateTimeOffset))
            _BFPCNextcontactDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property BFPCNextcontactDtDate() As Nullable(Of DateTime)
        Get
            Return _BFPCNextcontactDtDate
        End Get
        Set(ByVal Value As Nullable(Of DateTime))
            _BFPCNextcontactDtDate = Value
        End Set
    End Property

    Public Overridable Property BFPCExitDt() As Nullable(Of DateTimeOffset)
        Get
            Return _BFPCExitDt
        End Get
        Set(ByVal Value As Nullable(Of DateTimeOffset))
            _BFPCExitDt = Value
        End Set
    End Property

    Public Overridable Property BFPCExitDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _BFPCExitDtAsSaved
        End Get
        Set(ByVal Value As Nullable(Of DateTimeOffset))
            _BFPCExitDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property BFPCExitDtDate() As Nullable(Of DateTime)
        Get
            Return _BFPCExitDtDate
        End Get
        Set(ByVal Value As Nullable(Of DateTime))
            _BFPCExitDtDate = Value
        End Set
    End Property

    Public Overridable Property FFFamilyID() As Integer
        Get
            Return _FFFamilyID
        End Get
        Set(ByVal Value As Integer)
            _FFFamilyID = Value
        End Set
    End Property

    Public Overridable Property Birthdt() As Nullable(Of DateTime)
        Get
            Return _Birthdt
        End Get
        Set(ByVal Value As Nullable(Of DateTime))
            _Birthdt = Value
        End Set
    End Property

    Public Overridable Property Spokenlanguagecd() As String
        Get
            Return _Spokenlanguagecd
        End Get
        Set(ByVal Value As String)
            _Spokenlanguagecd = Value
        End Set
    End Property

    Public Overridable Property donotcallin() As Nullable(Of Boolean)
        Get
            Return _donotcallin
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            _donotcallin = Value
        End Set
    End Property

    Public Overridable Property FFLocalAgencyID() As Nullable(Of Short)
        Get
            Return _FFLocalAgencyID
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _FFLocalAgencyID = Value
        End Set
    End Property

    Public Overridable Property InvestigatorCd() As String
        Get
            Return _InvestigatorCd
        End Get
        Set(ByVal Value As String)
            _InvestigatorCd = Value
        End Set
    End Property

    Public Overridable Property BFam_ID() As Guid
        Get
            Return _BFam_ID
        End Get
        Set(ByVal Value As Guid)
            _BFam_ID = Value
        End Set
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' True for a row that is new or changed, based on the flags inherited from cWICBusinessObject.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return ((Me.isNew) OrElse (Me.isChanged))
    End Function

    ''' <summary>
    ''' The exact opposite of CheckIfSaveNeeded: True only when the row is neither new nor changed.
    ''' cBFPCAssignmentSearchDatasetEntity removes and disposes rows for which this is True.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Return ((Me.isNew = False) AndAlso (Me.isChanged = False))
    End Function

    ''' <summary>
    ''' Copies the 31 stored values through the property setters. The computed display fields and
    ''' CanAccess are not copied; the computed fields are rebuilt on read anyway. Guid, Nullable and
    ''' DateTimeOffset are value types, so the clone's values are independent of this row's.
    ''' </summary>
    Public Overridable Function CloneMe() As cBFPCAssigmentSearch

        Return New cBFPCAssigmentSearch() With _
                                        {.PartID = Me._PartID,
                                         .BFPCID = Me._BFPCID,
                                         .Postpartummonths = Me._Postpartummonths,
                                         .FFclinicId = Me._FFclinicId,
                                         .Firstname = Me._Firstname,
                                         .Lastname = Me._Lastname,
                                         .Middlename = Me._Middlename,
                                         .lastnamesuffix = Me._lastnamesuffix,
                                         .FFmemberID = Me._FFmemberID,
                                         .stafffirstname = Me._stafffirstname,
                                         .stafflastname = Me._stafflastname,
                                         .BFinterestin = Me._BFinterestin,
                                         .BFPreviousin = Me._BFPreviousin,
                                         .BFPCInterestin = Me._BFPCInterestin,
                                         .Participanttypecd = Me._Participanttypecd,
                                         .EDD = Me._EDD,
                                         .EDDAsSaved = Me._EDDAsSaved,
                                         .EDDDate = Me._EDDDate,
                                         .BFPCNextcontactDt = Me._BFPCNextcontactDt,
                                         .BFPCNextcontactDtAsSaved = Me._BFPCNextcontactDtAsSaved,
                                         .BFPCNextcontactDtDate = Me._BFPCNextcontactDtDate,
                                         .BFPCExitDt = Me._BFPCExitDt,
                                         .BFPCExitDtAsSaved = Me._BFPCExitDtAsSaved,
                                         .BFPCExitDtDate = Me._BFPCExitDtDate,
                                         .FFFamilyID = Me._FFFamilyID,
                                         .Birthdt = Me._Birthdt,
                                         .Spokenlanguagecd = Me._Spokenlanguagecd,
                                         .donotcallin = Me._donotcallin,
                                         .FFLocalAgencyID = Me._FFLocalAgencyID,
                                         .InvestigatorCd = Me._InvestigatorCd,
                                         .BFam_ID = Me._BFam_ID
                                        }

    End Function
#End Region

#Region "Readonly properties"

    Public Property BFPCIDDisplay() As Guid
        Get
            ' GetValueOrDefault gives Guid.Empty when _BFPCID has no value. The result therefore
            ' equals Guid.Empty both for a missing ID and for an empty one, and otherwise equals
            ' the ID itself.
            If _BFPCID.GetValueOrDefault() = Guid.Empty Then
                _BFPCDisp = Guid.Empty
            Else
                _BFPCDisp = _BFPCID.Value
            End If
            Return _BFPCDisp
        End Get
        Set(ByVal Value As Guid)
            _BFPCDisp = Value
        End Set
    End Property

    Public Property BFPCName() As String
        Get
            ' VB's & treats Nothing as empty text, so first "A" and last "B" give "A B", and two
            ' missing names give a single space.
            _BFPCName = _stafffirstname & " " & _stafflastname
            Return _BFPCName
        End Get
        Set(ByVal Value As String)
            _BFPCName = Value
        End Set
    End Property
    Public ReadOnly Property Category() As String
        Get
            Dim _Category As String = String.Empty
            Dim _CodeService As New CodeService
            ' An unset _Participanttypecd gives an empty description. Each read creates a new
            ' CodeService and looks the code up in code table 1.
            If _Participanttypecd IsNot Nothing Then
                ' The code is upper-cased before the lookup, so the lookup always receives
                ' upper-case text.
                _Category = _CodeService.GetCodeDescription(1, _Participanttypecd.ToUpper)
            End If
            Return _Category
        End Get
    End Property

    Public ReadOnly Property Language() As String
        Get
            Dim _Language As String = String.Empty
            Dim texplan As New CodeService
            ' Unlike Category, this does no Nothing check and no upper-casing; the stored code
            ' goes to code table 9 as it is, and each read creates a new CodeService.
            _Language = texplan.GetCodeDescription(9, _Spokenlanguagecd)
            Return _Language
        End Get
    End Property

    Public ReadOnly Property BF() As String
        Get

            ' Three-way result: True gives "Yes", False gives "No", and an unset value gives an
            ' empty string.
            If BFPreviousin.HasValue Then

                If BFPreviousin.Value = True Then

                    _Bf = "Yes"
                ElseIf BFPreviousin.Value = False Then
                    _Bf = "No"

                End If
            Else

                _Bf = ""

            End If

            Return _Bf

        End Get
    End Property


    Public Property PartNamefirst() As String
        Get
            ' Joins all four parts with single spaces even when a part is empty. First "F", no
            ' middle name, last "L" and no suffix therefore give "F  L " with a double space and a
            ' trailing space.
            _partname = _Firstname & " " & _Middlename & " " & _Lastname & " " & _lastnamesuffix
            Return _partname
        End Get
        Set(ByVal Value As String)
            _partname = Value
        End Set
    End Property

    Public Property PartNameLast() As String
        Get
            ' The space before the suffix is added only when a suffix exists: last "L", suffix
            ' "Jr", first "F", middle "M" give "L Jr, F M", and without the suffix "L, F M". A
            ' missing middle name leaves a trailing space.
            _partlastnamefirst = _Lastname & (IIf(String.IsNullOrEmpty(_lastnamesuffix), "", " ")) & _lastnamesuffix & ", " & _Firstname & " " & _Middlename
            Return _partlastnamefirst
        End Get
        Set(ByVal Value As String)
            _partlastnamefirst = Value
        End Set
    End Property

    Public Property LAClinic() As String
        Get
            ' Nullable.ToString returns an empty string when there is no value. Agency 3 and
            ' clinic 12 give "3-12", and a missing agency gives "-12".
            _laClinic = Me._FFLocalAgencyID.ToString & "-" & Me._FFclinicId.ToString
            Return _laClinic
        End Get
        Set(ByVal Value As String)
            _laClinic = Value
        End Set
    End Property

    Public Property Age() As String

        Get
            _age = ""
            ' Nullable(Of DateTime).ToString is empty only when no value is present, so this test
            ' means "a birth date is set". Without one the age is an empty string.
            If Me._Birthdt.ToString <> "" Then
                _age = CalculateAgeInYears(Me._Birthdt.Value).ToString
            End If
            Return _age

        End Get
        Set(ByVal Value As String)
            _age = Value
        End Set
    End Property

    Public ReadOnly Property EDDFormat() As String
        Get
            EDDFormat = String.Empty
            If Me.EDD.HasValue Then
                ' Uses the calendar date of the offset's own clock without converting time zones.
                ' In the custom format "/" is the current culture's date separator.
                EDDFormat = Me.EDD.Value.Date.ToString("MM/dd/yyyy")
            End If
        End Get
    End Property

    Public Property CanAccess() As Boolean
        Get
            Return _canAccess
        End Get
        Set(ByVal Value As Boolean)
            _canAccess = Value
        End Set
    End Property

    Public Function CalculateAgeInYears(ByVal theDate As Date) As Integer
        ' The age is measured against the local clock at the time of the call, so the same birth
        ' date can give a different result on another day.
        Dim currentDate As Date = System.DateTime.Now
        Dim years As Integer
        Dim progressive_months As Integer

        Dim theDay As Long = DatePart(DateInterval.Day, theDate)                     '--get days
        Dim theCurrentDay As Long = DatePart(DateInterval.Day, currentDate)          '--get current days
        Dim theMonth As Integer = DatePart(DateInterval.Month, theDate)              '--get month
        Dim theCurrentMonth As Integer = DatePart(DateInterval.Month, currentDate)   '--get current month
        ' DateDiff counts calendar-month boundaries crossed, ignoring the day of the month. The
        ' years come from whole twelve-month blocks, and one year is taken back only when today is
        ' in the birth month but before the birth day. Born on day 20 and checked on day 10 of the
        ' same month ten years later: 120 months, 10 years, then 9.
        progressive_months = DateDiff(DateInterval.Month, theDate, currentDate)

        years = Math.Floor(CDec(progressive_months / 12)) 'convert months to years
        If theMonth = theCurrentMonth AndAlso theCurrentDay < theDay Then     '--need to adjust for birthdate/current date
            years = years - 1
        End If
        Return years
    End Function

#End Region
End Class
