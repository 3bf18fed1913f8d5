' Holds three string values, LaClinicID, FFFamilyID and Endorser, on a serializable subclass of
' cWICBusinessObject. Each Overridable property stores and returns its value unchanged, and the
' parameterless constructor leaves all three as Nothing.
Namespace Custom
<Serializable(), Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
Public Class BenefitFamilyToolstrip
    Inherits Infrastructure.Interface.BusinessEntities.cWICBusinessObject

	Private _LaClinicID As String
	Private _FFFamilyID As String
	Private _Endorser As String

	Public Sub New()
	End Sub
	Public Overridable Property LaClinicID() As String
		Get
			Return Me._LaClinicID
		End Get
		Set(ByVal value As String)
			Me._LaClinicID = value
		End Set
	End Property
	Public Overridable Property FFFamilyID() As String
		Get
			Return Me._FFFamilyID
		End Get
		Set(ByVal value As String)
			Me._FFFamilyID = value
		End Set
	End Property
	Public Overridable Property Endorser() As String
		Get
			Return Me._Endorser
		End Get
		Set(ByVal value As String)
			Me._Endorser = value
		End Set
	End Property
End Class
End Namespace
