' Abstract base for interview and evaluation records. It stores the shared record fields behind
' plain get/set properties, implements IInterviewEvaluation on top of them, and leaves change
' detection to each derived class through CheckIfChanged. No property validates or converts its
' value, so RecordDtDate and RecordDtString, or AgeInWeeks and AgeInMonths, stay in step only if
' whoever sets them keeps them so. Derived classes may write the Protected fields directly, while
' the relationship, default section, section list, modified date and modified user fields are
' private and reachable only through their properties.
Imports TALMEBEX
Imports Microsoft.Practices.EnterpriseLibrary.Validation

''' <summary>
''' This is a base class contains policy implementation for all Interview and Evaluation classes
''' </summary>
Public MustInherit Class InterviewEvaluation
    Inherits TALMEBEX.Infrastructure.[Interface].BusinessEntities.cWICBusinessObject
    Implements IInterviewEvaluation

    Protected _partType As String
    Protected _status As String
    Protected _xmlFileName As String
    Protected _category As String
    Protected _recorddate As String
    Protected _recordDtDate As DateTime
    Protected _recordid As Guid
    Protected _displayValue As String
    Protected _ageInWeeks As Int16
    Protected _ageInMonths As Int16
    Dim _relationshipName As String
    Dim _defaultSectionName As String
    ''' <summary>
    ''' Starts as an empty list, so SectionList returns a usable list until a caller assigns another
    ''' through the setter, which stores whatever reference it is given, including Nothing.
    ''' </summary>
    Dim _sectionList As New List(Of String)
    ''' <summary>
    ''' Int16 holds at most 32767, so larger ages cannot be stored here.
    ''' </summary>
    Public Property AgeInWeeks() As Int16
        Get
            Return _ageInWeeks
        End Get
        Set(ByVal value As Int16)
            _ageInWeeks = value
        End Set
    End Property
    Public Property AgeInMonths() As Int16
        Get
            Return _ageInMonths
        End Get
        Set(ByVal value As Int16)
            _ageInMonths = value
        End Set
    End Property


    Public Property PartType() As String Implements IInterviewEvaluation.PartType
        Get
            Return _partType
        End Get
        Set(ByVal value As String)
            _partType = value
        End Set
    End Property

    Public Property Status() As String Implements IInterviewEvaluation.Status
        Get
            Return _status
        End Get
        Set(ByVal value As String)
            _status = value
        End Set
    End Property

    Public Property Category() As String Implements IInterviewEvaluation.Category
        Get
            Return _category
        End Get
        Set(ByVal value As String)
            _category = value
        End Set
    End Property

    Public Property XMLFileName() As String Implements IInterviewEvaluation.XMLFileName
        Get
            Return _xmlFileName
        End Get
        Set(ByVal value As String)
            _xmlFileName = value
        End Set
    End Property

    Public Property RelationshipName() As String Implements IInterviewEvaluation.RelationshipName
        Get
            Return _relationshipName
        End Get
        Set(value As String)
            _relationshipName = value
        End Set
    End Property

    Public Property DefaultSectionName() As String Implements IInterviewEvaluation.DefaultSectionName
        Get
            Return _defaultSectionName
        End Get
        Set(value As String)
            _defaultSectionName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored list itself, not a copy, so a caller that adds or removes sections
    ''' changes this object's list.
    ''' </summary>
    Public Property SectionList() As List(Of String) Implements IInterviewEvaluation.SectionList
        Get
            Return _sectionList
        End Get
        Set(value As List(Of String))
            _sectionList = value
        End Set
    End Property

    ''' <summary>
    ''' The date value and the string behind RecordDtString are separate fields; setting one leaves
    ''' the other unchanged.
    ''' </summary>
    Public Property RecordDtDate() As DateTime
        Get
            Return _recordDtDate
        End Get
        Set(ByVal value As DateTime)
            _recordDtDate = value
        End Set
    End Property
    Public Property RecordDtString() As String
        Get
            Return _recorddate
        End Get
        Set(ByVal value As String)
            _recorddate = value
        End Set
    End Property
    Public Property RecordId() As Guid
        Get
            Return _recordid
        End Get
        Set(ByVal value As Guid)
            _recordid = value
        End Set
    End Property

    Public Property DisplayValue() As String
        Get
            Return _displayValue
        End Get
        Set(ByVal value As String)
            _displayValue = value
        End Set
    End Property

    Dim _modifieddate As String
    Public Property ModifiedDt() As String
        Get
            Return _modifieddate
        End Get
        Set(value As String)
            _modifieddate = value
        End Set
    End Property

    Dim _modifiedusername As String
    Public Property ModifiedUser() As String
        Get
            Return _modifiedusername
        End Get
        Set(value As String)
            _modifiedusername = value
        End Set
    End Property

    ''' <summary>
    ''' Each derived class decides what counts as a change; the base holds no original values to
    ''' compare against.
    ''' </summary>
    Public MustOverride Function CheckIfChanged() As Boolean

    ''' <summary>
    ''' Builds a new cBreastfeeding that carries only this record's RecordId as its ID; derived
    ''' classes can override this to fill in more.
    ''' </summary>
    Public Overridable Function ConvertToBreastfeeding() As cBreastfeeding
        Dim ConvertBreastFeeding As cBreastfeeding
        ConvertBreastFeeding = New TALMEBEX.ClinicServicesDataModule.[Interface].BusinessEntities.cBreastfeeding
        ConvertBreastFeeding.ID = Me.RecordId
        Return ConvertBreastFeeding
    End Function

    ''' <summary>
    ''' Empty by default, so a derived class that does not override it adds nothing to results.
    ''' </summary>
    <Validators.SelfValidation()>
    Public Overridable Sub Validate(ByVal results As ValidationResults)
    End Sub


End Class
