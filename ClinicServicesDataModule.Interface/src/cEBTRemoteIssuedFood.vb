Option Strict On
Option Explicit On
Option Infer Off

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

''' <summary>
''' Leaf record with no child lists. Its save and removal state come only from its own new and
''' changed flags.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cEBTRemoteIssuedFood : Inherits cWICBusinessObject

#Region "    Declarations    "

    Public Overridable Property ID As System.Guid
    Public Overridable Property EBTRI_ID As System.Guid
    Public Overridable Property RecordTypeCd As String

    '09/28/2012 If you change this, please see cInfantFoodInstance
    '12/31/2012 CRF Fix
    'Non-NULL Quantity introduced, so that we can use this for shopping list/benefits without changing database
    Public Overridable Property Quantity As Decimal

    Public Overridable Property PCon_ID As System.Guid?
    Public Overridable Property DirectShipIn As Boolean
    Public Overridable Property InsertStfpID As System.Guid
    Public Overridable Property InsertDt As Date
    Public Overridable Property FirstUseDt As DateTimeOffset
    Public Overridable Property FirstUseDtAsSaved As DateTimeOffset
    Public Overridable Property FirstUseDtDate As Date
    Public Overridable Property LastUseDt As DateTimeOffset
    Public Overridable Property LastUseDtAsSaved As DateTimeOffset
    Public Overridable Property LastUseDtDate As Date

    ''' <summary>
    ''' Unlike the other properties, these three are not Overridable. CloneMe still copies them.
    ''' </summary>
    Public Property Ctg As Byte
    Public Property SubCtg As Short
    Public Property OriginalPosition As Short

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
    ''' True when the food is neither new nor changed, which lets the parent issuance drop and
    ''' dispose it.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        'If everything above clean then this can be cleaned from parent
        RemoveUnchanged = Not (isNew OrElse isChanged)


    End Function

#End Region '    Unchanged and New State    

    Public Overridable Function CloneMe() As cEBTRemoteIssuedFood

        ' _ctg, _originalPosition and _subCtg resolve to the backing fields of Ctg,
        ' OriginalPosition and SubCtg because Visual Basic names are case-insensitive. Every
        ' declared property is copied.
        CloneMe = New cEBTRemoteIssuedFood() With {.ID = _ID, .EBTRI_ID = _EBTRI_ID, .RecordTypeCd = _RecordTypeCd, .Quantity = _Quantity, .PCon_ID = _PCon_ID, .DirectShipIn = _DirectShipIn, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt, .FirstUseDt = _FirstUseDt, .FirstUseDtAsSaved = _FirstUseDtAsSaved, .FirstUseDtDate = _FirstUseDtDate, .LastUseDt = _LastUseDt,
                        .LastUseDtAsSaved = _LastUseDtAsSaved, .LastUseDtDate = _LastUseDtDate, .Ctg = _ctg, .OriginalPosition = _originalPosition, .SubCtg = _subCtg}

    End Function

End Class
