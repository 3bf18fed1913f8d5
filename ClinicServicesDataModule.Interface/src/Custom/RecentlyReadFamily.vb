' Plain data holder that pairs a display string with benefit family, local agency and clinic ids
' and an investigator code.
Namespace Custom
    Public Class RecentlyReadFamily
        ''' <summary>
        ''' The constructor fills the backing fields directly and checks no argument. Every property
        ''' stays writable afterwards.
        ''' </summary>
        Sub New(ByVal benefitFamilyId As Guid, ByVal localAgencyId As Guid, ByVal clinicId As Guid, ByVal displayValue As String, ByVal investigatorCode As String)
            _benefitFamilyId = benefitFamilyId
            _localAgencyId = localAgencyId
            _clinicId = clinicId
            _displayValue = displayValue
            _investigatorCode = investigatorCode
        End Sub
        Public Property DisplayValue() As String
        Public Property BenefitFamilyId() As Guid
        Public Property LocalAgencyId() As Guid
        Public Property ClinicId() As Guid
        Public Property InvestigatorCode() As String
    End Class
End Namespace
