' Holds one flat snapshot of a participant's certification record (names, address, income, proofs,
' measurements, bloodwork, breastfeeding, pregnancy and risk data) as overridable automatic
' properties, and adds read-only string properties that turn those values into display text. Date
' getters produce short date strings or empty text, code getters resolve stored codes through
' CodeService.GetCodeDescription with a fixed table number, flag getters produce "Yes" or "No",
' and staff-name getters resolve staff Guids through LoginService on every read. Several getters
' cache their last result in private fields, and the writable ones keep a setter value only while
' their source is null. New records come from the isNew constructor; CloneMe copies every stored
' property, and CheckIfSaveNeeded and RemoveUnchanged report the base class's new and changed
' flags.
Imports Microsoft.Practices.EnterpriseLibrary.Validation

Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.CodeController.Services
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

''' <summary>
''' Runtime serialization covers the private caching fields below as well as the automatic-property
''' backing fields, so a deserialized object keeps whatever display strings it had cached.
''' HasSelfValidation tells the Enterprise Library validation block to look for self-validation
''' methods on this type.
''' </summary>
<Serializable()> _
<HasSelfValidation()> _
Public Class cCertificationSnapshot
    Inherits cWICBusinessObject




#Region " Fields"
    Dim _partname As String
    Dim _endstaffname As String
    ''' <summary>
    ''' These staff-name fields hold either a value assigned through the matching property setter or
    ''' the last name fetched from LoginService; each getter overwrites its field whenever the
    ''' related staff Guid has a value.
    ''' </summary>
    Dim _IncStaffName As String
    Dim _Idstaffname As String
    Dim _BWstaffname As String
    Dim _AdjEligStaffname As String
    Dim _Anthrostaffname As String
    Dim _certstaffname As String
    ''' <summary>
    ''' Caches the last trimmed Risks text; it is left as it was, starting as Nothing, whenever
    ''' Risks is empty or Nothing.
    ''' </summary>
    Dim _risktrim As String
    Dim _anthrorecdt As Nullable(Of DateTime) = Nothing
    Dim _anthrocoldt As Nullable(Of DateTime) = Nothing
    Dim _pregeffdt As Nullable(Of DateTime) = Nothing
    Dim _appdt As Nullable(Of DateTime) = Nothing
    Dim _certstartdt As Nullable(Of DateTime) = Nothing
    ''' <summary>
    ''' Holds the certification end date after CertendDt turns it into short-date text and back; it
    ''' keeps its last value between reads.
    ''' </summary>
    Dim _certenddt As Nullable(Of DateTime) = Nothing
    Dim _rishrecdt As Nullable(Of DateTime) = Nothing
    ''' <summary>
    ''' Starts as an empty string and holds either a value given to the setter or the last currency
    ''' text built by the getter.
    ''' </summary>
    Dim _totalYearlyIncomeAmtString As String = String.Empty
    ''' <summary>
    ''' This field and _weightgain cache whole-number copies of PrepregnancyWtLB and
    ''' PregnancyWeightGain, filled only by their getters.
    ''' </summary>
    Dim _prepregnancyweight As Nullable(Of Integer) = Nothing
    Dim _weightgain As Nullable(Of Integer) = Nothing

#End Region
#Region "Constructor"
    ''' <summary>
    ''' When isNew is True, ID and InsertStfpID each receive a freshly generated Guid, InsertDt gets
    ''' the current UTC time and FMem_ID gets the passed member id. When isNew is False only the
    ''' base constructor runs, so fmemid is ignored and ID stays Guid.Empty until something assigns
    ''' it.
    ''' </summary>
    Sub New(ByVal isNew As Boolean, ByVal fmemid As Guid)
        MyBase.New()
        If isNew Then
            _ID = Guid.NewGuid()
            _InsertStfpID = Guid.NewGuid()
            _InsertDt = DateTime.UtcNow
            _FMem_ID = fmemid
            ' The date backing fields are set to Nothing explicitly; on an object just built they
            ' already hold Nothing, so these lines leave the state as it was.
            _AnthCollectedDt = Nothing
            _anthrorecdt = Nothing
            _ApplicationDt = Nothing
            _VOCLastCertBegDt = Nothing
            _VOCLastCertEndDt = Nothing
            _CollectionDt = Nothing
            _BWRecordedDt = Nothing
            _BFRecordedDt = Nothing
            _CategoricalEligibilityEndDt = Nothing
            _CertificationEndDt = Nothing
            _CertificationStartDt = Nothing
            _FAddEffectiveDt = Nothing
            _IncDetailRecordedDt = Nothing
            _MVRecordedDt = Nothing
            _BirthDt = Nothing
            _PTypRecordedDt = Nothing
            _EligRecordedDt = Nothing
            _ActualDeliveryDt = Nothing
            _PregEffectiveDt = Nothing
            _ExpectedDeliveryDt = Nothing
            _LastMenstrualPeriod = Nothing
            _RiskRecordedDt = Nothing
        End If
    End Sub
#End Region
#Region "Properties"
    ''' <summary>
    ''' Date getters of this shape return the date part of the DateTimeOffset in the current
    ''' culture's short date pattern, or an empty string when the value is null. DateTimeOffset.Date
    ''' is the date in the value's own offset, with no conversion to another time zone.
    ''' </summary>
    Public ReadOnly Property ResidencyRecordedDate As String
        Get
            Dim strinvalue As String = String.Empty
            If _ResidencyRecordedDt.HasValue Then
                strinvalue = _ResidencyRecordedDt.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property

    ''' <summary>
    ''' Converts the end date to short-date text, stores it into the DateTime? cache _certenddt
    ''' through VB's implicit conversion, and converts the cache back to text on return, so the
    ''' value passes through the current culture twice. Once the cache is set, later reads return it
    ''' even if CertificationEndDt is then null; the result is empty only while no end date has been
    ''' seen.
    ''' </summary>
    Public ReadOnly Property CertendDt() As String
        Get
            If _CertificationEndDt.HasValue Then
                _certenddt = _CertificationEndDt.Value.Date.ToShortDateString
            End If
            If Not _certenddt.HasValue Then
                Return String.Empty
            End If
            Return _certenddt
        End Get
    End Property
    ''' <summary>
    ''' Convert.ToInt32 rounds a decimal midpoint to the even integer: 150.5 gives 150 and 151.5
    ''' gives 152. The rounded value is cached, so a null PrepregnancyWtLB returns the last rounded
    ''' value, or Nothing if none was ever computed.
    ''' </summary>
    Public ReadOnly Property PrePregnancyWeight As Nullable(Of Integer)
        Get
            If _PrepregnancyWtLB.HasValue Then
                _prepregnancyweight = Convert.ToInt32(_PrepregnancyWtLB.Value)
            End If
            Return _prepregnancyweight
        End Get
    End Property
    ''' <summary>
    ''' Same rounding and caching as PrePregnancyWeight, applied to PregnancyWeightGain: a gain of
    ''' 12.5 gives 12 and 13.5 gives 14.
    ''' </summary>
    Public ReadOnly Property WeightGain As Nullable(Of Integer)
        Get
            If _PregnancyWeightGain.HasValue Then
                _weightgain = Convert.ToInt32(_PregnancyWeightGain.Value)
            End If
            Return _weightgain
        End Get
    End Property
    ''' <summary>
    ''' Whenever TotalYearlyIncomeAmt has a value the getter rebuilds the text with the VB Format
    ''' function and the "currency" style, overwriting any value given to the setter; a setter value
    ''' is returned only while the amount is null.
    ''' </summary>
    Public Property TotalYearlyIncomeAmtString As String
        Get
            If _TotalYearlyIncomeAmt.HasValue Then
                _totalYearlyIncomeAmtString = Format(_TotalYearlyIncomeAmt.Value.ToString, "currency")
            End If
            Return _totalYearlyIncomeAmtString
        End Get
        Set(ByVal value As String)
            _totalYearlyIncomeAmtString = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the DateTimeOffset AnthCollectedDt, not the DateTime AnthCollectedDtDate companion.
    ''' </summary>
    Public ReadOnly Property Anthrocoldt() As String
        Get
            Dim strinvalue As String = String.Empty
            If _AnthCollectedDt.HasValue Then
                strinvalue = _AnthCollectedDt.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property

    ''' <summary>
    ''' Reads AnthRecordedDt; the private field _anthrorecdt plays no part in this result.
    ''' </summary>
    Public ReadOnly Property AnthroRecdt() As String
        Get
            Dim strinvalue As String = String.Empty
            If _AnthRecordedDt.HasValue Then
                strinvalue = _AnthRecordedDt.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property
    ''' <summary>
    ''' Reads RiskRecordedDt, the date that goes with Risks, Risktrim and Highriskval.
    ''' </summary>
    Public ReadOnly Property RiskRecdt() As String
        Get
            Dim strinvalue As String = String.Empty
            If _RiskRecordedDt.HasValue Then
                strinvalue = _RiskRecordedDt.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property

    Public ReadOnly Property PregEffDt() As String
        Get
            Dim strinvalue As String = String.Empty
            If _PregEffectiveDt.HasValue Then
                strinvalue = _PregEffectiveDt.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property


    Public ReadOnly Property CertificationCategory As String
        Get
            Dim selectedvalue As String = String.Empty
            ' A missing CertificationCategoryCd is treated as an empty code. Only "I" and "C"
            ' are mapped, case-sensitively; every other code yields an empty string.
            Select Case If(_CertificationCategoryCd, String.Empty).Trim
                Case "I"
                    selectedvalue = "Infant"
                Case "C"
                    selectedvalue = "Child"
                Case Else
                    selectedvalue = String.Empty
            End Select
            Return selectedvalue
        End Get
    End Property
    Public ReadOnly Property MVRecDt As String
        Get
            Dim strinvalue As String = String.Empty
            If _MVRecordedDt.HasValue Then
                strinvalue = _MVRecordedDt.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property
    Public ReadOnly Property BWRecDt() As String
        Get
            Dim strinvalue As String = String.Empty
            If _BWRecordedDt.HasValue Then
                strinvalue = _BWRecordedDt.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property

    Public ReadOnly Property BFRecDt() As String
        Get
            Dim strinvalue As String = String.Empty
            If _BFRecordedDt.HasValue Then
                strinvalue = _BFRecordedDt.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property

    ''' <summary>
    ''' Pairs with CertendDt, but builds fresh text on each read and keeps no cache, so a null
    ''' CertificationStartDt always gives an empty string.
    ''' </summary>
    Public ReadOnly Property CertstDt() As String
        Get
            Dim strinvalue As String = String.Empty
            If _CertificationStartDt.HasValue Then
                strinvalue = _CertificationStartDt.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property
    ''' <summary>
    ''' BirthDtStr, EDDStr and ADD read the DateTime? Date companions instead of the DateTimeOffset
    ''' values, so they show nothing when only BirthDt, ExpectedDeliveryDt or ActualDeliveryDt is
    ''' filled.
    ''' </summary>
    Public ReadOnly Property BirthDtStr As String
        Get
            Dim strinvalue As String = String.Empty
            If _BirthDtDate.HasValue Then
                strinvalue = _BirthDtDate.Value.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property
    Public ReadOnly Property EDDStr As String
        Get
            Dim strinvalue As String = String.Empty
            If _ExpectedDeliveryDtDate.HasValue Then
                strinvalue = _ExpectedDeliveryDtDate.Value.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property
    ''' <summary>
    ''' Unlike BirthDtStr and EDDStr, this reads the DateTimeOffset LastMenstrualPeriod and takes
    ''' its Date part.
    ''' </summary>
    Public ReadOnly Property LMPStr As String
        Get
            Dim strinvalue As String = String.Empty
            If _LastMenstrualPeriod.HasValue Then
                strinvalue = _LastMenstrualPeriod.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property


    ''' <summary>
    ''' Reads the DateTimeOffset VOCLastCertBegDt; VOCLastCertEndDate does the same for
    ''' VOCLastCertEndDt.
    ''' </summary>
    Public ReadOnly Property VOCLastCertBeginDt() As String
        Get
            Dim strinvalue As String = String.Empty
            If _VOCLastCertBegDt.HasValue Then
                strinvalue = _VOCLastCertBegDt.Value.Date.ToShortDateString
            End If
            Return strinvalue

        End Get
    End Property
    Public ReadOnly Property VOCLastCertEndDate() As String
        Get
            Dim strinvalue As String = String.Empty
            If _VOCLastCertEndDt.HasValue Then
                strinvalue = _VOCLastCertEndDt.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property

    ''' <summary>
    ''' Reads ActualDeliveryDtDate; ToShortDateString alone drops the time of day.
    ''' </summary>
    Public ReadOnly Property ADD As String
        Get
            Dim strinvalue As String = String.Empty
            If _ActualDeliveryDtDate.HasValue Then
                strinvalue = _ActualDeliveryDtDate.Value.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property


    Public ReadOnly Property Appdt() As String
        Get
            Dim strinvalue As String = String.Empty
            If _ApplicationDt.HasValue Then
                strinvalue = _ApplicationDt.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property


    ''' <summary>
    ''' Reads EligRecordedDt, the date recorded with the eligibility fields whose staff name
    ''' AdjEligstaffname shows.
    ''' </summary>
    Public ReadOnly Property Eligrecdtdate As String
        Get
            Dim strinvalue As String = String.Empty
            If _EligRecordedDt.HasValue Then
                strinvalue = _EligRecordedDt.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property

    ''' <summary>
    ''' Strips commas at the ends, then whitespace, in that order. Example: ",A,B," gives "A,B"; but
    ''' ", A, " gives "A," because the trailing comma is hidden behind a space when TrimEnd runs and
    ''' only surfaces after Trim.
    ''' </summary>
    Public ReadOnly Property Risktrim() As String
        Get
            ' VB string comparison treats Nothing as empty, so a null Risks skips the trim instead
            ' of throwing and the earlier cached value is returned.
            If _Risks <> String.Empty Then
                _risktrim = _Risks.TrimEnd(",").TrimStart(",").Trim
            End If
            Return _risktrim
        End Get
    End Property

    ''' <summary>
    ''' Code getters of this shape create a new CodeService on each read and pass a fixed table
    ''' number with the stored code to GetCodeDescription; an empty or Nothing code, which VB's
    ''' &lt;&gt; treats alike, returns an empty string with no lookup.
    ''' </summary>
    Public ReadOnly Property NoBloodTest() As String
        Get
            Dim strinvalue As String = String.Empty
            If _NoTestPerformedCd <> String.Empty Then
                strinvalue = New CodeService().GetCodeDescription(89, _NoTestPerformedCd)
            End If
            Return strinvalue
        End Get
    End Property
    ''' <summary>
    ''' Uses table 30, the same table ProvCertVal uses for CertTypeCd and AppCd uses for
    ''' ApplicationTypeCd.
    ''' </summary>
    Public ReadOnly Property CerttypeValue() As String
        Get
            Dim strinvalue As String = String.Empty
            If _CertTypeCd <> String.Empty Then
                strinvalue = New CodeService().GetCodeDescription(30, _CertTypeCd)
            End If
            Return strinvalue
        End Get
    End Property

    ''' <summary>
    ''' Returns "Yes" only when the description found for CertTypeCd equals the text "Provisional
    ''' Certification" exactly, case included; any other description, or a missing code, gives "No".
    ''' Editing that description in the code table therefore changes this result.
    ''' </summary>
    Public ReadOnly Property ProvCertVal() As String
        Get
            Dim strinvalue As String = String.Empty
            Dim certtypeval As String = String.Empty
            If _CertTypeCd <> String.Empty Then
                certtypeval = New CodeService().GetCodeDescription(30, _CertTypeCd)
            End If
            If certtypeval = "Provisional Certification" Then
                strinvalue = "Yes"
            Else
                strinvalue = "No"
            End If
            Return strinvalue
        End Get
    End Property

    ''' <summary>
    ''' Table 156 with PhysicallySeenCd; a missing code gives an empty string, not "No".
    ''' </summary>
    Public ReadOnly Property Physicalseen() As String
        Get
            Dim strinvalue As String = String.Empty
            If _PhysicallySeenCd <> String.Empty Then
                strinvalue = New CodeService().GetCodeDescription(156, _PhysicallySeenCd)
            End If
            Return strinvalue
        End Get
    End Property
    Public ReadOnly Property AdjElig() As String
        Get
            Dim strinvalue As String = String.Empty
            If _ProofOfAdjunctEligCd <> String.Empty Then
                strinvalue = New CodeService().GetCodeDescription(19, _ProofOfAdjunctEligCd)
            End If
            Return strinvalue
        End Get
    End Property

    Public ReadOnly Property BFAction() As String
        Get
            Dim strinvalue As String = String.Empty
            If _BFActionCd <> String.Empty Then
                strinvalue = New CodeService().GetCodeDescription(34, _BFActionCd)
            End If
            Return strinvalue
        End Get
    End Property

    ''' <summary>
    ''' Three-way result: True gives "Yes", False gives "No", and a null HispanicIn gives an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property Hispval() As String
        Get
            Dim strinvalue As String = String.Empty
            If _HispanicIn.HasValue Then
                If _HispanicIn.Value = True Then
                    strinvalue = "Yes"
                Else
                    strinvalue = "No"
                End If
            End If

            Return strinvalue
        End Get
    End Property
    Public ReadOnly Property Bfnowval() As String
        Get
            Dim strinvalue As String = String.Empty
            ' A missing ParticipantTypeCd is treated as an empty code, so it gives an empty
            ' string as in BfPrevval. Only participant types "C" and "I" get "Yes" or "No"; all
            ' other types give an empty string.
            If If(_ParticipantTypeCd, String.Empty).Trim.ToUpper = "C" Or If(_ParticipantTypeCd, String.Empty).Trim.ToUpper = "I" Then
                If _BFNowIn = True Then
                    strinvalue = "Yes"
                ElseIf _BFNowIn = False Then
                    strinvalue = "No"
                End If
            End If
            Return strinvalue
        End Get
    End Property

    Public ReadOnly Property BfPrevval() As String
        Get
            Dim strinvalue As String = String.Empty
            If Not String.IsNullOrEmpty(_ParticipantTypeCd) Then
                ' ToUpper makes the match case-insensitive, so " c" gives the same answer as "C".
                If _ParticipantTypeCd.Trim.ToUpper = "C" Or _ParticipantTypeCd.Trim.ToUpper = "I" Then
                    If _BFEverIn = True Then
                        strinvalue = "Yes"
                    ElseIf _BFEverIn = False Then
                        strinvalue = "No"
                    End If
                End If
            End If
            Return strinvalue
        End Get
    End Property
    ''' <summary>
    ''' FoodStampIn is non-nullable and defaults to False, so a new object reports "No" here; TANval
    ''' follows the same rule for TANFIn.
    ''' </summary>
    Public ReadOnly Property foodval() As String
        Get
            Dim strinvalue As String
            If _FoodStampIn = True Then
                strinvalue = "Yes"
            ElseIf _FoodStampIn = False Then
                strinvalue = "No"
            Else
                strinvalue = String.Empty
            End If
            Return strinvalue
        End Get
    End Property
    Public ReadOnly Property TANval() As String
        Get
            Dim strinvalue As String
            If _TANFIn = True Then
                strinvalue = "Yes"
            ElseIf _TANFIn = False Then
                strinvalue = "No"
            Else
                strinvalue = String.Empty
            End If
            Return strinvalue
        End Get
    End Property
    ''' <summary>
    ''' MedicalAssistanceIn and HighRiskIn are plain Booleans, so this getter and Highriskval return
    ''' "Yes" or "No".
    ''' </summary>
    Public ReadOnly Property MedicalAssisstanceval() As String
        Get
            Dim strinvalue As String
            If _MedicalAssistanceIn Then
                strinvalue = "Yes"
            ElseIf Not _MedicalAssistanceIn Then
                strinvalue = "No"
            Else
                strinvalue = String.Empty
            End If
            Return strinvalue
        End Get
    End Property
    Public ReadOnly Property Highriskval() As String
        Get
            Dim strinvalue As String
            If _HighRiskIn Then
                strinvalue = "Yes"
            ElseIf Not _HighRiskIn Then
                strinvalue = "No"
            Else
                strinvalue = String.Empty
            End If
            Return strinvalue
        End Get
    End Property

    ''' <summary>
    ''' RegisterIn is non-nullable, so the result is "Yes" or "No" and never empty.
    ''' </summary>
    Public ReadOnly Property RegAlval() As String
        Get
            Dim strinvalue As String
            If _RegisterIn Then
                strinvalue = "Yes"
            Else
                strinvalue = "No"
            End If

            Return strinvalue
        End Get
    End Property
    Public ReadOnly Property formval() As String
        Get
            Dim strinvalue As String
            ' AndAlso keeps .Value from being read when ApplyIn is null, which gives "No".
            ' Otherwise the flag is compared with the text "True" through VB's implicit
            ' conversion, so True gives "Yes" and False gives "No".
            If (_ApplyIn IsNot Nothing) AndAlso _ApplyIn.Value = "True" Then
                strinvalue = "Yes"
            Else
                strinvalue = "No"
            End If
            Return strinvalue
        End Get
    End Property
    Public ReadOnly Property proofidcd() As String
        Get
            Dim strinvalue As String = String.Empty
            If _ProofOfIdentityCd <> String.Empty Then
                strinvalue = New CodeService().GetCodeDescription(110, _ProofOfIdentityCd)
            End If
            Return strinvalue
        End Get
    End Property
    ''' <summary>
    ''' Treats both a null IncDetailRecordedDt and DateTimeOffset.MinValue as no date, returning an
    ''' empty string for either.
    ''' </summary>
    Public ReadOnly Property incdetermRecdtString() As String
        Get
            Dim strinvalue As String = String.Empty
            If _IncDetailRecordedDt.HasValue Then
                If _IncDetailRecordedDt <> DateTimeOffset.MinValue Then
                    strinvalue = _IncDetailRecordedDt.Value.Date.ToShortDateString
                End If
            End If
            Return strinvalue
        End Get
    End Property

    ''' <summary>
    ''' Same rule as incdetermRecdtString, applied to CollectionDt: null or MinValue gives an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property BWColDtString() As String
        Get
            Dim strinvalue As String = String.Empty
            If _CollectionDt.HasValue Then
                If _CollectionDt <> DateTimeOffset.MinValue Then
                    strinvalue = _CollectionDt.Value.Date.ToShortDateString
                End If
            End If
            Return strinvalue
        End Get
    End Property
    ''' <summary>
    ''' Example: Races "A,,B" splits into "A", "" and "B"; the empty piece is skipped, the others
    ''' are looked up in table 158 and appended after ", ", building ", dA, dB", and the final trims
    ''' turn that into "dA, dB".
    ''' </summary>
    Public ReadOnly Property RaceCode() As String
        Get
            Dim strinvalue As String = String.Empty
            If _Races <> String.Empty Then
                Dim arrDocType As String() = _Races.Split(",")
                Dim i As Integer = 0
                If arrDocType.Length > 0 Then
                    For i = 0 To arrDocType.Length - 1
                        Dim strcode As New CodeService
                        ' Length is checked before Trim, so a piece made only of spaces still
                        ' reaches GetCodeDescription, with an empty code.
                        If arrDocType(i).Length > 0 Then
                            strinvalue += ", " & strcode.GetCodeDescription(158, arrDocType(i).Trim())
                        End If 'Length>0
                    Next
                End If 'arrDocType.Length > 0

            End If
            ' TrimStart removes the leading comma and Trim the space after it; an empty Races
            ' never enters the loop and returns an empty string.
            Return strinvalue.TrimStart(",").TrimEnd(",").Trim
        End Get
    End Property
    Public ReadOnly Property proofaddr() As String
        Get
            Dim strinvalue As String = String.Empty
            If _ProofOfAddressCd <> String.Empty Then
                strinvalue = New CodeService().GetCodeDescription(111, _ProofOfAddressCd)
            End If
            Return strinvalue
        End Get
    End Property

    ''' <summary>
    ''' Works like RaceCode with table 72 but has no length check, so every piece, including an
    ''' empty one from a doubled or trailing comma, is sent to GetCodeDescription. Example: "X,Y"
    ''' builds ", dX, dY" and returns "dX, dY".
    ''' </summary>
    Public ReadOnly Property proofinccd() As String
        Get
            Dim strinvalue As String = String.Empty
            If _ProofOfIncCd <> String.Empty Then
                Dim arrDocType As String() = _ProofOfIncCd.Split(",")
                Dim i As Integer = 0
                If arrDocType.Length > 0 Then
                    For i = 0 To arrDocType.Length - 1
                        Dim strcode As New CodeService
                        strinvalue += ", " & strcode.GetCodeDescription(72, arrDocType(i).Trim())

                    Next

                End If
            End If
            Return strinvalue.TrimStart(",").TrimEnd(",").Trim
        End Get
    End Property
    'AppCd
    Public ReadOnly Property AppCd() As String
        Get
            ' Resolves ApplicationTypeCd against table 30, the same table CerttypeValue and
            ' ProvCertVal use for CertTypeCd.
            Dim strinvalue As String = String.Empty
            If _ApplicationTypeCd <> String.Empty Then
                strinvalue = New CodeService().GetCodeDescription(30, _ApplicationTypeCd)
            End If
            Return strinvalue
        End Get
    End Property
    Public ReadOnly Property FIcd() As String
        Get
            Dim strinvalue As String = String.Empty
            ' Table 57 with FIIssuanceCd; an empty code gives an empty string.
            If _FIIssuanceCd <> String.Empty Then
                strinvalue = New CodeService().GetCodeDescription(57, _FIIssuanceCd)
            End If
            Return strinvalue
        End Get
    End Property
    Public ReadOnly Property Category() As String
        Get
            Dim strinvalue As String = String.Empty
            ' Table 1 with ParticipantTypeCd, the same code Bfnowval and BfPrevval compare against
            ' C and I.
            If _ParticipantTypeCd <> String.Empty Then
                strinvalue = New CodeService().GetCodeDescription(1, _ParticipantTypeCd)
            End If
            Return strinvalue
        End Get
    End Property
    Public ReadOnly Property Sex() As String
        Get
            ' Starts as Nothing, so a missing SexCd returns Nothing rather than the empty string
            ' the other code getters return; callers that concatenate or compare should expect
            ' Nothing.
            Dim strinvalue As String = Nothing
            If _SexCd IsNot Nothing AndAlso _SexCd <> String.Empty Then
                strinvalue = New CodeService().GetCodeDescription(133, _SexCd)
            End If
            Return strinvalue
        End Get
    End Property

    Public Property Idstaffname() As String
        Get
            ' For a Guid?, Is Nothing tests for a missing value; the Guid? reaches GetUserName as
            ' a Guid only after this check. Every read with IDStfpID set calls LoginService once
            ' and overwrites the cached name, so a setter value is seen only while IDStfpID is
            ' null.
            If Not _IDStfpID Is Nothing Then
                _Idstaffname = GetUserName(_IDStfpID)
            End If
            Return _Idstaffname

        End Get
        Set(ByVal value As String)
            _Idstaffname = value

        End Set
    End Property

    Public Property Incstaffname() As String
        Get
            ' Same lookup-and-cache pattern as Idstaffname, keyed on IncStfpID, the staff id
            ' stored with the income fields.
            If Not _IncStfpID Is Nothing Then
                _IncStaffName = GetUserName(_IncStfpID)
            End If
            Return _IncStaffName
        End Get
        Set(ByVal value As String)
            _IncStaffName = value
        End Set
    End Property

    Public Property BWstaffname() As String
        Get
            ' Same pattern keyed on BWStfpID, the staff id stored with the bloodwork fields.
            If Not _BWStfpID Is Nothing Then
                _BWstaffname = GetUserName(_BWStfpID)
            End If
            Return _BWstaffname
        End Get
        Set(ByVal value As String)
            _BWstaffname = value
        End Set
    End Property

    Public Property AdjEligstaffname() As String
        Get
            ' Same pattern keyed on EligStfpID, the staff id stored with the eligibility fields.
            If Not _EligStfpID Is Nothing Then
                _AdjEligStaffname = GetUserName(_EligStfpID)
            End If
            Return _AdjEligStaffname
        End Get
        Set(ByVal value As String)
            _AdjEligStaffname = value
        End Set
    End Property


    Public Property Anthrostaffname() As String
        Get
            ' Reads AnthStfpID through the overridable property rather than its backing field, so
            ' a subclass override of AnthStfpID changes which name is shown; Certstaffname does
            ' the same with CertStfpID.
            If Not AnthStfpID Is Nothing Then
                _Anthrostaffname = GetUserName(AnthStfpID)
            End If
            Return _Anthrostaffname
        End Get
        Set(ByVal value As String)
            _Anthrostaffname = value
        End Set
    End Property


    Public Property Certstaffname() As String
        Get
            If Not CertStfpID Is Nothing Then
                _certstaffname = GetUserName(CertStfpID)
            End If
            Return _certstaffname
        End Get
        Set(ByVal value As String)
            _certstaffname = value
        End Set
    End Property

    ''' <summary>
    ''' Creates a new LoginService on each call and returns its answer for the Guid unchanged;
    ''' because the staff-name getters call this on every read, each read costs one login-service
    ''' lookup.
    ''' </summary>
    Private Function GetUserName(ByVal id As Guid) As String
        Dim _name As String = String.Empty
        Dim login As ILoginService = New LoginService
        _name = login.GetUserName(id)
        Return _name
    End Function

    Public ReadOnly Property AddressEffectiveDt() As String
        Get
            Dim strinvalue As String = String.Empty
            ' Reads FAddEffectiveDt, the date stored with the address fields.
            If _FAddEffectiveDt.HasValue Then
                strinvalue = _FAddEffectiveDt.Value.Date.ToShortDateString
            End If
            Return strinvalue
        End Get
    End Property


    ''' <summary>
    ''' Joins the PG first and last names with one space. Example: first "A" with last Nothing gives
    ''' "A " with a trailing space; first Nothing with last "B" gives "B"; both Nothing give an
    ''' empty string.
    ''' </summary>
    Public ReadOnly Property EndorserName() As String
        Get
            Dim strinvalue As String = String.Empty
            If PGFirstName IsNot Nothing Then
                strinvalue = PGFirstName & " "
            End If
            If PGLastName IsNot Nothing Then
                strinvalue += (PGLastName)
            End If
            Return strinvalue

        End Get
    End Property
#End Region
#Region "filerds"
    ''' <summary>
    ''' Leaves every property at its default, ID included as Guid.Empty; CloneMe uses this
    ''' constructor and then fills each stored property through its object initializer.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub
#End Region
#Region " Automatic Properties"

    ''' <summary>
    ''' Most stored dates come as three properties: a DateTimeOffset value, an AsSaved companion and
    ''' a DateTime Date companion. The display getters read the DateTimeOffset value, except
    ''' BirthDtStr, EDDStr and ADD, which read the Date companions.
    ''' </summary>
    Public Overridable Property ID As Guid

    ''' <summary>
    ''' Set by the isNew constructor from its fmemid argument, or copied by CloneMe.
    ''' </summary>
    Public Overridable Property FMem_ID As Guid?

    Public Overridable Property AnthCollectedDt As DateTimeOffset?

    Public Overridable Property AnthCollectedDtAsSaved As DateTimeOffset?

    Public Overridable Property AnthCollectedDtDate As DateTime?

    Public Overridable Property HeightInches As Decimal?

    Public Overridable Property BirthHeightInches As Decimal?

    Public Overridable Property BirthWeightLBS As Decimal?

    Public Overridable Property AnthRecordedDt As DateTimeOffset?

    Public Overridable Property AnthRecordedDtAsSaved As DateTimeOffset?

    Public Overridable Property AnthRecordedDtDate As DateTime?

    Public Overridable Property WeightLBS As Decimal?

    Public Overridable Property AnthStfpID As Guid?

    Public Overridable Property ApplicationDt As DateTimeOffset?

    Public Overridable Property ApplicationDtAsSaved As DateTimeOffset?

    Public Overridable Property ApplicationDtDate As DateTime?

    Public Overridable Property ApplicationTypeCd As String

    Public Overridable Property VOCLastCertBegDt As DateTimeOffset?

    Public Overridable Property VOCLastCertBegDtAsSaved As DateTimeOffset?

    Public Overridable Property VOCLastCertBegDtDate As DateTime?

    Public Overridable Property VOCLastCertEndDt As DateTimeOffset?

    Public Overridable Property VOCLastCertEndDtAsSaved As DateTimeOffset?

    Public Overridable Property VOCLastCertEndDtDate As DateTime?

    Public Overridable Property CollectionDt As DateTimeOffset?

    Public Overridable Property CollectionDtAsSaved As DateTimeOffset?

    Public Overridable Property CollectionDtDate As DateTime?

    Public Overridable Property Hematocrit As Decimal?

    Public Overridable Property Hemoglobin As Decimal?

    Public Overridable Property NoTestPerformedCd As String

    Public Overridable Property BWStfpID As Guid?

    Public Overridable Property BWRecordedDt As DateTimeOffset?

    Public Overridable Property BWRecordedDtAsSaved As DateTimeOffset?

    Public Overridable Property BWRecordedDtDate As DateTime?

    ''' <summary>
    ''' BFEverIn and BFNowIn are non-nullable, so BfPrevval and Bfnowval never see an unknown state
    ''' for participant types C and I.
    ''' </summary>
    Public Overridable Property BFEverIn As Boolean

    Public Overridable Property BFNowIn As Boolean

    Public Overridable Property BFActionCd As String

    Public Overridable Property CategoricalEligibilityEndDt As DateTimeOffset?

    Public Overridable Property CategoricalEligibilityEndDtAsSaved As DateTimeOffset?

    Public Overridable Property CategoricalEligibilityEndDtDate As DateTime?

    Public Overridable Property CertificationEndDt As DateTimeOffset?

    Public Overridable Property CertificationEndDtAsSaved As DateTimeOffset?

    Public Overridable Property CertificationEndDtDate As DateTime?

    Public Overridable Property CertStfpID As Guid?

    Public Overridable Property CertificationStartDt As DateTimeOffset?

    Public Overridable Property CertificationStartDtAsSaved As DateTimeOffset?

    Public Overridable Property CertificationStartDtDate As DateTime?

    Public Overridable Property CertTypeCd As String

    Public Overridable Property CertificationCategoryCd As String

    Public Overridable Property City As String

    Public Overridable Property CountyNm As String

    Public Overridable Property FAddEffectiveDt As DateTimeOffset?

    Public Overridable Property FAddEffectiveDtAsSaved As DateTimeOffset?

    Public Overridable Property FAddEffectiveDtDate As DateTime?

    Public Overridable Property State As String

    Public Overridable Property StreetAddrLine1 As String

    Public Overridable Property ZipCode As String

    Public Overridable Property FFMemberID As Integer?

    Public Overridable Property FirstName As String

    Public Overridable Property LastName As String

    Public Overridable Property PGFirstName As String

    Public Overridable Property PGLastName As String

    Public Overridable Property IncomeFamilyDesc As String

    Public Overridable Property TotalYearlyIncomeAmt As Decimal?

    Public Overridable Property HouseholdSizeNr As Short?

    Public Overridable Property ProofOfAddressCd As String

    Public Overridable Property IncDetailRecordedDt As DateTimeOffset?

    Public Overridable Property IncDetailRecordedDtAsSaved As DateTimeOffset?

    Public Overridable Property IncDetailRecordedDtDate As DateTime?

    Public Overridable Property ProofOfIncCd As String

    Public Overridable Property IncStfpID As Guid?

    ''' <summary>
    ''' ApplyIn and HispanicIn are the nullable flags; formval maps a null ApplyIn to "No", while
    ''' Hispval maps a null HispanicIn to an empty string.
    ''' </summary>
    Public Overridable Property ApplyIn As Boolean?

    Public Overridable Property RegisterIn As Boolean

    Public Overridable Property MVRecordedDt As DateTimeOffset?

    Public Overridable Property MVRecordedDtAsSaved As DateTimeOffset?

    Public Overridable Property MVRecordedDtDate As DateTime?

    Public Overridable Property FIIssuanceCd As String

    Public Overridable Property HispanicIn As Boolean?

    Public Overridable Property SexCd As String

    Public Overridable Property FoodStampIn As Boolean

    Public Overridable Property MedicalAssistanceIn As Boolean

    Public Overridable Property MedicalAssistanceID As String

    Public Overridable Property EligStfpID As Guid?

    Public Overridable Property ParticipantTypeCd As String

    Public Overridable Property PTypRecordedDt As DateTimeOffset?

    Public Overridable Property PTypRecordedDtAsSaved As DateTimeOffset?

    Public Overridable Property PTypRecordedDtDate As DateTime?

    Public Overridable Property PhysicallySeenCd As String

    Public Overridable Property ProofOfAdjunctEligCd As String

    Public Overridable Property ProofOfIdentityCd As String

    Public Overridable Property IDStfpID As Guid?

    Public Overridable Property EligRecordedDt As DateTimeOffset?

    Public Overridable Property EligRecordedDtAsSaved As DateTimeOffset?

    Public Overridable Property EligRecordedDtDate As DateTime?

    Public Overridable Property TANFIn As Boolean

    Public Overridable Property ActualDeliveryDt As DateTimeOffset?

    Public Overridable Property ActualDeliveryDtAsSaved As DateTimeOffset?

    Public Overridable Property ActualDeliveryDtDate As DateTime?

    Public Overridable Property PregEffectiveDt As DateTimeOffset?

    Public Overridable Property PregEffectiveDtAsSaved As DateTimeOffset?

    Public Overridable Property PregEffectiveDtDate As DateTime?

    Public Overridable Property ExpectedDeliveryDt As DateTimeOffset?

    Public Overridable Property ExpectedDeliveryDtAsSaved As DateTimeOffset?

    Public Overridable Property ExpectedDeliveryDtDate As DateTime?

    Public Overridable Property PrepregnancyWtLB As Decimal?

    Public Overridable Property PregnancyWeightGain As Decimal?

    Public Overridable Property RiskRecordedDt As DateTimeOffset?

    Public Overridable Property RiskRecordedDtAsSaved As DateTimeOffset?

    Public Overridable Property RiskRecordedDtDate As DateTime?

    ''' <summary>
    ''' Risktrim strips commas and whitespace from both ends of this text for display.
    ''' </summary>
    Public Overridable Property Risks As String

    Public Overridable Property HighRiskIn As Boolean

    Public Overridable Property Priority As Byte?

    ''' <summary>
    ''' RaceCode splits this text on commas and resolves each piece in table 158.
    ''' </summary>
    Public Overridable Property Races As String

    Public Overridable Property ModelRxName As String

    ''' <summary>
    ''' InsertStfpID and InsertDt are set only by the isNew constructor, or copied by CloneMe.
    ''' </summary>
    Public Overridable Property InsertStfpID As Guid

    Public Overridable Property InsertDt As DateTime

    Public Overridable Property ResidencyRecordedDt As DateTimeOffset?

    Public Overridable Property ResidencyRecordedDtAsSaved As DateTimeOffset?

    Public Overridable Property ResidencyRecordedDtDate As DateTime?

    Public Overridable Property BFRecordedDt As DateTimeOffset?

    Public Overridable Property BFRecordedDtAsSaved As DateTimeOffset?

    Public Overridable Property BFRecordedDtDate As DateTime?

    Public Overridable Property LastMenstrualPeriod As DateTimeOffset?

    Public Overridable Property LastMenstrualPeriodAsSaved As DateTimeOffset?

    Public Overridable Property LastMenstrualPeriodDate As DateTime?

    Public Overridable Property BirthDt As DateTimeOffset?

    Public Overridable Property BirthDtAsSaved As DateTimeOffset?

    Public Overridable Property BirthDtDate As DateTime?

    Public Overridable Property GestationalAgeAdjustmentWeek As Decimal?

#End Region

#Region " Functions "

    '/// <summary>
    '/// Used to test if item is changed or is new. Informs if the parent container needs to be saved.
    '/// </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        ' True for a new object or one the base class marks as changed; both flags come from
        ' cWICBusinessObject.
        Return isNew OrElse isChanged
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        ' Exact negation of CheckIfSaveNeeded: True only when the object is neither new nor
        ' changed.
        Return Not (isNew OrElse isChanged)
    End Function


    '/// <summary>
    '/// Creates a clone of the cCertificationSnapshot object
    '/// </summary>
    Public Overridable Function CloneMe() As cCertificationSnapshot
        ' Copies the backing field of every automatic property into a new object made by the
        ' parameterless constructor, so the clone keeps the same ID. The private display caches,
        ' and values given to the staff-name or income-text setters, are not copied; the getters
        ' rebuild them from the copied properties where a source value exists. Base-class state
        ' such as the new and changed flags is whatever the parameterless constructor leaves.
        Return New cCertificationSnapshot With {.ID = _ID, .FMem_ID = _FMem_ID, .AnthCollectedDt = _AnthCollectedDt, .AnthCollectedDtAsSaved = _AnthCollectedDtAsSaved, .AnthCollectedDtDate = _AnthCollectedDtDate, .HeightInches = _HeightInches, .BirthHeightInches = _BirthHeightInches, .BirthWeightLBS = _BirthWeightLBS, .AnthRecordedDt = _AnthRecordedDt, .AnthRecordedDtAsSaved = _AnthRecordedDtAsSaved, .AnthRecordedDtDate = _AnthRecordedDtDate, .WeightLBS = _WeightLBS, .AnthStfpID = _AnthStfpID, .ApplicationDt = _ApplicationDt, .ApplicationDtAsSaved = _ApplicationDtAsSaved, .ApplicationDtDate = _ApplicationDtDate, .ApplicationTypeCd = _ApplicationTypeCd, .VOCLastCertBegDt = _VOCLastCertBegDt, .VOCLastCertBegDtAsSaved = _VOCLastCertBegDtAsSaved, .VOCLastCertBegDtDate = _VOCLastCertBegDtDate, .VOCLastCertEndDt = _VOCLastCertEndDt, .VOCLastCertEndDtAsSaved = _VOCLastCertEndDtAsSaved, .VOCLastCertEndDtDate = _VOCLastCertEndDtDate, .CollectionDt = _CollectionDt, .CollectionDtAsSaved = _CollectionDtAsSaved, .CollectionDtDate = _CollectionDtDate, .Hematocrit = _Hematocrit, .Hemoglobin = _Hemoglobin, .NoTestPerformedCd = _NoTestPerformedCd, .BWStfpID = _BWStfpID, .BWRecordedDt = _BWRecordedDt, .BWRecordedDtAsSaved = _BWRecordedDtAsSaved, .BWRecordedDtDate = _BWRecordedDtDate, .BFEverIn = _BFEverIn, .BFNowIn = _BFNowIn, .BFActionCd = _BFActionCd, .CategoricalEligibilityEndDt = _CategoricalEligibilityEndDt, .CategoricalEligibilityEndDtAsSaved = _CategoricalEligibilityEndDtAsSaved, .CategoricalEligibilityEndDtDate = _CategoricalEligibilityEndDtDate, .CertificationEndDt = _CertificationEndDt, .CertificationEndDtAsSaved = _CertificationEndDtAsSaved, .CertificationEndDtDate = _CertificationEndDtDate, .CertStfpID = _CertStfpID, .CertificationStartDt = _CertificationStartDt, .CertificationStartDtAsSaved = _CertificationStartDtAsSaved, .CertificationStartDtDate = _CertificationStartDtDate, .CertTypeCd = _CertTypeCd, .CertificationCategoryCd = _CertificationCategoryCd, .City = _City, .CountyNm = _CountyNm, .FAddEffectiveDt = _FAddEffectiveDt, .FAddEffectiveDtAsSaved = _FAddEffectiveDtAsSaved, .FAddEffectiveDtDate = _FAddEffectiveDtDate, .State = _State, .StreetAddrLine1 = _StreetAddrLine1, .ZipCode = _ZipCode, .FFMemberID = _FFMemberID, .FirstName = _FirstName, .LastName = _LastName, .PGFirstName = _PGFirstName, .PGLastName = _PGLastName, .IncomeFamilyDesc = _IncomeFamilyDesc, .TotalYearlyIncomeAmt = _TotalYearlyIncomeAmt, .HouseholdSizeNr = _HouseholdSizeNr, .ProofOfAddressCd = _ProofOfAddressCd, .IncDetailRecordedDt = _IncDetailRecordedDt, .IncDetailRecordedDtAsSaved = _IncDetailRecordedDtAsSaved, .IncDetailRecordedDtDate = _IncDetailRecordedDtDate, .ProofOfIncCd = _ProofOfIncCd, .IncStfpID = _IncStfpID, .ApplyIn = _ApplyIn, .RegisterIn = _RegisterIn, .MVRecordedDt = _MVRecordedDt, .MVRecordedDtAsSaved = _MVRecordedDtAsSaved, .MVRecordedDtDate = _MVRecordedDtDate, .FIIssuanceCd = _FIIssuanceCd, .HispanicIn = _HispanicIn, .SexCd = _SexCd, .FoodStampIn = _FoodStampIn, .MedicalAssistanceIn = _MedicalAssistanceIn, .MedicalAssistanceID = _MedicalAssistanceID, .EligStfpID = _EligStfpID, .ParticipantTypeCd = _ParticipantTypeCd, .PTypRecordedDt = _PTypRecordedDt, .PTypRecordedDtAsSaved = _PTypRecordedDtAsSaved, .PTypRecordedDtDate = _PTypRecordedDtDate, .PhysicallySeenCd = _PhysicallySeenCd, .ProofOfAdjunctEligCd = _ProofOfAdjunctEligCd, .ProofOfIdentityCd = _ProofOfIdentityCd, .IDStfpID = _IDStfpID, .EligRecordedDt = _EligRecordedDt, .EligRecordedDtAsSaved = _EligRecordedDtAsSaved, .EligRecordedDtDate = _EligRecordedDtDate, .TANFIn = _TANFIn, .ActualDeliveryDt = _ActualDeliveryDt, .ActualDeliveryDtAsSaved = _ActualDeliveryDtAsSaved, .ActualDeliveryDtDate = _ActualDeliveryDtDate, .PregEffectiveDt = _PregEffectiveDt, .PregEffectiveDtAsSaved = _PregEffectiveDtAsSaved, .PregEffectiveDtDate = _PregEffectiveDtDate, .ExpectedDeliveryDt = _ExpectedDeliveryDt, .ExpectedDeliveryDtAsSaved = _ExpectedDeliveryDtAsSaved, .ExpectedDeliveryDtDate = _ExpectedDeliveryDtDate, .PrepregnancyWtLB = _PrepregnancyWtLB, .PregnancyWeightGain = _PregnancyWeightGain, .RiskRecordedDt = _RiskRecordedDt, .RiskRecordedDtAsSaved = _RiskRecordedDtAsSaved, .RiskRecordedDtDate = _RiskRecordedDtDate, .Risks = _Risks, .HighRiskIn = _HighRiskIn, .Priority = _Priority, .Races = _Races, .ModelRxName = _ModelRxName, .InsertStfpID = _InsertStfpID, .InsertDt = _InsertDt, .ResidencyRecordedDt = _ResidencyRecordedDt, .ResidencyRecordedDtAsSaved = _ResidencyRecordedDtAsSaved, .ResidencyRecordedDtDate = _ResidencyRecordedDtDate, .BFRecordedDt = _BFRecordedDt, .BFRecordedDtAsSaved = _BFRecordedDtAsSaved, .BFRecordedDtDate = _BFRecordedDtDate, .LastMenstrualPeriod = _LastMenstrualPeriod, .LastMenstrualPeriodAsSaved = _LastMenstrualPeriodAsSaved, .LastMenstrualPeriodDate = _LastMenstrualPeriodDate, .BirthDt = _BirthDt, .BirthDtAsSaved = _BirthDtAsSaved, .BirthDtDate = _BirthDtDate, .GestationalAgeAdjustmentWeek = _GestationalAgeAdjustmentWeek}
    End Function
#End Region

End Class
