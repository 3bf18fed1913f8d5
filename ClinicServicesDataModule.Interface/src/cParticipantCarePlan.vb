' Models participant care-plan data: cParticipantCarePlan holds one participant's recorded goals,
' counseling point, pamphlet, referral and several system- and user-supplied text values, and
' cParticipantCounselingPoint links a record to a CNE_ID and a NECP_ID. Both create new records
' through an isNew constructor that writes backing fields directly. Both expose CheckIfSaveNeeded,
' RemoveUnchanged and CloneMe, built on the isNew and isChanged flags of cWICBusinessObject.
' Care-plan text can be reached through the Overridable auto-properties or through wrapper
' properties that turn empty text into Nothing in both the wrapper's private field and the
' auto-property's backing field. ParticipantGoals and FormattedDate build display strings from the
' same state.
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

Partial Public Class cParticipantRX
    Inherits cWICBusinessObject

End Class

''' <summary>
''' Serializable also covers the private mirror fields below, and HasSelfValidationAttribute marks
''' the class for Enterprise Library self-validation, which runs methods tagged with the
''' SelfValidation attribute.
''' </summary>
<Serializable()> _
<HasSelfValidationAttribute()> _
Public Class cParticipantCarePlan
    Inherits cWICBusinessObject
    ''' <summary>
    ''' Backs recordednull only; no other member reads or writes it, and CloneMe does not carry it
    ''' over.
    ''' </summary>
    Private _recordnull As String
    Private _dateval As Date
    ''' <summary>
    ''' Holds the string last produced by FormattedDate; the getter recomputes it on every read.
    ''' </summary>
    Private _rec As String
    ''' <summary>
    ''' Each of these mirror fields is read and written only by its matching wrapper property. Each
    ''' holds the last value that wrapper returned or stored, and CloneMe does not copy them.
    ''' </summary>
    Private _top As String = Nothing
    Private _gol3 As String = Nothing
    Private _gol2 As String = Nothing
    Private _gol1 As String = Nothing
    Private _SSystemSup As String = Nothing
    Private _SSystemSupUser As String = Nothing
    Private _OSystemSupp As String = Nothing
    Private _OSystemSuppuser As String = Nothing
    Private _Pamph As String = Nothing
    Private _Ref As String = Nothing
    Private _PUserSup As String = Nothing
    Private _CEUserSup As String = Nothing
    Private _ASystemSup As String = Nothing
    Private _ASystemSupUser As String = Nothing

    ''' <summary>
    ''' With isNew False nothing is assigned, so the object keeps default values (Guid.Empty ids,
    ''' Nothing strings); only isNew True gives it a fresh ID and ties it to part_id.
    ''' </summary>
    Sub New(ByVal isNew As Boolean, ByVal part_id As Guid)
        If isNew Then
            _ID = System.Guid.NewGuid
            ' RecordedDt takes local time (an implicit DateTimeOffset with the local offset) while
            ' InsertDt takes UTC, so the two timestamps of a new record are in different clocks.
            _RecordedDt = DateTime.Now
            _Part_ID = part_id
            _InsertDt = DateTime.UtcNow
            ' Writing the implicit backing fields sets state without running the Overridable
            ' setters, which a derived class could replace.
            _CounselingPoint = Nothing
            _Pamphlet = Nothing
            _Referral = Nothing
            _Goal1 = Nothing
            _Goal2 = Nothing
            _Goal3 = Nothing
            _SSystemSupplied = Nothing
            _SUserSupplied = Nothing
            _ASystemSupplied = Nothing
            _AUserSupplied = Nothing
            _PUserSupplied = Nothing
            _OSystemSupplied = Nothing
            _OUserSupplied = Nothing
        End If
    End Sub

#Region "New function getUserNamebyguid"


    ''' <summary>
    ''' Public entry point that simply forwards to GetUserName; whatever the login service returns
    ''' for the id is passed back unchanged.
    ''' </summary>
    Public Function GetUserNamebyguid(ByVal id As System.Guid) As String
        Dim _user As String = String.Empty
        _user = GetUserName(id)
        Return _user
    End Function

    Private Function GetUserName(ByVal id As System.Guid) As String
        Dim _user As String = String.Empty
        ' A new LoginService is constructed on every call, so each lookup goes through its own
        ' service instance.
        Dim _logsvc As TALMEBEX.LoginController.[Interface].Services.ILoginService = New TALMEBEX.LoginController.Services.LoginService()
        _user = _logsvc.GetUserName(id)
        Return _user
    End Function
#End Region
    ''' <summary>
    ''' Builds a one-line summary: the recorded date followed by each non-empty goal, separated by
    ''' ", "; returns String.Empty when all three goals are Nothing or "".
    ''' </summary>
    Public ReadOnly Property ParticipantGoals() As String
        Get
            Dim result As String = String.Empty

            ' Example: Goal1 = " Walk ", Goal2 = Nothing, Goal3 = "Eat fruit" gives "<short date>,
            ' Walk, Eat fruit". A goal of only spaces passes IsNullOrEmpty and adds an empty entry
            ' after Trim.
            If String.IsNullOrEmpty(Goal1) = False OrElse String.IsNullOrEmpty(Goal2) = False OrElse String.IsNullOrEmpty(Goal3) = False Then
                result = RecordedDt.DateTime.ToShortDateString()
                If String.IsNullOrEmpty(Goal1) = False Then
                    result = result + ", " + Goal1.Trim
                End If
                If String.IsNullOrEmpty(Goal2) = False Then
                    result = result + ", " + Goal2.Trim
                End If
                If String.IsNullOrEmpty(Goal3) = False Then
                    result = result + ", " + Goal3.Trim
                End If
            End If

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Read-only in effect: the getter always rebuilds the text from RecordedDt, so a value
    ''' assigned through the setter is replaced on the next read.
    ''' </summary>
    Public Property FormattedDate() As String
        Get
            If Not _RecordedDt = DateTimeOffset.MinValue Then

                ' .DateTime gives the clock time at the stored offset with no conversion to local
                ' time, then formats it with the current culture's short date pattern.
                _rec = _RecordedDt.DateTime.ToShortDateString
            Else
                ' Date.MinValue is converted implicitly to a string here, so an unset RecordedDt
                ' yields the culture-formatted minimum date rather than an empty string.
                _rec = Date.MinValue
            End If
            Return _rec
        End Get
        Set(ByVal value As String)
            _rec = value
        End Set
    End Property

    Public Property recordednull() As String
        Get
            Return _recordnull
        End Get
        Set(ByVal value As String)
            _recordnull = value
        End Set
    End Property

    ''' <summary>
    ''' Wrapper over CounselingPoint. Reading normalizes "" to Nothing in both _top and the backing
    ''' field, so even a get can change the stored value. Writing "" or Nothing stores Nothing in
    ''' both fields; any other text is stored in both.
    ''' </summary>
    Public Property topicval() As String
        Get
            ' VB string equality treats Nothing as equal to String.Empty, so a Nothing value also
            ' takes this branch; whitespace-only text does not.
            If _CounselingPoint = String.Empty Then
                _top = Nothing
                _CounselingPoint = Nothing
            Else
                _top = _CounselingPoint
            End If

            Return _top
        End Get
        Set(ByVal value As String)
            ' A Nothing value compares equal to String.Empty under VB string rules and falls into
            ' the Else branch, ending as Nothing.
            If value <> String.Empty Then
                _top = value
                _CounselingPoint = value
            Else
                _top = Nothing
                _CounselingPoint = Nothing
            End If

        End Set
    End Property
    ''' <summary>
    ''' Same empty-to-Nothing normalization as topicval, applied to Pamphlet and mirrored in _Pamph.
    ''' </summary>
    Public Property Pamval() As String
        Get
            If _Pamphlet = String.Empty Then
                _Pamph = Nothing
                _Pamphlet = Nothing
            Else
                _Pamph = _Pamphlet
            End If

            Return _Pamph
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                _Pamph = value
                _Pamphlet = value
            Else
                _Pamph = Nothing
                _Pamphlet = Nothing
            End If

        End Set
    End Property
    ''' <summary>
    ''' Same empty-to-Nothing normalization as topicval, applied to Referral and mirrored in _Ref.
    ''' </summary>
    Public Property Refval() As String
        Get
            If _Referral = String.Empty Then
                _Ref = Nothing
                _Referral = Nothing
            Else
                _Ref = _Referral
            End If

            Return _Ref
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                _Ref = value
                _Referral = value
            Else
                _Ref = Nothing
                _Referral = Nothing
            End If

        End Set
    End Property

    ''' <summary>
    ''' Same empty-to-Nothing normalization, applied to Goal3 and mirrored in _gol3;
    ''' ParticipantGoals reads Goal3 directly rather than through this wrapper.
    ''' </summary>
    Public Property Gol3() As String
        Get
            If _Goal3 = String.Empty Then
                _gol3 = Nothing
                _Goal3 = Nothing
            Else
                _gol3 = _Goal3
            End If

            Return _gol3
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                _gol3 = value
                _Goal3 = value
            Else
                _gol3 = Nothing
                _Goal3 = Nothing
            End If

        End Set
    End Property


    ''' <summary>
    ''' Same empty-to-Nothing normalization, applied to Goal2 and mirrored in _gol2.
    ''' </summary>
    Public Property Gol2() As String
        Get
            If _Goal2 = String.Empty Then
                _gol2 = Nothing
                _Goal2 = Nothing
            Else
                _gol2 = _Goal2
            End If

            Return _gol2
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                _gol2 = value
                _Goal2 = value
            Else
                _gol2 = Nothing
                _Goal2 = Nothing
            End If

        End Set
    End Property


    ''' <summary>
    ''' Same empty-to-Nothing normalization, applied to Goal1 and mirrored in _gol1.
    ''' </summary>
    Public Property Gol1() As String
        Get
            If _Goal1 = String.Empty Then
                _gol1 = Nothing
                _Goal1 = Nothing
            Else
                _gol1 = _Goal1
            End If

            Return _gol1
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                _gol1 = value
                _Goal1 = value
            Else
                _gol1 = Nothing
                _Goal1 = Nothing
            End If

        End Set
    End Property

    ''' <summary>
    ''' Same empty-to-Nothing normalization, applied to SSystemSupplied and mirrored in _SSystemSup.
    ''' </summary>
    Public Property SSystemSup() As String
        Get
            If _SSystemSupplied = String.Empty Then
                _SSystemSup = Nothing
                _SSystemSupplied = Nothing
            Else
                _SSystemSup = _SSystemSupplied
            End If
            Return _SSystemSup
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                _SSystemSup = value
                _SSystemSupplied = value
            Else
                _SSystemSup = Nothing
                _SSystemSupplied = Nothing
            End If

        End Set
    End Property

    ''' <summary>
    ''' Same empty-to-Nothing normalization, applied to ASystemSupplied and mirrored in _ASystemSup.
    ''' </summary>
    Public Property ASystemSup() As String
        Get
            If _ASystemSupplied = String.Empty Then
                _ASystemSup = Nothing
                _ASystemSupplied = Nothing
            Else
                _ASystemSup = _ASystemSupplied
            End If
            Return _ASystemSup
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                _ASystemSup = value
                _ASystemSupplied = value
            Else
                _ASystemSup = Nothing
                _ASystemSupplied = Nothing
            End If

        End Set
    End Property
    ''' <summary>
    ''' Same empty-to-Nothing normalization, applied to OSystemSupplied and mirrored in
    ''' _OSystemSupp.
    ''' </summary>
    Public Property OSystemSup() As String
        Get
            If _OSystemSupplied = String.Empty Then
                _OSystemSupp = Nothing
                _OSystemSupplied = Nothing
            Else
                _OSystemSupp = _OSystemSupplied
            End If
            Return _OSystemSupp
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                _OSystemSupp = value
                _OSystemSupplied = value
            Else
                _OSystemSupp = Nothing
                _OSystemSupplied = Nothing
            End If

        End Set
    End Property

#Region "NewProperty for Care Plan"
    ''' <summary>
    ''' Despite the SSystem name, this wraps SUserSupplied, mirrored in _SSystemSupUser, with the
    ''' same empty-to-Nothing normalization.
    ''' </summary>
    Public Property SSystemSupUser() As String
        Get
            If _SUserSupplied = String.Empty Then
                _SSystemSupUser = Nothing
                _SUserSupplied = Nothing
            Else
                _SSystemSupUser = _SUserSupplied
            End If
            Return _SSystemSupUser
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                _SSystemSupUser = value
                _SUserSupplied = value
            Else
                _SSystemSupUser = Nothing
                _SUserSupplied = Nothing
            End If

        End Set
    End Property

    ''' <summary>
    ''' Wraps AUserSupplied, mirrored in _ASystemSupUser, with the same empty-to-Nothing
    ''' normalization.
    ''' </summary>
    Public Property ASystemSupUser() As String
        Get
            If _AUserSupplied = String.Empty Then
                _ASystemSupUser = Nothing
                _AUserSupplied = Nothing
            Else
                _ASystemSupUser = _AUserSupplied
            End If
            Return _ASystemSupUser
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                _ASystemSupUser = value
                _AUserSupplied = value
            Else
                _ASystemSupUser = Nothing
                _AUserSupplied = Nothing
            End If

        End Set
    End Property

    ''' <summary>
    ''' Wraps OUserSupplied, mirrored in _OSystemSuppuser, with the same empty-to-Nothing
    ''' normalization.
    ''' </summary>
    Public Property OSystemSupUser() As String
        Get
            If _OUserSupplied = String.Empty Then
                _OSystemSuppuser = Nothing
                _OUserSupplied = Nothing
            Else
                _OSystemSuppuser = _OUserSupplied
            End If
            Return _OSystemSuppuser
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                _OSystemSuppuser = value
                _OUserSupplied = value
            Else
                _OSystemSuppuser = Nothing
                _OUserSupplied = Nothing
            End If

        End Set
    End Property

    ''' <summary>
    ''' Wraps PUserSupplied, mirrored in _PUserSup; there is no matching wrapper for a P
    ''' system-supplied value.
    ''' </summary>
    Public Property PSystemSupUser() As String
        Get
            If _PUserSupplied = String.Empty Then
                _PUserSup = Nothing
                _PUserSupplied = Nothing
            Else
                _PUserSup = _PUserSupplied
            End If
            Return _PUserSup
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                _PUserSup = value
                _PUserSupplied = value
            Else
                _PUserSup = Nothing
                _PUserSupplied = Nothing
            End If

        End Set
    End Property


    ''' <summary>
    ''' Wraps CEUserSupplied, mirrored in _CEUserSup, with the same empty-to-Nothing normalization.
    ''' </summary>
    Public Property CESystemSupUser() As String
        Get
            If _CEUserSupplied = String.Empty Then
                _CEUserSup = Nothing
                _CEUserSupplied = Nothing
            Else
                _CEUserSup = _CEUserSupplied
            End If
            Return _CEUserSup
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                _CEUserSup = value
                _CEUserSupplied = value
            Else
                _CEUserSup = Nothing
                _CEUserSupplied = Nothing
            End If

        End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its default; CloneMe uses it and then fills the auto-properties
    ''' through an object initializer.
    ''' </summary>
    Sub New()
    End Sub
#End Region

    ''' <summary>
    ''' Each auto-property has an implicit backing field (_ID, _Goal1 and so on) that the
    ''' constructor, wrappers and CloneMe access directly.
    ''' </summary>
    Public Overridable Property ID As Guid
    Public Overridable Property Part_ID As Guid
    Public Overridable Property SSystemSupplied As String
    Public Overridable Property SUserSupplied As String
    Public Overridable Property OSystemSupplied As String
    Public Overridable Property OUserSupplied As String
    Public Overridable Property ASystemSupplied As String
    Public Overridable Property AUserSupplied As String
    Public Overridable Property PUserSupplied As String
    Public Overridable Property Goal1 As String
    Public Overridable Property Goal2 As String
    Public Overridable Property Goal3 As String
    Public Overridable Property InsertStfpID As Guid
    Public Overridable Property InsertDt As DateTime
    Public Overridable Property ModifyStfpID As Guid
    Public Overridable Property ModifyDt As DateTime
    Public Overridable Property CounselingPoint As String
    Public Overridable Property Pamphlet As String
    Public Overridable Property Referral As String
    Public Overridable Property RecordedDt As DateTimeOffset
    Public Overridable Property RecordedDtAsSaved As DateTimeOffset
    Public Overridable Property RecordedDtDate As DateTime
    Public Overridable Property CEUserSupplied As String

    ''' <summary>
    ''' True for a record that is new or changed according to the base-class flags; RemoveUnchanged
    ''' always returns the exact negation.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return MyBase.isNew OrElse MyBase.isChanged
    End Function

    ''' <summary>
    ''' True only when the record is neither new nor changed, marking it as one that can be dropped
    ''' from a save set.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (MyBase.isNew OrElse MyBase.isChanged)
    End Function

    Public Overridable Function CloneMe() As cParticipantCarePlan
        ' Copies every auto-property through its setter into a fresh instance. Mirror fields, _rec
        ' and recordednull are not assigned, and the copy's isNew and isChanged state comes from
        ' the parameterless constructor, not from this object.
        Return New cParticipantCarePlan() With {.ID = _ID, .Part_ID = _Part_ID, .SSystemSupplied = _SSystemSupplied, .SUserSupplied = _SUserSupplied, .OSystemSupplied = _OSystemSupplied, .OUserSupplied = _OUserSupplied, .ASystemSupplied = _ASystemSupplied, .AUserSupplied = _AUserSupplied, .PUserSupplied = _PUserSupplied, .Goal1 = _Goal1, .Goal2 = _Goal2, .Goal3 = _Goal3, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt, .ModifyStfpID = _ModifyStfpID, .ModifyDt = _ModifyDt, .CounselingPoint = _CounselingPoint, .Pamphlet = _Pamphlet, .Referral = _Referral, .RecordedDt = _RecordedDt, .RecordedDtAsSaved = _RecordedDtAsSaved, .RecordedDtDate = _RecordedDtDate, .CEUserSupplied = _CEUserSupplied}
    End Function
End Class

''' <summary>
''' Carries one link between a CNE_ID and a NECP_ID plus insert auditing, with the same save and
''' clone helpers as the care plan.
''' </summary>
<Serializable(), HasSelfValidationAttribute()> _
Public Class cParticipantCounselingPoint
    Inherits cWICBusinessObject
#Region " Constructor "

    ''' <summary>
    ''' As with the care plan, isNew False leaves every id at Guid.Empty and InsertDt at its
    ''' default.
    ''' </summary>
    Sub New(ByVal isNew As Boolean, ByVal CNE_ID As Guid, ByVal NECP_ID As Guid)

        If isNew Then
            _ID = System.Guid.NewGuid
            ' The parameters share names with the properties, so Me._ is used to reach the backing
            ' fields.
            Me._CNE_ID = CNE_ID
            Me._NECP_ID = NECP_ID
            ' InsertStfpID receives a freshly generated Guid rather than a caller-supplied id, and
            ' InsertDt is stamped in UTC.
            _InsertStfpID = Guid.NewGuid
            _InsertDt = DateTime.UtcNow
        End If
    End Sub

#End Region

#Region " Other Methods "

    Sub New()
        'For deserialize only
    End Sub

#End Region

    Public Overridable Property ID As Guid
    Public Overridable Property CNE_ID As Guid
    Public Overridable Property NECP_ID As Guid
    Public Overridable Property InsertStfpID As Guid
    Public Overridable Property InsertDt As DateTime

    ''' <summary>
    ''' Same rule as the care plan: save when new or changed; RemoveUnchanged is its negation.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return MyBase.isNew OrElse MyBase.isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (MyBase.isNew OrElse MyBase.isChanged)
    End Function

    ''' <summary>
    ''' Copies all five auto-properties; no other state is transferred.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantCounselingPoint
        Return New cParticipantCounselingPoint() With {.ID = _ID, .CNE_ID = _CNE_ID, .NECP_ID = _NECP_ID, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt}
    End Function

End Class
