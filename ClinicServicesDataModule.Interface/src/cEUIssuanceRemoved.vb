' Holds one removed-issuance record as a business object that can be serialized: Guid keys and
' links, nullable create, first-use and last-use dates, and insert audit data. Each date is kept
' three ways: a current value, an as-saved value and a date-only value. Save and cleanup decisions
' rest only on the inherited isNew and isChanged flags, since the record owns no child lists.
Option Strict On
Option Explicit On
Option Infer Off

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable()> _
<HasSelfValidation()> _
Public Class cEUIssuanceRemoved : Inherits cWICBusinessObject

#Region "    Declarations    "

       ''' <summary>
       ''' PEIID is the one property that is not Overridable, and CloneMe does not copy it, so a
       ''' clone keeps its default value.
       ''' </summary>
       Public Property PEIID As System.Guid
       Public Overridable Property ID As System.Guid
       Public Overridable Property IncF_ID As System.Guid
       Public Overridable Property SFI_ID As System.Guid
       Public Overridable Property Part_ID As System.Guid?
       Public Overridable Property PRx_ID As System.Guid?
       Public Overridable Property CreateDt As DateTimeOffset?
       Public Overridable Property CreateDtAsSaved As DateTimeOffset?
       Public Overridable Property CreateDtDate As Date?
       Public Overridable Property FirstUseDt As DateTimeOffset?
       Public Overridable Property FirstUseDtAsSaved As DateTimeOffset?
       Public Overridable Property FirstUseDtDate As Date?
       Public Overridable Property LastUseDt As DateTimeOffset?
       Public Overridable Property LastUseDtAsSaved As DateTimeOffset?
       Public Overridable Property LastUseDtDate As Date?
       Public Overridable Property InsertStfpID As System.Guid
       Public Overridable Property InsertDt As Date

#End Region '    Declarations    

#Region "    Savable State    "

       Public Overridable Function CheckIfSaveNeeded() As Boolean

           'Determine if any further saving required.
           'This will save all keys through all levels if anything not yet saved.

           'Is there anything to be saved here?
           CheckIfSaveNeeded = (isNew OrElse isChanged)

       End Function

#End Region '    Savable State    

#Region "    Unchanged and New State    "

       ''' <summary>
       ''' This is always the inverse of CheckIfSaveNeeded here. A True result lets an owning list
       ''' remove and dispose this object, as the list-owning classes in this module do with their
       ''' children.
       ''' </summary>
       Public Overridable Function RemoveUnchanged() As Boolean

           'If everything above clean then this can be cleaned from parent
           RemoveUnchanged = Not (isNew OrElse isChanged)

       End Function

#End Region '    Unchanged and New State    

	Public Overridable Function CloneMe() As cEUIssuanceRemoved

           ' Reads the auto-property backing fields directly, so a subclass override of a getter
           ' is bypassed. All copied values are value types, so the clone shares no state with the
           ' source.
           CloneMe = New cEUIssuanceRemoved() With {.ID = _ID, .IncF_ID = _IncF_ID, .SFI_ID = _SFI_ID, .Part_ID = _Part_ID, .PRx_ID = _PRx_ID, .CreateDt = _CreateDt,
                           .CreateDtAsSaved = _CreateDtAsSaved, .CreateDtDate = _CreateDtDate, .FirstUseDt = _FirstUseDt, .FirstUseDtAsSaved = _FirstUseDtAsSaved, .FirstUseDtDate = _FirstUseDtDate,
                           .LastUseDt = _LastUseDt, .LastUseDtAsSaved = _LastUseDtAsSaved, .LastUseDtDate = _LastUseDtDate, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt}

	End Function

End Class
