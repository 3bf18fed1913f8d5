' Holds one household income determination together with its list of income detail rows, tracking
' which rows are pending deletion so the pair can be saved as a unit. CheckIfSaveNeeded and
' RemoveUnchanged both walk the details through their own methods of the same name, so a parent
' decision always reflects its children. CloneMe copies the stored fields and deep-clones each
' detail. Validate is run by the Enterprise Library self-validation attributes and checks
' household size against bounds that only the four-argument constructor or HouseHoldSizeMin/Max
' supply. The remaining string properties are display and binding helpers that are not stored with
' the record.
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports System.ComponentModel
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable()> _
<HasSelfValidation()> _
Public Class cIncomeDeterm
    Inherits cWICBusinessObject


#Region " Data Members "

    Private _ID As Guid
    Private _HouseholdSizeNr As Short?
    Private _TotalYearlyIncomeAmt As Decimal?
    Private _IncF_ID As Guid
    Private _SI_ID As Guid?
    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    Private _ModifyStfpID As Guid
    Private _ModifyDt As DateTime
    Private _AffidavitReasonCd As String
    Private _RecordedDt As DateTimeOffset
    ''' <summary>
    ''' Kept beside RecordedDt so RecordedDtToUse can hand back the stored offset when the clock
    ''' time has not been edited.
    ''' </summary>
    Private _RecordedDtAsSaved As DateTimeOffset
    Private _RecordedDtDate As DateTime
    Private _DetermPeriodCd As String
    Private _DetermPeriodAmt As Decimal?
    ''' <summary>
    ''' Live detail rows; the deleted list below holds rows taken off this list whose deletion still
    ''' has to be persisted.
    ''' </summary>
    Private _cIncomeDetermDetailList As New ClientList(Of cIncomeDetermDetail)
    Private _cIncomeDetermDetailDeletedList As New ClientList(Of cIncomeDetermDetail)

    Private _address As String

    ''' <summary>
    ''' Starts empty and is only read or replaced through FilteredList; nothing in this class fills
    ''' it from the detail list.
    ''' </summary>
    Private _filteredList As ClientList(Of cIncomeDetermDetail) = New ClientList(Of cIncomeDetermDetail)
    Private _proofAddress As String
    Private _affidavitReason As String
    Private _provisionalProofOfAddress As String
    Private _physicalAddress As String
    Private _amountString As String = String.Empty
    ''' <summary>
    ''' Both bounds default to 0 unless set, which makes any household size other than 0 fail the
    ''' range check in Validate.
    ''' </summary>
    Private _householdSizeMin As Short
    Private _householdSizeMax As Short
    Private _yearlyAmount As String

#End Region

    Public Sub New()

    End Sub


#Region " Public Properties "

    Public Overridable Property ID() As Guid
        Get
            Return _ID

        End Get
        Set(ByVal Value As Guid)
            _ID = Value

        End Set
    End Property

    Public Overridable Property HouseholdSizeNr() As Short?
        Get
            Return _HouseholdSizeNr

        End Get
        Set(ByVal Value As Short?)
            _HouseholdSizeNr = Value

        End Set
    End Property

    Public Overridable Property TotalYearlyIncomeAmt() As Decimal?
        Get
            Return _TotalYearlyIncomeAmt

        End Get
        Set(ByVal Value As Decimal?)
            _TotalYearlyIncomeAmt = Value

        End Set
    End Property

    Public Overridable Property IncF_ID() As Guid
        Get
            Return _IncF_ID

        End Get
        Set(ByVal Value As Guid)
            _IncF_ID = Value

        End Set
    End Property

    Public Overridable Property SI_ID() As Guid?
        Get
            Return _SI_ID

        End Get
        Set(ByVal Value As Guid?)
            _SI_ID = Value

        End Set
    End Property

    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID

        End Get
        Set(ByVal Value As Guid)
            _InsertStfpID = Value

        End Set
    End Property

    Public Overridable Property InsertDt() As DateTime
        Get
            Return _InsertDt

        End Get
        Set(ByVal Value As DateTime)
            _InsertDt = Value

        End Set
    End Property

    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID

        End Get
        Set(ByVal Value As Guid)
            _ModifyStfpID = Value

        End Set
    End Property

    Public Overridable Property ModifyDt() As DateTime
        Get
            Return _ModifyDt

        End Get
        Set(ByVal Value As DateTime)
            _ModifyDt = Value

        End Set
    End Property

    Public Overridable Property AffidavitReasonCd() As String
        Get
            Return _AffidavitReasonCd

        End Get
        Set(ByVal Value As String)
            _AffidavitReasonCd = Value

        End Set
    End Property

    Public Overridable Property RecordedDt() As DateTimeOffset
        Get
            Return _RecordedDt

        End Get
        Set(ByVal Value As DateTimeOffset)
            _RecordedDt = Value

        End Set
    End Property

    Public Overridable Property RecordedDtAsSaved() As DateTimeOffset
        Get
            Return _RecordedDtAsSaved

        End Get
        Set(ByVal Value As DateTimeOffset)
            _RecordedDtAsSaved = Value

        End Set
    End Property

    Public Overridable Property RecordedDtDate() As DateTime
        Get
            Return _RecordedDtDate

        End Get
        Set(ByVal Value As DateTime)
            _RecordedDtDate = Value

        End Set
    End Property

    Public Overridable Property DetermPeriodCd() As String
        Get
            Return _DetermPeriodCd

        End Get
        Set(ByVal Value As String)
            _DetermPeriodCd = Value

        End Set
    End Property

    Public Overridable Property DetermPeriodAmt() As Decimal?
        Get
            Return _DetermPeriodAmt

        End Get
        Set(ByVal Value As Decimal?)
            _DetermPeriodAmt = Value

        End Set
    End Property

    Public Overridable Property cIncomeDetermDetailList() As ClientList(Of cIncomeDetermDetail)
        Get
            Return _cIncomeDetermDetailList

        End Get
        Set(ByVal value As ClientList(Of cIncomeDetermDetail))
            _cIncomeDetermDetailList = value

        End Set
    End Property

    Public Overridable Property cIncomeDetermDetailDeletedList() As ClientList(Of cIncomeDetermDetail)
        Get
            Return _cIncomeDetermDetailDeletedList

        End Get
        Set(ByVal value As ClientList(Of cIncomeDetermDetail))
            _cIncomeDetermDetailDeletedList = value

        End Set
    End Property
#End Region


#Region " Public Functions "

    ''' <summary>
    ''' The record needs saving when it is new or changed, when any detail does, or when any row is
    ''' waiting to be deleted.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        ' assume the worst
        Dim saveNeeded As Boolean = (Me.isNew OrElse Me.isChanged)



        ' If this object does not need saved, check any chidren
        If Not saveNeeded Then

            ' Stops at the first detail that reports a save, since one is enough.
            For Each obj As cIncomeDetermDetail In _cIncomeDetermDetailList
                saveNeeded = obj.CheckIfSaveNeeded()
                If saveNeeded Then Exit For
            Next

        End If

        ' If this object does not need saved, check if a list 
        ' needing deleted has anything in it
        saveNeeded = (saveNeeded OrElse _cIncomeDetermDetailDeletedList.Count > 0)

        Return saveNeeded

    End Function

    ''' <summary>
    ''' Returns True only when this record is unchanged, every detail was unchanged and has been
    ''' removed, and no already-saved row is waiting for deletion; removed detail rows are disposed
    ''' as a side effect.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        ' I am removable if I haven't changed
        Dim IAmRemovable As Boolean = Not (Me.isNew OrElse Me.isChanged)

        ' my children are removable it they are (deep test)
        ' Remove my unchanged children.
        Dim i As Integer = 0
        ' The index advances only when a row is kept, because RemoveAt shifts the next row into
        ' the current slot; with rows A (unchanged), B (changed), A is removed at index 0, then B
        ' is checked at index 0 and kept.
        While (i <= (_cIncomeDetermDetailList.Count - 1))
            If _cIncomeDetermDetailList.Item(i).RemoveUnchanged() Then
                Dim child As cIncomeDetermDetail = _cIncomeDetermDetailList.Item(i)
                _cIncomeDetermDetailList.RemoveAt(i)
                child.Dispose()
            Else
                i = (i + 1)
                IAmRemovable = False
            End If
        End While

        i = 0
        While (i <= (_cIncomeDetermDetailDeletedList.Count - 1))
            ' A row that is still new was never stored, so there is nothing to delete and it is
            ' simply dropped; a stored row stays and keeps this record from being removable.
            If (_cIncomeDetermDetailDeletedList.Item(i).isNew) Then
                Dim child As cIncomeDetermDetail = _cIncomeDetermDetailDeletedList.Item(i)
                _cIncomeDetermDetailDeletedList.RemoveAt(i)
                child.Dispose()
            Else
                i = (i + 1)
                IAmRemovable = False
            End If
        End While

        Return IAmRemovable

    End Function


    ''' <summary>
    ''' Copies the stored fields and clones each live detail; the deleted list, FilteredList, the
    ''' address and display strings and the household bounds are not copied, so the clone's bounds
    ''' are 0 until set.
    ''' </summary>
    Public Overridable Function CloneMe() As cIncomeDeterm


        Dim clonedCIncomeDeterm As New cIncomeDeterm

        clonedCIncomeDeterm.ID = Me._ID
        clonedCIncomeDeterm.HouseholdSizeNr = Me._HouseholdSizeNr
        clonedCIncomeDeterm.TotalYearlyIncomeAmt = Me._TotalYearlyIncomeAmt
        clonedCIncomeDeterm.IncF_ID = Me._IncF_ID
        clonedCIncomeDeterm.SI_ID = Me._SI_ID
        clonedCIncomeDeterm.InsertStfpID = Me._InsertStfpID
        clonedCIncomeDeterm.InsertDt = Me._InsertDt
        clonedCIncomeDeterm.ModifyStfpID = Me._ModifyStfpID
        clonedCIncomeDeterm.ModifyDt = Me._ModifyDt
        clonedCIncomeDeterm.AffidavitReasonCd = Me._AffidavitReasonCd
        clonedCIncomeDeterm.RecordedDt = Me._RecordedDt
        clonedCIncomeDeterm.RecordedDtAsSaved = Me._RecordedDtAsSaved
        clonedCIncomeDeterm.RecordedDtDate = Me._RecordedDtDate
        clonedCIncomeDeterm.DetermPeriodCd = Me._DetermPeriodCd
        clonedCIncomeDeterm.DetermPeriodAmt = Me._DetermPeriodAmt

        For Each IncomeDetermDetail As cIncomeDetermDetail In Me._cIncomeDetermDetailList
            clonedCIncomeDeterm.cIncomeDetermDetailList.Add(IncomeDetermDetail.CloneMe)
        Next
        Return clonedCIncomeDeterm
    End Function

#End Region

    ''' <summary>
    ''' Builds a fresh record for a family with a new ID, the recording time set to now in local
    ''' time, audit insert and modify times in UTC, and the household bounds that Validate will
    ''' check against; ModifyStfpID is left empty.
    ''' </summary>
    Sub New(IncomeFamilyID As Guid, houseSizeMin As Short, houseSizeMax As Short, staffpersonid As Guid)
        Me._ID = Guid.NewGuid
        Me._RecordedDt = DateTime.Now
        Me._IncF_ID = IncomeFamilyID
        Me._AffidavitReasonCd = String.Empty
        Me._householdSizeMin = houseSizeMin
        Me._householdSizeMax = houseSizeMax
        Me._InsertStfpID = staffpersonid
        Me._InsertDt = DateTime.UtcNow
        Me._ModifyDt = DateTime.UtcNow

    End Sub
    ''' <summary>
    ''' Compares RecordedDt's clock time, ignoring its offset, with the saved value converted to
    ''' local time; if they match the saved value is returned with its original offset, otherwise
    ''' the edited RecordedDt. Example: saved 10:00 +00:00 in a -05:00 zone reads 05:00 locally, so
    ''' a RecordedDt showing 05:00 returns the saved value.
    ''' </summary>
    Public ReadOnly Property RecordedDtToUse As DateTimeOffset
        Get
            If RecordedDt.DateTime = RecordedDtAsSaved.LocalDateTime Then
                Return RecordedDtAsSaved
            Else
                Return RecordedDt
            End If

        End Get

    End Property

    ''' <summary>
    ''' Called by the Enterprise Library validator because the class is marked HasSelfValidation;
    ''' each failed rule adds one result naming a message code and the field label shown with it.
    ''' </summary>
    <SelfValidation()> _
    Public Sub Validate(ByVal results As ValidationResults)
        ' A missing household size is reported here and skips the range check further down.
        If Not HouseholdSizeNr.HasValue Then
            Dim params As New List(Of String)
            params.Add("Household Size")
            results.AddResult(New WICValidationResult(params, "9001", Me, "Income Residency", Nothing, Nothing))
        End If
        If (_TotalYearlyIncomeAmt.HasValue) Then
            ' Amounts above 9,999,999.99 fail, so 10,000,000.00 is rejected while 9,999,999.99
            ' passes; an empty amount is not checked.
            If ((_TotalYearlyIncomeAmt.Value > 9999999.99)) Then
                Dim params As New List(Of String)
                params.Add("Total Income")
                params.Add("$9,999,999.99")
                results.AddResult(New WICValidationResult(params, "4991", Me, "Total Income", Nothing, Nothing))
            End If
        End If
        If (_DetermPeriodAmt.HasValue) Then
            If ((_DetermPeriodAmt.Value > 9999999.99)) Then
                Dim params As New List(Of String)
                params.Add("Period Total Income")
                params.Add("$9,999,999.99")
                results.AddResult(New WICValidationResult(params, "4991", Me, "Period Total Income", Nothing, Nothing))
            End If
        End If
        ' Enhancement #109867 - Adding income validation for Household Size

        If _HouseholdSizeNr.HasValue Then
            ' Both ends are inclusive: with bounds 1 and 8, sizes 1 and 8 pass while 0 and 9 fail,
            ' and the bounds themselves are passed along for the message.
            If _HouseholdSizeNr.Value < HouseHoldSizeMin Or _HouseholdSizeNr.Value > HouseHoldSizeMax Then
                Dim params As New List(Of String)
                params.Add("Household Size")
                params.Add(HouseHoldSizeMin.ToString)
                params.Add(HouseHoldSizeMax.ToString)
                results.AddResult(New WICValidationResult(params, "9551", Me, "Income Residency", Nothing, Nothing))
            End If
        End If

        Return
    End Sub

    Public Overridable Property FilteredList As ClientList(Of cIncomeDetermDetail)
        Get

            Return _filteredList
        End Get
        Set(value As ClientList(Of cIncomeDetermDetail))

            _filteredList = value
        End Set
    End Property


    ''' <summary>
    ''' Backed by _address, which is separate from the _physicalAddress field behind
    ''' PhysicalFamilyAddress, so setting one does not change the other.
    ''' </summary>
    Public Overridable Property PhysicalAddress As String
        Get
            Return _address
        End Get
        Set(value As String)
            _address = value
        End Set
    End Property

    Public Property ShortDate As String
        Get
            ' Formats the month first; a RecordedDt left at DateTimeOffset.MinValue shows as
            ' 01/01/0001.
            Return Me.RecordedDt.ToString("MM/dd/yyyy")
        End Get
        Set(value As String)
            Dim testDate As Date
            ' The getter's month-first text is read in that order, other text by the current
            ' culture. Empty or unparsable text sets RecordedDt to DateTimeOffset.MinValue instead
            ' of keeping the previous date.
            If Date.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, testDate) OrElse Date.TryParse(value, testDate) Then
                Me.RecordedDt = testDate
            Else
                Me.RecordedDt = DateTimeOffset.MinValue
            End If
        End Set
    End Property

    Public Property ProofAddress As String
        Get
            Return _proofAddress
        End Get
        Set(value As String)
            _proofAddress = value
        End Set
    End Property
    Public Property AffidavitReason As String
        Get
            Return _affidavitReason
        End Get
        Set(value As String)
            _affidavitReason = value
        End Set
    End Property
    Public Property ProvisionalProofAddress As String
        Get
            Return _provisionalProofOfAddress
        End Get
        Set(value As String)
            _provisionalProofOfAddress = value
        End Set
    End Property
    Public Property PhysicalFamilyAddress As String
        Get
            Return _physicalAddress
        End Get
        Set(value As String)
            _physicalAddress = value
        End Set
    End Property

    ''' <summary>
    ''' Recomputed on each read as currency in the current culture, for example 1234.5 showing as
    ''' $1,234.50 under US settings, or Nothing when there is no total; a value written here is
    ''' overwritten by the next read.
    ''' </summary>
    Public Property TotalYearlyIncomeString As String
        Get
            _amountString = Nothing
            If _TotalYearlyIncomeAmt.HasValue Then
                _amountString = String.Format("{0:C}", _TotalYearlyIncomeAmt)
            End If
            Return _amountString
        End Get
        Set(value As String)
            _amountString = value
        End Set
    End Property

    Public Property YearlyString As String
        Get
            Return _yearlyAmount
        End Get
        Set(value As String)
            _yearlyAmount = value
        End Set
    End Property


    ''' <summary>
    ''' Lower inclusive bound for HouseholdSizeNr in Validate; set by the four-argument constructor
    ''' or by a caller.
    ''' </summary>
    Public Property HouseHoldSizeMin As Short
        Get
            Return _householdSizeMin
        End Get
        Set(value As Short)
            _householdSizeMin = value
        End Set
    End Property

    Public Property HouseHoldSizeMax As Short
        Get
            Return _householdSizeMax
        End Get
        Set(value As Short)
            _householdSizeMax = value
        End Set
    End Property


End Class
