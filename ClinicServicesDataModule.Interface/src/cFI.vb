' Holds one FI record as a serializable business object made of three parts: stored columns,
' display-only projections of those columns, and two child collections that each have a parallel
' deleted list. Screens read derived properties such as Reprintable, Voidable, TreeViewDescription
' and the display strings, and they set the SelectedTo flags. The self-validation routine then
' checks those flags against the matching reason codes. Proration display depends on a system
' parameter that is fetched lazily through a per-instance service. For saving, CheckIfSaveNeeded
' reports pending work, RemoveUnchanged prunes untouched children, and CloneMe copies the record
' with the same ID and cloned children.
Imports System.ComponentModel
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities

''' <summary>
''' HasSelfValidation makes the validation library call the method marked SelfValidation (Validate)
''' whenever an instance is validated, so the selection-flag checks run alongside any
''' attribute-based rules.
''' </summary>
<Serializable>
<Validators.HasSelfValidation>
Public Class cFI
    Inherits cWICBusinessObject
    'Composite business object of cFI
#Region "Constructors"
    ''' <summary>
    ''' Fills fields only when isNew is True. With isNew False every field keeps its default,
    ''' including an empty ID, and the caller is left to populate the object. Vend_ID and Part_ID
    ''' are nullable, but this constructor always gives them a value.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal clinicID As Guid, ByVal SFI_ID As Guid, ByVal vendID As Guid, ByVal Part_ID As Guid)
        MyBase.New()
        If (isNew) Then
            ' This is the only place in this constructor that generates an ID, so an instance
            ' built with isNew False has Guid.Empty until ID is assigned.
            _ID = Guid.NewGuid

            _Cln_ID = clinicID
            _SFI_ID = SFI_ID
            _Vend_ID = vendID
            _Part_ID = Part_ID
            _BankExtractCtr = 0
            _FISeqNr = 0   ' initialize to 0 then we increment by 1 when the first FI is created
        End If
    End Sub
    ''' <summary>
    ''' Builds a replacement record from origFI, with a fresh ID, no void state, and origFI's number
    ''' kept as OriginalFINr. Nothing is copied when isNew is False. origFI is passed ByRef but is
    ''' only read, never reassigned.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByRef origFI As cFI)
        If (isNew) Then
            ' Assigns through the ID property rather than the field, so an override of ID in a
            ' derived class receives the generated value.
            ID = Guid.NewGuid
            _SFI_ID = origFI._SFI_ID
            _Part_ID = origFI._Part_ID
            _Cln_ID = origFI._Cln_ID
            ' Void state is cleared so the new record starts unvoided even when origFI was voided.
            _VoidReasonCd = String.Empty
            _VoidDt = Nothing
            ' The plain Date copy is preferred, and its date part converts implicitly to a
            ' DateTimeOffset. Only when that copy is empty is the offset value taken as is, with
            ' its time intact. If both are empty, FirstUseDt stays Nothing. The last-use date
            ' below follows the same rule.
            If origFI._FirstUseDtDate.HasValue Then
                _FirstUseDt = origFI._FirstUseDtDate.Value.Date 'drop time portion
            ElseIf origFI._FirstUseDt.HasValue Then
                _FirstUseDt = origFI._FirstUseDt
            End If
            If origFI._LastUseDtDate.HasValue Then
                _LastUseDt = origFI._LastUseDtDate.Value.Date 'drop time portion
            ElseIf origFI._LastUseDt.HasValue Then
                _LastUseDt = origFI._LastUseDt
            End If

            ' Vend_ID, Stfp_ID, NotToExceedAmt, AvgPriceAmt, the bank fields, FoodItems and both
            ' child lists are not taken from origFI and keep their defaults.
            _RedemptionAmt = origFI._RedemptionAmt
            _RedemptionDt = origFI._RedemptionDt
            _ReissuedToVendorIn = origFI._ReissuedToVendorIn
            _FISeqNr = origFI._FISeqNr
            _ReissuedFIIn = False       'don't mark this FI Reissued
            ' origFI's number becomes OriginalFINr, which TreeViewDescription shows after " -
            ' Reprint of ". FI_Nr itself stays Nothing here. origFI's FI_Nr must not be Nothing,
            ' or calling ToString on it throws.
            _OriginalFINr = origFI._FI_Nr.ToString
            ' DateTime.Now converts to a DateTimeOffset that carries the machine's local offset.
            _CreateDt = System.DateTime.Now
            ' Must come after the LastUseDt assignment above, so the expiration receives the
            ' already time-stripped value, or Nothing if origFI had no last-use date.
            _ExpirationDt = _LastUseDt  ' Set the Last Use Date to the Expiration Date for old FI
            _DirectShipIn = origFI._DirectShipIn
            _PRX_ID = origFI._PRX_ID
            _ProrationCd = origFI._ProrationCd
            _ProrationOverrideCd = origFI._ProrationOverrideCd
            _ComplianceBuyIn = origFI._ComplianceBuyIn 'this is primarily for a BuyIn participant
            _CashValueVoucherIn = origFI._CashValueVoucherIn
        End If
    End Sub
#End Region
#Region " Participant Identifying Information "

    ''' <summary>
    ''' Participant fields are set by callers for display. Neither CloneMe nor the copy constructor
    ''' carries them over.
    ''' </summary>
    Private _participantReference As cParticipant
    Private _participantPersonID As String = String.Empty
    Private _participantName As String = String.Empty
    Private _participantOrderSequence As Integer
    Private _participantFFMemberID As Integer

#End Region

#Region "Private Properties"
    Private _printed As Boolean
    Private _sRxID As Guid
    Private _pRxName As String
    Private _replacedFI As cFI
    ''' <summary>
    ''' Starts as an empty list rather than Nothing. Reprintable returns False whenever the list is
    ''' Nothing or has no entries.
    ''' </summary>
    Private _foodItems As ClientList(Of FIFoodQty) = New ClientList(Of FIFoodQty)
    Private _reissuable As Boolean
    Private _infantOrChildInd As Boolean
    Private _participantCertEndDateString As String
    ''' <summary>
    ''' Screen selection flags. Validate checks each set flag against its required reason code.
    ''' </summary>
    Private _reprint As Boolean = False
    Private _void As Boolean = False
    Private _mail As Boolean = False
    Private _foodRuleAmtExceeded As Boolean = False
    Private _voidReasonDisplay As String = String.Empty
    ''' <summary>
    ''' Cache for the proration parameter. ProrateAllowed fills it on the first successful lookup,
    ''' and it stays Nothing while the parameter is not found.
    ''' </summary>
    Private _prorationAllowed As cSystemParameter = Nothing
    ''' <summary>
    ''' Created on first use by SystemParameterService. No constructor sets it.
    ''' </summary>
    Private _sysParamsService As SystemParameterController.Services.SystemParameterService
#End Region

    ''' <summary>
    ''' Returns the FI.ProrateAllowed parameter text, looked up once per instance. A missing
    ''' parameter yields "No" without caching, so the next read queries the service again. Any value
    ''' other than "yes" (after Trim and ToLower) is overwritten to "No" on the cached object, so
    ''' "maybe" reads as "No". A matching value such as " YES" is returned untrimmed, which is why
    ''' TreeViewDescription trims and lowercases before comparing.
    ''' </summary>
    Friend ReadOnly Property ProrateAllowed() As String
        Get
            If _prorationAllowed Is Nothing Then
                _prorationAllowed = Me.SystemParameterService.GetSystemParameter("FI.ProrateAllowed")
                If _prorationAllowed Is Nothing Then
                    Return "No"
                ElseIf _prorationAllowed.CharacterValue.Trim.ToLower <> "yes" Then
                    _prorationAllowed.CharacterValue = "No"
                End If
            End If
            ' Once the cache is filled, later reads return the stored text without calling the
            ' service.
            Return _prorationAllowed.CharacterValue
        End Get
    End Property
    ''' <summary>
    ''' Lazily creates the service and reuses the same instance for every later lookup on this
    ''' object.
    ''' </summary>
    Private ReadOnly Property SystemParameterService() As SystemParameterController.Services.SystemParameterService
        Get
            If _sysParamsService Is Nothing Then _sysParamsService = New SystemParameterController.Services.SystemParameterService
            Return _sysParamsService
        End Get
    End Property
    Public Property ParticipantReference() As cParticipant
        Get
            Return _participantReference
        End Get
        Set(ByVal value As cParticipant)
            _participantReference = value
        End Set
    End Property

    Public Property ParticipantPersonID() As String
        Get
            Return _participantPersonID
        End Get
        Set(ByVal value As String)
            _participantPersonID = value
        End Set
    End Property

    Public Property ParticipantName() As String
        Get
            Return _participantName
        End Get
        Set(ByVal value As String)
            _participantName = value
        End Set
    End Property

    Public Property ParticipantOrderSequence() As Integer
        Get
            Return _participantOrderSequence
        End Get
        Set(ByVal value As Integer)
            _participantOrderSequence = value
        End Set
    End Property

    Public Property ParticipantFFMemberID() As Integer
        Get
            Return _participantFFMemberID
        End Get
        Set(ByVal value As Integer)
            _participantFFMemberID = value
        End Set
    End Property


    ''' <summary>
    ''' Returns a single space, not an empty string, when there is no original number. Otherwise it
    ''' returns the trimmed number.
    ''' </summary>
    Public ReadOnly Property ReplacedFINumber() As String
        Get
            Dim rtn As String = " "
            If Not String.IsNullOrEmpty(_OriginalFINr) Then
                rtn = _OriginalFINr.ToString.Trim 'this could be incorrect if they void a FI that was reIssued
            End If
            Return rtn
        End Get
    End Property

    ''' <summary>
    ''' The result depends only on ReissuedFIIn: "Yes" when it is True, "No" otherwise.
    ''' </summary>
    Public ReadOnly Property ReissuedDisplay() As String
        Get
            Dim rtn As String = "No"
            If Me.ReissuedFIIn Then
                rtn = "Yes"
            Else
                rtn = "No"
            End If
            Return rtn
        End Get
    End Property
    Public Property Printed() As Boolean
        Get
            Return _printed
        End Get
        Set(ByVal value As Boolean)
            _printed = value
        End Set
    End Property
    Public Property StatePackageID() As Guid
        Get
            Return _sRxID
        End Get
        Set(ByVal value As Guid)
            _sRxID = value
        End Set
    End Property
    Public Property PackageName() As String
        Get
            Return _pRxName
        End Get
        Set(ByVal value As String)
            _pRxName = value
        End Set
    End Property

    Public Property InfantOrChildInd() As Boolean
        Get
            Return _infantOrChildInd
        End Get
        Set(ByVal value As Boolean)
            _infantOrChildInd = value
        End Set
    End Property

    Public Property ParticipantCertEndDateString() As String
        Get
            Return _participantCertEndDateString
        End Get
        Set(ByVal value As String)
            _participantCertEndDateString = value
        End Set
    End Property


    ''' <summary>
    ''' The setter accepts Nothing, and Reprintable treats that the same as an empty list.
    ''' </summary>
    Public Property FoodItems() As ClientList(Of FIFoodQty)
        Get
            Return _foodItems
        End Get
        Set(ByVal value As ClientList(Of FIFoodQty))
            _foodItems = value
        End Set
    End Property
    

    Public Property Reissuable() As Boolean
        Get
            Return _reissuable
        End Get
        Set(ByVal value As Boolean)
            _reissuable = value
        End Set
    End Property

    ''' <summary>
    ''' True unless one of the blocking cases below matches. The last-use date comes from
    ''' LastUseDtDate if set, otherwise from LastUseDt's calendar date, and is compared with today.
    ''' A last-use date of yesterday blocks reprinting; one of today does not.
    ''' </summary>
    Public ReadOnly Property Reprintable() As Boolean
        Get
            Dim rtn As Boolean = True

            'what data do we have.
            Dim useDt As New Nullable(Of Date)
            If LastUseDtDate.HasValue Then
                useDt = LastUseDtDate.Value
            ElseIf LastUseDt.HasValue Then
                useDt = LastUseDt.Value.Date
            End If
            '-- set up a case statement -- dumb, but it's pretty easy visually, once understood -- and readable easily, if you need to add to
            Select Case True
                ' Select Case True runs only the first Case whose expression is True. Every branch
                ' here sets False, so the order does not change the result. A new case that set
                ' True would skip every case listed after it.
                Case isNew = True
                    rtn = False
                Case _RedemptionDt.HasValue = True
                    rtn = False 'cannot void a redeemed FI
                ' A code of only spaces counts as no void code here, whereas Validate checks with
                ' IsNullOrEmpty and does not trim.
                Case VoidReasonCd IsNot Nothing AndAlso String.IsNullOrEmpty(VoidReasonCd.Trim) = False
                    rtn = False 'cannot void a voided FI
                Case DirectShipIn = True 'cannot void a Direct Ship FI
                    rtn = False
                Case useDt.HasValue AndAlso useDt.Value < Today.Date
                    rtn = False
                ' An FI with no food items is never reprintable, even if every earlier test
                ' passed.
                Case (_foodItems Is Nothing OrElse _foodItems.Count <= 0)
                    rtn = False
            End Select
            Return rtn
        End Get
    End Property

    ''' <summary>
    ''' Uses LastUseDtAsSaved, not the working LastUseDt, so an edit to the last-use date has no
    ''' effect here until the AsSaved value changes. Unlike Reprintable, it does not look at
    ''' DirectShipIn or the food items.
    ''' </summary>
    Public ReadOnly Property Voidable() As Boolean
        Get
            Dim void As Boolean = True
            Select Case True
                Case isNew = True
                    void = False
                Case RedemptionDt.HasValue = True
                    void = False 'cannot void a redeemed FI
                Case VoidReasonCd IsNot Nothing AndAlso String.IsNullOrEmpty(VoidReasonCd.Trim) = False
                    void = False 'cannot void a voided FI
                ' DateTimeOffset.Date gives the calendar date in the value's own offset, which is
                ' then compared with the machine's local Today.
                Case LastUseDtAsSaved.HasValue AndAlso LastUseDtAsSaved.Value.Date < Today.Date
                    void = False
            End Select
            Return void
        End Get
    End Property

    Public Property FoodRuleAmtExceeded() As Boolean
        Get
            Return _foodRuleAmtExceeded
        End Get
        Set(ByVal value As Boolean)
            _foodRuleAmtExceeded = value
        End Set
    End Property

    Public Property ReplacedFI() As cFI
        Get
            Return _replacedFI
        End Get
        Set(ByVal value As cFI)
            _replacedFI = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a tree label from four parts: the FI number, an optional proration suffix, a
    ''' bracketed status list and an optional reprint note. Example: FI_Nr "12345", ProrationCd "2",
    ''' proration allowed, DirectShipIn True and VoidReasonCd "V" give "12345 (2/3) [ Direct Ship,
    ''' Voided ]". With no status flags the same record gives "12345 (2/3)".
    ''' </summary>
    Public ReadOnly Property TreeViewDescription() As String
        Get
            Dim rtn As String = String.Empty
            Dim proratedDisplay As String = String.Empty
            If Me.ProrateAllowed.Trim.ToLower = "yes" Then
                ' Cash value vouchers always show " (Full)", whatever ProrationCd holds.
                If CashValueVoucherIn Then
                    proratedDisplay = " (Full)"
                Else
                    ' ProrationCd must not be Nothing on this path, because Trim is called on it.
                    ' Codes other than f, 2 and 1 add no suffix.
                    Select Case _ProrationCd.Trim.ToLower
                        Case "f"
                            proratedDisplay = " (Full)"
                        Case "2"
                            proratedDisplay = " (2/3)"
                        Case "1"
                            proratedDisplay = " (1/3)"
                    End Select
                End If
            End If
            If DirectShipIn = True Then
                If rtn.Equals(String.Empty) Then
                    rtn = "Direct Ship"
                Else
                    rtn &= ", Direct Ship"
                End If
            End If

            ' Status entries are appended in a fixed order (Direct Ship, Mailed, Voided),
            ' separated by commas. An empty code adds nothing, but a code of only spaces counts as
            ' set.
            If String.IsNullOrEmpty(CheckMailedRsnCd) = False Then
                If rtn.Equals(String.Empty) Then
                    rtn = "Mailed"
                Else
                    rtn &= ", Mailed"
                End If
            End If
            If String.IsNullOrEmpty(VoidReasonCd) = False Then
                If rtn.Equals(String.Empty) Then
                    rtn = "Voided"
                Else
                    rtn &= ", Voided"
                End If
            End If

            ' The number is trimmed only when there is no status list. In the bracketed form FI_Nr
            ' is used exactly as stored, trailing spaces included.
            If rtn.Equals(String.Empty) Then
                rtn = FI_Nr.Trim & proratedDisplay
            Else
                rtn = FI_Nr & proratedDisplay & " [ " & rtn & " ]"
            End If
            ' The note goes after any brackets, so "12345" with OriginalFINr "11111" becomes
            ' "12345 - Reprint of 11111".
            If String.IsNullOrEmpty(_OriginalFINr) = False Then
                rtn &= " - Reprint of " & _OriginalFINr
            End If

            Return rtn
        End Get
    End Property

    Public Property VoidReasonDisplay() As String
        Get
            Return _voidReasonDisplay
        End Get
        Set(ByVal value As String)
            _voidReasonDisplay = value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns "" for a Nothing or whitespace-only code and returns any other code
    ''' unchanged, spaces included. The setter writes the same field as VoidReasonCd, so the
    ''' dropdown, the void checks and Validate all share one value.
    ''' </summary>
    Public Property VoidReasonDropdown() As String
        Get
            Dim rtn As String = ""
            If String.IsNullOrEmpty(_VoidReasonCd) = False AndAlso _VoidReasonCd.Trim <> "" Then
                rtn = _VoidReasonCd
            End If
            Return rtn
        End Get
        Set(ByVal value As String)
            _VoidReasonCd = value
        End Set
    End Property
    Public ReadOnly Property FirstUseDtDisplay() As String
        Get
            Dim rtn As String = String.Empty
            ' The test reads FirstUseDt. The plain Date form is shown when set, otherwise the
            ' offset form is shown.
            If Me.FirstUseDt.HasValue Then
                ' In a custom format, "/" is replaced by the current culture's date separator, so
                ' the separator shown follows the culture.
                rtn = If(Me.FirstUseDtDate.HasValue, Me.FirstUseDtDate.Value.ToString("MM/dd/yyyy"), Me.FirstUseDt.Value.ToString("MM/dd/yyyy"))
            End If
            Return rtn
        End Get
    End Property
    Public ReadOnly Property RedemptionAmtDisplay() As String
        Get
            Dim rtn As String = String.Empty
            If Me.RedemptionAmt.HasValue Then
                ' In this format "$" is a literal and the comma groups thousands, so 1234.5 gives
                ' "$1,234.50" and 0 gives "$0.00". An empty amount gives "".
                rtn = Me.RedemptionAmt.Value.ToString("$#,##0.00")
            End If
            Return rtn
        End Get
    End Property
    Public ReadOnly Property RedemptionDtDisplay() As String
        Get
            Dim rtn As String = String.Empty
            If Me.RedemptionDt.HasValue Then
                ' DateTimeOffset.ToString formats the clock date in the value's own offset, with
                ' no conversion to local time.
                rtn = Me.RedemptionDt.Value.ToString("MM/dd/yyyy")
            End If
            Return rtn
        End Get
    End Property
    Public ReadOnly Property ReIssuedFIDisplay() As String
        Get
            Dim rtn As String
            If Me.ReissuedFIIn Then
                ' Returns OriginalFINr as stored, which can be Nothing if ReissuedFIIn is set
                ' while no original number was recorded.
                rtn = Me.OriginalFINr
            Else
                rtn = String.Empty
            End If
            Return rtn
        End Get
    End Property

    Public Property SelectedToReprint() As Boolean
        Get
            Return _reprint
        End Get
        Set(ByVal value As Boolean)
            _reprint = value
        End Set
    End Property
    Public Property SelectedToVoid() As Boolean
        Get
            Return _void
        End Get
        Set(ByVal value As Boolean)
            _void = value
        End Set
    End Property
    Public Property SelectedToMail() As Boolean
        Get
            Return _mail
        End Get
        Set(ByVal value As Boolean)
            _mail = value
        End Set
    End Property
    Public ReadOnly Property FirstMonthUse() As String
        Get
            ' FirstUseDt must have a value, because Nullable.Value throws
            ' InvalidOperationException when it is Nothing. The output is the full month name, a
            ' comma and the four-digit year.
            Return _FirstUseDt.Value.ToString("MMMM, yyyy")
        End Get
    End Property

    Public Overridable ReadOnly Property FI_Nr_Trim() As String
        Get
            Dim rtn As String = String.Empty
            ' Nothing or "" gives "" instead of throwing on Trim.
            If String.IsNullOrEmpty(_FI_Nr) = False Then
                rtn = _FI_Nr.Trim
            End If
            Return rtn
        End Get
    End Property
    Public Overridable ReadOnly Property FI_Nr_CVV() As String
        Get
            Dim rtn As String = String.Empty
            If String.IsNullOrEmpty(_FI_Nr) = False Then
                ' IIf returns Object, hence the ToString. "12345 " with CashValueVoucherIn True
                ' gives "12345-CVV", and with it False gives "12345".
                rtn = _FI_Nr.Trim & IIf(_CashValueVoucherIn = True, "-CVV", "").ToString
            End If
            Return rtn
        End Get
    End Property

    ''' <summary>
    ''' Each selected action that lacks its reason code adds one result with code 9001 and this
    ''' object as the target. An FI selected both to reprint and to void with no void code therefore
    ''' yields two results. A code of only spaces passes, because only Nothing and "" are rejected.
    ''' </summary>
    <Validators.SelfValidation()>
    Public Sub Validate(ByVal results As ValidationResults)
        ' Both the reprint check and the void check read _VoidReasonCd, so setting one void code
        ' satisfies both.
        If _reprint = True Then
            If String.IsNullOrEmpty(_VoidReasonCd) Then
                Dim validationMsgs As New List(Of String)
                validationMsgs.Add("A Void Code for FI: " & Me.FI_Nr)
                results.AddResult(New WICValidationResult(validationMsgs, "9001", Me, "", Nothing, Nothing))
            End If
        End If
        If _void = True Then
            If String.IsNullOrEmpty(_VoidReasonCd) Then
                Dim validationMsgs As New List(Of String)
                validationMsgs.Add("A Void Code for FI: " & Me.FI_Nr)
                results.AddResult(New WICValidationResult(validationMsgs, "9001", Me, "", Nothing, Nothing))
            End If
        End If
        ' Mailing is checked against CheckMailedRsnCd, not the void code, and its message asks for
        ' a reason code.
        If _mail = True Then
            If String.IsNullOrEmpty(_CheckMailedRsnCd) Then
                Dim validationMsgs As New List(Of String)
                validationMsgs.Add("A Reason Code for FI: " & Me.FI_Nr)
                results.AddResult(New WICValidationResult(validationMsgs, "9001", Me, "", Nothing, Nothing))
            End If
        End If
    End Sub

#Region " Properties to hold values for CloneMe and EQ method "

    ''' <summary>
    ''' Parameterless constructor used by CloneMe. It sets no fields itself, so ID stays empty until
    ''' assigned.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Stored columns. CloneMe copies each one individually, so a new field here needs a matching
    ''' property below and a matching line in CloneMe.
    ''' </summary>
    Private _ID As Guid
    Private _FI_Nr As String
    Private _Cln_ID As Guid
    Private _SFI_ID As Guid
    Private _Vend_ID As Nullable(Of Guid)
    Private _Part_ID As Nullable(Of Guid)
    Private _Stfp_ID As Guid
    Private _RedemptionAmt As Nullable(Of Decimal)
    Private _NotToExceedAmt As Nullable(Of Decimal)
    Private _AvgPriceAmt As Nullable(Of Decimal)
    Private _VoidReasonCd As String
    Private _ReissuedFIIn As Boolean
    Private _ComplianceBuyIn As Boolean
    Private _BankExtractIn As Boolean
    ''' <summary>
    ''' Set to 0 by the first constructor and not copied by the copy constructor.
    ''' </summary>
    Private _BankExtractCtr As Int16
    Private _OriginalFINr As String
    Private _MailedIn As Boolean
    Private _BankRejectCd As String
    Private _BankRejectAmt As Nullable(Of Decimal)
    Private _DBSource As String
    Private _ReissuedToVendorIn As Boolean
    Private _CheckMailedRsnCd As String
    ''' <summary>
    ''' Byte, so values range from 0 to 255. The first constructor starts it at 0, and the copy
    ''' constructor copies origFI's value unchanged.
    ''' </summary>
    Private _FISeqNr As Byte
    Private _ProrationOverrideCd As String
    Private _ProrationCd As String
    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    Private _DirectShipIn As Boolean
    Private _PRX_ID As Nullable(Of Guid)
    Private _CashValueVoucherIn As Boolean
    ''' <summary>
    ''' Each date column has three fields: the working DateTimeOffset, an AsSaved copy, and a plain
    ''' DateTime form. Voidable reads the AsSaved last-use date. Reprintable and the copy
    ''' constructor prefer the plain Date form and fall back to the offset form.
    ''' </summary>
    Private _CreateDt As Nullable(Of DateTimeOffset)
    Private _CreateDtAsSaved As Nullable(Of DateTimeOffset)
    Private _CreateDtDate As Nullable(Of DateTime)
    Private _ExpirationDt As Nullable(Of DateTimeOffset)
    Private _ExpirationDtAsSaved As Nullable(Of DateTimeOffset)
    Private _ExpirationDtDate As Nullable(Of DateTime)
    Private _FirstUseDt As Nullable(Of DateTimeOffset)
    Private _FirstUseDtAsSaved As Nullable(Of DateTimeOffset)
    Private _FirstUseDtDate As Nullable(Of DateTime)
    Private _LastUseDt As Nullable(Of DateTimeOffset)
    Private _LastUseDtAsSaved As Nullable(Of DateTimeOffset)
    Private _LastUseDtDate As Nullable(Of DateTime)
    Private _RedemptionDt As Nullable(Of DateTimeOffset)
    Private _RedemptionDtAsSaved As Nullable(Of DateTimeOffset)
    Private _RedemptionDtDate As Nullable(Of DateTime)
    Private _VoidDt As Nullable(Of DateTimeOffset)
    Private _VoidDtAsSaved As Nullable(Of DateTimeOffset)
    Private _VoidDtDate As Nullable(Of DateTime)
    Private _BankExtractDt As Nullable(Of DateTimeOffset)
    Private _BankExtractDtAsSaved As Nullable(Of DateTimeOffset)
    Private _BankExtractDtDate As Nullable(Of DateTime)
    Private _BankRejectDt As Nullable(Of DateTimeOffset)
    Private _BankRejectDtAsSaved As Nullable(Of DateTimeOffset)
    Private _BankRejectDtDate As Nullable(Of DateTime)
    Private _BankPayRequestDt As Nullable(Of DateTimeOffset)
    Private _BankPayRequestDtAsSaved As Nullable(Of DateTimeOffset)
    Private _BankPayRequestDtDate As Nullable(Of DateTime)
    Private _RebateProcDt As Nullable(Of DateTimeOffset)
    Private _RebateProcDtAsSaved As Nullable(Of DateTimeOffset)
    Private _RebateProcDtDate As Nullable(Of DateTime)
    Private _ProrationReissueOverrideCd As String
#End Region

    ''' <summary>
    ''' These column properties only read or assign their backing field. They are Overridable, so a
    ''' derived class can intercept any of them.
    ''' </summary>
    Public Overridable Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As System.Guid)
            _ID = value
        End Set
    End Property
    
    Public Overridable Property FI_Nr() As String
        Get
            Return _FI_Nr
        End Get
        Set(ByVal value As String)
            _FI_Nr = value
        End Set
    End Property
    
    Public Overridable Property Cln_ID() As System.Guid
        Get
            Return _Cln_ID
        End Get
        Set(ByVal value As System.Guid)
            _Cln_ID = value
        End Set
    End Property
    
    Public Overridable Property SFI_ID() As System.Guid
        Get
            Return _SFI_ID
        End Get
        Set(ByVal value As System.Guid)
            _SFI_ID = value
        End Set
    End Property
    
    Public Overridable Property Vend_ID() As Nullable(Of System.Guid)
        Get
            Return _Vend_ID
        End Get
        Set(ByVal value As Nullable(Of System.Guid))
            _Vend_ID = value
        End Set
    End Property
    
    Public Overridable Property Part_ID() As Nullable(Of System.Guid)
        Get
            Return _Part_ID
        End Get
        Set(ByVal value As Nullable(Of System.Guid))
            _Part_ID = value
        End Set
    End Property
    
    Public Overridable Property Stfp_ID() As System.Guid
        Get
            Return _Stfp_ID
        End Get
        Set(ByVal value As System.Guid)
            _Stfp_ID = value
        End Set
    End Property
    
    Public Overridable Property RedemptionAmt() As Nullable(Of Decimal)
        Get
            Return _RedemptionAmt
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _RedemptionAmt = value
        End Set
    End Property
    
    Public Overridable Property NotToExceedAmt() As Nullable(Of Decimal)
        Get
            Return _NotToExceedAmt
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _NotToExceedAmt = value
        End Set
    End Property
    
    Public Overridable Property AvgPriceAmt() As Nullable(Of Decimal)
        Get
            Return _AvgPriceAmt
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _AvgPriceAmt = value
        End Set
    End Property
    
    ''' <summary>
    ''' Read by Reprintable, Voidable, TreeViewDescription and Validate. VoidReasonDropdown writes
    ''' the same field.
    ''' </summary>
    Public Overridable Property VoidReasonCd() As String
        Get
            Return _VoidReasonCd
        End Get
        Set(ByVal value As String)
            _VoidReasonCd = value
        End Set
    End Property
    
    Public Overridable Property ReissuedFIIn() As Boolean
        Get
            Return _ReissuedFIIn
        End Get
        Set(ByVal value As Boolean)
            _ReissuedFIIn = value
        End Set
    End Property
    
    Public Overridable Property ComplianceBuyIn() As Boolean
        Get
            Return _ComplianceBuyIn
        End Get
        Set(ByVal value As Boolean)
            _ComplianceBuyIn = value
        End Set
    End Property
    
    Public Overridable Property BankExtractIn() As Boolean
        Get
            Return _BankExtractIn
        End Get
        Set(ByVal value As Boolean)
            _BankExtractIn = value
        End Set
    End Property
    
    Public Overridable Property BankExtractCtr() As System.Int16
        Get
            Return _BankExtractCtr
        End Get
        Set(ByVal value As System.Int16)
            _BankExtractCtr = value
        End Set
    End Property
    
    Public Overridable Property OriginalFINr() As String
        Get
            Return _OriginalFINr
        End Get
        Set(ByVal value As String)
            _OriginalFINr = value
        End Set
    End Property
    
    Public Overridable Property MailedIn() As Boolean
        Get
            Return _MailedIn
        End Get
        Set(ByVal value As Boolean)
            _MailedIn = value
        End Set
    End Property
    
    Public Overridable Property BankRejectCd() As String
        Get
            Return _BankRejectCd
        End Get
        Set(ByVal value As String)
            _BankRejectCd = value
        End Set
    End Property
    
    Public Overridable Property BankRejectAmt() As Nullable(Of Decimal)
        Get
            Return _BankRejectAmt
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _BankRejectAmt = value
        End Set
    End Property
    
    Public Overridable Property DBSource() As String
        Get
            Return _DBSource
        End Get
        Set(ByVal value As String)
            _DBSource = value
        End Set
    End Property
    
    Public Overridable Property ReissuedToVendorIn() As Boolean
        Get
            Return _ReissuedToVendorIn
        End Get
        Set(ByVal value As Boolean)
            _ReissuedToVendorIn = value
        End Set
    End Property
    
    ''' <summary>
    ''' Any non-empty value adds "Mailed" to TreeViewDescription. Validate requires a value when
    ''' SelectedToMail is set.
    ''' </summary>
    Public Overridable Property CheckMailedRsnCd() As String
        Get
            Return _CheckMailedRsnCd
        End Get
        Set(ByVal value As String)
            _CheckMailedRsnCd = value
        End Set
    End Property
    
    Public Overridable Property FISeqNr() As System.Byte
        Get
            Return _FISeqNr
        End Get
        Set(ByVal value As System.Byte)
            _FISeqNr = value
        End Set
    End Property
    
    Public Overridable Property ProrationOverrideCd() As String
        Get
            Return _ProrationOverrideCd
        End Get
        Set(ByVal value As String)
            _ProrationOverrideCd = value
        End Set
    End Property
    
    ''' <summary>
    ''' TreeViewDescription maps f, 2 and 1 (trimmed, case-insensitive) to the Full, 2/3 and 1/3
    ''' suffixes, but only when proration is allowed and the FI is not a cash value voucher.
    ''' </summary>
    Public Overridable Property ProrationCd() As String
        Get
            Return _ProrationCd
        End Get
        Set(ByVal value As String)
            _ProrationCd = value
        End Set
    End Property
    
    Public Overridable Property InsertStfpID() As System.Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As System.Guid)
            _InsertStfpID = value
        End Set
    End Property
    
    Public Overridable Property InsertDt() As DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As DateTime)
            _InsertDt = value
        End Set
    End Property
    
    ''' <summary>
    ''' When True, this blocks Reprintable and adds "Direct Ship" to TreeViewDescription. It has no
    ''' effect on Voidable.
    ''' </summary>
    Public Overridable Property DirectShipIn() As Boolean
        Get
            Return _DirectShipIn
        End Get
        Set(ByVal value As Boolean)
            _DirectShipIn = value
        End Set
    End Property
    
    Public Overridable Property PRX_ID() As Nullable(Of Guid)
        Get
            Return _PRX_ID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            _PRX_ID = value
        End Set
    End Property
    
    ''' <summary>
    ''' When True, TreeViewDescription shows " (Full)" regardless of ProrationCd, and FI_Nr_CVV adds
    ''' the "-CVV" suffix.
    ''' </summary>
    Public Overridable Property CashValueVoucherIn() As Boolean
        Get
            Return _CashValueVoucherIn
        End Get
        Set(ByVal value As Boolean)
            _CashValueVoucherIn = value
        End Set
    End Property
    
    Public Overridable Property CreateDt() As Nullable(Of DateTimeOffset)
        Get
            Return _CreateDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _CreateDt = value
        End Set
    End Property
    
    Public Overridable Property CreateDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _CreateDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _CreateDtAsSaved = value
        End Set
    End Property
    
    Public Overridable Property CreateDtDate() As Nullable(Of DateTime)
        Get
            Return _CreateDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _CreateDtDate = value
        End Set
    End Property
    
    Public Overridable Property ExpirationDt() As Nullable(Of DateTimeOffset)
        Get
            Return _ExpirationDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _ExpirationDt = value
        End Set
    End Property
    
    Public Overridable Property ExpirationDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _ExpirationDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _ExpirationDtAsSaved = value
        End Set
    End Property
    
    Public Overridable Property ExpirationDtDate() As Nullable(Of DateTime)
        Get
            Return _ExpirationDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _ExpirationDtDate = value
        End Set
    End Property
    
    Public Overridable Property FirstUseDt() As Nullable(Of DateTimeOffset)
        Get
            Return _FirstUseDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _FirstUseDt = value
        End Set
    End Property
    
    Public Overridable Property FirstUseDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _FirstUseDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _FirstUseDtAsSaved = value
        End Set
    End Property
    
    Public Overridable Property FirstUseDtDate() As Nullable(Of DateTime)
        Get
            Return _FirstUseDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _FirstUseDtDate = value
        End Set
    End Property
    
    ''' <summary>
    ''' Reprintable falls back to this value's calendar date when LastUseDtDate is empty. The copy
    ''' constructor also uses it as the new ExpirationDt.
    ''' </summary>
    Public Overridable Property LastUseDt() As Nullable(Of DateTimeOffset)
        Get
            Return _LastUseDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _LastUseDt = value
        End Set
    End Property
    
    ''' <summary>
    ''' Voidable reads this value rather than LastUseDt, so only the AsSaved date decides whether an
    ''' expired FI can still be voided.
    ''' </summary>
    Public Overridable Property LastUseDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _LastUseDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _LastUseDtAsSaved = value
        End Set
    End Property
    
    Public Overridable Property LastUseDtDate() As Nullable(Of DateTime)
        Get
            Return _LastUseDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _LastUseDtDate = value
        End Set
    End Property
    
    Public Overridable Property RedemptionDt() As Nullable(Of DateTimeOffset)
        Get
            Return _RedemptionDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _RedemptionDt = value
        End Set
    End Property
    
    Public Overridable Property RedemptionDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _RedemptionDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _RedemptionDtAsSaved = value
        End Set
    End Property
    
    Public Overridable Property RedemptionDtDate() As Nullable(Of DateTime)
        Get
            Return _RedemptionDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _RedemptionDtDate = value
        End Set
    End Property
    
    Public Overridable Property VoidDt() As Nullable(Of DateTimeOffset)
        Get
            Return _VoidDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _VoidDt = value
        End Set
    End Property
    
    Public Overridable Property VoidDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _VoidDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _VoidDtAsSaved = value
        End Set
    End Property
    
    Public Overridable Property VoidDtDate() As Nullable(Of DateTime)
        Get
            Return _VoidDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _VoidDtDate = value
        End Set
    End Property
    
    Public Overridable Property BankExtractDt() As Nullable(Of DateTimeOffset)
        Get
            Return _BankExtractDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _BankExtractDt = value
        End Set
    End Property
    
    Public Overridable Property BankExtractDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _BankExtractDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _BankExtractDtAsSaved = value
        End Set
    End Property
    
    Public Overridable Property BankExtractDtDate() As Nullable(Of DateTime)
        Get
            Return _BankExtractDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _BankExtractDtDate = value
        End Set
    End Property
    
    Public Overridable Property BankRejectDt() As Nullable(Of DateTimeOffset)
        Get
            Return _BankRejectDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _BankRejectDt = value
        End Set
    End Property
    
    Public Overridable Property BankRejectDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _BankRejectDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _BankRejectDtAsSaved = value
        End Set
    End Property
    
    Public Overridable Property BankRejectDtDate() As Nullable(Of DateTime)
        Get
            Return _BankRejectDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _BankRejectDtDate = value
        End Set
    End Property
    
    Public Overridable Property BankPayRequestDt() As Nullable(Of DateTimeOffset)
        Get
            Return _BankPayRequestDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _BankPayRequestDt = value
        End Set
    End Property
    
    Public Overridable Property BankPayRequestDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _BankPayRequestDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _BankPayRequestDtAsSaved = value
        End Set
    End Property
    
    Public Overridable Property BankPayRequestDtDate() As Nullable(Of DateTime)
        Get
            Return _BankPayRequestDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _BankPayRequestDtDate = value
        End Set
    End Property
    
    Public Overridable Property RebateProcDt() As Nullable(Of DateTimeOffset)
        Get
            Return _RebateProcDt
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _RebateProcDt = value
        End Set
    End Property
    
    Public Overridable Property RebateProcDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _RebateProcDtAsSaved
        End Get
        Set(ByVal value As Nullable(Of DateTimeOffset))
            _RebateProcDtAsSaved = value
        End Set
    End Property
    
    Public Overridable Property RebateProcDtDate() As Nullable(Of DateTime)
        Get
            Return _RebateProcDtDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _RebateProcDtDate = value
        End Set
    End Property
    
    Public Overridable Property ProrationReissueOverrideCd() As String
        Get
            Return _ProrationReissueOverrideCd
        End Get
        Set(ByVal value As String)
            _ProrationReissueOverrideCd = value
        End Set
    End Property
    

#Region "CLNTS"
    
    ''' <summary>
    ''' Each child list has a companion deleted list. Any entry in a deleted list makes
    ''' CheckIfSaveNeeded return True, and RemoveUnchanged keeps only deleted entries whose isNew is
    ''' False.
    ''' </summary>
    Private _cFIPeerGroupPriceList As New ClientList(Of cFIPeerGroupPrice)
    Private _cFIPeerGroupPriceDeletedList As New ClientList(Of cFIPeerGroupPrice)
    
    Private _cMFIGroupingList As New ClientList(Of cMFIGrouping)
    Private _cMFIGroupingDeletedList As New ClientList(Of cMFIGrouping)
    
    ''' <summary>
    ''' CloneMe adds clones through the target's list properties, so an override here receives them.
    ''' </summary>
    Public Overridable Property cFIPeerGroupPriceList() As ClientList(Of cFIPeerGroupPrice)
        Get
            Return _cFIPeerGroupPriceList
        End Get
        Set(ByVal value As ClientList(Of cFIPeerGroupPrice))
            _cFIPeerGroupPriceList = value
        End Set
    End Property
    
    Public Overridable Property cFIPeerGroupPriceDeletedList() As ClientList(Of cFIPeerGroupPrice)
        Get
            Return _cFIPeerGroupPriceDeletedList
        End Get
        Set(ByVal value As ClientList(Of cFIPeerGroupPrice))
            _cFIPeerGroupPriceDeletedList = value
        End Set
    End Property
    
    Public Overridable Property cMFIGroupingList() As ClientList(Of cMFIGrouping)
        Get
            Return _cMFIGroupingList
        End Get
        Set(ByVal value As ClientList(Of cMFIGrouping))
            _cMFIGroupingList = value
        End Set
    End Property
    
    Public Overridable Property cMFIGroupingDeletedList() As ClientList(Of cMFIGrouping)
        Get
            Return _cMFIGroupingDeletedList
        End Get
        Set(ByVal value As ClientList(Of cMFIGrouping))
            _cMFIGroupingDeletedList = value
        End Set
    End Property
#End Region
    
    ''' <summary>
    ''' True when this object is new or changed, when any current child reports that it needs
    ''' saving, or when either deleted list has entries. Example: an unchanged cFI with one changed
    ''' grouping child returns True from the second loop.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' Each child scan below runs only while the answer is still False and stops at the first
        ' child that needs saving.
        Dim inCheckIfSaveNeeded As Boolean = MyBase.isNew OrElse MyBase.isChanged
        If Not inCheckIfSaveNeeded Then
            For Each inItem As cFIPeerGroupPrice In _cFIPeerGroupPriceList
                inCheckIfSaveNeeded = inItem.CheckIfSaveNeeded
                If inCheckIfSaveNeeded Then Exit For
            Next
        End If
        ' The deleted-list test is applied after the loop, so a pending deletion counts even when
        ' every current child is unchanged.
        inCheckIfSaveNeeded = inCheckIfSaveNeeded OrElse _cFIPeerGroupPriceDeletedList.Count > 0
        If Not inCheckIfSaveNeeded Then
            For Each inItem As cMFIGrouping In _cMFIGroupingList
                inCheckIfSaveNeeded = inItem.CheckIfSaveNeeded
                If inCheckIfSaveNeeded Then Exit For
            Next
        End If
        inCheckIfSaveNeeded = inCheckIfSaveNeeded OrElse _cMFIGroupingDeletedList.Count > 0
        Return inCheckIfSaveNeeded
    End Function
    
    ''' <summary>
    ''' Prunes children that report nothing to save, disposing each one. Returns True only when this
    ''' object is neither new nor changed and all four lists end up empty. A caller can then remove
    ''' this object in the same way this method removes its children.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Dim inRemove As Boolean = Not (MyBase.isNew OrElse MyBase.isChanged)
        Dim itemCount As Integer = 0
        ' The index advances only when an item is kept, because RemoveAt shifts later items down.
        ' With items A, B, C where A is removed, index 0 next examines B.
        Do While itemCount <= _cFIPeerGroupPriceList.Count - 1
            If _cFIPeerGroupPriceList.Item(itemCount).RemoveUnchanged Then
                Dim inItem As cFIPeerGroupPrice = _cFIPeerGroupPriceList.Item(itemCount)
                _cFIPeerGroupPriceList.RemoveAt(itemCount)
                ' Disposed only after it has been taken out of the list, so the list never holds a
                ' disposed item.
                inItem.Dispose()
            Else
                itemCount += 1
                inRemove = False
            End If
        Loop
        
        itemCount = 0
        Do While itemCount <= _cFIPeerGroupPriceDeletedList.Count - 1
            ' Deleted entries that are still new are dropped and disposed. Entries that are not
            ' new stay, and they stop this object from reporting itself removable.
            If _cFIPeerGroupPriceDeletedList.Item(itemCount).isNew Then
                Dim inItem As cFIPeerGroupPrice = _cFIPeerGroupPriceDeletedList.Item(itemCount)
                _cFIPeerGroupPriceDeletedList.RemoveAt(itemCount)
                inItem.Dispose()
            Else
                itemCount += 1
                inRemove = False
            End If
        Loop
        itemCount = 0
        ' Same remove-or-advance pattern as the first loop, applied to the grouping children.
        Do While itemCount <= _cMFIGroupingList.Count - 1
            If _cMFIGroupingList.Item(itemCount).RemoveUnchanged Then
                Dim inItem As cMFIGrouping = _cMFIGroupingList.Item(itemCount)
                _cMFIGroupingList.RemoveAt(itemCount)
                inItem.Dispose()
            Else
                itemCount += 1
                inRemove = False
            End If
        Loop
        
        itemCount = 0
        Do While itemCount <= _cMFIGroupingDeletedList.Count - 1
            If _cMFIGroupingDeletedList.Item(itemCount).isNew Then
                Dim inItem As cMFIGrouping = _cMFIGroupingDeletedList.Item(itemCount)
                _cMFIGroupingDeletedList.RemoveAt(itemCount)
                inItem.Dispose()
            Else
                itemCount += 1
                inRemove = False
            End If
        Loop
        ' False as soon as any list kept an item, even if this object itself is unchanged.
        Return inRemove
    End Function
    
    ''' <summary>
    ''' Returns a copy that keeps every stored column, including ID, with each current child cloned
    ''' through its own CloneMe. Not copied: the deleted lists, FoodItems, the participant fields,
    ''' ReplacedFI, the package and printed fields, Reissuable, InfantOrChildInd, the cert end date
    ''' string, the selection flags and the cached parameter.
    ''' </summary>
    Public Overridable Function CloneMe() As cFI
        Dim newBusObj As cFI = New cFI
        ' Keeps the source's ID, unlike the copy constructor, which generates a new one.
        newBusObj.ID = _ID
        newBusObj.FI_Nr = _FI_Nr
        newBusObj.Cln_ID = _Cln_ID
        newBusObj.SFI_ID = _SFI_ID
        newBusObj.Vend_ID = _Vend_ID
        newBusObj.Part_ID = _Part_ID
        newBusObj.Stfp_ID = _Stfp_ID
        newBusObj.RedemptionAmt = _RedemptionAmt
        newBusObj.NotToExceedAmt = _NotToExceedAmt
        newBusObj.AvgPriceAmt = _AvgPriceAmt
        newBusObj.VoidReasonCd = _VoidReasonCd
        newBusObj.ReissuedFIIn = _ReissuedFIIn
        newBusObj.ComplianceBuyIn = _ComplianceBuyIn
        newBusObj.BankExtractIn = _BankExtractIn
        newBusObj.BankExtractCtr = _BankExtractCtr
        newBusObj.OriginalFINr = _OriginalFINr
        newBusObj.MailedIn = _MailedIn
        newBusObj.BankRejectCd = _BankRejectCd
        newBusObj.BankRejectAmt = _BankRejectAmt
        newBusObj.DBSource = _DBSource
        newBusObj.ReissuedToVendorIn = _ReissuedToVendorIn
        newBusObj.CheckMailedRsnCd = _CheckMailedRsnCd
        newBusObj.FISeqNr = _FISeqNr
        newBusObj.ProrationOverrideCd = _ProrationOverrideCd
        newBusObj.ProrationCd = _ProrationCd
        newBusObj.InsertStfpID = _InsertStfpID
        newBusObj.InsertDt = _InsertDt
        newBusObj.DirectShipIn = _DirectShipIn
        newBusObj.PRX_ID = _PRX_ID
        newBusObj.CashValueVoucherIn = _CashValueVoucherIn
        newBusObj.CreateDt = _CreateDt
        newBusObj.CreateDtAsSaved = _CreateDtAsSaved
        newBusObj.CreateDtDate = _CreateDtDate
        newBusObj.ExpirationDt = _ExpirationDt
        newBusObj.ExpirationDtAsSaved = _ExpirationDtAsSaved
        newBusObj.ExpirationDtDate = _ExpirationDtDate
        newBusObj.FirstUseDt = _FirstUseDt
        newBusObj.FirstUseDtAsSaved = _FirstUseDtAsSaved
        newBusObj.FirstUseDtDate = _FirstUseDtDate
        newBusObj.LastUseDt = _LastUseDt
        newBusObj.LastUseDtAsSaved = _LastUseDtAsSaved
        newBusObj.LastUseDtDate = _LastUseDtDate
        newBusObj.RedemptionDt = _RedemptionDt
        newBusObj.RedemptionDtAsSaved = _RedemptionDtAsSaved
        newBusObj.RedemptionDtDate = _RedemptionDtDate
        newBusObj.VoidDt = _VoidDt
        newBusObj.VoidDtAsSaved = _VoidDtAsSaved
        newBusObj.VoidDtDate = _VoidDtDate
        newBusObj.BankExtractDt = _BankExtractDt
        newBusObj.BankExtractDtAsSaved = _BankExtractDtAsSaved
        newBusObj.BankExtractDtDate = _BankExtractDtDate
        newBusObj.BankRejectDt = _BankRejectDt
        newBusObj.BankRejectDtAsSaved = _BankRejectDtAsSaved
        newBusObj.BankRejectDtDate = _BankRejectDtDate
        newBusObj.BankPayRequestDt = _BankPayRequestDt
        newBusObj.BankPayRequestDtAsSaved = _BankPayRequestDtAsSaved
        newBusObj.BankPayRequestDtDate = _BankPayRequestDtDate
        newBusObj.RebateProcDt = _RebateProcDt
        newBusObj.RebateProcDtAsSaved = _RebateProcDtAsSaved
        newBusObj.RebateProcDtDate = _RebateProcDtDate
        newBusObj.ProrationReissueOverrideCd = _ProrationReissueOverrideCd
        
        ' Each child goes through its own CloneMe rather than being added by reference.
        For Each itm As cFIPeerGroupPrice In _cFIPeerGroupPriceList
            newBusObj.cFIPeerGroupPriceList.Add(itm.CloneMe)
        Next
        
        For Each itm As cMFIGrouping In _cMFIGroupingList
            newBusObj.cMFIGroupingList.Add(itm.CloneMe)
        Next
        
        Return newBusObj
    End Function
    
End Class
