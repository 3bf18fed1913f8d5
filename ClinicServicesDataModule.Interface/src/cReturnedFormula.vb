' Holds one formula return for a participant: which container came back, how many, the return
' date, and the issuance window (first and last use dates) the return must fall inside. The
' nullable "…Null" properties back data entry. While the object is neither new nor changed, their
' getters reload from the stored fields, and their setters push any non-null input back into those
' fields. The "…ToUse" properties choose between a current date and its as-saved copy. Validate,
' invoked through the Enterprise Library self-validation attributes, reads the nullable properties
' and reports missing or out-of-range entries. The decimal totals are plain values that callers
' fill in.
Imports TALMEBEX.Infrastructure.Interface
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

<Serializable, HasSelfValidation()> _
Public Class cReturnedFormula
    Inherits cWICBusinessObject

    Private _returnableFormula As ClientList(Of cFIFoodItem)
    ''' <summary>
    ''' Returns "first - last" with both dates in MM/dd/yyyy form only when both nullable use dates
    ''' have values; otherwise it returns an empty string, which Validate reports as a missing
    ''' issuance range. Because `And` does not short-circuit, both getters always run, and each may
    ''' refresh its cached value.
    ''' </summary>
    Public ReadOnly Property IssuanceRange() As String
        Get
            Dim returnvalue As String = String.Empty
            If FirstUseDtNull.HasValue And LastUseDtNull.HasValue Then
                returnvalue = FirstUseDtNull.Value.ToString("MM/dd/yyyy") & " - " & LastUseDtNull.Value.ToString("MM/dd/yyyy")
            End If
            Return returnvalue
        End Get
    End Property
    Private _isEBTUnDistributedFood As Boolean
    Private _returnDateNull As Nullable(Of Date)
    Private _maxReturnAmt As Decimal
    Private _firstNull As Nullable(Of Date)
    Private _lastNull As Nullable(Of Date)
    Private _qtyNull As Nullable(Of Int16)
    Private _formulaReturned As String
    Private _totalPurchased As Decimal
    Private _totalReturned As Decimal
    Private _quantityIssued As Decimal

    Private _returnedABCOnlyParticipant As Decimal
    Private _returnedThisPart As Decimal

    Private _ID As Guid
    Private _Part_ID As Guid
    Private _PCon_ID As Guid
    Private _Quantity As Int16
    Private _Stfp_ID As Guid
    Private _InsertStfpID As Guid
    Private _InsertDt As DateTime
    Private _ReturnDt As DateTimeOffset
    Private _ReturnDtAsSaved As DateTimeOffset
    Private _ReturnDtDate As DateTime
    Private _FirstUseDt As DateTimeOffset
    Private _FirstUseDtAsSaved As DateTimeOffset
    Private _FirstUseDtDate As DateTime
    Private _LastUseDt As DateTimeOffset
    Private _LastUseDtAsSaved As DateTimeOffset
    Private _LastUseDtDate As DateTime

    Public Property MaxReturnAmt() As Decimal
        Get
            Return _maxReturnAmt
        End Get
        Set(ByVal value As Decimal)
            _maxReturnAmt = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable view of ReturnDt for editing. On a saved, unchanged object the getter reloads the
    ''' cache from _ReturnDt's clock time, so values loaded into ReturnDt show through. Once the
    ''' object is new or changed, it returns whatever was last set here.
    ''' </summary>
    Public Property ReturnDtNull() As Nullable(Of Date)
        Get
            If isNew = False AndAlso isChanged = False Then
                Me._returnDateNull = _ReturnDt.DateTime
            End If
            Return _returnDateNull
        End Get
        Set(ByVal value As Nullable(Of Date))
            Me._returnDateNull = value
            If value.HasValue = True Then
                ' A date equal to today is replaced by the current moment, so a return entered
                ' today keeps its time of day. Any other date is stored as given. Setting Nothing
                ' clears only the cache and leaves _ReturnDt unchanged.
                If value.Value.Date = Date.Today Then
                    Me._returnDateNull = DateTime.Now
                    Me._ReturnDt = DateTimeOffset.Now
                Else
                    ' The implicit DateTime-to-DateTimeOffset conversion gives the value the local
                    ' offset unless its Kind is UTC.
                    Me._ReturnDt = value.Value
                End If
            End If
        End Set
    End Property

    Public Property FirstUseDtNull() As Nullable(Of Date)
        Get
            ' Reads FirstUseDtToUse rather than FirstUseDt, so a date that matches its saved copy
            ' comes back with the saved offset; in this state the cache always ends up holding a
            ' value.
            If isNew = False AndAlso isChanged = False Then
                Me._firstNull = FirstUseDtToUse.DateTime
            End If
            Return _firstNull
        End Get
        Set(ByVal value As Nullable(Of Date))
            ' Setting Nothing clears only the cache; _FirstUseDt keeps its old value, and Validate
            ' still uses that value for the return-date range check.
            Me._firstNull = value
            If value.HasValue = True Then
                Me._FirstUseDt = value.Value
            End If
        End Set
    End Property

    Public Property LastUseDtNull() As Nullable(Of Date)
        Get
            ' Same reload rule as FirstUseDtNull, reading LastUseDtToUse.
            If isNew = False AndAlso isChanged = False Then
                Me._lastNull = LastUseDtToUse.DateTime
            End If
            Return _lastNull
        End Get
        Set(ByVal value As Nullable(Of Date))
            ' As with FirstUseDtNull, Nothing clears only the cache, and _LastUseDt keeps its old
            ' value for Validate.
            Me._lastNull = value
            If value.HasValue = True Then
                Me._LastUseDt = value.Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable view of Quantity; on a saved, unchanged object it always reports the stored
    ''' quantity, so Validate's quantity check cannot fail in that state.
    ''' </summary>
    Public Property QuantityNull() As Nullable(Of Int16)
        Get
            If isNew = False AndAlso isChanged = False Then
                Me._qtyNull = Me._Quantity
            End If
            Return _qtyNull
        End Get
        Set(ByVal value As Nullable(Of Int16))
            Me._qtyNull = value
            If value.HasValue = True Then
                Me._Quantity = value.Value
            Else
                ' Clearing the quantity on a saved object steps _Quantity down one at a time until
                ' it no longer equals OriginalValues("Quantity"), forcing the stored value away
                ' from the original. For example, original 3 and current 3 gives 2, while a
                ' current value of 5 is left alone. OriginalValues("Quantity") must hold a Short
                ' for the DirectCast to succeed.
                If isNew = False Then
                    'loop until original value is different
                    While Me._Quantity = DirectCast(OriginalValues("Quantity"), Short)
                        If Me._Quantity < Short.MinValue Then
                            Me._Quantity = Me._Quantity + 1
                        Else
                            Me._Quantity = Me._Quantity - 1
                        End If
                    End While
                End If
            End If
        End Set
    End Property

    Public Property FormulaReturned() As String
        Get
            Return _formulaReturned
        End Get
        Set(ByVal value As String)
            _formulaReturned = value
        End Set
    End Property

    Private _lastIssued As DateTimeOffset
    Public Property LastIssued() As DateTimeOffset
        Get
            Return _lastIssued
        End Get
        Set(ByVal value As DateTimeOffset)
            _lastIssued = value
        End Set
    End Property
    Private _returnedThisParticipant As Decimal
    Public Property ReturnedThisParticipant() As Decimal
        Get
            Return _returnedThisParticipant
        End Get
        Set(ByVal value As Decimal)
            _returnedThisParticipant = value
        End Set
    End Property

    Public Property ReturnedABCOnlyParticipant() As Decimal
        Get
            Return _returnedABCOnlyParticipant
        End Get
        Set(ByVal value As Decimal)
            _returnedABCOnlyParticipant = value
        End Set
    End Property
    Public Property TotalPurchased() As Decimal
        Get
            Return _totalPurchased
        End Get
        Set(ByVal value As Decimal)
            _totalPurchased = value
        End Set
    End Property
    Public Property TotalReturned() As Decimal
        Get
            Return _totalReturned
        End Get
        Set(ByVal value As Decimal)
            _totalReturned = value
        End Set
    End Property

    Public Property QuantityIssued() As Decimal
        Get
            Return _quantityIssued
        End Get
        Set(ByVal value As Decimal)
            _quantityIssued = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the as-saved value when its local clock time equals FirstUseDt's clock time, which
    ''' keeps the saved offset; otherwise it returns FirstUseDt. For example, FirstUseDt at 08:00
    ''' with an as-saved value whose local time is 08:00 yields the as-saved value, while 08:05
    ''' yields FirstUseDt. The offset of FirstUseDt plays no part in the comparison.
    ''' </summary>
    Public ReadOnly Property FirstUseDtToUse() As DateTimeOffset
        Get
            If FirstUseDt.DateTime = FirstUseDtAsSaved.LocalDateTime Then
                Return FirstUseDtAsSaved
            End If
            Return FirstUseDt
        End Get
    End Property
    ''' <summary>
    ''' Same selection rule as FirstUseDtToUse, applied to LastUseDt and its as-saved copy.
    ''' </summary>
    Public ReadOnly Property LastUseDtToUse() As DateTimeOffset
        Get
            If LastUseDt.DateTime = LastUseDtAsSaved.LocalDateTime Then
                Return LastUseDtAsSaved
            End If
            Return LastUseDt
        End Get
    End Property
    ''' <summary>
    ''' Same selection rule again, applied to ReturnDt and ReturnDtAsSaved.
    ''' </summary>
    Public ReadOnly Property ReturnDtToUse() As DateTimeOffset
        Get
            If ReturnDt.DateTime = ReturnDtAsSaved.LocalDateTime Then
                Return ReturnDtAsSaved
            End If
            Return ReturnDt
        End Get
    End Property
    ''' <summary>
    ''' Each failed rule adds its own result tagged "Returned Formula", so one call can report
    ''' several problems at once. The checks go through the nullable getters, which may refresh
    ''' their cached values first.
    ''' </summary>
    <SelfValidation()> _
    Public Sub Validate(ByVal results As ValidationResults)

        If Not ReturnDtNull.HasValue Then
            '9001:Entry Required: <Entry>
            Dim p As New List(Of String)
            p.Add("Return Date")
            results.AddResult(New WICValidationResult(p, "9001", Me, "Returned Formula", Nothing, Nothing))
        Else
            'Return Date Cannot be out of range.
            If Not (ReturnDtNull.Value.Date >= _FirstUseDt.Date AndAlso ReturnDtNull.Value.Date <= _LastUseDt.Date) Then
                'p1 < <Date1> <Date2>
                Dim p1 As New List(Of String)
                ' The range is inclusive at both ends and compares date parts only, using the raw
                ' _FirstUseDt and _LastUseDt rather than the ToUse values. A return on either
                ' boundary date passes. Result 9551 carries the field name plus both bounds as
                ' short-date strings.
                p1.Add("Return Date")
                p1.Add(_FirstUseDt.Date.ToShortDateString)
                p1.Add(_LastUseDt.Date.ToShortDateString)
                results.AddResult(New WICValidationResult(p1, "9551", Me, "Returned Formula", Nothing, Nothing))
            End If
        End If

        If String.IsNullOrEmpty(IssuanceRange) Then
            '9001:Entry Required: <Entry>
            Dim p As New List(Of String)
            p.Add("Issuance Range")
            results.AddResult(New WICValidationResult(p, "9001", Me, "Returned Formula", Nothing, Nothing))
        End If
        ' An unassigned Guid is Guid.Empty, so this reports a missing container whenever PCon_ID
        ' was never set.
        Dim g As Guid
        If g.Equals(PCon_ID) Then
            '9001:Entry Required: <Entry>
            Dim p As New List(Of String)
            p.Add("Returned Formula")
            results.AddResult(New WICValidationResult(p, "9001", Me, "Returned Formula", Nothing, Nothing))
        End If
        If Not QuantityNull.HasValue Then
            '9001:Entry Required: <Entry>
            Dim p As New List(Of String)
            p.Add("Quantity")
            results.AddResult(New WICValidationResult(p, "9001", Me, "Returned Formula", Nothing, Nothing))
        End If

    End Sub

    ''' <summary>
    ''' This new constructor is used to properly initialize the object.
    ''' </summary>
    Public Sub New(ByVal ParticipantID As Guid)
        ' Sets only a fresh ID and the participant; the container, quantity and all dates keep
        ' their defaults until assigned.
        Me._ID = Guid.NewGuid
        Me._Part_ID = ParticipantID
    End Sub

    ''' <summary>
    ''' This new constructor DOES NOT set any data on the object and is used to indicate the caller wants to rehydrate the object.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Access to the ID property.
    ''' </summary>
    Public Overridable Property ID As Guid
        Get
            Return Me._ID
        End Get
        Set(value As Guid)
            Me._ID = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the Part_ID property.
    ''' </summary>
    Public Overridable Property Part_ID As Guid
        Get
            Return Me._Part_ID
        End Get
        Set(value As Guid)
            Me._Part_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the PCon_ID property.
    ''' </summary>
    Public Overridable Property PCon_ID As Guid
        Get
            Return Me._PCon_ID
        End Get
        Set(value As Guid)
            Me._PCon_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the Quantity property.
    ''' </summary>
    Public Overridable Property Quantity As Int16
        Get
            Return Me._Quantity
        End Get
        Set(value As Int16)
            Me._Quantity = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the Stfp_ID property.
    ''' </summary>
    Public Overridable Property Stfp_ID As Guid
        Get
            Return Me._Stfp_ID
        End Get
        Set(value As Guid)
            Me._Stfp_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the InsertStfpID property.
    ''' </summary>
    Public Overridable Property InsertStfpID As Guid
        Get
            Return Me._InsertStfpID
        End Get
        Set(value As Guid)
            Me._InsertStfpID = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the InsertDt property.
    ''' </summary>
    Public Overridable Property InsertDt As DateTime
        Get
            Return Me._InsertDt
        End Get
        Set(value As DateTime)
            Me._InsertDt = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the ReturnDt property.
    ''' </summary>
    Public Overridable Property ReturnDt As DateTimeOffset
        Get
            Return Me._ReturnDt
        End Get
        Set(value As DateTimeOffset)
            Me._ReturnDt = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the ReturnDtAsSaved property.
    ''' </summary>
    Public Overridable Property ReturnDtAsSaved As DateTimeOffset
        Get
            Return Me._ReturnDtAsSaved
        End Get
        Set(value As DateTimeOffset)
            Me._ReturnDtAsSaved = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the ReturnDtDate property.
    ''' </summary>
    Public Overridable Property ReturnDtDate As DateTime
        Get
            Return Me._ReturnDtDate
        End Get
        Set(value As DateTime)
            Me._ReturnDtDate = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the FirstUseDt property.
    ''' </summary>
    Public Overridable Property FirstUseDt As DateTimeOffset
        Get
            Return Me._FirstUseDt
        End Get
        Set(value As DateTimeOffset)
            Me._FirstUseDt = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the FirstUseDtAsSaved property.
    ''' </summary>
    Public Overridable Property FirstUseDtAsSaved As DateTimeOffset
        Get
            Return Me._FirstUseDtAsSaved
        End Get
        Set(value As DateTimeOffset)
            Me._FirstUseDtAsSaved = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the FirstUseDtDate property.
    ''' </summary>
    Public Overridable Property FirstUseDtDate As DateTime
        Get
            Return Me._FirstUseDtDate
        End Get
        Set(value As DateTime)
            Me._FirstUseDtDate = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the LastUseDt property.
    ''' </summary>
    Public Overridable Property LastUseDt As DateTimeOffset
        Get
            Return Me._LastUseDt
        End Get
        Set(value As DateTimeOffset)
            Me._LastUseDt = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the LastUseDtAsSaved property.
    ''' </summary>
    Public Overridable Property LastUseDtAsSaved As DateTimeOffset
        Get
            Return Me._LastUseDtAsSaved
        End Get
        Set(value As DateTimeOffset)
            Me._LastUseDtAsSaved = value
        End Set
    End Property

    ''' <summary>
    ''' Access to the LastUseDtDate property.
    ''' </summary>
    Public Overridable Property LastUseDtDate As DateTime
        Get
            Return Me._LastUseDtDate
        End Get
        Set(value As DateTime)
            Me._LastUseDtDate = value
        End Set
    End Property

    ''' <summary>
    ''' True when the base class marks the object as new or changed. RemoveUnchanged returns the
    ''' exact opposite, so a caller can drop rows that have nothing to save.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        Return Me.isNew Or Me.isChanged

    End Function

    Public Overridable Function RemoveUnchanged() As Boolean

        Return Not (Me.isNew Or Me.isChanged)

    End Function

    ''' <summary>
    ''' Creates an exact copy of this object.
    ''' </summary>
    ''' <remarks>The clone does not know that it is a clone; you must mark it as "new" to inform the system.
    ''' </remarks>
    Public Overridable Function CloneMe() As cReturnedFormula

        ' Copies only the persisted fields, including ID, so the clone shares this record's
        ' identity. The cached nullable values, MaxReturnAmt, the totals, FormulaReturned and
        ' LastIssued stay at their defaults on the clone.
        Dim retVal As cReturnedFormula = New cReturnedFormula
        retVal.ID = Me._ID
        retVal.Part_ID = Me._Part_ID
        retVal.PCon_ID = Me._PCon_ID
        retVal.Quantity = Me._Quantity
        retVal.Stfp_ID = Me._Stfp_ID
        retVal.InsertStfpID = Me._InsertStfpID
        retVal.InsertDt = Me._InsertDt
        retVal.ReturnDt = Me._ReturnDt
        retVal.ReturnDtAsSaved = Me._ReturnDtAsSaved
        retVal.ReturnDtDate = Me._ReturnDtDate
        retVal.FirstUseDt = Me._FirstUseDt
        retVal.FirstUseDtAsSaved = Me._FirstUseDtAsSaved
        retVal.FirstUseDtDate = Me._FirstUseDtDate
        retVal.LastUseDt = Me._LastUseDt
        retVal.LastUseDtAsSaved = Me._LastUseDtAsSaved
        retVal.LastUseDtDate = Me._LastUseDtDate
        Return retVal

    End Function

End Class
