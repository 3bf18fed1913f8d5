' Holds one appointment-history row for display. Plain properties carry the appointment and
' participant columns plus description values filled in from outside. Read-only Formatted
' properties turn the raw values into fixed-width display text. ParticipantName joins the name
' parts through GetNames, and it and the reason and auto-dial properties cut their text through
' GetStringValue. CheckIfSaveNeeded and RemoveUnchanged read the isNew and isChanged flags
' inherited from cWICBusinessObject. CloneMe copies the column fields into a fresh instance but
' not the description, category, creator or modify fields.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

<Serializable(), Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation>
Public Class cAppointmentHistoryReadOnly
    Inherits cWICBusinessObject

    ''' <summary>
    ''' These values are set by the caller and are not among the fields CloneMe copies, so a clone
    ''' starts with them at Nothing or False.
    ''' </summary>
    Private _laidClinicId As String
    Private _appointmentTypeDescription As String
    Private _participantTypeDescription As String
    Private _appointmentStatusDescription As String
    Private _appttype As String
    Private _createby As String
    Private _hiddenCategory As Boolean

    'Columns from Appoitnment and AppointmentParticipant
    '===================================================
    Dim _ID As Guid
    Dim _FFMemberID As Int32
    Dim _FirstName As String
    Dim _MiddleName As String
    Dim _LastName As String
    Dim _LastNameSuffix As String
    Dim _ParticipantTypeCd As String
    Dim _AppointmentTypeCd As String
    Dim _AppointmentStatusCd As String
    Dim _RescheduledReason As String
    Dim _DisplayText As String
    Dim _Cln_ID As Guid
    Dim _AutoDialResult As String
    Dim _AutoDialPhoneNr As String
    Dim _AutoDialResponse As String 'could be null
    Dim _BFam_ID As Guid
    Dim _Part_ID As Guid
    Dim _WICAppointmentTypeCd As String
    ''' <summary>
    ''' FormattedStartTime reads _StartTime and no other start-time field; _StartTimeAsSaved and
    ''' _StartTimeDate are only stored and cloned.
    ''' </summary>
    Dim _StartTime As System.DateTimeOffset
    Dim _StartTimeAsSaved As System.DateTimeOffset
    Dim _StartTimeDate As Date
    ''' <summary>
    ''' Nullable, so FormattedFileDate can tell a missing file date from a real one and return an
    ''' empty string for it.
    ''' </summary>
    Dim _AutoDialFileDt As System.Nullable(Of DateTimeOffset)
    Dim _AutoDialFileDtAsSaved As System.Nullable(Of DateTimeOffset)
    Dim _AutoDialFileDtDate As System.Nullable(Of Date)
    Dim _AppointmentParticipantAppointmentTypeCd As String

    ''' <summary>
    ''' CloneMe does not copy these two, so a clone carries an empty Guid and the default Date here.
    ''' </summary>
    Dim _ModifyStfpID As Guid
    Dim _ModifyDt As Date

    Public Property AppointmentTypeDescription() As String
        Get
            Return _appointmentTypeDescription
        End Get
        Set(value As String)
            _appointmentTypeDescription = value
        End Set
    End Property

    Public Property ParticipantTypeDescription() As String
        Get
            Return _participantTypeDescription
        End Get
        Set(value As String)
            _participantTypeDescription = value
        End Set
    End Property

    Public Property AppointmentStatusDescription() As String
        Get
            Return _appointmentStatusDescription
        End Get
        Set(value As String)
            _appointmentStatusDescription = value
        End Set
    End Property

    ''' <summary>
    ''' Built on each read from the four name fields, so it follows their current values; GetNames
    ''' sets the spacing and the 60-character cap.
    ''' </summary>
    Public ReadOnly Property ParticipantName As String
        Get
            Return GetNames(_FirstName, _MiddleName, _LastName, _LastNameSuffix)
        End Get
    End Property

    Public Property LAIDClinicID As String
        Get
            Return _laidClinicId
        End Get
        Set(value As String)
            _laidClinicId = value
        End Set
    End Property

    Public Property IsHiddenCategory As Boolean
        Get
            Return _hiddenCategory
        End Get
        Set(value As Boolean)
            _hiddenCategory = value
        End Set
    End Property

    ''' <summary>
    ''' Formats only a 10-character value as three, three and four characters, e.g. 5551234567
    ''' becomes (555) 123-4567. Any other length, null or empty returns an empty string rather than
    ''' the raw value, and the characters are inserted as they are.
    ''' </summary>
    Public ReadOnly Property FormattedPhone As String
        Get
            Dim formattedPhoneNumber As String
            formattedPhoneNumber = String.Empty
            If Not (String.IsNullOrEmpty(_AutoDialPhoneNr)) AndAlso _AutoDialPhoneNr.Length = 10 Then
                formattedPhoneNumber = "(" + _AutoDialPhoneNr.Substring(0, 3) + ") " + _
                      _AutoDialPhoneNr.Substring(3, 3) + "-" + _
                      _AutoDialPhoneNr.Substring(6, 4)
            End If
            Return formattedPhoneNumber
        End Get
    End Property

    ''' <summary>
    ''' Backed by _appttype, which is kept apart from AppointmentTypeCd, WICAppointmentTypeCd and
    ''' AppointmentParticipantAppointmentTypeCd; none of these is derived from another in this
    ''' class.
    ''' </summary>
    Public Property AppointmentType As String
        Get
            Return _appttype
        End Get
        Set(value As String)
            _appttype = value
        End Set
    End Property

    ''' <summary>
    ''' Joins the non-empty parts in first, middle, last, suffix order with single spaces. Each
    ''' later part gets a leading space even when nothing precedes it, so with first and middle
    ''' empty and last X the result is " X". With all four parts empty the result is an empty
    ''' string.
    ''' </summary>
    Public Function GetNames(ByVal firstName As String, ByVal middleName As String, ByVal lastName As String, ByVal lastNameSuffix As String)
        Dim fullPatientName As String

        fullPatientName = String.Empty

        If Not String.IsNullOrEmpty(firstName) Then
            fullPatientName = firstName
        End If
        If Not String.IsNullOrEmpty(middleName) Then
            fullPatientName = fullPatientName + " " + middleName
        End If
        If Not String.IsNullOrEmpty(lastName) Then
            fullPatientName = fullPatientName + " " + lastName
        End If
        If Not String.IsNullOrEmpty(lastNameSuffix) Then
            fullPatientName = fullPatientName + " " + lastNameSuffix
        End If

        ' The cap is applied after joining, so a long name loses its tail, the suffix or the end
        ' of the last name, rather than a middle part.
        Return GetStringValue(fullPatientName, 60)

    End Function

    ''' <summary>
    ''' Returns the input unchanged when it is null, empty or shorter than length, otherwise its
    ''' first length characters; at exactly length Substring returns the same text. For example a
    ''' 45-character string with length 30 yields characters 0 to 29. The length test keeps
    ''' Substring within the string, and a null input comes back as Nothing, not an empty string.
    ''' </summary>
    Public Function GetStringValue(ByVal inputString As String, ByVal length As Int32)
        Dim customTextValue As String
        customTextValue = inputString
        If Not (String.IsNullOrEmpty(inputString)) AndAlso inputString.Length >= length Then
            customTextValue = customTextValue.Substring(0, length)
        End If
        Return customTextValue
    End Function

    ''' <summary>
    ''' Caps the rescheduled reason at 30 characters; unlike the auto-dial properties below, a null
    ''' reason passes through as Nothing.
    ''' </summary>
    Public ReadOnly Property FormattedRescheduleReason As String
        Get
            Return GetStringValue(_RescheduledReason, 30)
        End Get
    End Property

    ''' <summary>
    ''' The empty check turns a null result into String.Empty, since GetStringValue alone would
    ''' return Nothing; non-empty text is cut to 13 characters.
    ''' </summary>
    Public ReadOnly Property FormattedAutoDialResult As String
        Get
            Dim autoDialResultText As String
            autoDialResultText = String.Empty
            If Not (String.IsNullOrEmpty(_AutoDialResult)) Then
                autoDialResultText = GetStringValue(_AutoDialResult, 13)
            End If
            Return autoDialResultText

        End Get
    End Property

    ''' <summary>
    ''' Same 13-character cap and null-to-empty handling as FormattedAutoDialResult, applied to the
    ''' response field, which may be null.
    ''' </summary>
    Public ReadOnly Property FormattedAutoDialResponse As String
        Get
            Dim autoDialResponseText As String
            autoDialResponseText = String.Empty
            If Not (String.IsNullOrEmpty(_AutoDialResponse)) Then
                autoDialResponseText = GetStringValue(_AutoDialResponse, 13)
            End If
            Return autoDialResponseText
        End Get
    End Property

    ''' <summary>
    ''' Formats the offset's own clock time, not converted to local or UTC, as two-digit month and
    ''' day, four-digit year, 12-hour hour and minute, and an AM/PM designator. The slash and
    ''' designator come from the current culture, so output can differ between machines, and an
    ''' unset _StartTime formats as the default DateTimeOffset.
    ''' </summary>
    Public ReadOnly Property FormattedStartTime As String
        Get
            Dim startTimeText As String
            startTimeText = String.Empty
            startTimeText = _StartTime.ToString("MM/dd/yyyy hh:mm tt")
            Return startTimeText
        End Get
    End Property


    ''' <summary>
    ''' Takes the DateTime part of the offset, which keeps the stored clock time and drops the
    ''' offset. It formats that with the invariant short-date pattern, two-digit month and day and
    ''' four-digit year split by slashes, so the output does not depend on the current culture.
    ''' </summary>
    Public ReadOnly Property FormattedFileDate() As String
        Get
            Dim returnDate As String
            returnDate = String.Empty
            Dim filedate As New DateTime
            filedate = Nothing

            If _AutoDialFileDt.HasValue Then
                filedate = _AutoDialFileDt.Value.DateTime
                returnDate = filedate.ToString("d", System.Globalization.DateTimeFormatInfo.InvariantInfo)
            End If
            Return returnDate

        End Get

    End Property

    Public Property CreateBy As String
        Get
            Return _createby
        End Get
        Set(value As String)
            _createby = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its default: empty Guids, Nothing strings, default dates and no file
    ''' date.
    ''' </summary>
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

    Public Overridable Property FFMemberID() As Int32
        Get
            Return _FFMemberID
        End Get
        Set(ByVal value As Int32)
            _FFMemberID = value
        End Set
    End Property

    Public Overridable Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal value As String)
            _FirstName = value
        End Set
    End Property

    Public Overridable Property MiddleName() As String
        Get
            Return _MiddleName
        End Get
        Set(ByVal value As String)
            _MiddleName = value
        End Set
    End Property

    Public Overridable Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)
            _LastName = value
        End Set
    End Property

    Public Overridable Property LastNameSuffix() As String
        Get
            Return _LastNameSuffix
        End Get
        Set(ByVal value As String)
            _LastNameSuffix = value
        End Set
    End Property

    Public Overridable Property ParticipantTypeCd() As String
        Get
            Return _ParticipantTypeCd
        End Get
        Set(ByVal value As String)
            _ParticipantTypeCd = value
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

    Public Overridable Property RescheduledReason() As String
        Get
            Return _RescheduledReason
        End Get
        Set(ByVal value As String)
            _RescheduledReason = value
        End Set
    End Property

    Public Overridable Property DisplayText() As String
        Get
            Return _DisplayText
        End Get
        Set(ByVal value As String)
            _DisplayText = value
        End Set
    End Property

    Public Overridable Property Cln_ID() As Guid
        Get
            Return _Cln_ID
        End Get
        Set(ByVal value As Guid)
            _Cln_ID = value
        End Set
    End Property

    Public Overridable Property AutoDialResult() As String
        Get
            Return _AutoDialResult
        End Get
        Set(ByVal value As String)
            _AutoDialResult = value
        End Set
    End Property


    Public Overridable Property AutoDialPhoneNr() As String
        Get
            Return _AutoDialPhoneNr
        End Get
        Set(ByVal value As String)
            _AutoDialPhoneNr = value
        End Set
    End Property

    Public Overridable Property AutoDialResponse() As String   '*** Could be null, use...Nullable(Of String)
        Get
            Return _AutoDialResponse
        End Get
        Set(ByVal value As String)
            _AutoDialResponse = value
        End Set
    End Property

    Public Overridable Property BFam_ID() As Guid
        Get
            Return _BFam_ID
        End Get
        Set(ByVal value As Guid)
            _BFam_ID = value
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

    Public Overridable Property WICAppointmentTypeCd() As String
        Get
            Return _WICAppointmentTypeCd
        End Get
        Set(ByVal value As String)
            _WICAppointmentTypeCd = value
        End Set
    End Property

    Public Overridable Property StartTime() As System.DateTimeOffset
        Get
            Return _StartTime
        End Get
        Set(ByVal value As System.DateTimeOffset)
            _StartTime = value
        End Set
    End Property

    Public Overridable Property StartTimeAsSaved() As System.DateTimeOffset
        Get
            Return _StartTimeAsSaved
        End Get
        Set(ByVal value As System.DateTimeOffset)
            _StartTimeAsSaved = value
        End Set
    End Property


    Public Overridable Property StartTimeDate() As Date
        Get
            Return _StartTimeDate
        End Get
        Set(ByVal value As Date)
            _StartTimeDate = value
        End Set
    End Property

    Public Overridable Property AutoDialFileDt() As System.Nullable(Of DateTimeOffset)  '*** Could be null, use...Nullable(Of Date)
        Get
            Return _AutoDialFileDt
        End Get
        Set(ByVal value As System.Nullable(Of DateTimeOffset))
            _AutoDialFileDt = value
        End Set
    End Property

    Public Overridable Property AutoDialFileDtAsSaved() As System.Nullable(Of DateTimeOffset)  '*** Could be null, use...Nullable(Of Date)
        Get
            Return _AutoDialFileDtAsSaved
        End Get
        Set(ByVal value As System.Nullable(Of DateTimeOffset))
            _AutoDialFileDtAsSaved = value
        End Set
    End Property

    Public Overridable Property AutoDialFileDtDate() As System.Nullable(Of Date)
        Get
            Return _AutoDialFileDtDate
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            _AutoDialFileDtDate = value
        End Set
    End Property

    Public Overridable Property AppointmentParticipantAppointmentTypeCd() As String  '*** Has an odd name...could be collision with similar column? 
        Get
            Return _AppointmentParticipantAppointmentTypeCd
        End Get
        Set(ByVal value As String)
            _AppointmentParticipantAppointmentTypeCd = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when the inherited flags mark the object new or changed; otherwise the function
    ''' reaches its end without a Return and Visual Basic yields the Boolean default, False.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        If Me.isNew OrElse Me.isChanged Then Return True

    End Function

    ''' <summary>
    ''' The inverse of CheckIfSaveNeeded: True only when the object is neither new nor changed, and
    ''' False by falling through in every other case.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        If Not (Me.isNew OrElse Me.isChanged) Then Return True


    End Function

    ''' <summary>
    ''' Reads the backing fields directly, so overridden getters are bypassed, but writes through
    ''' the clone's overridable setters. Guids, dates and nullables are copied by value, and strings
    ''' share the same immutable text. The description, hidden-category, AppointmentType, CreateBy,
    ''' LAIDClinicID and modify fields are not set, and inherited flags such as isNew are not copied
    ''' here.
    ''' </summary>
    Public Overridable Function CloneMe() As cAppointmentHistoryReadOnly

        Dim myClone As New cAppointmentHistoryReadOnly

        With myClone
            .ID = _ID
            .FFMemberID = _FFMemberID
            .FirstName = _FirstName
            .MiddleName = _MiddleName
            .LastName = _LastName
            .LastNameSuffix = _LastNameSuffix
            .ParticipantTypeCd = _ParticipantTypeCd
            .AppointmentTypeCd = _AppointmentTypeCd
            .AppointmentStatusCd = _AppointmentStatusCd
            .RescheduledReason = _RescheduledReason
            .DisplayText = _DisplayText
            .Cln_ID = _Cln_ID
            .AutoDialResult = _AutoDialResult
            .AutoDialPhoneNr = _AutoDialPhoneNr
            .AutoDialResponse = _AutoDialResponse
            .BFam_ID = _BFam_ID
            .Part_ID = _Part_ID
            .WICAppointmentTypeCd = _WICAppointmentTypeCd
            .StartTime = _StartTime
            .StartTimeAsSaved = _StartTimeAsSaved
            .StartTimeDate = _StartTimeDate
            .AutoDialFileDt = _AutoDialFileDt
            .AutoDialFileDtAsSaved = _AutoDialFileDtAsSaved
            .AutoDialFileDtDate = _AutoDialFileDtDate
            .AppointmentParticipantAppointmentTypeCd = _AppointmentParticipantAppointmentTypeCd

        End With

        Return myClone


    End Function

    Public Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal value As Guid)
            _ModifyStfpID = value
        End Set
    End Property

    Public Property ModifyDt() As Date
        Get
            Return _ModifyDt
        End Get
        Set(ByVal value As Date)
            _ModifyDt = value
        End Set
    End Property

End Class
