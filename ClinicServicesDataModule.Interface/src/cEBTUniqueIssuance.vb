Option Strict On
Option Explicit On
Option Infer Off

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

''' <summary>
''' Leaf record with no child lists. The need to save and removability are always exact
''' opposites.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cEBTUniqueIssuance : Inherits cWICBusinessObject

#Region "    Declarations    "

    Public Overridable Property ID As System.Guid
    Public Overridable Property EBTI_ID As System.Guid
    Public Overridable Property FirstUseDt As DateTimeOffset
    Public Overridable Property FirstUseDtAsSaved As DateTimeOffset
    Public Overridable Property FirstUseDtDate As Date
    Public Overridable Property InsertStfpID As System.Guid
    Public Overridable Property InsertDt As Date
    ''' <summary>
    ''' CloneMe copies this unchanged, so a clone carries the same number and ID as the
    ''' original.
    ''' </summary>
    Public Overridable Property UniqueIssuanceNr As Int64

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
    ''' True when the record is neither new nor changed, which lets a parent drop this entry.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        'If everything above clean then this can be cleaned from parent
        RemoveUnchanged = Not (isNew OrElse isChanged)

    End Function

#End Region '    Unchanged and New State    

    Public Overridable Function CloneMe() As cEBTUniqueIssuance

        ' Copies every declared property through its backing field, so overridden getters are
        ' bypassed. The copy is a separate instance with the same ID and EBTI_ID.
        CloneMe = New cEBTUniqueIssuance() With {.ID = _ID, .EBTI_ID = _EBTI_ID, .FirstUseDt = _FirstUseDt, .FirstUseDtAsSaved = _FirstUseDtAsSaved, .FirstUseDtDate = _FirstUseDtDate, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt, .UniqueIssuanceNr = _UniqueIssuanceNr}

    End Function

End Class
