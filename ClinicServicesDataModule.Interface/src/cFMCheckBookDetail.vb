Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

''' <summary>
''' One check of a farmers' market check book, with its redemption and bank extract state.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cFMCheckBookDetail
    Inherits cWICBusinessObject

#Region " Data Members "

    ''' <summary>
    ''' Key of the check, copied as is by CloneMe.
    ''' </summary>
    Private _ID As Guid
    ''' <summary>
    ''' Link to the owning book; CloneMe keeps it, so a cloned check still holds the source book's
    ''' ID even when it sits in a cloned book.
    ''' </summary>
    Private _FMCB_ID As Guid
    ''' <summary>
    ''' Stored without any check against the book's FirstCheckNr and LastCheckNr.
    ''' </summary>
    Private _CheckNr As Integer
    ''' <summary>
    ''' RedemptionAm and BankRejectAmt are independent amounts; nothing here compares them or
    ''' derives one from the other.
    ''' </summary>
    Private _RedemptionAm As Decimal
    ''' <summary>
    ''' BankExtractIn and BankExtractCtr are separate values; neither the flag's setter nor anything
    ''' else in this class updates the counter.
    ''' </summary>
    Private _BankExtractIn As Boolean
    Private _BankExtractCtr As Integer
    Private _BankRejectCd As String
    Private _BankRejectAmt As Decimal
    Private _FMVendorID As String
    ''' <summary>
    ''' LostStolenIn and VoidIn are independent flags, and nothing here stops both from being True.
    ''' </summary>
    Private _LostStolenIn As Boolean
    Private _VoidIn As Boolean
    Private _InsertStfpID As Guid
    Private _InsertDt As Date
    ''' <summary>
    ''' Nullable, so a check can have no redemption time. The redemption, bank extract and bank
    ''' reject times each come as a value, an AsSaved value and a Date; all nine fields are set
    ''' independently and CloneMe copies each one.
    ''' </summary>
    Private _RedemptionDt As DateTimeOffset?
    Private _RedemptionDtAsSaved As DateTimeOffset?
    Private _RedemptionDtDate As Date?
    Private _BankExtractDt As DateTimeOffset?
    Private _BankExtractDtAsSaved As DateTimeOffset?
    Private _BankExtractDtDate As Date?
    Private _BankRejectDt As DateTimeOffset?
    Private _BankRejectDtAsSaved As DateTimeOffset?
    Private _BankRejectDtDate As Date?

#End Region

    ''' <summary>
    ''' Empty constructor: the amounts, the counter and the flags start at zero or False, and the
    ''' nullable dates and strings start as Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

#Region " Public Properties "

    ''' <summary>
    ''' As with every property of this class, the accessors only move the value in and out of its
    ''' backing field.
    ''' </summary>
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property

    Public Overridable Property FMCB_ID() As Guid
        Get
            Return _FMCB_ID
        End Get
        Set(ByVal Value As Guid)
            _FMCB_ID = Value
        End Set
    End Property

    Public Overridable Property CheckNr() As Integer
        Get
            Return _CheckNr
        End Get
        Set(ByVal Value As Integer)
            _CheckNr = Value
        End Set
    End Property

    Public Overridable Property RedemptionAm() As Decimal
        Get
            Return _RedemptionAm
        End Get
        Set(ByVal Value As Decimal)
            _RedemptionAm = Value
        End Set
    End Property

    Public Overridable Property BankExtractIn() As Boolean
        Get
            Return _BankExtractIn
        End Get
        Set(ByVal Value As Boolean)
            _BankExtractIn = Value
        End Set
    End Property

    Public Overridable Property BankExtractCtr() As Integer
        Get
            Return _BankExtractCtr
        End Get
        Set(ByVal Value As Integer)
            _BankExtractCtr = Value
        End Set
    End Property

    Public Overridable Property BankRejectCd() As String
        Get
            Return _BankRejectCd
        End Get
        Set(ByVal Value As String)
            _BankRejectCd = Value
        End Set
    End Property

    Public Overridable Property BankRejectAmt() As Decimal
        Get
            Return _BankRejectAmt
        End Get
        Set(ByVal Value As Decimal)
            _BankRejectAmt = Value
        End Set
    End Property

    Public Overridable Property FMVendorID() As String
        Get
            Return _FMVendorID
        End Get
        Set(ByVal Value As String)
            _FMVendorID = Value
        End Set
    End Property

    Public Overridable Property LostStolenIn() As Boolean
        Get
            Return _LostStolenIn
        End Get
        Set(ByVal Value As Boolean)
            _LostStolenIn = Value
        End Set
    End Property

    Public Overridable Property VoidIn() As Boolean
        Get
            Return _VoidIn
        End Get
        Set(ByVal Value As Boolean)
            _VoidIn = Value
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

    Public Overridable Property InsertDt() As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As Date)
            _InsertDt = Value
        End Set
    End Property

    Public Overridable Property RedemptionDt() As DateTimeOffset?
        Get
            Return _RedemptionDt
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _RedemptionDt = Value
        End Set
    End Property

    Public Overridable Property RedemptionDtAsSaved() As DateTimeOffset?
        Get
            Return _RedemptionDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _RedemptionDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property RedemptionDtDate() As Date?
        Get
            Return _RedemptionDtDate
        End Get
        Set(ByVal Value As Date?)
            _RedemptionDtDate = Value
        End Set
    End Property

    Public Overridable Property BankExtractDt() As DateTimeOffset?
        Get
            Return _BankExtractDt
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _BankExtractDt = Value
        End Set
    End Property

    Public Overridable Property BankExtractDtAsSaved() As DateTimeOffset?
        Get
            Return _BankExtractDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _BankExtractDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property BankExtractDtDate() As Date?
        Get
            Return _BankExtractDtDate
        End Get
        Set(ByVal Value As Date?)
            _BankExtractDtDate = Value
        End Set
    End Property

    Public Overridable Property BankRejectDt() As DateTimeOffset?
        Get
            Return _BankRejectDt
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _BankRejectDt = Value
        End Set
    End Property

    Public Overridable Property BankRejectDtAsSaved() As DateTimeOffset?
        Get
            Return _BankRejectDtAsSaved
        End Get
        Set(ByVal Value As DateTimeOffset?)
            _BankRejectDtAsSaved = Value
        End Set
    End Property

    Public Overridable Property BankRejectDtDate() As Date?
        Get
            Return _BankRejectDtDate
        End Get
        Set(ByVal Value As Date?)
            _BankRejectDtDate = Value
        End Set
    End Property

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' Only the base new and changed state decides; cFMCheckBook.CheckIfSaveNeeded calls this for
    ''' each live check and stops at the first True.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return Me.isNew OrElse Me.isChanged
    End Function

    ''' <summary>
    ''' The exact negation of CheckIfSaveNeeded: True when the record can be dropped.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        ' cFMCheckBook.RemoveUnchanged drops and disposes a check when this returns True, so a
        ' change to CheckIfSaveNeeded must be matched here, or a dirty check would be discarded.
        Return Not (Me.isNew OrElse Me.isChanged)
    End Function

    ''' <summary>
    ''' Copies every field into a new record. The base class's new and changed state is not copied.
    ''' </summary>
    Public Overridable Function CloneMe() As cFMCheckBookDetail
        Dim clone As New cFMCheckBookDetail
        ' Reads the private fields and writes through the clone's public, Overridable setters.
        clone.ID = Me._ID
        clone.FMCB_ID = Me._FMCB_ID
        clone.CheckNr = Me._CheckNr
        clone.RedemptionAm = Me._RedemptionAm
        clone.BankExtractIn = Me._BankExtractIn
        clone.BankExtractCtr = Me._BankExtractCtr
        clone.BankRejectCd = Me._BankRejectCd
        clone.BankRejectAmt = Me._BankRejectAmt
        clone.FMVendorID = Me._FMVendorID
        clone.LostStolenIn = Me._LostStolenIn
        clone.VoidIn = Me._VoidIn
        clone.InsertStfpID = Me._InsertStfpID
        clone.InsertDt = Me._InsertDt
        clone.RedemptionDt = Me._RedemptionDt
        clone.RedemptionDtAsSaved = Me._RedemptionDtAsSaved
        clone.RedemptionDtDate = Me._RedemptionDtDate
        clone.BankExtractDt = Me._BankExtractDt
        clone.BankExtractDtAsSaved = Me._BankExtractDtAsSaved
        clone.BankExtractDtDate = Me._BankExtractDtDate
        clone.BankRejectDt = Me._BankRejectDt
        clone.BankRejectDtAsSaved = Me._BankRejectDtAsSaved
        clone.BankRejectDtDate = Me._BankRejectDtDate
        ' The result is a fresh instance made with New, so its own new and changed state is
        ' whatever a new object gets, not the source's.
        Return clone
    End Function

#End Region

End Class
