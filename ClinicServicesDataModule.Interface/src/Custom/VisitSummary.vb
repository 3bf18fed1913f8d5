Namespace Custom
    ''' <summary>
    ''' Display-ready visit data. Most values are preformatted strings; sort or compare on
    ''' RecordDateAsDate and AgeInYears instead.
    ''' </summary>
    Public Class VisitSummary
        ''' <summary>
        ''' The label texts default to fixed captions and can be replaced for each summary.
        ''' </summary>
        Public Property WeightForHeightLabelText As String = "Weight for Height/Length:"
        ''' <summary>
        ''' A default caption like the one above; a caller may replace it for each summary.
        ''' </summary>
        Public Property HeightLabelText As String = "Height/Length:"
        ''' <summary>
        ''' Defaults to False when not assigned, as does MeasurementBefore24Months.
        ''' </summary>
        Public Property AnthroExists As Boolean
        Public Property MeasurementBefore24Months As Boolean
        Public Property LengthForAgeLabelText As String = "Length/Stature for Age:"
        ''' <summary>
        ''' Defaults to DateTime.MinValue until set, and nothing ties it to RecordDate, so both must
        ''' be assigned for the display and the sort order to agree.
        ''' </summary>
        Public Property RecordDateAsDate As DateTime
        ''' <summary>
        ''' Defaults to 0; it is not derived from Age or BirthDt, so whoever fills the summary keeps
        ''' them consistent.
        ''' </summary>
        Public Property AgeInYears As Integer
        Public Property LAAndClinicIds As String
        Public Property FFFamilyId As String
        Public Property FFMemberId As String
        ''' <summary>
        ''' Stored as text, so comparing two values orders them by characters rather than by date.
        ''' </summary>
        Public Property BirthDt As String
        Public Property ParticipantName As String
        ''' <summary>
        ''' String properties without an initializer stay Nothing, not empty, until assigned.
        ''' </summary>
        Public Property RecordDate() As String
        Public Property AppointmentType() As String
        Public Property MedicalAssistanceId() As String
        Public Property Age() As String
        Public Property Height() As String
        Public Property Weight() As String
        Public Property Bmi() As String
        Public Property WeightForAge() As String
        Public Property StatureForAge() As String
        Public Property WeightForHeight() As String
        Public Property BmiForAge() As String
        Public Property Hemoglobin() As String
        Public Property Risks() As String
        Public Property NETopicsCovered() As String
        Public Property Referrals() As String
        Public Property CertificationStartDate() As String
        Public Property CertificationEndDate() As String
        Public Property CertificationCategory() As String
        Public Property FoodPackageIssued() As String
    End Class
End Namespace
