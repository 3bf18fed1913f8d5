Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
''' <summary>
''' Infant born from a recorded pregnancy; Preg_ID links it to that pregnancy.
''' </summary>
<Serializable(), HasSelfValidation()> _
Public Class cInfantBorn
    Inherits cWICBusinessObject
    Private _birthdate As Date
    Private _fmemid As Guid
    ''' <summary>
    ''' When isNew is True, fills the property backing fields with fresh keys, an empty name and
    ''' today's local date. When it is False, all of them keep their defaults.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean)
        If isNew Then
            _ID = Guid.NewGuid()


            _Preg_ID = Guid.NewGuid()


            _InfantFullName = String.Empty


            _InsertStfpID = Guid.NewGuid()


            _InsertDt = Today.Date
        End If
    End Sub

    Public Property BirthDate() As Date
        Get
            Return _birthdate
        End Get
        Set(ByVal Value As Date)
            ' Keeps only the date part of the value, so the time of day is
            ' dropped.
            _birthdate = Value.Date

        End Set
    End Property
    Public Property FmemId() As Guid
        Get
            Return _fmemid
        End Get
        Set(ByVal Value As Guid)
            _fmemid = Value

        End Set
    End Property
    ''' <summary>
    ''' BirthDate as a nullable date: Nothing while no birth date is set.
    ''' </summary>
    Public ReadOnly Property BirthDt() As Date?
        Get
            If _birthdate = Date.MinValue Then Return Nothing
            Return _birthdate
        End Get
    End Property
    ''' <summary>
    ''' The following are not part of the service record, so they stay Nothing until set. RoleCd
    ''' "BABY" marks a live-born infant; OrigCondBirthDt is the birth date first recorded and
    ''' PtReferralInfantAssignDt the date the infant was assigned on a referral.
    ''' </summary>
    Public Property RoleCd() As String
    Public Property InfantFirstNm() As String
    Public Property InfantLastNm() As String
    Public Property OrigCondBirthDt() As Date?
    Public Property PtReferralInfantAssignDt() As Date?

    Public Sub New()
    End Sub

    Public Overridable Property ID() As Guid

    Public Overridable Property Preg_ID() As Guid

    Public Overridable Property InfantFullName() As String

    Public Overridable Property InsertStfpID() As Guid

    Public Overridable Property InsertDt() As Date


    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return isNew OrElse isChanged

    End Function
    ''' <summary>
    ''' This is the exact negation of CheckIfSaveNeeded, so each record is either saved or dropped,
    ''' never both.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function

    Public Overridable Function CloneMe() As cInfantBorn
        ' Uses the parameterless constructor so no fresh keys are generated before the copied
        ' values are set.
        Dim temp As New cInfantBorn()

        temp.ID = _ID

        temp.Preg_ID = _Preg_ID

        temp.InfantFullName = _InfantFullName

        temp.InsertStfpID = _InsertStfpID

        temp.InsertDt = _InsertDt

        temp._birthdate = _birthdate

        temp._fmemid = _fmemid

        temp.RoleCd = RoleCd

        temp.InfantFirstNm = InfantFirstNm

        temp.InfantLastNm = InfantLastNm

        temp.OrigCondBirthDt = OrigCondBirthDt

        temp.PtReferralInfantAssignDt = PtReferralInfantAssignDt

        Return temp

    End Function
End Class
