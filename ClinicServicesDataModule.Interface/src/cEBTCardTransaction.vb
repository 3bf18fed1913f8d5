' Holds one EBT card transaction record: its linked identifiers, audit stamps, hot-card details
' and send details. Each time value comes as a triple: the offset value, an AsSaved copy and a
' plain Date. The two status functions read only the inherited isNew and isChanged flags, and
' CloneMe builds a separate copy of the data.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable(), HasSelfValidation()> _
Public Class cEBTCardTransaction

    Inherits cWICBusinessObject

    Public Overridable Property ID As Guid

    Public Overridable Property EBTC_ID As Guid?

    Public Overridable Property EBTTransactionTypeCd As String

    Public Overridable Property HotCardReasonCd As String

    Public Overridable Property LA_ID As Guid?

    Public Overridable Property Cln_ID As Guid?

    Public Overridable Property InsertStfpID As Guid

    Public Overridable Property InsertDt As Date

    Public Overridable Property ModifyStfpID As Guid

    Public Overridable Property ModifyDt As Date

    Public Overridable Property HotCardEffectiveDt As DateTimeOffset?
    Public Overridable Property HotCardEffectiveDtAsSaved As DateTimeOffset?
    Public Overridable Property HotCardEffectiveDtDate As Date?

    Public Overridable Property TransactionDt As DateTimeOffset?
    Public Overridable Property TransactionDtAsSaved As DateTimeOffset?
    Public Overridable Property TransactionDtDate As Date?

    Public Overridable Property SendDt As DateTimeOffset?

    Public Overridable Property SendFileNm As String

    ''' <summary>
    ''' A transaction needs saving when it is either new or changed.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        Return MyBase.isNew OrElse MyBase.isChanged

    End Function

    ''' <summary>
    ''' This is the exact negation of CheckIfSaveNeeded. A parent collection can therefore drop and
    ''' dispose the object whenever this returns True.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        Return Not (MyBase.isNew OrElse MyBase.isChanged)

    End Function

    ''' <summary>
    ''' Copies every property through its backing field, including the AsSaved values. The copy is
    ''' built with New, so the inherited isNew and isChanged flags are not carried over; the copy
    ''' has whatever state the constructor gives it. Guids, dates and nullable values are copied as
    ''' values, so changing them on the clone leaves the source as it was.
    ''' </summary>
    Public Overridable Function CloneMe() As cEBTCardTransaction

        Dim clone As New cEBTCardTransaction

        clone.ID = Me._ID

        clone.EBTC_ID = Me._EBTC_ID

        clone.EBTTransactionTypeCd = Me._EBTTransactionTypeCd

        clone.HotCardReasonCd = Me._HotCardReasonCd

        clone.LA_ID = Me._LA_ID

        clone.Cln_ID = Me._Cln_ID

        clone.InsertStfpID = Me._InsertStfpID

        clone.InsertDt = Me._InsertDt

        clone.ModifyStfpID = Me._ModifyStfpID

        clone.ModifyDt = Me._ModifyDt

        clone.HotCardEffectiveDt = Me._HotCardEffectiveDt
        clone.HotCardEffectiveDtAsSaved = Me._HotCardEffectiveDtAsSaved
        clone.HotCardEffectiveDtDate = Me._HotCardEffectiveDtDate

        clone.TransactionDt = Me._TransactionDt
        clone.TransactionDtAsSaved = Me._TransactionDtAsSaved
        clone.TransactionDtDate = Me._TransactionDtDate

        clone.SendDt = Me._SendDt

        clone.SendFileNm = Me._SendFileNm

        Return clone

    End Function

End Class
