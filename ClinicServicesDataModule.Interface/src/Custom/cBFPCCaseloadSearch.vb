' Models one row of a caseload search, plus the list containers used to save such rows and clinic
' roster rows. The row class stores raw participant and contact fields in auto-implemented
' properties. Its display properties (names, phone, dates, age, sort key) are rebuilt from those
' fields on every read. Each dataset entity keeps a current list and a deleted list. The search
' dataset's CheckIfSaveNeeded and RemoveUnchanged rely on each row's isNew and isChanged flags
' from cWICBusinessObject to decide whether there is pending work and which rows to drop.
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.[Interface]
Imports TALMEBEX.CodeController.Services
Imports System.ComponentModel
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Namespace Custom
    <Serializable()> _
    <HasSelfValidation()> _
    Public Class cBFPCCaseLoadSearch
        Inherits cWICBusinessObject

        ''' <summary>
        ''' Each of these private strings is scratch storage for one derived property below. Its
        ''' getter overwrites the field on every read, so a value given to that property's setter is
        ''' replaced by the next read.
        ''' </summary>
        Private _BFPCName As String
        Private _phoneno As String
        Private _partname As String
        Private _partlastnamefirst As String
        Private _address As String
        Private _laClinic As String
        Private _age As String
        Private _laclinicno As String
        Private _shortdate As String
        Private _dtstring As String
        Private _nextdt As String
        Private _everBf As String
        ''' <summary>
        ''' Auto-implemented properties get backing fields named with a leading underscore. The
        ''' derived properties and CloneMe read those fields directly rather than going through the
        ''' properties.
        ''' </summary>
        Public Overridable Property lastnamesuffix() As String
        Public Overridable Property EDD() As System.DateTimeOffset?
        Public Overridable Property EDDAsSaved() As System.DateTimeOffset?
        Public Overridable Property EDDDate() As System.Nullable(Of DateTime)
        Public Overridable Property BFPCExitDt() As System.DateTimeOffset?
        Public Overridable Property BFPCExitDtAsSaved() As System.DateTimeOffset?
        Public Overridable Property BFPCExitDtDate() As System.Nullable(Of DateTime)
        Public Overridable Property FFFamilyID() As Integer
        Public Overridable Property homephoneareacd() As String
        Public Overridable Property homephonenr() As String
        Public Overridable Property streetaddrline1() As String
        Public Overridable Property apartment() As String
        Public Overridable Property POBox() As String
        Public Overridable Property Zipcode() As String
        Public Overridable Property Zipplus4() As String
        Public Overridable Property Birthdt() As System.Nullable(Of DateTime)
        Public Overridable Property donotcallin() As System.Nullable(Of Boolean)
        Public Overridable Property FFclinicId() As System.Nullable(Of Integer)
        Public Overridable Property FFLocalAgencyID() As System.Nullable(Of Short)
        Public Overridable Property Firstname() As String
        Public Overridable Property Lastname() As String
        Public Overridable Property Middlename() As String
        Public Overridable Property FFmemberID() As System.Nullable(Of Integer)
        Public Overridable Property Firstname1() As String
        Public Overridable Property Lastname1() As String
        Public Overridable Property BFinterestin() As System.Nullable(Of Boolean)
        Public Overridable Property BFPreviousin() As System.Nullable(Of Boolean)
        Public Overridable Property BFPCInterestin() As System.Nullable(Of Boolean)
        Public Overridable Property Participanttypecd() As String
        Public Overridable Property BFPCNextcontactDt() As System.Nullable(Of System.DateTimeOffset)
        Public Overridable Property BFPCNextcontactDtAsSaved() As System.Nullable(Of System.DateTimeOffset)
        Public Overridable Property BFPCNextcontactDtDate() As System.Nullable(Of Date)
        ''' <summary>
        ''' Because the getter rebuilds the value from BFPCNextcontactDt each time, the setter has
        ''' no lasting effect on what is read back.
        ''' </summary>
        Public Overridable Property BFPCNextcontactdtshort() As String
            Get
                If (_BFPCNextcontactDt.HasValue) Then

                    ' DateTimeOffset.Date yields a DateTime at midnight, which is implicitly
                    ' converted to String in the current culture's format. The result can
                    ' therefore include a time part, unlike EDDshort's fixed "MM/dd/yyyy" pattern.
                    _nextdt = _BFPCNextcontactDt.Value.Date
                Else
                    _nextdt = Nothing

                End If
                Return _nextdt
            End Get
            Set(value As String)
                _nextdt = value
            End Set
        End Property
        Public Overridable Property wicstatuscd() As String
        Public Overridable Property streetaddrline2() As String
        Public Overridable Property Spokenlanguagecd() As String
        Public Overridable Property InvestigatorCd() As String
        Public Overridable Property BFam_ID() As Guid
        Public Overridable Function CheckIfSaveNeeded() As Boolean
            ' isNew and isChanged come from the base class. The search dataset entity calls this
            ' for each row to decide whether anything needs saving.
            Return (isNew OrElse isChanged)

        End Function
        Public Overridable Function RemoveUnchanged() As Boolean
            ' This is the exact negation of CheckIfSaveNeeded. A True result tells the dataset
            ' entity's RemoveUnchanged to drop and dispose this row.
            Return Not (isNew OrElse isChanged)

        End Function
        ''' <summary>
        ''' Copies every auto-implemented property into a new instance through its setter. The
        ''' scratch fields are not copied, but the clone's getters rebuild them from the copied
        ''' data.
        ''' </summary>
        Public Overridable Function CloneMe() As cBFPCCaseLoadSearch
            Return New cBFPCCaseLoadSearch() With {
                    .lastnamesuffix = _lastnamesuffix,
                    .EDD = _EDD,
                    .EDDAsSaved = _EDDAsSaved,
                    .EDDDate = _EDDDate,
                    .BFPCExitDt = _BFPCExitDt,
                    .BFPCExitDtAsSaved = _BFPCExitDtAsSaved,
                    .BFPCExitDtDate = _BFPCExitDtDate,
                    .FFFamilyID = _FFFamilyID,
                    .homephoneareacd = _homephoneareacd,
                    .homephonenr = _homephonenr,
                    .streetaddrline1 = _streetaddrline1,
                    .apartment = _apartment,
                    .POBox = _POBox,
                    .Zipcode = _Zipcode,
                    .Zipplus4 = _Zipplus4,
                    .Birthdt = _Birthdt,
                    .donotcallin = _donotcallin,
                    .FFclinicId = _FFclinicId,
                    .FFLocalAgencyID = _FFLocalAgencyID,
                    .Firstname = _Firstname,
                    .Lastname = _Lastname,
                    .Middlename = _Middlename,
                    .FFmemberID = _FFmemberID,
                    .Firstname1 = _Firstname1,
                    .Lastname1 = _Lastname1,
                    .BFinterestin = _BFinterestin,
                    .BFPreviousin = _BFPreviousin,
                    .BFPCInterestin = _BFPCInterestin,
                    .Participanttypecd = _Participanttypecd,
                    .BFPCNextcontactDt = _BFPCNextcontactDt,
                    .BFPCNextcontactDtAsSaved = _BFPCNextcontactDtAsSaved,
                    .BFPCNextcontactDtDate = _BFPCNextcontactDtDate,
                    .wicstatuscd = _wicstatuscd,
                    .streetaddrline2 = _streetaddrline2,
                    .Spokenlanguagecd = _Spokenlanguagecd,
                    .InvestigatorCd = _InvestigatorCd,
                    .BFam_ID = _BFam_ID}
        End Function


        Public Sub New()

        End Sub
        ''' <summary>
        ''' When EDD is missing this returns Nothing, whereas EDDshortprint returns an empty string
        ''' for the same case.
        ''' </summary>
        Public Overridable Property EDDshort() As String
            Get
                If (_EDD.HasValue) Then

                    _shortdate = _EDD.Value.ToString("MM/dd/yyyy")
                Else
                    _shortdate = Nothing

                End If
                Return _shortdate
            End Get
            Set(value As String)
                _shortdate = value
            End Set
        End Property
        Public Overridable Property EDDshortprint() As String
            Get
                If (_EDD.HasValue) Then

                    _dtstring = _EDD.Value.ToString("MM/dd/yyyy")
                Else
                    _dtstring = ""

                End If
                Return _dtstring
            End Get
            Set(value As String)
                _dtstring = value
            End Set
        End Property
        Public Overridable Property EverBF() As String
            Get
                ' Maps BFPreviousin to "Yes" for True, "No" for False, and an empty string when no
                ' value is set.
                If (_BFPreviousin.HasValue) Then

                    If (_BFPreviousin.Value = True) Then
                        _everBf = "Yes"
                    Else
                        _everBf = "No"
                    End If
                Else
                    _everBf = ""

                End If
                Return _everBf
            End Get
            Set(value As String)
                _everBf = value
            End Set
        End Property
        Public Property BFPCName As String
            Get
                ' String + Nothing is treated as an empty string here, so missing name parts leave
                ' only the separating space; for example, an unset Firstname1 with Lastname1 "Lee"
                ' gives " Lee".
                _BFPCName = _Firstname1 + " " + _Lastname1
                Return _BFPCName
            End Get
            Set(value As String)
                _BFPCName = value
            End Set
        End Property
        Public ReadOnly Property PhoneNo As String
            Get
                ' The nullable Boolean is compared to the string "True" through implicit
                ' conversion. A do-not-call flag takes priority over any stored number.
                If (_donotcallin.HasValue = True AndAlso _donotcallin.Value = "True") Then
                    _phoneno = "Do Not Call"
                ElseIf Not String.IsNullOrEmpty(_homephoneareacd) AndAlso Not String.IsNullOrEmpty(_homephonenr) Then
                    If (_donotcallin.HasValue = False OrElse _donotcallin.Value = False) Then
                        ' homephonenr must have at least four characters, because the last four
                        ' are split off as the suffix; a shorter value makes Substring throw. For
                        ' example, area "555" with number "1234567" gives "(555) 123-4567".
                        Dim phoneprefix As String = _homephonenr.Substring(0, _homephonenr.Length - 4)
                        Dim phonesuffix As String = _homephonenr.Substring(_homephonenr.Length - 4, 4)
                        _phoneno = String.Concat(New String() {"(", _homephoneareacd, ") ", phoneprefix, "-", phonesuffix})
                    Else
                        _phoneno = String.Empty
                    End If
                Else
                    ' Nothing, rather than an empty string, signals that the area code or the
                    ' number is missing.
                    _phoneno = Nothing
                End If
                Return _phoneno
            End Get
        End Property

        Public ReadOnly Property Category As String
            Get
                Dim strRtn As String = String.Empty
                Dim cSvc As New CodeService

                ' An unset Participanttypecd gives an empty description. The code is uppercased
                ' before the lookup in code group 1.
                If _Participanttypecd Is Nothing Then Return strRtn
                Return cSvc.GetCodeDescription(1, _Participanttypecd.ToUpper)
            End Get
        End Property
        Public ReadOnly Property CategoryCode As String
            Get
                Dim strRtn As String = String.Empty

                ' An unset Participanttypecd gives an empty code.
                If _Participanttypecd Is Nothing Then Return strRtn
                Return _Participanttypecd.ToUpper
            End Get
        End Property
        Public ReadOnly Property Language As String
            Get
                Dim strRtn As String = String.Empty
                Dim cSvc As New CodeService

                ' Unlike Category, this has no Nothing guard and does not uppercase the code
                ' before the lookup in code group 9.
                Return cSvc.GetCodeDescription(9, _Spokenlanguagecd)
            End Get
        End Property
        Public Property PartNamefirst As String
            Get
                ' Missing parts become empty strings, so spacing is kept as-is. For example,
                ' "Ann", no middle name, "Lee" and no suffix give "Ann  Lee " (a double space and
                ' a trailing space).
                _partname = _Firstname + " " + _Middlename + " " + _Lastname + " " + _lastnamesuffix
                Return _partname
            End Get
            Set(value As String)
                _partname = value
            End Set
        End Property
        Public Property PartNameLast As String
            Get
                ' Without a suffix this gives "Lee, Ann M". With a suffix, last and first names
                ' are trimmed and the suffix sits between them, e.g. "Lee, Jr, Ann M". In that
                ' branch Lastname and Firstname must be set, because Trim is called on them.
                If String.IsNullOrEmpty(_lastnamesuffix) Then
                    _partlastnamefirst = _Lastname + ", " + _Firstname + " " + _Middlename
                Else

                    _partlastnamefirst = _Lastname.Trim() + ", " + _lastnamesuffix.Trim() + ", " + _Firstname.Trim() + " " + _Middlename
                End If
                Return _partlastnamefirst
            End Get
            Set(value As String)
                _partlastnamefirst = value
            End Set
        End Property
        Public Property LAClinic As String
            Get
                ' An unset nullable's ToString is empty, so agency 12 with clinic 3 gives "12-3",
                ' and a missing agency gives "-3".
                _laClinic = _FFLocalAgencyID.ToString + "-" + _FFclinicId.ToString
                Return _laClinic
            End Get
            Set(value As String)
                _laClinic = value
            End Set
        End Property
        Public Property LAClinicnumber As String
            Get
                ' Right-aligns agency in 4 characters and clinic in 10, so 12 and 3 become "  12"
                ' followed by nine spaces and "3". This fixed width makes string order follow
                ' numeric order for non-negative IDs that fit those widths.
                _laclinicno = _FFLocalAgencyID.ToString.PadLeft(4) + _FFclinicId.ToString.PadLeft(10)
                Return _laclinicno
            End Get
            Set(value As String)
                _laclinicno = value
            End Set
        End Property
        Public ReadOnly Property Status As String
            Get
                Dim strRtn As String = String.Empty
                Dim cSvc As New CodeService

                ' The status code is passed as stored, without a Nothing guard or case change, to
                ' the lookup in code group 155.
                Return cSvc.GetCodeDescription(155, _wicstatuscd)
            End Get
        End Property

        Public Property Age() As String
            Get
                _age = ""
                ' An unset Nullable(Of DateTime) gives an empty string from ToString, so a missing
                ' birth date yields an empty Age instead of a Value access on an empty nullable.
                If _Birthdt.ToString <> "" Then
                    _age = CalculateAgeInYears(_Birthdt.Value).ToString

                End If
                Return _age
            End Get
            Set(value As String)
                _age = value
            End Set
        End Property

        ''' <summary>
        ''' Builds a fixed-width, 108-character key: BFPC last and first names padded or truncated
        ''' to 25 each, then EDD as yyyyMMdd, then participant last and first names at 25 each.
        ''' Sorting by this string orders rows by BFPC name, then EDD, then participant name.
        ''' </summary>
        Public ReadOnly Property PrintSort As String
            Get
                Dim m_datestring As String
                Dim m_dtdate As DateTime
                Dim psortl As String = Left(Lastname1 + Space(25), 25) + Left(Firstname1 + Space(25), 25)
                Dim psortF As String = Left(Lastname + Space(25), 25) + Left(Firstname + Space(25), 25)
                If EDD.HasValue = True Then
                    ' DateTimeOffset.DateTime keeps the local clock value of the stored offset
                    ' without converting to UTC.
                    m_dtdate = EDD.Value.DateTime
                    m_datestring = m_dtdate.ToString("yyyyMMdd")
                Else
                    ' A fixed eight-digit fallback keeps the key length constant when EDD is
                    ' missing, and makes such rows sort ahead of later EDDs for the same BFPC
                    ' name.
                    m_datestring = "19000101"


                End If
                Return psortl + m_datestring + psortF
            End Get
        End Property
        ''' <summary>
        ''' Computes whole years from calendar months. DateDiff by month counts month boundaries
        ''' crossed and ignores the day. That count is floored after dividing by 12, then reduced by
        ''' one when the birth month is the current month and today's day is still before the birth
        ''' day. For example, 36 months with birth day 20 and today the 10th of the same month gives
        ''' 3 − 1 = 2.
        ''' </summary>
        Public Function CalculateAgeInYears(ByVal theDate As Date) As Integer
            Dim today As Date = DateTime.Now
            Dim monthsDiff As Integer
            Dim ageInYears As Integer
            ' DateInterval.Day returns the day of the month, not the day of the year, despite the
            ' variable names.
            Dim theDatedayofyear As Long = DatePart(DateInterval.Day, theDate)
            Dim todaydayofyear As Long = DatePart(DateInterval.Day, today)
            Dim theDatemonth As Integer = DatePart(DateInterval.Month, theDate)
            Dim todaymonth As Integer = DatePart(DateInterval.Month, today)
            'a.	(6	Month) Calculated by subtracting theDate from today’s date and expressing
            '       the result in number of months.
            monthsDiff = DateDiff(DateInterval.Month, theDate, today)
            ageInYears = Convert.ToInt32(Math.Floor(CDec(monthsDiff / 12)))
            If (theDatemonth = todaymonth) Then

                If (todaydayofyear < theDatedayofyear) Then

                    ageInYears -= 1

                End If
            End If
            Return ageInYears
        End Function
    End Class
    ''' <summary>
    ''' Carries one page of search rows, the rows marked for deletion, a total count and service
    ''' messages between layers.
    ''' </summary>
    Public Class cBFPCCaseloadSearchDatasetEntity
        Private _totalCount As Integer
        Private _cServiceMessages As New ClientList(Of String)
        Private _cBFPCCaseloadSearchList As New ClientList(Of cBFPCCaseLoadSearch)
        Private _cBFPCCaseloadSearchDeletedList As New ClientList(Of cBFPCCaseLoadSearch)
        Public Property TotalCount As Integer
            Get
                Return _totalCount
            End Get
            Set(ByVal value As Integer)
                _totalCount = value
            End Set
        End Property
        Public Overridable Property cServiceMessages() As ClientList(Of String)
            Get
                Return _cServiceMessages
            End Get
            Set(ByVal value As ClientList(Of String))
                _cServiceMessages = value
            End Set
        End Property
        Public Overridable Property cBFPCCaseloadSearchList() As ClientList(Of cBFPCCaseLoadSearch)
            Get
                Return _cBFPCCaseloadSearchList
            End Get
            Set(ByVal value As ClientList(Of cBFPCCaseLoadSearch))
                _cBFPCCaseloadSearchList = value
            End Set
        End Property
        Public Overridable Property cBFPCCaseloadSearchDeletedList() As ClientList(Of cBFPCCaseLoadSearch)
            Get
                Return _cBFPCCaseloadSearchDeletedList
            End Get
            Set(ByVal value As ClientList(Of cBFPCCaseLoadSearch))
                _cBFPCCaseloadSearchDeletedList = value
            End Set
        End Property
        ''' <summary>
        ''' Returns True as soon as any current row is new or changed; otherwise it returns True
        ''' only when the deleted list is non-empty.
        ''' </summary>
        Public Overridable Function CheckIfSaveNeeded() As Boolean
            Dim blnRtn As Boolean = False
            Dim oenumerator As List(Of cBFPCCaseLoadSearch).Enumerator

            If Not blnRtn Then
                Try
                    ' The List enumerator is a structure, so it is disposed in Finally even when
                    ' the loop exits early.
                    oenumerator = _cBFPCCaseloadSearchList.GetEnumerator
                    While (oenumerator.MoveNext)
                        blnRtn = oenumerator.Current.CheckIfSaveNeeded
                        If (blnRtn) Then
                            Exit While
                        End If
                    End While
                Finally
                    oenumerator.Dispose()
                End Try
            End If

            ' Any pending deletion counts as work to save, even when every current row is
            ' unchanged.
            blnRtn = blnRtn OrElse _cBFPCCaseloadSearchDeletedList.Count > 0

            Return blnRtn
        End Function
        ''' <summary>
        ''' Prunes both lists in place and returns True only when both end up empty.
        ''' </summary>
        Public Overridable Function RemoveUnchanged() As Boolean
            Dim blnRtn As Boolean = True
            Dim x As Integer = 0

            ' The index advances only when a row is kept, because RemoveAt shifts the next row
            ' into the current slot.
            While (x <= _cBFPCCaseloadSearchList.Count - 1)
                If (_cBFPCCaseloadSearchList(x).RemoveUnchanged) Then
                    With _cBFPCCaseloadSearchList(x)
                        ' The With block holds a reference to the row before RemoveAt, so Dispose
                        ' still reaches the row just removed.
                        _cBFPCCaseloadSearchList.RemoveAt(x)
                        .Dispose()
                    End With
                Else
                    x += 1
                    blnRtn = False
                End If
            End While

            x = 0

            ' Drops deleted entries still flagged isNew. Any other entry stays, and the method
            ' then returns False.
            While (x <= _cBFPCCaseloadSearchDeletedList.Count - 1)
                If (_cBFPCCaseloadSearchDeletedList(x).isNew) Then
                    With _cBFPCCaseloadSearchDeletedList(x)
                        _cBFPCCaseloadSearchDeletedList.RemoveAt(x)
                        .Dispose()
                    End With
                Else
                    x += 1
                    blnRtn = False
                End If
            End While

            Return blnRtn
        End Function

    End Class

    ''' <summary>
    ''' Roster family row linking a clinic ID to a family ID, with the inserting staff ID and insert
    ''' timestamp.
    ''' </summary>
    <Serializable()> _
    <HasSelfValidation()> _
    Public Class cClinicRosterFamily
        Inherits cWICBusinessObject


        Public Overridable Property ID() As Guid
        Public Overridable Property Cln_ID() As Guid

        Public Overridable Property FFFamilyID() As System.Nullable(Of Integer)

        Public Overridable Property InsertStfpID() As Guid

        Public Overridable Property InsertDt() As Date

        Public Sub New()

        End Sub
    End Class
    ''' <summary>
    ''' Same shape as cClinicRosterFamily, except the member ID is a non-nullable Integer.
    ''' </summary>
    <Serializable()> _
    <HasSelfValidation()> _
    Public Class cClinicRosterMember
        Inherits cWICBusinessObject


        Public Overridable Property ID() As Guid
        Public Overridable Property Cln_ID() As Guid

        Public Overridable Property FFMemberID() As Integer

        Public Overridable Property InsertStfpID() As Guid

        Public Overridable Property InsertDt() As Date
        Public Sub New()

        End Sub
    End Class
    ''' <summary>
    ''' Holds roster family rows, family rows marked for deletion, and an exception slot for
    ''' reporting a failure alongside the data.
    ''' </summary>
    Public Class cFamilyRosterDatasetEntity
        Private _entityException As Exception

        Public Overridable Property EntityException() As Exception
            Get
                Return _entityException
            End Get
            Set(value As Exception)
                _entityException = value
            End Set
        End Property


        Private _cClinicRosterFamilyList As New ClientList(Of cClinicRosterFamily)
        Private _cClinicRosterFamilyDeletedList As New ClientList(Of cClinicRosterFamily)

        Public Overridable Property cClinicRosterFamilyList() As ClientList(Of cClinicRosterFamily)
            Get
                Return _cClinicRosterFamilyList
            End Get
            Set(ByVal value As ClientList(Of cClinicRosterFamily))
                _cClinicRosterFamilyList = value
            End Set
        End Property
        Public Overridable Property cClinicRosterFamilyDeletedList() As ClientList(Of cClinicRosterFamily)
            Get
                Return _cClinicRosterFamilyDeletedList
            End Get
            Set(ByVal value As ClientList(Of cClinicRosterFamily))
                _cClinicRosterFamilyDeletedList = value
            End Set
        End Property
    End Class
End Namespace
