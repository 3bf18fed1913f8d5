' Represents one member of a benefit family, together with their participant records, aliases and
' proxy/endorser approvals, as a self-validating, serializable business object. Roles, ages and
' display names are computed on demand from the stored fields and child lists. Validate reads
' those computed roles and ages, and it can search the owning benefit family for the member's
' birth pregnancy, so BenefitFamily should be assigned before validation. CheckIfSaveNeeded,
' RemoveUnchanged and CloneMe each walk the three child lists and the three matching deleted lists
' in the same order. The first entry of cParticipantList is treated as the member's participant
' throughout.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports System.ComponentModel
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports System.Linq
Imports System.Collections.Generic
Imports TALMEBEX.ClinicServicesDataModule.Interface.Selection

<Serializable()>
<HasSelfValidation()>
Public Class cFamilyMember
    Inherits cWICBusinessObject


#Region "Member Variables"

    ''' <summary>
    ''' Set through IsInEditMode; MakeNoParticipantEnable returns False at once while this is False.
    ''' </summary>
    Private _isInEditMode As Boolean

    ''' <summary>
    ''' Only written through the write-only ReceivesFI; it decides whether MakeNoParticipantEnable
    ''' inspects the participant's cFIList or its cParticipantEBTIssuanceList.
    ''' </summary>
    Private _receivesFI As Boolean

    ''' <summary>
    ''' When True, Validate skips the check of an infant's or child's birth date against the
    ''' mother's delivery date.
    ''' </summary>
    Private _hasSpecialPermission As Boolean = False
    ''' <summary>
    ''' Owning family; the delivery-date search in Validate and FosterIncomeFamily read its lists,
    ''' and both fail if it was never assigned.
    ''' </summary>
    Private _benefitFamily As cBenefitFamily

    ''' <summary>
    ''' Holds a type code set by the caller; OrigOrLastManTypeCode prefers it over OriginalTypeCode
    ''' whenever it is non-empty.
    ''' </summary>
    Private _lastManualTypeCodeChange As String = Nothing


    Private _ID As Guid

    Private _FFMemberID As Int32

    Private _FirstName As String

    Private _MiddleName As String

    Private _LastName As String

    Private _LastNameSuffix As String

    Private _ParentGuardianIn As Boolean

    Private _ParentGuardian2In As Boolean

    Private _ProxyIn As Boolean
    Private _SpecialNeeds As String

    Private _BFam_ID As Guid
    Private _OldMemberID As String
    Private _InsertStfpID As Guid

    Private _InsertDt As Date
    Private _ModifyStfpID As Guid
    Private _ModifyDt As Date

    ''' <summary>
    ''' BirthDt, BirthDtAsSaved and BirthDtDate are stored independently and nothing here keeps them
    ''' in step: age rules read BirthDtDate, while change detection in Validate reads BirthDt.
    ''' </summary>
    Private _BirthDt As Nullable(Of DateTimeOffset)
    Private _BirthDtAsSaved As Nullable(Of DateTimeOffset)
    Private _BirthDtDate As Nullable(Of Date)

    Private _HideReasonCd As String
    Private _HIEID As String

    ''' <summary>
    ''' Each child collection has a paired deleted list. Removed children wait there so that
    ''' CheckIfSaveNeeded still reports a pending save and RemoveUnchanged can discard removed items
    ''' that were never saved.
    ''' </summary>
    Private _cParticipantList As New ClientList(Of cParticipant)()
    Private _cParticipantDeletedList As New ClientList(Of cParticipant)()
    Private _cFMAliasList As New ClientList(Of cFMAlias)()
    Private _cFMAliasDeletedList As New ClientList(Of cFMAlias)()
    Private _cProxyEndorserApprovalList As New ClientList(Of cProxyEndorserApproval)()
    Private _cProxyEndorserApprovalDeletedList As New ClientList(Of cProxyEndorserApproval)()

#End Region

#Region "Construction"

    ''' <summary>
    ''' With isNew True, a fresh ID, the given family ID and UTC insert/modify times are assigned,
    ''' and both staff IDs get new random Guids. With isNew False every field keeps its default and
    ''' bfam_id is ignored.
    ''' </summary>
    Public Sub New(isNew As Boolean, bfam_id As Guid)
        MyBase.New()

        If isNew Then
            _ID = Guid.NewGuid()
            _BFam_ID = bfam_id
            _InsertDt = DateTime.UtcNow
            _InsertStfpID = Guid.NewGuid()
            _ModifyDt = DateTime.UtcNow
            _ModifyStfpID = Guid.NewGuid()
        End If
    End Sub

#End Region

#Region "Business Methods"

    ''' <summary>
    ''' Adds results to the supplied collection rather than throwing. As a side effect it trims the
    ''' stored name fields, so a valid object leaves validation with normalized names.
    ''' </summary>
    <SelfValidation()>
    Public Sub Validate(results As ValidationResults)


        ' A null, empty or whitespace-only first name adds a required-field result; otherwise the
        ' stored value is replaced by its trimmed form.
        If String.IsNullOrEmpty(_FirstName) OrElse String.IsNullOrEmpty(_FirstName.Trim) Then
            Dim params As New List(Of String)
            params.Add("First Name")
            results.AddResult(New WICValidationResult(params, "9001", Me, "Name", Nothing, Nothing))
        Else
            _FirstName = _FirstName.Trim
        End If

        ' Same rule as the first name: blank or whitespace-only adds a required-field result,
        ' anything else is trimmed in place.
        If String.IsNullOrEmpty(_LastName) OrElse String.IsNullOrEmpty(_LastName.Trim) Then
            Dim params As New List(Of String)
            params.Add("Last Name")
            results.AddResult(New WICValidationResult(params, "9001", Me, "Name", Nothing, Nothing))
        Else
            _LastName = _LastName.Trim
        End If

        ' Middle name and suffix are optional, so they are only trimmed and never reported.
        If Not String.IsNullOrEmpty(_MiddleName) Then
            _MiddleName = _MiddleName.Trim
        End If

        If Not String.IsNullOrEmpty(_LastNameSuffix) Then
            _LastNameSuffix = _LastNameSuffix.Trim
        End If

        ' Birth date is required for everyone except members currently holding a proxy or
        ' inactive-proxy approval (see IsProxy and IsInactiveProxy).
        If Not IsProxy AndAlso Not IsInactiveProxy Then
            If BirthDtDate Is Nothing Then
                Dim params As New List(Of String)
                params.Add("Date of Birth")
                results.AddResult(New WICValidationResult(params, "9001", Me, "Birth Date", Nothing, Nothing))
            End If
        End If

        ' The 5-to-8 age result is raised only for a new record or when BirthDt differs from the
        ' value kept under "BirthDt" in OriginalValues, so an unchanged saved member is not
        ' flagged on every validation. Ages 5, 6, 7 and 8 match; 4 and 9 do not.
        If isNew OrElse Not BirthDt.NullableDTOConvertAndEquals(OriginalValues("BirthDt")) Then
            ' Age between 5 and 8 inclusive only gives a warning that allows Save
            If Not BirthDtDate Is Nothing AndAlso (AgeInYears >= 5 And AgeInYears < 9) Then
                Dim params As New List(Of String)
                params.Add("Age")
                params.Add("5")
                params.Add("8")
                results.AddResult(New WICValidationResult(params, "9561", Me, "Age", Nothing, Nothing))
            End If
        End If

        ' A birth date later than today's date is reported; only the date parts are compared, so a
        ' birth date of today passes.
        If Not BirthDtDate Is Nothing AndAlso BirthDtDate.Value.Date > Now.Date Then
            Dim params As New List(Of String)
            params.Add("Date of Birth")
            results.AddResult(New WICValidationResult(params, "9024", Me, "Birth Date", Nothing, Nothing))
        End If

        ' Endorser, additional endorser and proxy must be at least 9
        If Not BirthDtDate Is Nothing AndAlso AgeInYears < 9 Then
            ' Any member in an endorser, additional-endorser or proxy role must be at least 9 by
            ' AgeInYears; this runs whether or not the birth date changed.
            If IsEndorser OrElse IsAdditionalEndorser OrElse IsProxy Then
                Dim params As New List(Of String)
                params.Add("Endorser, Additional Endorser, and Proxy Age")
                params.Add("9")
                results.AddResult(New WICValidationResult(params, "9097", Me, "Age", Nothing, Nothing))
            End If
        End If

        ' Applies only when the member has a participant and its current type is known. TrimEnd
        ' lets a padded type code still match "P", "B" or "N", the types that share the same
        ' minimum age of 9.
        If Not BirthDtDate Is Nothing AndAlso AgeInYears < 9 AndAlso IsParticipant AndAlso CType(_cParticipantList(0), cParticipant).CurrentParticipantType IsNot Nothing Then
            If CType(_cParticipantList(0), cParticipant).CurrentParticipantType.ParticipantTypeCD.TrimEnd = "P" OrElse CType(_cParticipantList(0), cParticipant).CurrentParticipantType.ParticipantTypeCD.TrimEnd = "B" OrElse CType(_cParticipantList(0), cParticipant).CurrentParticipantType.ParticipantTypeCD.TrimEnd = "N" Then
                Dim params As New List(Of String)
                params.Add("Pregnant, Breastfeeding, or Not Breastfeeding participant's Age")
                params.Add("9")
                results.AddResult(New WICValidationResult(params, "9097", Me, "Age", Nothing, Nothing))
            End If
        End If

        ' not needed for Special Permission, but is for adding an Infant from Pregnancy Information
        'compare the ActualDeliveryDate from the pregnancy to the birthdate for an Infant participant
        If Me.HasSpecialPermission = False Then
            ' Runs only when a birth date exists and BirthDt has changed from its original value,
            ' and only for the first participant with type "I" or "C" that carries a MomPart_ID.
            If Not BirthDtDate Is Nothing AndAlso Not BirthDt.NullableDTOConvertAndEquals(OriginalValues("BirthDt")) Then
                If IsParticipant AndAlso CType(_cParticipantList(0), cParticipant).CurrentParticipantType IsNot Nothing Then
                    If CType(_cParticipantList(0), cParticipant).CurrentParticipantType.ParticipantTypeCD.TrimEnd = "I" OrElse CType(_cParticipantList(0), cParticipant).CurrentParticipantType.ParticipantTypeCD.TrimEnd = "C" Then

                        Dim momPartID As Guid

                        If CType(cParticipantList(0), cParticipant).MomPart_ID.HasValue Then
                            momPartID = CType(cParticipantList(0), cParticipant).MomPart_ID.Value

                            ' find matching pregnancy
                            Dim pregnancyFound As cPregnancy = Nothing

                            ' Walks every family member's participants to find the one whose ID is
                            ' the mother's participant ID, then her pregnancies, then each
                            ' infant-born record whose FmemId equals this member's ID. Exit For
                            ' leaves only the innermost loop, so each outer loop checks
                            ' pregnancyFound and exits in turn once a match is made.
                            For Each fm As cFamilyMember In Me._benefitFamily.cFamilyMemberList
                                For Each part As cParticipant In fm.cParticipantList
                                    If part.ID = momPartID Then
                                        For Each preg As cPregnancy In part.cPregnancyList
                                            For Each infant As cInfantBorn In preg.cInfantBornList
                                                If infant.FmemId = Me.ID Then
                                                    pregnancyFound = preg
                                                    Exit For
                                                End If
                                            Next
                                            If Not pregnancyFound Is Nothing Then
                                                Exit For
                                            End If
                                        Next
                                    End If
                                    If Not pregnancyFound Is Nothing Then
                                        Exit For
                                    End If
                                Next
                                If Not pregnancyFound Is Nothing Then
                                    Exit For
                                End If
                            Next

                            ' If no pregnancy links back to this member, no delivery-date result
                            ' is added.
                            If Not pregnancyFound Is Nothing Then
                                Dim deliveryDate As Date
                                ' Prefers ActualDeliveryDtDate and falls back to the value from
                                ' ActualDeliveryDt when the date-only field is empty.
                                If pregnancyFound.ActualDeliveryDtDate Is Nothing Then
                                    deliveryDate = pregnancyFound.ActualDeliveryDt.GetDateTime.Value
                                Else
                                    deliveryDate = pregnancyFound.ActualDeliveryDtDate.Value
                                End If

                                ' For a single birth the infant's birth date must equal the
                                ' delivery date exactly; the delivery date goes into the result's
                                ' parameter list.
                                If Not pregnancyFound.MultifetalIn And Not BirthDtDate.Value.Date.Equals(deliveryDate.Date) Then
                                    Dim params As New List(Of String)
                                    params.Add(deliveryDate.ToShortDateString)
                                    results.AddResult(New WICValidationResult(params, "10505", Me, "", Nothing, Nothing))
                                End If

                                ' For a multifetal pregnancy the delivery day and the day after
                                ' are both accepted. With a delivery on the 3rd, births on the 3rd
                                ' or 4th pass and a birth on the 5th adds a result.
                                If pregnancyFound.MultifetalIn And Not (BirthDtDate.Value.Date.Equals(deliveryDate.Date) Or BirthDtDate.Value.Date.Equals(deliveryDate.AddDays(1).Date)) Then
                                    Dim params As New List(Of String)
                                    params.Add(deliveryDate.ToShortDateString)
                                    results.AddResult(New WICValidationResult(params, "10506", Me, "", Nothing, Nothing))
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Starts from the edit-mode flag and stays True only while every later check passes; once a
    ''' check sets it False, the remaining checks are skipped.
    ''' </summary>
    ReadOnly Property MakeNoParticipantEnable() As Boolean
        Get
            Dim partx As cParticipant = Nothing
            Dim enableNoPart As Boolean = _isInEditMode
            If enableNoPart Then
                ' A member without any participant cannot pass, and partx is only read after this
                ' confirms index 0 exists.
                enableNoPart = (Me.cParticipantList.Count > 0)
            End If

            If enableNoPart Then
                partx = Me.cParticipantList(0)
            End If

            'Check that the selected benefit family member is not part of any other certs
            'check cApplicationList
            If enableNoPart Then
                ' Any application of the participant that has at least one certification blocks
                ' the result.
                enableNoPart = (Not (partx.cApplicationList.Exists(Function(app) app.cCertificationList.Count > 0)))
            End If

            'check cFIList
            If enableNoPart Then
                If _receivesFI Then  'cFIList
                    ' The Exists lambda ignores its argument and tests the list count, so it is
                    ' True whenever the chosen list has any entry; any FI entry, or any EBT
                    ' issuance entry when ReceivesFI is False, blocks the result.
                    enableNoPart = (Not (partx.cFIList.Exists(Function(fi) (partx.cFIList.Count > 0))))
                Else ' cParticipantEBTIssuanceList
                    enableNoPart = (Not (partx.cParticipantEBTIssuanceList.Exists(Function(ebt) (partx.cParticipantEBTIssuanceList.Count > 0))))
                End If
            End If

            'check WIC_TECHNICAL_ASSISTANCE breast pump
            If enableNoPart Then
                ' A breast pump item currently issued to the participant blocks the result.
                enableNoPart = (partx.CurrentBreastPumpSerializedInventoryItemIssued Is Nothing)
            End If

            ' check WIC_FOSTER_CHILD_EVENT and WIC_EBT_CARD foster child EBT card
            If enableNoPart Then
                ' For a foster child the result stays True only when the income family matching
                ' this member's name has no EBT cards; a foster child with no matching income
                ' family passes this check.
                If partx.IsFosterChild Then
                    If Not Me.FosterIncomeFamily Is Nothing Then
                        enableNoPart = (Me.FosterIncomeFamily.cEBTCardList.Count = 0)
                    End If
                End If
            End If

            Return enableNoPart
        End Get
    End Property

    ReadOnly Property FosterIncomeFamily As cIncomeFamily
        Get
            ' Matches an income family by its Description against the member's full name, cut to
            ' its first 40 characters. A name of 45 characters is compared using only the first
            ' 40.
            Dim nameStr As String = Me.FullNameFirstNameFirst
            If nameStr.Length > 40 Then
                nameStr = Me.FullNameFirstNameFirst.Substring(0, 40)
            End If
            Return _benefitFamily.cIncomeFamilyList.FirstOrDefault(Function(q) (q.Description.Equals(nameStr)))
        End Get
    End Property

    ''' <summary>
    ''' Age as of now from BirthDtDate; with no birth date the getter falls through and returns the
    ''' Integer default, 0.
    ''' </summary>
    ReadOnly Property AgeInYears() As Integer
        Get
            If Me.BirthDtDate.HasValue Then
                Return CalculateAgeInYears(Me.BirthDtDate.Value)
            End If
        End Get
    End Property

    ''' <summary>
    ''' DateSerial with day 0 rolls back to the last day of the previous month, so the age is
    ''' measured as of the end of last month and a birthday falling in the current month is not yet
    ''' counted. Returns 0 with no birth date.
    ''' </summary>
    ReadOnly Property AgeInYearsExcludingThisMonth() As Integer
        Get
            If Me.BirthDtDate.HasValue Then
                Dim asOfDate As DateTime
                With Date.Now
                    asOfDate = DateSerial(.Year, .Month, 0)
                End With
                Return CalculateAgeInYears(Me.BirthDtDate.Value, asOfDate)
            End If
        End Get
    End Property

    ''' <summary>
    ''' DateDiff with WeekOfYear counts calendar-week boundaries crossed between birth and today
    ''' rather than whole 7-day spans, so it can differ by one from days divided by seven. Returns 0
    ''' with no birth date.
    ''' </summary>
    Public ReadOnly Property AgeInWeeks As Integer
        Get
            Dim weeks As Integer = 0
            'use today as the as of date

            If Me.BirthDtDate.HasValue Then
                weeks = DateDiff(DateInterval.WeekOfYear, Me.BirthDtDate.Value, Date.Today)
            End If

            Return weeks
        End Get
    End Property

    ''' <summary>
    ''' Same week-boundary count as AgeInWeeks, measured to the date part of asOfDate.
    ''' </summary>
    Public ReadOnly Property AgeInWeeks(asOfDate As DateTime) As Integer
        Get
            Dim weeks As Integer = 0

            If Me.BirthDtDate.HasValue Then
                weeks = DateDiff(DateInterval.WeekOfYear, Me.BirthDtDate.Value, asOfDate.Date)
            End If

            Return weeks
        End Get

    End Property
    ''' <summary>
    ''' calculates familymembers age in years from today's date
    ''' </summary>
    ''' <returns>age in years</returns>
    Public Function CalculateAgeInYears(theDate As DateTime) As Integer
        ' Uses Date.Now as the reference date, so the result changes as time passes.
        Dim compareDate As DateTime = Date.Now
        Dim numOfDays As Long
        Dim numOfDaysComp As Long

        Dim firstMonth As Integer
        Dim secondMonth As Integer

        Dim numOfMonths As Integer
        Dim yearsOld As Integer

        numOfDays = DatePart(DateInterval.Day, theDate)
        numOfDaysComp = DatePart(DateInterval.Day, compareDate)

        firstMonth = DatePart(DateInterval.Month, theDate)
        secondMonth = DatePart(DateInterval.Month, compareDate)
        ' DateDiff by month counts month boundaries crossed, ignoring the day. Floor of months/12
        ' gives whole years, and one is subtracted when the reference is in the birth month but
        ' before the birth day.
        numOfMonths = DateDiff(DateInterval.Month, theDate, compareDate)

        yearsOld = (Convert.ToInt32(Math.Floor(CDec(numOfMonths / 12))))

        ' Example: born on the 15th, checked on the 10th of the same month ten years later.
        ' DateDiff gives 120 months, 120/12 = 10, same month and 10 < 15, so the result is 9. On
        ' the 15th or later the result stays 10.
        If firstMonth = secondMonth AndAlso numOfDaysComp < numOfDays Then
            yearsOld = yearsOld - 1
        End If

        Return (yearsOld)
    End Function

    ''' <summary>
    ''' calculates the family members age in years as of a particular date
    ''' </summary>
    ''' <returns>age in years</returns>
    Public Function CalculateAgeInYears(theDate As DateTime, asOfDate As DateTime) As Integer
        ' Same month-count method as the one-argument overload, with asOfDate in place of the
        ' current time.
        Dim numOfMonths As Integer


        Dim firstMonth As Integer
        Dim secondMonth As Integer


        Dim asOfDay As Long
        Dim thDay As Long

        thDay = DatePart(DateInterval.Day, theDate)
        asOfDay = DatePart(DateInterval.Day, asOfDate)

        firstMonth = DatePart(DateInterval.Month, theDate)
        secondMonth = DatePart(DateInterval.Month, asOfDate)
        ' A birth date later than asOfDate gives a negative month count and therefore a negative
        ' age.
        numOfMonths = DateDiff(DateInterval.Month, theDate, asOfDate)

        Dim calculatedAge As Integer = (Convert.ToInt32(Math.Floor(CDec(numOfMonths / 12))))

        ' Only the birth month needs the day comparison; in other months the month count alone
        ' already decides whether the birthday has passed.
        If firstMonth = secondMonth Then
            If asOfDay < thDay Then
                calculatedAge = calculatedAge - 1
            End If
        End If

        Return (calculatedAge)
    End Function

    Public Property BenefitFamily As cBenefitFamily
        Get
            Return Me._benefitFamily
        End Get
        Set(value As cBenefitFamily)
            Me._benefitFamily = value
        End Set

    End Property

    ''' <summary>
    ''' Trims each part. If both are empty the result is Nothing; if only the first name is empty
    ''' the result begins with the space placed before LastName.
    ''' </summary>
    ReadOnly Property FirstAndLastName As String
        Get
            Dim fullName As String = Nothing
            If Not String.IsNullOrEmpty(FirstName) Then
                fullName = FirstName.Trim
            End If
            If Not String.IsNullOrEmpty(LastName) Then
                fullName &= " " & LastName.Trim
            End If
            Return fullName
        End Get
    End Property

    ''' <summary>
    ''' Same joining as FirstAndLastName, with the middle name placed between first and last when
    ''' present.
    ''' </summary>
    ReadOnly Property FirstMiddleAndLastName As String
        Get
            Dim fullName As String = Nothing
            If Not String.IsNullOrEmpty(FirstName) Then
                fullName = FirstName.Trim
            End If
            If Not String.IsNullOrEmpty(MiddleName) Then
                fullName &= " " & MiddleName.Trim
            End If
            If Not String.IsNullOrEmpty(LastName) Then
                fullName &= " " & LastName.Trim
            End If
            Return fullName
        End Get
    End Property

    ''' <summary>
    ''' Family member name concatenation: first name middle name last name and last name suffix
    ''' </summary>
    ReadOnly Property FullNameFirstNameFirst As String
        Get
            ' Unlike the other name properties, this one uses IsNullOrWhiteSpace, so
            ' whitespace-only parts are skipped entirely. FosterIncomeFamily matches income
            ' families against this value.
            Dim fullName As String = Nothing
            If Not String.IsNullOrWhiteSpace(FirstName) Then
                fullName = FirstName.Trim
            End If
            If Not String.IsNullOrWhiteSpace(MiddleName) Then
                fullName &= " " & MiddleName.Trim
            End If
            If Not String.IsNullOrWhiteSpace(LastName) Then
                fullName &= " " & LastName.Trim
            End If
            If Not String.IsNullOrWhiteSpace(LastNameSuffix) Then
                fullName &= " " & LastNameSuffix.Trim
            End If
            Return fullName
        End Get
    End Property

    ''' <summary>
    ''' Produces "Last, Suffix, First Middle"; each comma-space is attached to the part before it,
    ''' so missing parts change where the separators fall.
    ''' </summary>
    ReadOnly Property FullNameLastNameFirst As String
        Get
            Dim fullName As String = Nothing
            If Not String.IsNullOrEmpty(LastName) Then
                fullName = LastName.Trim & ", "
            End If
            If Not String.IsNullOrEmpty(LastNameSuffix) Then
                fullName &= LastNameSuffix.Trim & ", "
            End If
            If Not String.IsNullOrEmpty(FirstName) Then
                fullName &= FirstName.Trim
            End If
            If Not String.IsNullOrEmpty(MiddleName) Then
                fullName &= " " & MiddleName.Trim
            End If
            Return fullName
        End Get
    End Property

    ''' <summary>
    ''' Needs the endorser flag plus an active first participant; in every other case the getter
    ''' falls through to the Boolean default, False.
    ''' </summary>
    ReadOnly Property IsEndorserAndActiveParticipant As Boolean
        Get
            If Me.IsEndorser AndAlso Me.cParticipantList.Count > 0 AndAlso Me.cParticipantList(0).IsActiveStatus Then
                Return True
            End If
        End Get

    End Property

    ''' <summary>
    ''' permission is granted to add duplicate and bypass warning alerts
    ''' </summary>
    Public Property HasSpecialPermission As Boolean
        Get
            ' Validate reads this flag to decide whether to compare an infant's birth date with
            ' the pregnancy delivery date.
            Return Me._hasSpecialPermission
        End Get
        Set(value As Boolean)
            Me._hasSpecialPermission = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the approval of the given MemberTypeCd that is current today, or Nothing. Current
    ''' means no EndDt or an EndDt whose date is after today, and a BeginDt date on or before today.
    ''' </summary>
    Private Function CurrentProxyEndorserApprovalByType(memberType As String) As cProxyEndorserApproval

        Dim cpe As cProxyEndorserApproval = Nothing
        Dim ceList As New ClientList(Of cProxyEndorserApproval)
        Dim maxBegDt As Nullable(Of Date) = Nothing

        ceList.AddRange(Me.cProxyEndorserApprovalList)
        ' Iterates a sorted copy, newest BeginDt first, so the stored list keeps its order.
        ceList.SortList("BeginDt", ListSortDirection.Descending)
        For Each pe As cProxyEndorserApproval In ceList
            If pe.MemberTypeCd = memberType Then
                If pe.EndDt Is Nothing OrElse pe.EndDt.Value.Date > Date.Now.Date Then
                    If pe.BeginDt.Date <= Date.Now.Date Then
                        ' The first matching entry seeds maxBegDt. Because of the descending order
                        ' later matches can only tie, and a tie replaces cpe through >=, so the
                        ' last entry among those sharing the latest BeginDt wins.
                        If maxBegDt Is Nothing Then
                            maxBegDt = pe.BeginDt.DateTime
                        End If
                        If pe.BeginDt >= maxBegDt.Value Then
                            cpe = pe
                            maxBegDt = pe.BeginDt.DateTime
                        End If
                    End If
                End If
            End If
        Next

        Return cpe

    End Function


    ''' <summary>
    ''' Requires the second parent/guardian flag plus a current "ADEN" approval; the flag alone is
    ''' not enough.
    ''' </summary>
    ReadOnly Property IsAdditionalEndorser As Boolean
        Get
            Return Me.ParentGuardian2In AndAlso Not Me.CurrentProxyEndorserApprovalByType("ADEN") Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Depends only on the flag and, unlike the other role properties, needs no current approval.
    ''' </summary>
    ReadOnly Property IsEndorser As Boolean
        Get
            Return Me.ParentGuardianIn
        End Get
    End Property

    ReadOnly Property IsProxy As Boolean
        Get
            ' Requires the proxy flag plus a current "PROX" approval.
            Return Me.ProxyIn AndAlso Not Me.CurrentProxyEndorserApprovalByType("PROX") Is Nothing
        End Get
    End Property

    ReadOnly Property IsHiddenCategory As Boolean
        Get
            Dim hide As Boolean = False

            ' Hidden when the hide reason marks the member deceased or no longer with the family,
            ' or when the participant is overaged as of the last day of the previous month
            ' (DateSerial with day 0).
            If Me.IsDeceased OrElse Me.IsNoLongerWithFamily OrElse (Not Me.Participant Is Nothing AndAlso Me.Participant.IsOveraged(DateSerial(Date.Today.Year, Date.Today.Month, 0))) Then
                hide = True
            End If

            Return hide

        End Get

    End Property

    ReadOnly Property IsDeceased As Boolean
        Get
            Dim makeCatHidden As Boolean = False

            ' HideReasonCd is compared with "D" through the IsEqual extension after a blank check.
            If Not String.IsNullOrWhiteSpace(HideReasonCd) AndAlso HideReasonCd.IsEqual("D") Then
                makeCatHidden = True
            End If

            Return makeCatHidden

        End Get

    End Property
    ReadOnly Property IsNoLongerWithFamily As Boolean
        Get
            Dim makeCatHidden As Boolean = False

            ' Same check as IsDeceased with the code "NOFM".
            If Not String.IsNullOrWhiteSpace(HideReasonCd) AndAlso HideReasonCd.IsEqual("NOFM") Then
                makeCatHidden = True
            End If

            Return makeCatHidden

        End Get

    End Property

    ''' <summary>
    ''' Requires the second parent/guardian flag plus a current "INEN" approval.
    ''' </summary>
    ReadOnly Property IsInactiveEndorser As Boolean
        Get
            Return Me.ParentGuardian2In AndAlso Not Me.CurrentProxyEndorserApprovalByType("INEN") Is Nothing
        End Get
    End Property

    ReadOnly Property IsInactiveProxy As Boolean
        Get
            ' Requires the proxy flag plus a current "INPX" approval; Validate exempts such
            ' members from the birth-date requirement.
            Return Me.ProxyIn AndAlso Not Me.CurrentProxyEndorserApprovalByType("INPX") Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Write-only: only MakeNoParticipantEnable reads the stored value.
    ''' </summary>
    WriteOnly Property ReceivesFI As Boolean
        Set(value As Boolean)
            _receivesFI = value
        End Set
    End Property

    ReadOnly Property CurrentTypeCode As String
        Get
            ' Empty string, not Nothing, when no approval is current.
            Dim tpcd As String = String.Empty
            If Not CurrentProxyEndorserApproval Is Nothing Then
                tpcd = CurrentProxyEndorserApproval.MemberTypeCd
            End If
            Return tpcd
        End Get
    End Property
    Property LastManualTypeCodeChange As String
        Get
            Return Me._lastManualTypeCodeChange
        End Get
        Set(value As String)
            Me._lastManualTypeCodeChange = value
        End Set
    End Property

    ReadOnly Property OrigOrLastManTypeCode As String
        Get
            ' A non-empty manual change takes precedence; otherwise the type code in force before
            ' any unsaved approvals is returned.
            Dim tpcd As Object = LastManualTypeCodeChange
            If String.IsNullOrEmpty(tpcd) Then
                tpcd = Me.OriginalTypeCode
            End If
            Return tpcd
        End Get
    End Property

    ReadOnly Property OriginalTypeCode As String
        Get
            ' Saved approvals leave the current type code unchanged; only when the current
            ' approval is still new does the code look back past the new entries.
            Dim tpcd As String = Me.CurrentTypeCode
            If Not CurrentProxyEndorserApproval Is Nothing AndAlso CurrentProxyEndorserApproval.isNew Then
                Dim ceList As New ClientList(Of cProxyEndorserApproval)()
                ceList.AddRange(Me.cProxyEndorserApprovalList)
                ceList.SortList("BeginDt", ListSortDirection.Descending)
                Dim newCount As Object = 0
                For Each peax As cProxyEndorserApproval In ceList
                    If peax.isNew Then
                        newCount += 1
                    End If
                Next
                ' Assumes every new approval has a later BeginDt than every saved one, so in
                ' the descending list the new ones come first and the entry right after them
                ' is the newest saved approval. With 2 new approvals this reads index 2. When
                ' every approval is new there is no earlier type, so an empty string is returned.
                If newCount < ceList.Count Then
                    tpcd = ceList(newCount).MemberTypeCd
                Else
                    tpcd = String.Empty
                End If
            End If
            Return tpcd
        End Get
    End Property

    ReadOnly Property Participant As cParticipant
        Get
            ' The first entry of cParticipantList is treated as the member's participant; Nothing
            ' when the list is empty.
            Dim part As cParticipant = Nothing
            If Me.cParticipantList.Count > 0 Then
                part = Me.cParticipantList(0)
            End If
            Return part
        End Get
    End Property

    ReadOnly Property CurrentProxyEndorserApproval As cProxyEndorserApproval
        Get

            ' Chooses among all types, unlike CurrentProxyEndorserApprovalByType, and compares
            ' EndDt and BeginDt with the full current time instead of date parts.
            Dim cpe As cProxyEndorserApproval = Nothing
            Dim ceList As New ClientList(Of cProxyEndorserApproval)
            Dim maxBegDt As Nullable(Of Date) = Nothing

            ceList.AddRange(Me.cProxyEndorserApprovalList)
            ceList.SortList("BeginDt", ListSortDirection.Descending)
            ' Loops over the stored list in its own order, so among entries sharing the latest
            ' active BeginDt the last one in stored order is returned.
            For Each pe As cProxyEndorserApproval In Me.cProxyEndorserApprovalList
                If pe.EndDt Is Nothing OrElse pe.EndDt.Value > Date.Now Then
                    If pe.BeginDt <= Date.Now Then
                        If maxBegDt Is Nothing Then
                            maxBegDt = pe.BeginDt.DateTime
                        End If
                        If pe.BeginDt >= maxBegDt.Value Then
                            cpe = pe
                            maxBegDt = pe.BeginDt.DateTime
                        End If
                    End If
                End If
            Next

            Return cpe

        End Get
    End Property

    ''' <summary>
    ''' Determine whether the family member is a participant of any type
    ''' </summary>
    ReadOnly Property IsParticipant As Boolean
        Get
            ' True for any participant record regardless of its type or status.
            Return Me.cParticipantList.Count > 0
        End Get
    End Property

    ReadOnly Property IsActive() As Boolean
        Get
            ' Always True, whatever the member's state.
            Return True
        End Get
    End Property

    Property IsInEditMode As Boolean
        Get
            Return Me._isInEditMode
        End Get
        Set(value As Boolean)
            Me._isInEditMode = value
        End Set
    End Property
    ReadOnly Property LatestModifiedAliasDate As String
        Get
            ' Starts at DateTime.MinValue so any real alias date is later; with no aliases the
            ' result stays an empty string.
            Dim modifyDt As DateTime = DateTime.MinValue
            Dim locModifyDt As String = String.Empty
            For Each fmAlias As cFMAlias In Me.cFMAliasList
                If fmAlias.ModifyDt > modifyDt Then
                    modifyDt = fmAlias.ModifyDt
                End If
            Next
            If modifyDt > DateTime.MinValue Then
                locModifyDt = modifyDt.ToShortDateString()
            End If
            Return locModifyDt
        End Get
    End Property
    ReadOnly Property LatestModifiedAliasUserName As String
        Get
            Dim modifyDt As DateTime = DateTime.MinValue
            Dim latestUser As String = String.Empty
            ' Strict > keeps the first alias among those tied on the latest ModifyDt, so its user
            ' name is returned; empty string when there are no aliases.
            For Each fmAlias As cFMAlias In Me.cFMAliasList
                If fmAlias.ModifyDt > modifyDt Then
                    modifyDt = fmAlias.ModifyDt
                    latestUser = fmAlias.ModifiedUserName
                End If
            Next
            Return latestUser
        End Get
    End Property
    ''' <summary>
    ''' Leaves every field at its default; CloneMe builds its copy through this constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Properties"
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(value As Guid)
            _ID = value
        End Set
    End Property

    Public Overridable Property FFMemberID() As Integer
        Get
            Return _FFMemberID
        End Get
        Set(value As Integer)
            _FFMemberID = value
        End Set
    End Property

    Public Overridable Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(value As String)
            _FirstName = value
        End Set
    End Property

    Public Overridable Property MiddleName() As String
        Get
            Return _MiddleName
        End Get
        Set(value As String)
            _MiddleName = value
        End Set
    End Property

    Public Overridable Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(value As String)
            _LastName = value
        End Set
    End Property

    Public Overridable Property LastNameSuffix() As String
        Get
            Return _LastNameSuffix
        End Get
        Set(value As String)
            _LastNameSuffix = value
        End Set
    End Property

    ''' <summary>
    ''' represents a family members role as parent or guardian which is different 
    ''' from a participant's participant type
    ''' </summary>
    Public Overridable Property ParentGuardianIn() As Boolean
        Get
            Return _ParentGuardianIn
        End Get
        Set(value As Boolean)
            _ParentGuardianIn = value
        End Set
    End Property


    ''' <summary>
    ''' represents a family members role as parent or guardian which is different 
    ''' from a participant's participant type
    ''' </summary>
    Public Overridable Property ParentGuardian2In() As Boolean
        Get
            Return _ParentGuardian2In
        End Get
        Set(value As Boolean)
            _ParentGuardian2In = value
        End Set
    End Property


    ''' <summary>
    ''' Represent a family member role as proxy which is different from a 
    ''' participant's participant type
    ''' </summary>
    Public Overridable Property ProxyIn() As Boolean
        Get
            Return _ProxyIn
        End Get
        Set(value As Boolean)
            _ProxyIn = value
        End Set
    End Property

    Public Overridable Property SpecialNeeds() As String
        Get
            Return _SpecialNeeds
        End Get
        Set(value As String)
            _SpecialNeeds = value
        End Set
    End Property

    Public Overridable Property BFam_ID() As Guid
        Get
            Return _BFam_ID
        End Get
        Set(value As Guid)
            _BFam_ID = value
        End Set
    End Property

    Public Overridable Property OldMemberID() As String
        Get
            Return _OldMemberID
        End Get
        Set(value As String)
            _OldMemberID = value
        End Set
    End Property

    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(value As Guid)
            _InsertStfpID = value
        End Set
    End Property

    Public Overridable Property InsertDt() As Date
        Get
            Return _InsertDt
        End Get
        Set(value As Date)
            _InsertDt = value
        End Set
    End Property

    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(value As Guid)
            _ModifyStfpID = value
        End Set
    End Property

    Public Overridable Property ModifyDt() As Date
        Get
            Return _ModifyDt
        End Get
        Set(value As Date)
            _ModifyDt = value
        End Set
    End Property

    Public Overridable Property BirthDt() As Nullable(Of DateTimeOffset)
        Get
            Return _BirthDt
        End Get
        Set(value As Nullable(Of DateTimeOffset))
            _BirthDt = value
        End Set
    End Property

    Public Overridable Property BirthDtAsSaved() As Nullable(Of DateTimeOffset)
        Get
            Return _BirthDtAsSaved
        End Get
        Set(value As Nullable(Of DateTimeOffset))
            _BirthDtAsSaved = value
        End Set
    End Property

    Public Overridable Property BirthDtDate() As Nullable(Of Date)
        Get
            Return _BirthDtDate
        End Get
        Set(value As Nullable(Of Date))
            _BirthDtDate = value
        End Set
    End Property

    Public Overridable Property HideReasonCd() As String
        Get
            Return _HideReasonCd
        End Get
        Set(value As String)
            _HideReasonCd = value
        End Set
    End Property

    Public Overridable Property HIEID() As String
        Get
            Return _HIEID
        End Get
        Set(value As String)
            _HIEID = value
        End Set
    End Property

    ''' <summary>
    ''' Index 0 of this list is what Validate, Participant, MakeNoParticipantEnable and
    ''' IsEndorserAndActiveParticipant read as the member's participant.
    ''' </summary>
    Public Overridable Property cParticipantList() As ClientList(Of cParticipant)
        Get
            Return _cParticipantList
        End Get
        Set(value As ClientList(Of cParticipant))
            _cParticipantList = value
        End Set
    End Property

    ''' <summary>
    ''' Removed participants waiting for deletion; a non-empty list makes CheckIfSaveNeeded return
    ''' True.
    ''' </summary>
    Public Overridable Property cParticipantDeletedList() As ClientList(Of cParticipant)
        Get
            Return _cParticipantDeletedList
        End Get
        Set(value As ClientList(Of cParticipant))
            _cParticipantDeletedList = value
        End Set
    End Property

    Public Overridable Property cFMAliasList() As ClientList(Of cFMAlias)
        Get
            Return _cFMAliasList
        End Get
        Set(value As ClientList(Of cFMAlias))
            _cFMAliasList = value
        End Set
    End Property

    Public Overridable Property cFMAliasDeletedList() As ClientList(Of cFMAlias)
        Get
            Return _cFMAliasDeletedList
        End Get
        Set(value As ClientList(Of cFMAlias))
            _cFMAliasDeletedList = value
        End Set
    End Property

    ''' <summary>
    ''' Source for every role lookup: CurrentProxyEndorserApproval,
    ''' CurrentProxyEndorserApprovalByType and OriginalTypeCode all read it.
    ''' </summary>
    Public Overridable Property cProxyEndorserApprovalList() As ClientList(Of cProxyEndorserApproval)
        Get
            Return _cProxyEndorserApprovalList
        End Get
        Set(value As ClientList(Of cProxyEndorserApproval))
            _cProxyEndorserApprovalList = value
        End Set
    End Property

    Public Overridable Property cProxyEndorserApprovalDeletedList() As ClientList(Of cProxyEndorserApproval)
        Get
            Return _cProxyEndorserApprovalDeletedList
        End Get
        Set(value As ClientList(Of cProxyEndorserApproval))
            _cProxyEndorserApprovalDeletedList = value
        End Set
    End Property

#End Region

#Region "Functions"

#Region "Internal Functions"


    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' Checks this object first, then each child list and its deleted list in turn, stopping as
        ' soon as anything needs saving.
        Dim isChanged As Boolean = (isNew OrElse Me.isChanged)

        If Not isChanged Then
            For Each item As cParticipant In _cParticipantList
                ' Each child answers for itself and its own children through its
                ' CheckIfSaveNeeded.
                isChanged = item.CheckIfSaveNeeded()
                If isChanged Then Exit For
            Next
        End If

        ' A pending deletion counts as a change even when every remaining child is unchanged.
        isChanged = (isChanged OrElse _cParticipantDeletedList.Count > 0)

        If Not isChanged Then
            For Each item As cFMAlias In _cFMAliasList
                isChanged = item.CheckIfSaveNeeded()
                If isChanged Then Exit For
            Next
        End If

        isChanged = (isChanged OrElse _cFMAliasDeletedList.Count > 0)

        If Not isChanged Then
            For Each item As cProxyEndorserApproval In _cProxyEndorserApprovalList
                isChanged = item.CheckIfSaveNeeded()
                If isChanged Then Exit For
            Next
        End If

        isChanged = (isChanged OrElse _cProxyEndorserApprovalDeletedList.Count > 0)



        Return isChanged

    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        ' Despite its name the local means removable. It starts True only for an unchanged, saved
        ' member and turns False as soon as any child or saved pending deletion is kept, so True
        ' means the whole member can be dropped.
        Dim isChanged As Boolean = Not (isNew OrElse Me.isChanged)

        Dim x As Integer = 0

        ' The index advances only when an item is kept, because RemoveAt shifts the next item into
        ' the same slot; each removed child is disposed.
        Do Until x > _cParticipantList.Count - 1
            If _cParticipantList(x).RemoveUnchanged() Then
                Dim item As cParticipant = _cParticipantList(x)
                _cParticipantList.RemoveAt(x)
                item.Dispose()
            Else
                x += 1
                isChanged = False
            End If
        Loop

        x = 0

        Do Until x > _cParticipantDeletedList.Count - 1
            ' New items in a deleted list were never saved, so there is nothing to delete and they
            ' are simply discarded; saved ones stay so their deletion can still be persisted.
            If _cParticipantDeletedList(x).isNew Then
                Dim item As cParticipant = _cParticipantDeletedList(x)
                _cParticipantDeletedList.RemoveAt(x)
                item.Dispose()
            Else
                x += 1
                isChanged = False
            End If
        Loop

        x = 0

        ' Alias list pruned the same way as participants: children whose own RemoveUnchanged
        ' returns True are removed and disposed.
        Do Until x > _cFMAliasList.Count - 1
            If _cFMAliasList(x).RemoveUnchanged() Then
                Dim item As cFMAlias = _cFMAliasList(x)
                _cFMAliasList.RemoveAt(x)
                item.Dispose()
            Else
                x += 1
                isChanged = False
            End If
        Loop

        x = 0

        Do Until x > _cFMAliasDeletedList.Count - 1
            If _cFMAliasDeletedList(x).isNew Then
                Dim item As cFMAlias = _cFMAliasDeletedList(x)
                _cFMAliasDeletedList.RemoveAt(x)
                item.Dispose()
            Else
                x += 1
                isChanged = False
            End If
        Loop

        x = 0

        ' Approvals are pruned with the same index-advance rule; any kept approval makes this
        ' member non-removable.
        Do Until x > _cProxyEndorserApprovalList.Count - 1
            If _cProxyEndorserApprovalList(x).RemoveUnchanged() Then
                Dim item As cProxyEndorserApproval = _cProxyEndorserApprovalList(x)
                _cProxyEndorserApprovalList.RemoveAt(x)
                item.Dispose()
            Else
                x += 1
                isChanged = False
            End If
        Loop

        x = 0

        Do Until x > _cProxyEndorserApprovalDeletedList.Count - 1
            If _cProxyEndorserApprovalDeletedList(x).isNew Then
                Dim item As cProxyEndorserApproval = _cProxyEndorserApprovalDeletedList(x)
                _cProxyEndorserApprovalDeletedList.RemoveAt(x)
                item.Dispose()
            Else
                x += 1
                isChanged = False
            End If
        Loop

        Return isChanged

    End Function

    Public Overridable Function CloneMe() As cFamilyMember
        ' Copies every stored scalar and deep-clones each child through its own CloneMe. The
        ' deleted lists, BenefitFamily, edit mode, ReceivesFI, special permission and the last
        ' manual type code are left at their defaults on the copy.
        Dim newEntity As New cFamilyMember()
        newEntity.ID = _ID
        newEntity.FFMemberID = _FFMemberID
        newEntity.FirstName = _FirstName
        newEntity.MiddleName = _MiddleName
        newEntity.LastName = _LastName
        newEntity.LastNameSuffix = _LastNameSuffix
        newEntity.ParentGuardianIn = _ParentGuardianIn
        newEntity.ParentGuardian2In = _ParentGuardian2In
        newEntity.ProxyIn = _ProxyIn
        newEntity.SpecialNeeds = _SpecialNeeds
        newEntity.BFam_ID = _BFam_ID
        newEntity.OldMemberID = _OldMemberID
        newEntity.InsertStfpID = _InsertStfpID
        newEntity.InsertDt = _InsertDt
        newEntity.ModifyStfpID = _ModifyStfpID
        newEntity.ModifyDt = _ModifyDt
        newEntity.BirthDt = _BirthDt
        newEntity.BirthDtAsSaved = _BirthDtAsSaved
        newEntity.BirthDtDate = _BirthDtDate
        newEntity.HideReasonCd = _HideReasonCd
        newEntity.HIEID = _HIEID
        ' Each participant clone is created by cParticipant.CloneMe and cast back, so the copy
        ' shares no child objects with the original.
        For Each item As cParticipant In _cParticipantList
            newEntity.cParticipantList.Add(CType(item.CloneMe(), cParticipant))
        Next

        For Each item As cFMAlias In _cFMAliasList
            newEntity.cFMAliasList.Add(CType(item.CloneMe(), cFMAlias))
        Next

        For Each item As cProxyEndorserApproval In _cProxyEndorserApprovalList
            newEntity.cProxyEndorserApprovalList.Add(CType(item.CloneMe(), cProxyEndorserApproval))
        Next

        Return newEntity
    End Function

#End Region

#End Region

End Class
