' Lightweight family member entry with a name, three role flags and an ID.
' cLightBenefitFamilyDatasetEntity keeps lists of these and asks each one whether it needs saving
' or can be removed and disposed.
Option Strict On
Option Explicit On

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

<Serializable()> _
<HasSelfValidation()> _
Public Class cLightFamilyMember : Inherits cWICBusinessObject

#Region "    Declarations    "

    Public Overridable Property Name As String
    Public Overridable Property proxyin As Boolean
    Public Overridable Property parentguardianIn As Boolean
    Public Overridable Property parentguardian2In As Boolean
    Public Overridable Property ID As Guid

#End Region

#Region "    Savable State    "

    Public Overridable Function CheckIfSaveNeeded() As Boolean

        CheckIfSaveNeeded = (isNew OrElse isChanged)

    End Function

#End Region

#Region "    Unchanged and New State    "

    Public Overridable Function RemoveUnchanged() As Boolean

        RemoveUnchanged = Not (isNew OrElse isChanged)

    End Function

#End Region

    ''' <summary>
    ''' Copies all five values from the auto-property backing fields into a fresh instance. The Name
    ''' string is shared by reference, and strings are immutable.
    ''' </summary>
    Public Overridable Function CloneMe() As cLightFamilyMember

        CloneMe = New cLightFamilyMember()

        CloneMe.Name = _Name
        CloneMe.proxyin = _proxyin
        CloneMe.parentguardianIn = _parentguardianIn
        CloneMe.parentguardian2In = _parentguardian2In
        CloneMe.ID = _ID
    End Function

End Class
