' Serializable list-row object holding identifiers, name parts, phone and zip fields, status codes
' and several dates, each date kept as a value, a saved value and a plain date. Its save check and
' removal check read only the isNew and isChanged flags and are exact opposites, and CloneMe
' copies every property this class declares, one assignment each.
Imports TALMEBEX
Imports Microsoft.Practices.EnterpriseLibrary.Validation

<Serializable()>
<Validators.HasSelfValidation()>
Public Class cStatewideList
    Inherits TALMEBEX.Infrastructure.[Interface].BusinessEntities.cWICBusinessObject

    ' FOR LIST RETRIEVAL ONLY

    Public Overridable Property ID As Guid
    ''' <summary>
    ''' Not nullable, so an unset FFMemberID reads as 0, unlike the nullable family, clinic and
    ''' other IDs, which read as Nothing.
    ''' </summary>
    Public Overridable Property FFMemberID As Integer
    Public Overridable Property FFFamilyID As Integer?
    Public Overridable Property FFClinicID As Integer?
    Public Overridable Property FirstName As String
    Public Overridable Property MiddleName As String
    Public Overridable Property LastName As String
    Public Overridable Property LastNameSuffix As String
    Public Overridable Property ParticipantTypeCd As String
    Public Overridable Property WICStatusCd As String
    Public Overridable Property SexCd As String
    Public Overridable Property ApplicationTypeCd As String
    Public Overridable Property ZipCode As String
    Public Overridable Property HomePhoneAreaCd As String
    Public Overridable Property HomePhoneNr As String
    Public Overridable Property FIIssuanceCd As String
    Public Overridable Property PGFirstName As String
    Public Overridable Property PGMiddleName As String
    Public Overridable Property PGLastName As String
    Public Overridable Property PGLastNameSuffix As String
    Public Overridable Property PGFFMemberID As Integer?
    ''' <summary>
    ''' A nullable Int16, so a present value is limited to -32768 through 32767.
    ''' </summary>
    Public Overridable Property FFLocalAgencyID As Int16?
    ''' <summary>
    ''' Held as a Decimal, so any leading zeros in a card number are not kept.
    ''' </summary>
    Public Overridable Property EBTCardNr As Decimal?

    Public Overridable Property InsertDt As DateTime
    ''' <summary>
    ''' Each date comes as a trio: the DateTimeOffset value, an AsSaved copy and a DateTime date.
    ''' They are independent auto-properties, and nothing in this class keeps them in step.
    ''' </summary>
    Public Overridable Property RecordedDt As DateTimeOffset?
    Public Overridable Property RecordedDtAsSaved As DateTimeOffset?
    Public Overridable Property RecordedDtDate As DateTime?
    Public Overridable Property FirstUseDt As DateTimeOffset?
    Public Overridable Property FirstUseDtAsSaved As DateTimeOffset?
    Public Overridable Property FirstUseDtDate As DateTime?
    Public Overridable Property LastUseDt As DateTimeOffset?
    Public Overridable Property LastUseDtAsSaved As DateTimeOffset?
    Public Overridable Property LastUseDtDate As DateTime?
    Public Overridable Property CertificationEndDt As DateTimeOffset?
    Public Overridable Property CertificationEndDtAsSaved As DateTimeOffset?
    Public Overridable Property CertificationEndDtDate As DateTime?
    Public Overridable Property CategoricalEligibilityEndDt As DateTimeOffset?
    Public Overridable Property CategoricalEligibilityEndDtAsSaved As DateTimeOffset?
    Public Overridable Property CategoricalEligibilityEndDtDate As DateTime?
    Public Overridable Property BirthDt As DateTimeOffset?
    Public Overridable Property BirthDtAsSaved As DateTimeOffset?
    Public Overridable Property BirthDtDate As DateTime?


    ''' <summary>
    ''' True for a new or changed row; the result depends only on the object's own flags, since it
    ''' has no child lists.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return isNew OrElse isChanged
    End Function

    ''' <summary>
    ''' Returns the opposite of the same isNew and isChanged test, so a row is removable exactly
    ''' when no save is needed.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Copies each property one by one, so a property added to the class must also be added here or
    ''' the clone will keep its default. All copied values are strings or value types, so the clone
    ''' shares no mutable data with this object. Base-class state such as isNew and isChanged is not
    ''' assigned here.
    ''' </summary>
    Public Overridable Function CloneMe() As cStatewideList
        Dim CloneObject As New cStatewideList
        With Me
            CloneObject.ID = .ID
            CloneObject.FFMemberID = .FFMemberID
            CloneObject.FFFamilyID = .FFFamilyID
            CloneObject.FFClinicID = .FFClinicID
            CloneObject.FirstName = .FirstName
            CloneObject.MiddleName = .MiddleName
            CloneObject.LastName = .LastName
            CloneObject.LastNameSuffix = .LastNameSuffix
            CloneObject.ParticipantTypeCd = .ParticipantTypeCd
            CloneObject.WICStatusCd = .WICStatusCd
            CloneObject.SexCd = .SexCd
            CloneObject.ApplicationTypeCd = .ApplicationTypeCd
            CloneObject.ZipCode = .ZipCode
            CloneObject.HomePhoneAreaCd = .HomePhoneAreaCd
            CloneObject.HomePhoneNr = .HomePhoneNr
            CloneObject.FIIssuanceCd = .FIIssuanceCd
            CloneObject.PGFirstName = .PGFirstName
            CloneObject.PGMiddleName = .PGMiddleName
            CloneObject.PGLastName = .PGLastName
            CloneObject.PGLastNameSuffix = .PGLastNameSuffix
            CloneObject.PGFFMemberID = .PGFFMemberID
            CloneObject.FFLocalAgencyID = .FFLocalAgencyID
            CloneObject.EBTCardNr = .EBTCardNr

            CloneObject.InsertDt = .InsertDt

            ' The three forms of each date are copied together, so the clone keeps whatever
            ' differences exist between the value, the saved value and the date.
            CloneObject.RecordedDt = .RecordedDt
            CloneObject.RecordedDtAsSaved = .RecordedDtAsSaved
            CloneObject.RecordedDtDate = .RecordedDtDate

            CloneObject.FirstUseDt = .FirstUseDt
            CloneObject.FirstUseDtAsSaved = .FirstUseDtAsSaved
            CloneObject.FirstUseDtDate = .FirstUseDtDate

            CloneObject.LastUseDt = .LastUseDt
            CloneObject.LastUseDtAsSaved = .LastUseDtAsSaved
            CloneObject.LastUseDtDate = .LastUseDtDate


            CloneObject.CertificationEndDt = .CertificationEndDt
            CloneObject.CertificationEndDtAsSaved = .CertificationEndDtAsSaved
            CloneObject.CertificationEndDtDate = .CertificationEndDtDate

            CloneObject.CategoricalEligibilityEndDt = .CategoricalEligibilityEndDt
            CloneObject.CategoricalEligibilityEndDtAsSaved = .CategoricalEligibilityEndDtAsSaved
            CloneObject.CategoricalEligibilityEndDtDate = .CategoricalEligibilityEndDtDate

            CloneObject.BirthDt = .BirthDt
            CloneObject.BirthDtAsSaved = .BirthDtAsSaved
            CloneObject.BirthDtDate = .BirthDtDate
        End With
        Return CloneObject
    End Function

End Class
