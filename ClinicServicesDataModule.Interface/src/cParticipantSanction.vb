Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators


''' <summary>
''' Class to abstract Participant Sanctions 
''' </summary>
''' <remarks></remarks>
<Serializable(), HasSelfValidation()> Public Class cParticipantSanction
    Inherits cWICBusinessObject
#Region "Class Fields"
    ''' <summary>
    ''' Kept apart from _EndDt and _StartDt. The nullable setters copy a value into those fields
    ''' only when it is present and not the minimum date.
    ''' </summary>
    Private _nullableEndDate As DateTimeOffset? = Nothing
    Private _nullableStartDate As DateTimeOffset? = Nothing

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor used to create defaults for a new Sanction
    ''' </summary>
    ''' <remarks>
    ''' isNew will be set to True and all property values will be blank or default
    ''' </remarks>
    Public Sub New(ByVal ParticipantID As Guid)
        ' Defaults are filled only when isNew is True. Otherwise every field keeps its type
        ' default.
        If isNew = True Then
            _ID = Guid.NewGuid()
            _Part_ID = ParticipantID
            ' Start and end both get the current time, so a new sanction starts and ends on the
            ' same day. That passes the "not before today" check and the start-after-end check.
            _StartDt = DateTimeOffset.Now
            _nullableStartDate = DateTimeOffset.Now
            _InsertDt = Date.UtcNow
            _ModifyDt = Date.UtcNow
            _EndDt = DateTimeOffset.Now
            _nullableEndDate = DateTimeOffset.Now
        End If
    End Sub

#End Region

#Region "Validation"
    ''' <summary>  
    ''' Add self validation logic here.  
    ''' </summary>  
    ''' <param name="results">Validation results</param>  
    <SelfValidation()> _
    Public Sub Validate(ByVal results As ValidationResults)
        Dim blankWICProperties As List(Of String)

        ' A start date of Date.MinValue counts as blank. The past-date check runs only in the Else
        ' branch, so a blank start never gets both errors.
        If _StartDt.Date = Date.MinValue Then
            blankWICProperties = New List(Of String)
            blankWICProperties.Add("Start Date")
            results.AddResult(New WICValidationResult(blankWICProperties, "9001", Me, "Sanction Start Date", Nothing, Nothing))
        Else
            ' Only calendar dates are compared, so a start of today passes whatever its time of
            ' day.
            If _StartDt.Date < Date.Today.Date Then
                blankWICProperties = New List(Of String)
                blankWICProperties.Add("Start Date")
                results.AddResult(New WICValidationResult(blankWICProperties, "9025", Me, "", Nothing, Nothing))
            End If
        End If
        ' A blank end with a set start also fails the start-after-end check below, so both 9001
        ' and 9022 are reported.
        If _EndDt.Date = Date.MinValue Then
            blankWICProperties = New List(Of String)
            blankWICProperties.Add("End Date")
            results.AddResult(New WICValidationResult(blankWICProperties, "9001", Me, "Sanction End Date", Nothing, Nothing))
        End If

        If _StartDt.ToString() <> String.Empty AndAlso _EndDt.ToString() <> String.Empty Then
            ' Only dates are compared, so equal days pass. For example, start 03/05 and end 03/04
            ' gives 9022, but start 03/05 and end 03/05 gives nothing.
            If _StartDt.Date > _EndDt.Date Then

                blankWICProperties = New List(Of String)
                blankWICProperties.Add("Sanctions End Date")
                blankWICProperties.Add("Sanctions Start Date")

                results.AddResult(New WICValidationResult(blankWICProperties, "9022", Me, "DateLessToday", Nothing, Nothing))
            End If
        End If

        ' Both Nothing and an empty string count as no type chosen.
        If String.IsNullOrEmpty(_SanctionTypeCd) = True Then
            blankWICProperties = New List(Of String)
            blankWICProperties.Add("Sanction Type")
            results.AddResult(New WICValidationResult(blankWICProperties, "9001", Me, "Sanction Type", Nothing, Nothing))
        End If

    End Sub

#End Region


#Region "Class Properties"
    Public Property SanctionStartShortDate As String
        Get
            ' In a custom format "/" is the current culture's date separator, so the output is not
            ' always slash-separated.
            Return Me.StartDt.ToString("MM/dd/yyyy")
        End Get
        Set(ByVal value As String)
            ' Text in the getter's month-first form is read in that order; other text goes to
            ' Date.Parse, which uses the current culture and throws on text it cannot parse or on
            ' Nothing. A parsed value of unspecified kind gets the local offset in the conversion.
            Dim parsed As Date
            If Date.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, parsed) Then
                Me.StartDt = CType(parsed, DateTimeOffset)
            Else
                Me.StartDt = CType(Date.Parse(value), DateTimeOffset)
            End If
        End Set
    End Property
    Public Property SanctionEndShortDate As String
        Get
            Return Me.EndDt.ToString("MM/dd/yyyy")
        End Get
        Set(ByVal value As String)
            Dim parsed As Date
            If Date.TryParseExact(value, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, parsed) Then
                Me.EndDt = CType(parsed, DateTimeOffset)
            Else
                Me.EndDt = CType(Date.Parse(value), DateTimeOffset)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Property for Sactions End Date
    ''' </summary>
    ''' <value>
    ''' Also sets the end date when the value is present and is not the minimum date.
    ''' </value>
    ''' <returns>The property.</returns>
    Public Property NullableEndDate As DateTimeOffset?
        Get
            Return _nullableEndDate
        End Get
        Set(value As DateTimeOffset?)
            _nullableEndDate = value
            If value.HasValue Then
                ' A minimum-date value is stored in the nullable field but leaves StartDt or EndDt
                ' as it was. Setting Nothing also leaves them unchanged.
                If Not value.Value.DateTime.Equals(Date.MinValue) Then
                    _EndDt = value.Value
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Property for Sactions Start Date
    ''' </summary>
    ''' <value>
    ''' Also sets the start date when the value is present and is not the minimum date.
    ''' </value>
    ''' <returns>The property.</returns>
    Public Property NullableStartDate As DateTimeOffset?
        Get
            Return _nullableStartDate
        End Get
        Set(value As DateTimeOffset?)
            _nullableStartDate = value
            If value.HasValue Then
                If Not value.Value.DateTime.Equals(Date.MinValue) Then
                    _StartDt = value.Value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets no defaults. CloneMe builds its copy through this constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    '''  PK:Sanction ID 
    ''' </summary>
    ''' <value>The Guid.</value>
    ''' <returns>The Guid.</returns>
    Public Overridable Property ID() As Guid

    ''' <summary>
    '''  FK: Participant ID 
    ''' </summary>
    ''' <value>The Guid.</value>
    ''' <returns>The Guid.</returns>
    Public Overridable Property Part_ID() As Guid

    ''' <summary>
    '''  Sanction Type Code 
    ''' </summary>
    ''' <value>The String.</value>
    ''' <returns>The String.</returns>
    Public Overridable Property SanctionTypeCd() As String

    ''' <summary>
    '''  Sanctions Benefit in Claims Requested 
    ''' </summary>
    ''' <value>The Boolean.</value>
    ''' <returns>The Boolean.</returns>
    Public Overridable Property ClaimRequestedIn() As Boolean

    ''' <summary>
    '''  Record from Correspondence table for the Sanction notification of participant 
    ''' </summary>
    ''' <value>The Guid?.</value>
    ''' <returns>The Guid?.</returns>
    Public Overridable Property SI_ID() As Guid?

    ''' <summary>
    '''  STFP responsible for this ans previous revision of the record 
    ''' </summary>
    ''' <value>The Guid.</value>
    ''' <returns>The Guid.</returns>
    Public Overridable Property InsertStfpID() As Guid

    ''' <summary>
    '''  Date this record was insert/updated 
    ''' </summary>
    ''' <value>The Date.</value>
    ''' <returns>The Date.</returns>
    Public Overridable Property InsertDt() As DateTime

    ''' <summary>
    '''  STFP responsible for this revision of the record 
    ''' </summary>
    ''' <value>The Guid.</value>
    ''' <returns>The Guid.</returns>
    Public Overridable Property ModifyStfpID() As Guid

    ''' <summary>
    '''  Date this record was last modified/updated. 
    ''' </summary>
    ''' <value>The Date.</value>
    ''' <returns>The Date.</returns>
    Public Overridable Property ModifyDt() As DateTime

    ''' <summary>
    '''  Sanction Start Date, Date from which the record takes effect. 
    ''' </summary>
    ''' <value>The DateTimeOffset.</value>
    ''' <returns>The DateTimeOffset.</returns>
    Public Overridable Property StartDt() As DateTimeOffset

    ''' <summary>
    '''  Sanction Start Date, Date from which the record takes effect. 
    ''' </summary>
    ''' <value>The DateTimeOffset.</value>
    ''' <returns>The DateTimeOffset.</returns>
    Public Overridable Property StartDtAsSaved() As DateTimeOffset

    ''' <summary>
    '''  Sanction Start Date, Date from which the record takes effect. 
    ''' </summary>
    ''' <value>The Date.</value>
    ''' <returns>The Date.</returns>
    Public Overridable Property StartDtDate() As DateTime

    ''' <summary>
    '''  Sanction End Date, Date from which the record takes effect. 
    ''' </summary>
    ''' <value>The DateTimeOffset.</value>
    ''' <returns>The DateTimeOffset.</returns>
    Public Overridable Property EndDt() As DateTimeOffset

    ''' <summary>
    '''  Sanction End Date, Date from which the record takes effect. 
    ''' </summary>
    ''' <value>The DateTimeOffset.</value>
    ''' <returns>The DateTimeOffset.</returns>
    Public Overridable Property EndDtAsSaved() As DateTimeOffset

    ''' <summary>
    '''  Sanction End Date, Date from which the record takes effect. 
    ''' </summary>
    ''' <value>The Date.</value>
    ''' <returns>The Date.</returns>
    Public Overridable Property EndDtDate() As DateTime

#End Region

#Region "Methods"

    ''' <summary>
    ''' Check if this object should be saved to the database
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' Always returns the opposite of RemoveUnchanged.
        If isNew = True OrElse isChanged = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Check if this object is unchanged
    ''' </summary>
    ''' <returns></returns>
    Public Overridable Function RemoveUnchanged() As Boolean
        ' True only for a record that is neither new nor changed.
        If isNew = False AndAlso isChanged = False Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' clone me
    ''' </summary>
    ''' <returns>return a clone </returns>
    Public Overridable Function CloneMe() As cParticipantSanction
        ' The nullable date fields are copied before StartDt and EndDt, so the copied StartDt and
        ' EndDt values are the ones kept.
        Return New cParticipantSanction With {
                     .ID = _ID,
                     .Part_ID = _Part_ID,
                     .SanctionTypeCd = _SanctionTypeCd,
                     .ClaimRequestedIn = _ClaimRequestedIn,
                     .SI_ID = _SI_ID,
                     .InsertStfpID = _InsertStfpID,
                     .InsertDt = _InsertDt,
                     .ModifyStfpID = _ModifyStfpID,
                     .ModifyDt = _ModifyDt,
                     .NullableStartDate = _nullableStartDate,
                     .NullableEndDate = _nullableEndDate,
                     .StartDt = _StartDt,
                     .StartDtAsSaved = _StartDtAsSaved,
                     .StartDtDate = _StartDtDate,
                     .EndDt = _EndDt,
                     .EndDtAsSaved = _EndDtAsSaved,
                     .EndDtDate = _EndDtDate
                     }

    End Function

#End Region


End Class
