Option Strict On
Option Explicit On
Option Infer Off

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

''' <summary>
''' Leaf record with no child lists. Saving and removal follow only its own new and changed
''' flags.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cEBTUndistributedFood : Inherits cWICBusinessObject

#Region "    Declarations    "

	Public Overridable Property ID As System.Guid
       Public Overridable Property IncF_ID As System.Guid
       Public Overridable Property PCon_ID As System.Guid
       Public Overridable Property Quantity As Decimal
       Public Overridable Property FirstUseDt As DateTimeOffset
	Public Overridable Property FirstUseDtAsSaved As DateTimeOffset
	Public Overridable Property FirstUseDtDate As Date
	Public Overridable Property InsertDt As Date
	Public Overridable Property InsertStfpID As System.Guid
	Public Overridable Property ModifyDt As Date
	Public Overridable Property ModifyStfpID As System.Guid
       Public Overridable Property ReturnedQty As Decimal

#End Region '    Declarations    

       'When Selectively Reissuing, we will increment/decrement IncF values
       'If the item has been returned or deleted after that event, these variables will hold the
       'original EBT(U) Food value to be returned to the user if they reset the changes
       '*** These should NOT be cloned
       Public Property BeforeUpdateAmt As Decimal
       Public Property BeforeUpdateAmtUpdated As Boolean
       ''' <summary>
       ''' Not cloned. It stays Nothing in a new instance until assigned.
       ''' </summary>
       Public Property ReturnFormulaList As Hashtable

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
       ''' True when the food is neither new nor changed, which lets a parent drop this entry.
       ''' </summary>
       Public Overridable Function RemoveUnchanged() As Boolean

           'If everything above clean then this can be cleaned from parent
           RemoveUnchanged = Not (isNew OrElse isChanged)

       End Function

#End Region '    Unchanged and New State    

       Public Overridable Function CloneMe() As cEBTUndistributedFood

           ' BeforeUpdateAmt, BeforeUpdateAmtUpdated and ReturnFormulaList are left out, so the
           ' clone starts with zero, False and Nothing for them. Quantity and ReturnedQty are
           ' both copied.
           CloneMe = New cEBTUndistributedFood() With {.ID = _ID, .IncF_ID = _IncF_ID, .PCon_ID = _PCon_ID, .Quantity = _Quantity, .FirstUseDt = _FirstUseDt, .FirstUseDtAsSaved = _FirstUseDtAsSaved, .FirstUseDtDate = _FirstUseDtDate, .InsertDt = _InsertDt,
                           .InsertStfpID = _InsertStfpID, .ModifyDt = _ModifyDt, .ModifyStfpID = _ModifyStfpID, .ReturnedQty = _ReturnedQty}

       End Function

   End Class
