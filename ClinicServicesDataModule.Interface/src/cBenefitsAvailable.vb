' Holds one benefits-available record (economic unit, local agency and clinic IDs, home phone,
' card number and contact flags) and derives display strings from it. LAIDClinic, PhoneNumber and
' ActiveCard read the backing fields directly, and FormatedPhoneNumber builds on PhoneNumber but
' withholds it when DoNotCallIn is True. CheckIfSaveNeeded and RemoveUnchanged read the isNew and
' isChanged flags inherited from cWICBusinessObject. cBenefitsAvailableDataSetEntity uses these
' flags to decide which records to save and which to drop. CloneMe copies the plain values into a
' fresh instance.
Option Explicit On
Option Strict On

Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

<Serializable()>
<HasSelfValidation()>
Public Class cBenefitsAvailable
    Inherits cWICBusinessObject

    Public ReadOnly Property LAIDClinic() As String
        Get
            ' Returns empty when there is no agency ID, even if a clinic ID is set. With agency 12
            ' and clinic 3 the result is "12-3", and with agency 12 alone it is "12".
            Dim laidClin As String = String.Empty
            If Me._FFlocalAgencyID.HasValue Then
                laidClin = Me._FFlocalAgencyID.Value.ToString()
                ' The check goes through the overridable FFclinicId property, but the value is
                ' read from the backing field, so an override of the property affects only this
                ' test.
                If Me.FFclinicId.HasValue Then
                    laidClin += "-" & Me._FFclinicId.Value.ToString()
                End If
            End If
            Return laidClin
        End Get
    End Property

    Public ReadOnly Property FormatedPhoneNumber() As String
        Get
            Dim phoneNumberFormated As String = String.Empty
            ' A null DoNotCallIn counts as permission to call, so the number is hidden only when
            ' the flag is explicitly True.
            If (Me.DoNotCallIn.HasValue = False OrElse Me.DoNotCallIn.Value = False) Then
                phoneNumberFormated = Me.PhoneNumber
            End If
            Return phoneNumberFormated
        End Get
    End Property

    Public ReadOnly Property PhoneNumber() As String
        Get
            Dim formatedPhoneNumber As String = String.Empty
            ' Both parts must be non-empty. The area code is trimmed, but the number is not
            ' trimmed and must have at least seven characters, or Substring throws. For example,
            ' area "555 " and number "1234567" give "(555) 123-4567", and any characters after the
            ' seventh are dropped.
            If Not String.IsNullOrEmpty(Me._HomePhoneAreaCd) AndAlso Not String.IsNullOrEmpty(Me._HomePhoneNumber) Then
                formatedPhoneNumber = ("(" + Me._HomePhoneAreaCd.Trim() + ") " + Me._HomePhoneNumber.Substring(0, 3) + "-" + Me._HomePhoneNumber.Substring(3, 4))
            End If
            Return formatedPhoneNumber
        End Get
    End Property

    Public ReadOnly Property ActiveCard() As String
        Get
            Dim actvCard As String = String.Empty
            ' A null, zero or negative card number gives an empty string.
            If Me._ActiveCardNumber.HasValue AndAlso Me._ActiveCardNumber.Value > 0 Then
                ' The literal hyphen in the custom format splits the digits so that the last eight
                ' follow it. For example, 1234567890123456 becomes "12345678-90123456".
                actvCard = Me._ActiveCardNumber.Value.ToString("########-#######0")
            End If
            Return actvCard
        End Get
    End Property



#Region "Public properties"

    Private _EconomicUnitNr As Nullable(Of Long)
    Public Overridable Property EconomicUnitNr() As Nullable(Of Long)
        Get
            Return _EconomicUnitNr
        End Get
        Set(ByVal Value As Nullable(Of Long))
            _EconomicUnitNr = Value
        End Set
    End Property

    Private _EconomicUnitName As String
    Public Overridable Property EconomicUnitName() As String
        Get
            Return _EconomicUnitName
        End Get
        Set(ByVal value As String)
            _EconomicUnitName = value
        End Set
    End Property

    Private _FFclinicId As Nullable(Of Short)
    Public Overridable Property FFclinicId() As Nullable(Of Short)
        Get
            Return _FFclinicId
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _FFclinicId = Value
        End Set
    End Property

    Private _FFlocalAgencyID As Nullable(Of Short)
    Public Overridable Property FFlocalAgencyID() As Nullable(Of Short)
        Get
            Return _FFlocalAgencyID
        End Get
        Set(ByVal Value As Nullable(Of Short))
            _FFlocalAgencyID = Value
        End Set
    End Property

    Private _HomePhoneAreaCd As String
    Public Overridable Property HomePhoneAreaCd() As String
        Get
            Return _HomePhoneAreaCd
        End Get
        Set(ByVal Value As String)
            _HomePhoneAreaCd = Value
        End Set
    End Property



    Private _HomePhoneNumber As String
    Public Overridable Property HomePhoneNumber() As String
        Get
            Return _HomePhoneNumber
        End Get
        Set(ByVal Value As String)
            _HomePhoneNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a Decimal and shown through ActiveCard, which treats values that are not positive
    ''' as no card.
    ''' </summary>
    Private _ActiveCardNumber As Nullable(Of Decimal)
    Public Overridable Property ActiveCardNumber() As Nullable(Of Decimal)
        Get
            Return _ActiveCardNumber
        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            _ActiveCardNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by FormatedPhoneNumber to hide the phone number. A value of null is treated like False.
    ''' </summary>
    Private _DoNotCallIn As Nullable(Of Boolean)
    Public Overridable Property DoNotCallIn() As Nullable(Of Boolean)
        Get
            Return _DoNotCallIn
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            _DoNotCallIn = Value
        End Set
    End Property

    Private _DoNotMailIn As Nullable(Of Boolean)
    Public Overridable Property DoNotMailIn() As Nullable(Of Boolean)
        Get
            Return _DoNotMailIn
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            _DoNotMailIn = Value
        End Set
    End Property

#End Region


    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' True for a record that is new or edited since load. It is the exact complement of
        ' RemoveUnchanged.
        CheckIfSaveNeeded = Me.isNew OrElse Me.isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        ' True only for a record that already exists and is unedited.
        ' cBenefitsAvailableDataSetEntity removes and disposes such records.
        RemoveUnchanged = (Not Me.isNew AndAlso Not Me.isChanged)
    End Function


    ''' <summary>
    ''' Clone only values not the object references.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CloneMe() As cBenefitsAvailable
        ' Values are copied through the overridable property setters into a new
        ' cBenefitsAvailable. The result is always of this base type, even when Me is a subclass,
        ' and the isNew and isChanged state is not copied.
        Return New cBenefitsAvailable() With {.EconomicUnitNr = Me._EconomicUnitNr, _
                                              .EconomicUnitName = Me._EconomicUnitName, _
                                              .FFclinicId = Me._FFclinicId, _
                                              .FFlocalAgencyID = Me._FFlocalAgencyID, _
                                              .HomePhoneAreaCd = Me._HomePhoneAreaCd, _
                                              .HomePhoneNumber = Me._HomePhoneNumber, _
                                              .ActiveCardNumber = Me._ActiveCardNumber, _
                                              .DoNotCallIn = Me._DoNotCallIn, _
                                              .DoNotMailIn = Me._DoNotMailIn}
    End Function


#Region "Constructors"

    ''' <summary>
    ''' Instantiates TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.cBenefitsAvailable
    ''' </summary>    	
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

End Class
