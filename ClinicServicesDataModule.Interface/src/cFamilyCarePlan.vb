' Holds one family care-plan note mapped to a database row, with text-wrapper properties and a
' goal summary for display. Each wrapper, such as Gol1 or Subject, fronts one mapped text property
' through a private mirror field. Writing an empty string or Nothing stores Nothing in both
' fields, and reading turns a stored empty string into Nothing in the mapped property as a side
' effect. FamilyGoals builds a summary from the three goals and RecordedDt, and IsFamilyGoalExist
' tests that summary. CloneMe copies only the mapped properties, so the display-side state starts
' fresh in a clone.
Option Strict On
Option Explicit On
Option Infer Off

Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.[Interface]
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities

<HasSelfValidation()> _
<Serializable()> _
Public Class cFamilyCarePlan
    Inherits cWICBusinessObject

#Region " Constructors / Destructor "

    ''' <summary>
    ''' For a new plan, sets a fresh ID, the local current time as recorded date, the family key and
    ''' a UTC insert stamp. InsertDt goes through its property while the others write backing
    ''' fields. With isNew False nothing is set and every field keeps its default.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal bfam_id As Guid)
        If isNew Then
            _ID = System.Guid.NewGuid
            _RecordedDt = System.DateTime.Now
            _BFam_ID = bfam_id
            InsertDt = DateTime.UtcNow
        End If
    End Sub

#End Region

#Region " Properties not mapped to DB fields "
    ''' <summary>
    ''' The mirror fields below hold the last value passed through their wrapper property. Each
    ''' wrapper getter overwrites its mirror from the mapped field before returning it, so a mirror
    ''' never outlives a change to the mapped value.
    ''' </summary>
    Dim _recordnull As String
    Dim _dateval As Date
    Dim _current As Boolean
    Dim _gol3 As String = Nothing
    Dim _gol2 As String = Nothing
    Dim _gol1 As String = Nothing
    Dim _SSystemSup As String = Nothing
    Dim _SSystemSupUser As String = Nothing
    Dim _OSystemSupp As String = Nothing
    Dim _OSystemSuppuser As String = Nothing
    Dim _Pamph As String = Nothing
    Dim _Ref As String = Nothing
    Dim _Plant As String = Nothing
    Dim _ASystemSup As String = Nothing
    Dim _ASystemSupUser As String = Nothing
    Dim _top As String = Nothing
    Dim _CEUserSup As String = Nothing

    ''' <summary>
    ''' Gives an empty string when all three goals are Nothing or empty. Otherwise it starts with
    ''' the recorded date in the current culture's short form and appends each non-empty goal after
    ''' a comma, skipping gaps: Goal1 "Eat fruit", Goal2 Nothing and Goal3 "Walk" give the date
    ''' followed by ", Eat fruit, Walk". A goal of only spaces still counts.
    ''' </summary>
    Public ReadOnly Property FamilyGoals As String
        Get
            Dim aResult As String = String.Empty
            If Not String.IsNullOrEmpty(Goal1) OrElse _
                    Not String.IsNullOrEmpty(Goal2) OrElse _
                    Not String.IsNullOrEmpty(Goal3) Then
                aResult = RecordedDt.Date.ToShortDateString()

                If Not String.IsNullOrEmpty(Goal1) Then
                    aResult &= ", " & Goal1
                End If
                If Not String.IsNullOrEmpty(Goal2) Then
                    aResult &= ", " & Goal2
                End If
                If Not String.IsNullOrEmpty(Goal3) Then
                    aResult &= ", " & Goal3
                End If
            End If
            Return aResult
        End Get
    End Property

    ''' <summary>
    ''' The summary always begins with a date once any goal is non-empty, so this is True exactly
    ''' when at least one goal is neither Nothing nor empty.
    ''' </summary>
    Public ReadOnly Property IsFamilyGoalExist As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(FamilyGoals)
        End Get
    End Property

    ''' <summary>
    ''' Shows only the date part of RecordedDt in its own offset. The setter parses by the current
    ''' culture and throws on Nothing or unreadable text; the parsed value converts to a
    ''' DateTimeOffset with the local offset, and the time of day is kept.
    ''' </summary>
    Public Property FormattedDate As String
        Get
            Return _RecordedDt.Date.ToShortDateString
        End Get
        Set(ByVal value As String)
            _RecordedDt = DateTime.Parse(value)
        End Set
    End Property
    ''' <summary>
    ''' Current and recordednull are plain values held on the object; this class never reads them,
    ''' and CloneMe does not copy them.
    ''' </summary>
    Public Property Current As Boolean
        Get
            Return Me._current
        End Get
        Set(ByVal value As Boolean)
            Me._current = value
        End Set
    End Property
    Public Property recordednull As String
        Get
            Return Me._recordnull
        End Get
        Set(ByVal value As String)
            Me._recordnull = value
        End Set
    End Property
    ''' <summary>
    ''' Wraps Topics. VB's = and &lt;&gt; treat Nothing as equal to an empty string, so both tests
    ''' here match either. Reading when Topics is "" sets Topics to Nothing and returns Nothing; any
    ''' other value, including spaces, passes through unchanged. The getter writes the backing field
    ''' directly, so an override of Topics does not see that change.
    ''' </summary>
    Public Property topicval As String
        Get
            If Me._Topics = String.Empty Then
                _top = Nothing
                _Topics = Nothing
            Else
                _top = _Topics
            End If
            Return Me._top
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                Me._top = value
                Me._Topics = value
            Else
                Me._top = Nothing
                Me._Topics = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as topicval, over Pamphlets.
    ''' </summary>
    Public Property Pamval As String
        Get
            If Me._Pamphlets = String.Empty Then
                _Pamph = Nothing
                _Pamphlets = Nothing
            Else
                _Pamph = _Pamphlets
            End If
            Return Me._Pamph
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                Me._Pamph = value
                Me._Pamphlets = value
            Else
                Me._Pamph = Nothing
                Me._Pamphlets = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as topicval, over Referrals.
    ''' </summary>
    Public Property Refval As String
        Get
            If Me._Referrals = String.Empty Then
                _Ref = Nothing
                _Referrals = Nothing
            Else
                _Ref = _Referrals
            End If
            Return Me._Ref
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                Me._Ref = value
                Me._Referrals = value
            Else
                Me._Ref = Nothing
                Me._Referrals = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern over Goal3. Setting "" clears Goal3 to Nothing, which drops it from
    ''' FamilyGoals.
    ''' </summary>
    Public Property Gol3 As String
        Get
            If Me._Goal3 = String.Empty Then
                _gol3 = Nothing
                _Goal3 = Nothing
            Else
                _gol3 = _Goal3
            End If
            Return Me._gol3
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                Me._gol3 = value
                Me._Goal3 = value
            Else
                Me._gol3 = Nothing
                Me._Goal3 = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern over Goal2.
    ''' </summary>
    Public Property Gol2 As String
        Get
            If Me._Goal2 = String.Empty Then
                _gol2 = Nothing
                _Goal2 = Nothing
            Else
                _gol2 = _Goal2
            End If
            Return Me._gol2
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                Me._gol2 = value
                Me._Goal2 = value
            Else
                Me._gol2 = Nothing
                Me._Goal2 = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern over Goal1.
    ''' </summary>
    Public Property Gol1 As String
        Get
            If Me._Goal1 = String.Empty Then
                _gol1 = Nothing
                _Goal1 = Nothing
            Else
                _gol1 = _Goal1
            End If
            Return Me._gol1
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                Me._gol1 = value
                Me._Goal1 = value
            Else
                Me._gol1 = Nothing
                Me._Goal1 = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern over Subjective, mirrored in _SSystemSup.
    ''' </summary>
    Public Property Subject As String
        Get
            If Me._Subjective = String.Empty Then
                _SSystemSup = Nothing
                _Subjective = Nothing
            Else
                _SSystemSup = _Subjective
            End If
            Return Me._SSystemSup
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                Me._SSystemSup = value
                Me._Subjective = value
            Else
                Me._SSystemSup = Nothing
                Me._Subjective = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern over Assessment, mirrored in _ASystemSup.
    ''' </summary>
    Public Property Assessm As String
        Get
            If Me._Assessment = String.Empty Then
                _ASystemSup = Nothing
                _Assessment = Nothing
            Else
                _ASystemSup = _Assessment
            End If
            Return Me._ASystemSup
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                Me._ASystemSup = value
                Me._Assessment = value
            Else
                Me._ASystemSup = Nothing
                Me._Assessment = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern over Objective, mirrored in _OSystemSupp.
    ''' </summary>
    Public Property Objectiv As String
        Get
            If Me._Objective = String.Empty Then
                _OSystemSupp = Nothing
                _Objective = Nothing
            Else
                _OSystemSupp = _Objective
            End If
            Return Me._OSystemSupp
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                Me._OSystemSupp = value
                Me._Objective = value
            Else
                Me._OSystemSupp = Nothing
                Me._Objective = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern over PlanTx.
    ''' </summary>
    Public Property Plant As String
        Get
            If Me._PlanTx = String.Empty Then
                _Plant = Nothing
                _PlanTx = Nothing
            Else
                _Plant = _PlanTx
            End If
            Return Me._Plant
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                Me._Plant = value
                Me._PlanTx = value
            Else
                Me._Plant = Nothing
                Me._PlanTx = Nothing
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern over CEUserSupplied, mirrored in _CEUserSup.
    ''' </summary>
    Public Property CESystemSupUser As String
        Get
            If Me._CEUserSupplied = String.Empty Then
                _CEUserSup = Nothing
                _CEUserSupplied = Nothing
            Else
                _CEUserSup = _CEUserSupplied
            End If
            Return Me._CEUserSup
        End Get
        Set(ByVal value As String)
            If value <> String.Empty Then
                Me._CEUserSup = value
                Me._CEUserSupplied = value
            Else
                Me._CEUserSup = Nothing
                Me._CEUserSupplied = Nothing
            End If
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Leaves all fields at their defaults; CloneMe relies on it before its initializer assigns
    ''' values.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Overridable Property ID As Guid  'Not Null, PRIMARY KEY (WIC_CLINIC_CARE_PLAN)
    Public Overridable Property BFam_ID As Guid  'Not Null, INDEX1, Foreign Key (BFam_ID, WIC_FAMILY)
    Public Overridable Property Subjective As String  'Max Length = 1000 
    Public Overridable Property Objective As String  'Max Length = 1000 
    Public Overridable Property Assessment As String  'Max Length = 1000 
    Public Overridable Property Topics As String  'Max Length = 1000 
    Public Overridable Property Pamphlets As String  'Max Length = 1000 
    Public Overridable Property Goal1 As String  'Max Length = 1000 
    Public Overridable Property Goal2 As String  'Max Length = 1000 
    Public Overridable Property Goal3 As String  'Max Length = 1000 
    Public Overridable Property PlanTx As String  'Max Length = 1000 
    Public Overridable Property InsertStfpID As Guid  'Not Null, Foreign Key (STFP_ID, WIC_STAFF)
    Public Overridable Property InsertDt As DateTime  'Not Null
    Public Overridable Property ModifyStfpID As Guid  'Foreign Key (STFP_ID, WIC_STAFF)
    Public Overridable Property ModifyDt As DateTime  'Not Null
    Public Overridable Property Referrals As String  'Max Length = 1000 
    Public Overridable Property RecordedDt As DateTimeOffset ' Utc  'Not Null, INDEX2
    Public Overridable Property RecordedDtAsSaved As DateTimeOffset ' Utc  'Not Null, INDEX2
    Public Overridable Property RecordedDtDate As DateTime
    Public Overridable Property CEUserSupplied As String 'Max Length = 1000 
    ''' <summary>
    ''' Exact complement of RemoveUnchanged: a new or changed record gives True here and False
    ''' there, and one that is neither gives the reverse.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return isNew OrElse isChanged
    End Function
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not isNew AndAlso Not isChanged
    End Function
    ''' <summary>
    ''' Copies the backing field of each mapped property into a new instance. The mirror fields,
    ''' Current and recordednull stay at their defaults; the mirrors are refilled by their getters
    ''' on first read.
    ''' </summary>
    Public Overridable Function CloneMe() As TALMEBEX.ClinicServicesDataModule.[Interface].BusinessEntities.cFamilyCarePlan
        Return New TALMEBEX.ClinicServicesDataModule.[Interface].BusinessEntities.cFamilyCarePlan With _
            {.ID = _ID, .BFam_ID = _BFam_ID, .Subjective = _Subjective, _
            .Objective = _Objective, .Assessment = _Assessment, .Topics = _Topics, _
            .Pamphlets = _Pamphlets, .Goal1 = _Goal1, .Goal2 = _Goal2, _
            .Goal3 = _Goal3, .PlanTx = _PlanTx, .InsertStfpID = _InsertStfpID, _
            .InsertDt = _InsertDt, .ModifyStfpID = _ModifyStfpID, .ModifyDt = _ModifyDt, _
            .Referrals = _Referrals, .RecordedDt = _RecordedDt, .RecordedDtAsSaved = _RecordedDtAsSaved, _
            .RecordedDtDate = _RecordedDtDate, .CEUserSupplied = _CEUserSupplied}
    End Function
End Class
