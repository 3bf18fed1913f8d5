' Carries one appointment-participant record as plain properties. These are its own ID, the APT_Id
' and Part_ID Guids, type and status codes, a nullable ExceedProcStandardIn flag, and insert and
' modify stamps. No property validates or derives anything, so callers set and read every value
' directly. CheckIfSaveNeeded and RemoveUnchanged read the isNew and isChanged flags inherited
' from cWICBusinessObject, and CloneMe copies all ten fields into a new instance.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

<Serializable(), Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation>
Public Class cAppointmentParticipant
    Inherits cWICBusinessObject
    
    Dim _ID As Guid
    Dim _APT_Id As Guid
    Dim _Part_ID As Guid
    Dim _AppointmentTypeCd As String
    Dim _AppointmentStatusCd As String
    ''' <summary>
    ''' Nullable, so an unset flag stays distinct from False, and CloneMe carries the Nothing state
    ''' across unchanged.
    ''' </summary>
    Dim _ExceedProcStandardIn As System.Nullable(Of Boolean)
    Dim _InsertStfpID As Guid  
    Dim _InsertDt As Date
    Dim _ModifyDt As Date
    Dim _ModifyStfpId As Guid
    
    Public Sub New()
        
    End Sub
    
	Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As Guid)
            _ID = value
        End Set
    End Property
	
	Public Overridable Property APT_Id() As Guid
        Get
            Return _APT_Id
        End Get
        Set(ByVal value As Guid)
            _APT_Id = value
        End Set
    End Property
	
	Public Overridable Property Part_ID() As Guid
        Get
            Return _Part_ID
        End Get
        Set(ByVal value As Guid)
            _Part_ID = value
        End Set
    End Property
	
	Public Overridable Property AppointmentTypeCd() As String
        Get
            Return _AppointmentTypeCd
        End Get
        Set(ByVal value As String)
            _AppointmentTypeCd = value
        End Set
    End Property
	
	Public Overridable Property AppointmentStatusCd() As String
        Get
            Return _AppointmentStatusCd
        End Get
        Set(ByVal value As String)
            _AppointmentStatusCd = value
        End Set
    End Property
	
	Public Overridable Property ExceedProcStandardIn() As System.Nullable(Of Boolean)
        Get
            Return _ExceedProcStandardIn
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            _ExceedProcStandardIn = value
        End Set
    End Property
	
	Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As Guid)
            _InsertStfpID = value
        End Set
    End Property
	
	Public Overridable Property InsertDt() As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As Date)
            _InsertDt = value
        End Set
    End Property
	
	Public Overridable Property ModifyDt() As Date
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As Date)
            _ModifyDt = value
        End Set
    End Property
	
	Public Overridable Property ModifyStfpId() As Guid
        Get
            Return _ModifyStfpId
        End Get
        Set(ByVal value As Guid)
            _ModifyStfpId = value
        End Set
    End Property

    ''' <summary>
    ''' True when new or changed; otherwise the function reaches End Function and returns the
    ''' Boolean default, False.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        If Me.isNew OrElse Me.isChanged Then Return True

    End Function

    ''' <summary>
    ''' True only when neither inherited flag is set, the opposite of CheckIfSaveNeeded, and False
    ''' otherwise by falling through.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        If Not (Me.isNew OrElse Me.isChanged) Then Return True


    End Function

    ''' <summary>
    ''' Copies every backing field, including the insert and modify stamps, through the clone's
    ''' overridable setters. Value fields are copied and strings share immutable text, so setting a
    ''' property on the clone does not alter this instance. Inherited flags such as isNew are not
    ''' copied here.
    ''' </summary>
    Public Overridable Function CloneMe() As cAppointmentParticipant

        Dim myClone As New cAppointmentParticipant

        With myClone
            .ID = _ID
            .APT_Id = _APT_Id
            .Part_ID = _Part_ID
            .AppointmentTypeCd = _AppointmentTypeCd
            .AppointmentStatusCd = _AppointmentStatusCd
            .ExceedProcStandardIn = _ExceedProcStandardIn
            .InsertStfpID = _InsertStfpID
            .InsertDt = _InsertDt
            .ModifyDt = _ModifyDt
            .ModifyStfpId = _ModifyStfpId

        End With

        Return myClone


    End Function

End Class
