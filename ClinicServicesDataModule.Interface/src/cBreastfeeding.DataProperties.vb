' Holds the stored columns of a breastfeeding record as overridable auto-properties, along with
' save-state checks and a field-by-field copy. CheckIfSaveNeeded and RemoveUnchanged read the
' inherited isNew and isChanged flags and always return opposite answers. CloneMe gives the
' starting point for the partner record built when a record is split.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions

Partial Public Class cBreastfeeding
    Inherits cWICBusinessObject

    ''' <summary>
    ''' The parameterless constructor sets nothing, so an instance made here has an empty ID and
    ''' Part_ID. CloneMe relies on it and then fills every stored field.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Overridable Property ID() As Guid
    Public Overridable Property Part_ID() As Guid
    Public Overridable Property RecordedDt() As DateTimeOffset
    Public Overridable Property RecordedDtAsSaved() As DateTimeOffset
    Public Overridable Property RecordedDtDate() As Date
    Public Overridable Property FromBF() As Boolean?
    Public Overridable Property BreastMilkOtherCd() As String
    Public Overridable Property BreastMilkOtherIn() As Boolean?
    Public Overridable Property FormulaAmountCd() As String
    Public Overridable Property OtherIntroducedWeekNr() As Short?
    Public Overridable Property OtherFoodIntroducedWeekNr() As Short?
    Public Overridable Property OtherIntroducedRegWeekNr() As Short?
    Public Overridable Property FormulaIntroducedWeekNr() As Short?
    Public Overridable Property FormulaIntroducedRegWeekNr() As Short?
    Public Overridable Property BFTermRsnCd() As String
    Public Overridable Property BFActionCd() As String
    Public Overridable Property InsertStfpID() As Guid
    Public Overridable Property InsertDt() As Date
    Public Overridable Property ModifyStfpID() As Guid
    Public Overridable Property ModifyDt() As Date
    Public Overridable Property BFTermWeekNr() As Short?


    'returns whether record is new or changed
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        ' Either flag alone is enough, so a new record with no edits still needs saving.
        Return isNew OrElse isChanged

    End Function


    'returns whether changes should be discarded on partner objects
    Public Overridable Function RemoveUnchanged() As Boolean

        ' This is the exact negation of CheckIfSaveNeeded, so a record always reports one answer
        ' or the other, never both.
        Return Not (isNew OrElse isChanged)

    End Function


    ''' <summary>
    ''' Copies only the stored properties listed here. ParticipantRef, PartnerSplitRecRef,
    ''' StartDate, Age, the read-only flags and OriginalValues keep their defaults, so callers such
    ''' as SplitRecordIfNeeded must set them afterwards.
    ''' </summary>
    Public Overridable Function CloneMe() As cBreastfeeding
        'copy over properties
        Dim newobj As New cBreastfeeding
        ' Reads the auto-property backing fields directly, which gives the same values as the
        ' properties unless a derived class overrides a getter.
        newobj.ID = Me._ID
        newobj.Part_ID = Me._Part_ID
        newobj.RecordedDt = Me._RecordedDt
        newobj.RecordedDtAsSaved = Me._RecordedDtAsSaved
        newobj.RecordedDtDate = Me._RecordedDtDate
        newobj.FromBF = Me._FromBF
        newobj.BreastMilkOtherCd = Me._BreastMilkOtherCd
        newobj.BreastMilkOtherIn = Me._BreastMilkOtherIn
        newobj.FormulaAmountCd = Me._FormulaAmountCd
        newobj.OtherIntroducedWeekNr = Me._OtherIntroducedWeekNr
        newobj.OtherFoodIntroducedWeekNr = Me._OtherFoodIntroducedWeekNr
        newobj.OtherIntroducedRegWeekNr = Me._OtherIntroducedRegWeekNr
        newobj.FormulaIntroducedWeekNr = Me._FormulaIntroducedWeekNr
        newobj.FormulaIntroducedRegWeekNr = Me._FormulaIntroducedRegWeekNr
        newobj.BFTermRsnCd = Me._BFTermRsnCd
        newobj.BFActionCd = Me._BFActionCd
        newobj.InsertStfpID = Me._InsertStfpID
        newobj.InsertDt = Me._InsertDt
        newobj.ModifyStfpID = Me._ModifyStfpID
        newobj.ModifyDt = Me._ModifyDt
        newobj.BFTermWeekNr = Me._BFTermWeekNr

        Return newobj
    End Function


End Class
