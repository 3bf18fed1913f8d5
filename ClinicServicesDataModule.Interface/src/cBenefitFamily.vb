' Holds one benefit family's own fields and its child collections (members with their
' participants, clinics, addresses, income families, referrals, residencies, motor voter records,
' appointment history, signature images, scanned documents and more), and derives "current" views
' from them. Most derived properties rescan the child lists on each access and choose the latest
' record by an effective or recorded date, breaking ties on insert time, so their results follow
' the lists as they stand at that moment. The phone properties turn masked UI text or raw stored
' text into separate area-code and number fields, and the Allow* flags are inverted views of the
' stored DoNot* flags. Validate runs through the Enterprise Library self-validation attributes,
' while CheckIfSaveNeeded, RemoveUnchanged and CloneMe walk every child list and its deleted
' counterpart in the same fixed order.
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.WICExtensions
Imports TALMEBEX.SignatureCaptureController.Interface.BusinessEntities

''' <summary>
''' HasSelfValidation tells the Enterprise Library Validation block to look for methods marked
''' SelfValidation on this class, which here is Validate; Serializable lets the whole object graph,
''' child lists included, be serialized with it.
''' </summary>
<Serializable()> _
<Validators.HasSelfValidation()> _
Public Class cBenefitFamily
    Inherits cWICBusinessObject

#Region "Constructor"

    ''' <summary>
    ''' Creates the entity, and when isNew is True also stamps the identity and audit fields. With
    ''' isNew False nothing is assigned here, so ID stays Guid.Empty and the timestamps stay at
    ''' their defaults until a loader or CloneMe sets them.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean)
        MyBase.New()

        ' A new family gets a fresh Guid, insert and modify times taken from the same UTC clock,
        ' and the default output language code "ENGL", which Validate then finds non-empty for its
        ' printouts language check.
        If isNew Then
            Dim newGuid As Guid
            newGuid = Guid.NewGuid
            Me._ID = newGuid
            Me._InsertDt = DateTime.UtcNow
            Me._ModifyDt = DateTime.UtcNow
            Me._OutputLanguageCd = "ENGL"

        End If
    End Sub

    ''' <summary>
    ''' Chains to the first constructor, so the Guid and timestamps are set first; the external
    ''' family number is stored only for a new entity, and with isNew False the FFFamilyId argument
    ''' is ignored.
    ''' </summary>
    Public Sub New(ByVal isNew As Boolean, ByVal FFFamilyId As Integer)
        Me.New(isNew)
        If isNew Then
            Me._FFFamilyID = FFFamilyId
        End If
    End Sub


#End Region

#Region " Public Properties "
    ''' <summary>
    ''' Gets Acitve Income Famile List
    ''' </summary> 
    Public ReadOnly Property ActiveIncomeFamilyList() As ClientList(Of cIncomeFamily)
        Get
            Dim tempDtoCollection As New ClientList(Of cIncomeFamily)
            ' Treats an income family as active when its EndDt has no value, or its date part
            ' equals Date.MinValue, so a stored minimum date counts as open-ended. The result is a
            ' fresh list, so adding to or removing from it leaves cIncomeFamilyList untouched.
            tempDtoCollection.AddRange(Me.cIncomeFamilyList.Where(Function(thisIncF) Not thisIncF.EndDt.HasValue OrElse (thisIncF.EndDt.Value.Date.Equals(Date.MinValue.Date))))

            Return tempDtoCollection

        End Get
    End Property
    ''' <summary>
    ''' Gets ClientList of signees
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Property Signees() As ClientList(Of Signee)
        Get
            ' Returns the same list instance that GetSignees clears and refills. It is Nothing
            ' until GetSignees runs or a caller assigns a list, and CloneMe does not copy it.
            Return _signees
        End Get
        Set(ByVal value As ClientList(Of Signee))
            _signees = value
        End Set
    End Property

    ''' <summary>
    ''' List of all signature images pertaining to the family, one from each endorser
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AllSignatureImages() As ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom.SignatureImage)
        Get
            ' Starts as an empty list from its field initializer; nothing else in this class reads
            ' or fills it, and CloneMe does not carry it over to the copy.
            Return _allSignatureImages
        End Get
        Set(ByVal value As ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom.SignatureImage))
            _allSignatureImages = value
        End Set
    End Property


    Public Property OrganizationReferralSelected() As Boolean
        Get
            ' A plain flag kept apart from ReferredToWICCd: setting it changes neither the code
            ' nor IsOutreachOrganization, and CloneMe does not copy it.
            Return _organizationReferralSelected
        End Get
        Set(ByVal value As Boolean)
            _organizationReferralSelected = value
        End Set
    End Property

    Public ReadOnly Property FosterParticipants() As Integer
        Get
            ' Counts family members whose first participant is a foster child. Only index 0 of
            ' each member's participant list is checked, and members in a hidden category are
            ' counted too, because this walks cFamilyMemberList directly rather than
            ' CurrentParticipants.
            Dim count As Integer
            count = 0
            For Each thisFamilyMember As cFamilyMember In cFamilyMemberList
                ' AndAlso keeps the index read from running when a member has no participants, so
                ' an empty list is skipped instead of failing.
                If thisFamilyMember.cParticipantList.Count > 0 AndAlso thisFamilyMember.cParticipantList(0).IsFosterChild Then
                    count = count + 1
                End If
            Next
            Return count
        End Get
    End Property


    Public ReadOnly Property FamilyFloatingDayToUse() As Short

        Get
            ' Stays 0 when no participant supplies a first-use date, and callers receive 0 in that
            ' case.
            Dim result As Short = 0

            Dim yearIssuedDataFound As Boolean = False

            ' First pass: among non-foster current participants, ordered by certification start,
            ' take the day of month of the first benefit's first-use date; a non-empty FI list is
            ' preferred over the EBT issuance list for the same participant.
            If Me.CurrentParticipants.Count > 0 Then
                Dim sortedParticipants As New ClientList(Of cParticipant)
                sortedParticipants.AddRange(Me.CurrentParticipants)
                ' The sort works on a copy, so CurrentParticipants keeps its own order; ascending
                ' order makes the participant with the earliest certification start supply the
                ' day.
                sortedParticipants.SortList("CurrentCertificationStartDate", System.ComponentModel.ListSortDirection.Ascending)
                For Each participant In sortedParticipants
                    If Not participant.IsFosterChild Then
                        If participant.cFIList.Count > 0 Then
                            ' Uses the first FI in list order. For example, a FirstUseDt of 17 May
                            ' gives 17, and the loop stops at this participant.
                            result = participant.cFIList(0).FirstUseDt.Value.Day
                            yearIssuedDataFound = True
                            Exit For
                        ElseIf participant.cParticipantEBTIssuanceList.Count > 0 Then
                            result = participant.cParticipantEBTIssuanceList(0).FirstUseDt.Value.Day
                            yearIssuedDataFound = True
                            Exit For
                        End If
                    End If
                Next
                ' Second pass, reached only when no non-foster participant had FI or EBT data:
                ' look among foster children for a first use on or after their latest retrieval
                ' end date.
                If Not yearIssuedDataFound Then

                    'Now after loop we need alternate floating day to use  

                    Dim alternativeFFDateTime As Date = Date.MaxValue
                    Dim alternativeFFDay As Short = 0
                    For Each participant In Me.CurrentParticipants

                        If participant.IsFosterChild Then

                            If participant.cFIList.Count > 0 OrElse participant.cParticipantEBTIssuanceList.Count > 0 Then

                                ' A foster child with benefits but no retrieval records is
                                ' skipped, because there is no retrieval date to measure its first
                                ' use against.
                                If participant.cParticipantRetrievalList.Count > 0 Then

                                    Dim orderedParticipantRetrievals As New ClientList(Of cParticipantRetrieval)
                                    orderedParticipantRetrievals.AddRange(participant.cParticipantRetrievalList)
                                    ' Sorting a copy descending puts the most recent retrieval
                                    ' EndDt at index 0, which becomes this child's reference date.
                                    orderedParticipantRetrievals.SortList("EndDt", System.ComponentModel.ListSortDirection.Descending)

                                    'get the latest retrieval record and compare it with prev retrival. 
                                    Dim lastRetrieval As Date = orderedParticipantRetrievals.Item(0).EndDt.DateTime

                                    ' A child can replace the current pick only when its latest
                                    ' retrieval is earlier than the one chosen so far. For
                                    ' example, child A (last retrieval 5 March, FI first used 12
                                    ' March) and child B (last retrieval 1 March, first use 20
                                    ' March) give day 20 from B, whatever order they come in.
                                    If lastRetrieval < alternativeFFDateTime Then
                                        'Reason for using object, when there are wo or three EBTs got first use date way earlier than the order date, which we have to ignore because its retro EBT.

                                        If participant.cFIList.Count > 0 Then
                                            For Each fi As cFI In participant.cFIList
                                                ' Skips benefits whose first use falls before the
                                                ' retrieval date and takes the first one in list
                                                ' order that falls on or after it. With a retrieval
                                                ' of 10 June and first uses of 2 June and 14 June,
                                                ' the day becomes 14.
                                                If fi.FirstUseDt.HasValue AndAlso fi.FirstUseDt.Value.Date >= lastRetrieval.Date Then
                                                    alternativeFFDateTime = lastRetrieval
                                                    alternativeFFDay = fi.FirstUseDt.Value.Day

                                                    Exit For
                                                End If
                                            Next

                                        ElseIf participant.cParticipantEBTIssuanceList.Count > 0 Then

                                            'there was only one record as of now and if there are multiple need to choose as fi. 
                                            For Each fi As cParticipantEBTIssuance In participant.cParticipantEBTIssuanceList
                                                ' Same on-or-after rule as the FI branch, applied to
                                                ' EBT issuances; it runs only when the child has no
                                                ' FI records.
                                                If fi.FirstUseDt.HasValue AndAlso fi.FirstUseDt.Value.Date >= lastRetrieval.Date Then
                                                    alternativeFFDateTime = lastRetrieval
                                                    alternativeFFDay = fi.FirstUseDt.Value.Day

                                                    Exit For
                                                End If
                                            Next

                                        End If

                                    End If

                                End If

                            End If

                        End If


                    Next
                    ' Date.MaxValue serves as the "nothing found" marker, so the fallback day is
                    ' used only if some foster child's benefit actually matched.
                    If alternativeFFDateTime < Date.MaxValue Then
                        result = alternativeFFDay
                        yearIssuedDataFound = True
                    End If

                End If
            End If
            ' Caps the day at 28, the highest day number present in every month, so the result
            ' always names a real day; a first use on the 30th or 31st returns 28.
            If result > 28 Then
                result = 28
            End If
            Return result

        End Get

    End Property


    ''' <summary>
    ''' Gets the value indicating whether the selected family is a referral from outreach organization. 
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsOutreachOrganization() As Boolean
        Get
            ' Trims the stored code and compares it to "OUTR" ignoring case, so " outr " counts as
            ' a match. Nothing or whitespace returns False before Trim is reached, so those values
            ' cannot cause an error.
            Return (Not String.IsNullOrWhiteSpace(_ReferredToWICCd) AndAlso String.Compare(_ReferredToWICCd.Trim, "OUTR".Trim, True) = 0)
        End Get
    End Property

    ''' <summary>
    ''' A plain flag like OrganizationReferralSelected, kept apart from IsReferralOther and from
    ''' ReferredToWICCd, and not copied by CloneMe.
    ''' </summary>
    Public Property OtherReferralSelected() As Boolean
        Get
            Return _otherReferralSelected
        End Get
        Set(ByVal value As Boolean)
            _otherReferralSelected = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the value indicating whether the referral selected is Other. 
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsReferralOther() As Boolean
        Get
            ' Same trimmed, case-insensitive test as IsOutreachOrganization, against "OTHR";
            ' Validate requires ReferralOther only when this code is set.
            Return (Not String.IsNullOrWhiteSpace(_ReferredToWICCd) AndAlso String.Compare(_ReferredToWICCd.Trim, "OTHR".Trim, True) = 0)
        End Get
    End Property

    ''' <summary>
    ''' This property is going to be set by the service for Alternate and Home phone
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DefaultPhoneNumber() As String
        Get
            ' Backs the fallback shown by HomePhoneNumber and AltPhoneNumber for a new family
            ' whose phone parts are still Nothing. Nothing in this class assigns it; CloneMe does
            ' not copy it.
            Return _maskPhNoWithAreaCode
        End Get
        Set(ByVal value As String)
            _maskPhNoWithAreaCode = value
        End Set
    End Property

    ''' <summary>
    ''' NOTE : Use only in the UI
    ''' Desc: Gets or sets the  value of the Alternate telephone number.
    ''' </summary>
    Public Property AltPhoneNumber() As String
        Get
            ' For a new entity where either part is Nothing, returns DefaultPhoneNumber; otherwise
            ' joins the parts, e.g. "555" and "1234567" give "5551234567". Once a part is Nothing
            ' on an entity that is not new, the concatenation treats it as empty text.
            If (Me.AltPhoneAreaCd Is Nothing Or Me.AltPhoneNr Is Nothing) And Me.isNew Then
                Return Me.DefaultPhoneNumber
            Else
                Return Me.AltPhoneAreaCd & Me.AltPhoneNr
            End If
        End Get

        Set(ByVal value As String)
            ' Nothing, an empty string, and the blank UI mask "(   )    -" all clear both parts to
            ' String.Empty rather than Nothing, so the new-entity fallback in the getter no longer
            ' applies.
            If value Is Nothing OrElse value.Equals(String.Empty) OrElse (value = "(   )    -") Then
                Me.AltPhoneAreaCd = String.Empty
                Me.AltPhoneNr = String.Empty
            Else
                ' Text starting with "(" is read as the masked UI layout "(555) 123-4567":
                ' characters 1 to 3 give the area code "555", characters 6 to 8 give "123", and
                ' everything from index 10 gives "4567".
                If value.StartsWith("(") Then
                    'UI 
                    Me.AltPhoneAreaCd = value.Substring(1, 3)
                    Me.AltPhoneNr = value.Substring(6, 3) + value.Substring(10)
                Else
                    'Db
                    Me.AltPhoneAreaCd = value.Substring(0, 3)
                    ' Any other text is read as the raw stored form: "5551234567" splits into
                    ' "555" and "1234567". The split is positional only; digits are not checked.
                    Me.AltPhoneNr = value.Substring(3)
                End If
            End If

            ' When the parts do not form a 3-digit area code plus a 7-digit number, the alternate
            ' phone type and both permissions are cleared. Through the AllowCallAlternateIn and
            ' AllowTextAlternateIn setters this also sets DoNotCallAlternateIn and
            ' DoNotTextAlternateIn to Nothing, so clearing the number drops its stored
            ' preferences.
            If String.IsNullOrEmpty(AltPhoneAreaCd) OrElse AltPhoneAreaCd.Length <> 3 OrElse String.IsNullOrEmpty(AltPhoneNr) OrElse AltPhoneNr.Length <> 7 Then
                AltPhoneTypeIn = Nothing
                AllowCallAlternateIn = Nothing
                AllowTextAlternateIn = Nothing

            End If
        End Set

    End Property
    ''' <summary>
    ''' NOTE : Use only in the UI
    ''' Desc: Gets or sets the  value of the Home telephone number.
    ''' </summary>
    Public Property HomePhoneNumber() As String
        Get
            ' Same rule as AltPhoneNumber: a new entity with a missing part shows
            ' DefaultPhoneNumber, and otherwise the area code and number are joined.
            If (Me.HomePhoneAreaCd Is Nothing Or Me.HomePhoneNr Is Nothing) And Me.isNew Then
                Return Me.DefaultPhoneNumber
            Else
                Return Me.HomePhoneAreaCd & Me.HomePhoneNr
            End If
        End Get

        Set(ByVal value As String)
            ' Same empty-value handling as the alternate setter; clearing leaves both parts as
            ' String.Empty, which then trips the length check below.
            If value Is Nothing OrElse value.Equals(String.Empty) OrElse (value = "(   )    -") Then
                Me.HomePhoneAreaCd = String.Empty
                Me.HomePhoneNr = String.Empty
            Else
                ' Masked UI input "(555) 123-4567" yields "555" and "1234567" by the same fixed
                ' offsets as the alternate phone.
                If value.StartsWith("(") Then
                    'UI 
                    Me.HomePhoneAreaCd = value.Substring(1, 3)
                    Me.HomePhoneNr = value.Substring(6, 3) + value.Substring(10)
                Else
                    'DB
                    Me.HomePhoneAreaCd = value.Substring(0, 3)
                    ' Raw input splits after the first three characters, so "5551234567" becomes
                    ' "555" and "1234567".
                    Me.HomePhoneNr = value.Substring(3)
                End If
            End If

            ' An incomplete home number clears HomePhoneTypeIn and both home permissions, and the
            ' permission setters in turn set DoNotCallIn and DoNotTextHomeIn to Nothing.
            If String.IsNullOrEmpty(HomePhoneAreaCd) OrElse HomePhoneAreaCd.Length <> 3 OrElse String.IsNullOrEmpty(HomePhoneNr) OrElse HomePhoneNr.Length <> 7 Then
                HomePhoneTypeIn = Nothing
                AllowCallIn = Nothing
                AllowTextIn = Nothing

            End If
        End Set
    End Property

    Public ReadOnly Property HomePhoneNumberExist() As Boolean
        Get
            ' Only lengths are tested (3 and 7), the same test the HomePhoneNumber setter uses to
            ' decide whether to keep the phone type and permissions.
            If (Not String.IsNullOrEmpty(HomePhoneAreaCd) AndAlso HomePhoneAreaCd.Length = 3 AndAlso Not String.IsNullOrEmpty(HomePhoneNr) AndAlso HomePhoneNr.Length = 7) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property AlPhoneNumberExist() As Boolean
        Get
            ' Mirrors HomePhoneNumberExist for the alternate phone, using the same 3-and-7 length
            ' test as the AltPhoneNumber setter.
            If (Not String.IsNullOrEmpty(AltPhoneAreaCd) AndAlso AltPhoneAreaCd.Length = 3 AndAlso Not String.IsNullOrEmpty(AltPhoneNr) AndAlso AltPhoneNr.Length = 7) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property AltIsMobile() As Boolean
        Get
            ' A stored False in AltPhoneTypeIn is read as mobile; True or Nothing both give False,
            ' so an unknown type never reports mobile.
            Return CBool(AltPhoneTypeIn IsNot Nothing AndAlso Not AltPhoneTypeIn)
        End Get
    End Property

    Public ReadOnly Property IsMobile() As Boolean
        Get
            ' Same reading as AltIsMobile: only an explicit False in HomePhoneTypeIn makes this
            ' True.
            Return CBool(HomePhoneTypeIn IsNot Nothing AndAlso Not HomePhoneTypeIn)
        End Get
    End Property

    Public Property FormattedHomePhoneNumber() As String
        Get
            Dim formattedNumber As String = String.Empty
            ' Padding to 10 characters keeps the three Substring calls in range for shorter
            ' values. "5551234567" formats as "(555) 123-4567", while an all-blank value returns
            ' an empty string instead of "(   )    -".
            Dim curPhNumber As String = Me.HomePhoneNumber.PadRight(10)
            If Not String.IsNullOrEmpty(curPhNumber.Trim) Then
                formattedNumber = String.Format("({0}) {1}-{2}", curPhNumber.Substring(0, 3), curPhNumber.Substring(3, 3), curPhNumber.Substring(6))
            End If

            Return formattedNumber
        End Get
        Set(ByVal value As String)
            ' Passes the value straight to HomePhoneNumber, so masked and raw input are both
            ' accepted and an incomplete number clears the home phone type and permissions.
            Me.HomePhoneNumber = value
        End Set
    End Property

    Public Property FormattedAltPhoneNumber() As String
        Get
            Dim formattedNumber As String = String.Empty
            ' Formats the alternate number with the same padding and layout as
            ' FormattedHomePhoneNumber, e.g. "2125550199" becomes "(212) 555-0199".
            Dim curPhNumber As String = Me.AltPhoneNumber.PadRight(10)
            If Not String.IsNullOrEmpty(curPhNumber.Trim) Then
                formattedNumber = String.Format("({0}) {1}-{2}", curPhNumber.Substring(0, 3), curPhNumber.Substring(3, 3), curPhNumber.Substring(6))
            End If


            Return formattedNumber
        End Get
        Set(ByVal value As String)
            ' Delegates to AltPhoneNumber, so the setter rules there, including the clearing of
            ' the alternate permissions, apply here as well.
            Me.AltPhoneNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Returns all participants in family clinic whose family member is not in a hidden category
    ''' </summary>
    ''' <value>ClientList(Of cParticipant)</value>
    Public ReadOnly Property CurrentParticipants() As ClientList(Of cParticipant)
        Get
            ' Builds a new list on each access, so callers may sort or change it without touching
            ' the family members' participant lists.
            Dim tempList As New ClientList(Of cParticipant)
            Dim tempParticipant As cParticipant
            For Each fMem As cFamilyMember In Me.cFamilyMemberList

                For Each tempParticipant In fMem.cParticipantList
                    ' Filters on the participant's own FamilyMember reference rather than on fMem
                    ' from the outer loop.
                    If Not tempParticipant.FamilyMember.IsHiddenCategory Then

                        tempList.Add(tempParticipant)
                    End If
                Next

            Next


            ' Orders by the SortParticipantData key; the economic-unit lists below use BirthDtDate
            ' instead, so the two kinds of list can come back in different orders.
            tempList.SortList("SortParticipantData", System.ComponentModel.ListSortDirection.Ascending)
            Return tempList
        End Get
    End Property
    ''' <summary>
    ''' Gives the participant within family which have same Economic Unit as Endorser. This is helper for FI screen. Happens in Foster children case
    ''' </summary>
    ''' <value>ClientList(Of cParticipant)</value>
    ''' <remarks></remarks>
    Public ReadOnly Property CurrentParticipantsWithinEconmicUnit() As ClientList(Of cParticipant)
        Get
            Dim tempList As New ClientList(Of cParticipant)
            ' Returns an empty list when no endorser income family can be resolved, which includes
            ' the case of no endorser and not exactly one non-foster income family.
            If (Me.CurrentEndorserIncomeFamily IsNot Nothing) Then
                For Each part As cParticipant In Me.CurrentParticipants
                    ' Links a participant to the endorser's economic unit by comparing its current
                    ' income family's IncF_ID with the income family's ID; a participant without a
                    ' current income family is left out.
                    If part.CurrentParticipantIncFamily IsNot Nothing AndAlso part.CurrentParticipantIncFamily.IncF_ID = Me.CurrentEndorserIncomeFamily.ID Then
                        tempList.Add(part)
                    End If
                Next

            End If
            ' Sorted by birth date ascending, so the oldest participant comes first.
            tempList.SortList("BirthDtDate", System.ComponentModel.ListSortDirection.Ascending)
            Return tempList
        End Get
    End Property
    ''' <summary>
    ''' Returns all participants in family clinic of the specified income family.
    ''' </summary>
    ''' <value>ClientList(Of cParticipant)</value>
    ''' <remarks></remarks>
    Public Default ReadOnly Property CurrentParticipantsWithinthisIncFam(ByVal IncFamId As cIncomeFamily) As ClientList(Of cParticipant)
        Get
            ' Default (indexer) property: family(incomeFamily) yields the current participants
            ' whose current income family IncF_ID equals incomeFamily.ID. Passing Nothing gives an
            ' empty list.
            Dim tempList As New ClientList(Of cParticipant)

            If (IncFamId IsNot Nothing) Then
                For Each part As cParticipant In Me.CurrentParticipants
                    If part.CurrentParticipantIncFamily IsNot Nothing AndAlso part.CurrentParticipantIncFamily.IncF_ID = IncFamId.ID Then
                        tempList.Add(part)
                    End If
                Next

            End If
            ' Same birth-date order as CurrentParticipantsWithinEconmicUnit and
            ' GetCurrentParticipantsWithinEconmicUnit, which produce the same result for the same
            ' income family.
            tempList.SortList("BirthDtDate", System.ComponentModel.ListSortDirection.Ascending)
            Return tempList
        End Get

    End Property
    ''' <summary>
    ''' NOTE : Use only in the UI
    ''' Desc: Gets or sets the  value of the  value of Allow Call indicator. Used to show the UI Label.</summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Overridable Property AllowCallIn As Boolean?
        Get
            ' Rebuilds the cached value from DoNotCallIn on every read, so the backing field never
            ' disagrees with the stored flag: DoNotCallIn True reads as False, False as True, and
            ' Nothing as Nothing.
            If Me.DoNotCallIn IsNot Nothing Then
                _allowCallIn = Not DoNotCallIn
            Else
                _allowCallIn = Nothing
            End If
            Return _allowCallIn
        End Get

        Set(ByVal Value As Boolean?)
            If Value IsNot Nothing Then
                ' Stores the inverse in DoNotCallIn, so setting True records DoNotCallIn = False.
                ' Setting Nothing clears both, which is what the HomePhoneNumber setter relies on.
                Me.DoNotCallIn = Not (CBool(Value))
                _allowCallIn = Value
            Else
                Me.DoNotCallIn = Nothing
                _allowCallIn = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' NOTE : Use only in the UI
    ''' Desc: Gets or sets the  value of the  value of Allow Call For Alternate indicator. Used to show the UI Label.</summary>
    Public Overridable Property AllowCallAlternateIn As Boolean?
        Get
            ' Same inversion as AllowCallIn, backed by DoNotCallAlternateIn.
            If Me.DoNotCallAlternateIn IsNot Nothing Then
                _allowCallAlternateIn = Not DoNotCallAlternateIn
            Else
                _allowCallAlternateIn = Nothing
            End If
            Return _allowCallAlternateIn
        End Get

        Set(ByVal Value As Boolean?)
            If Value IsNot Nothing Then
                ' Writes the inverse into DoNotCallAlternateIn; the AltPhoneNumber setter passes
                ' Nothing here to clear both values.
                Me.DoNotCallAlternateIn = Not (CBool(Value))
                _allowCallAlternateIn = Value
            Else
                Me.DoNotCallAlternateIn = Nothing
                _allowCallAlternateIn = Nothing
            End If

        End Set
    End Property

    ''' <summary>
    ''' NOTE : Use only in the UI
    ''' Desc: Gets or sets the  value of the value of Allow text for alt phonenumber.  Used to show the UI Label.</summary>
    Public Overridable Property AllowTextAlternateIn As Boolean?
        Get
            ' Reads DoNotTextAlternateIn inverted; Nothing stays Nothing.
            If Me.DoNotTextAlternateIn IsNot Nothing Then
                _allowTextAlternateIn = Not DoNotTextAlternateIn
            Else
                _allowTextAlternateIn = Nothing
            End If
            Return _allowTextAlternateIn
        End Get

        Set(ByVal Value As Boolean?)
            If Value IsNot Nothing Then
                ' Stores the inverse in DoNotTextAlternateIn, so True permits texting by recording
                ' DoNotTextAlternateIn = False.
                Me.DoNotTextAlternateIn = Not (CBool(Value))
                _allowTextAlternateIn = Value
            Else
                Me.DoNotTextAlternateIn = Nothing
                _allowTextAlternateIn = Nothing
            End If

        End Set
    End Property

    ''' <summary>
    ''' NOTE : Use only in the UI
    ''' Desc: Gets or sets the  value of the value of Allow text for home phonenumber. Used to show the UI Label.</summary>
    Public Overridable Property AllowTextIn As Boolean?
        Get
            ' Reads DoNotTextHomeIn inverted, giving the home-phone texting permission.
            If Me.DoNotTextHomeIn IsNot Nothing Then
                _allowTextIn = Not DoNotTextHomeIn
            Else
                _allowTextIn = Nothing
            End If
            Return _allowTextIn
        End Get

        Set(ByVal Value As Boolean?)
            If Value IsNot Nothing Then
                ' Writes the inverse into DoNotTextHomeIn; the HomePhoneNumber setter clears it
                ' through this setter when the number is incomplete.
                Me.DoNotTextHomeIn = Not (CBool(Value))
                _allowTextIn = Value

            Else
                Me.DoNotTextHomeIn = Nothing
                _allowTextIn = Nothing
            End If

        End Set
    End Property

    ''' <summary>
    ''' Returns all participants in family clinic of the given income family.
    ''' </summary>
    ''' <param name="incomeFamily">The income family (economic unit).</param>
    ''' <returns>ClientList(Of cParticipant)</returns>
    Public Function GetCurrentParticipantsWithinEconmicUnit(ByVal incomeFamily As cIncomeFamily) As ClientList(Of cParticipant)
        ' Gives the same result as the default indexer for the same income family: current
        ' participants matched on income family ID, in birth-date order, and an empty list for
        ' Nothing.
        Dim tempList As New ClientList(Of cParticipant)

        If (incomeFamily IsNot Nothing) Then
            For Each part As cParticipant In Me.CurrentParticipants
                If part.CurrentParticipantIncFamily IsNot Nothing AndAlso part.CurrentParticipantIncFamily.IncF_ID = incomeFamily.ID Then
                    tempList.Add(part)
                End If
            Next

        End If
        tempList.SortList("BirthDtDate", System.ComponentModel.ListSortDirection.Ascending)
        Return tempList
    End Function

    ''' <summary>
    ''' Returns all participants of the family, including deceased and overaged ones.
    ''' </summary>
    ''' <value>ClientList(Of cParticipant)</value>
    Public ReadOnly Property CurrentParticipantsIncludingDeceasedAndOveraged() As ClientList(Of cParticipant)
        Get
            ' Unlike CurrentParticipants, hidden-category members are included here, and the order
            ' is by birth date rather than SortParticipantData.
            Dim tempList As New ClientList(Of cParticipant)
            Dim tempParticipant As cParticipant
            For Each fMem As cFamilyMember In Me.cFamilyMemberList
                For Each tempParticipant In fMem.cParticipantList
                    tempList.Add(tempParticipant)
                Next
            Next

            tempList.SortList("BirthDtDate", System.ComponentModel.ListSortDirection.Ascending)
            Return tempList
        End Get
    End Property

    ''' <summary>
    ''' Gets whether the family has a family member in a hidden category or a non-endorser participant who is overaged as of the end of last month.
    ''' </summary>
    Public ReadOnly Property OverAgeDeceasedExist() As Boolean
        Get
            Dim overAgeOrDeceasedFound As Boolean
            Dim lastDayOfPreviousMonth As Date
            ' DateSerial with day 0 rolls back to the last day of the previous month: on 15 March
            ' this gives 28 or 29 February, and on 10 January it gives 31 December of the year
            ' before.
            lastDayOfPreviousMonth = DateSerial(Today.Year, Today.Month, 0)
            For Each fMem As cFamilyMember In Me.cFamilyMemberList
                ' Any family member in a hidden category is enough to return True, and the scan
                ' stops there.
                If fMem.IsHiddenCategory Then
                    overAgeOrDeceasedFound = True
                    Exit For
                End If
                For Each part As cParticipant In fMem.cParticipantList
                    ' The endorser is never tested for age. Exit For leaves only the inner loop,
                    ' so the outer loop continues, but the flag never goes back to False and the
                    ' result is the same.
                    If Not part.IsEndorser AndAlso part.IsOveraged(lastDayOfPreviousMonth) Then
                        overAgeOrDeceasedFound = True
                        Exit For
                    End If
                Next
            Next
            Return overAgeOrDeceasedFound
        End Get
    End Property

    ''' <summary>
    ''' Returns all participants of the family without filtering or sorting.
    ''' </summary>
    ''' <value>ClientList(Of cParticipant)</value>
    Public ReadOnly Property AllParticipants() As ClientList(Of cParticipant)
        Get
            ' Includes hidden-category members and keeps family-member order, then each member's
            ' participant order, with no sorting.
            Dim tempList As New ClientList(Of cParticipant)
            Dim tempParticipant As cParticipant
            For Each fMem As cFamilyMember In Me.cFamilyMemberList
                For Each tempParticipant In fMem.cParticipantList
                    tempList.Add(tempParticipant)
                Next
            Next
            Return tempList
        End Get
    End Property

    ''' <summary>
    ''' Returns the active and pending participants, and those whose most recent certification has no SI record, filtered by foster status.
    ''' </summary>
    ''' <param name="FosterIn">True to return foster children only, False to return non foster children only.</param>
    ''' <returns>ClientList(Of cParticipant)</returns>
    Public Function GetActiveandPendingParticipantsWithNoSIRecord(ByVal FosterIn As Boolean) As ClientList(Of cParticipant)
        Dim tempList As New ClientList(Of cParticipant)
        Dim tempParticipant As cParticipant
        For Each fMem As cFamilyMember In Me.cFamilyMemberList
            For Each tempParticipant In fMem.cParticipantList
                ' noSIRecord is set only when a most recent certification exists and its SI_ID is
                ' missing or Guid.Empty; a participant with no certification is not flagged by
                ' this test.
                Dim recentCertification As cCertification = tempParticipant.MostRecentCertification
                Dim noSIRecord As Boolean = False
                If recentCertification IsNot Nothing Then
                    If Not recentCertification.SI_ID.HasValue OrElse recentCertification.SI_ID.Equals(Guid.Empty) Then
                        noSIRecord = True
                    End If
                End If
                ' Hidden-category exclusion here is keyed on the outer family member fMem, not on
                ' the participant's FamilyMember as in CurrentParticipants.
                If Not fMem.IsHiddenCategory Then
                    If tempParticipant.IsActiveStatus OrElse tempParticipant.IsPendingStatus OrElse noSIRecord Then
                        ' FosterIn True keeps only participants with FosterChildIn set, and False
                        ' keeps only those without it, so every qualifying participant lands in
                        ' exactly one of the two calls.
                        If FosterIn Then
                            If tempParticipant.FosterChildIn Then
                                tempList.Add(tempParticipant)
                            End If
                        ElseIf Not tempParticipant.FosterChildIn Then
                            tempList.Add(tempParticipant)
                        End If
                    End If
                End If
            Next
        Next
        Return tempList
    End Function

    ''' <summary>
    ''' Returns the active and pending participants, and those whose most recent certification has no SI record.
    ''' </summary>
    ''' <value>ClientList(Of cParticipant)</value>
    Public ReadOnly Property CurrentActiveandPendingParticipantsWithNoSIRecord() As ClientList(Of cParticipant)
        Get
            ' Same selection as GetActiveandPendingParticipantsWithNoSIRecord without the foster
            ' split, so its result equals the two foster-filtered calls combined, in family-member
            ' order.
            Dim tempList As New ClientList(Of cParticipant)
            Dim tempParticipant As cParticipant
            For Each fMem As cFamilyMember In Me.cFamilyMemberList
                For Each tempParticipant In fMem.cParticipantList
                    Dim recentCertification As cCertification = tempParticipant.MostRecentCertification
                    Dim noSIRecord As Boolean = False
                    If recentCertification IsNot Nothing Then
                        If Not recentCertification.SI_ID.HasValue OrElse recentCertification.SI_ID.Equals(Guid.Empty) Then
                            noSIRecord = True
                        End If
                    End If
                    If Not fMem.IsHiddenCategory Then
                        ' A participant qualifies by being active, by being pending, or by lacking
                        ' an SI record on its latest certification; any one of the three is
                        ' enough.
                        If tempParticipant.IsActiveStatus OrElse tempParticipant.IsPendingStatus OrElse noSIRecord Then
                            tempList.Add(tempParticipant)
                        End If
                    End If
                Next
            Next
            Return tempList
        End Get
    End Property


    ''' <summary>
    ''' Returns Active Endorser if any
    ''' </summary>
    ''' <value>cFamilyMember</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Endorser() As cFamilyMember
        Get
            ' Returns the first member flagged as endorser in list order, or Nothing when there is
            ' none; Validate reports the missing-endorser case separately.
            Dim currendorser As cFamilyMember = Nothing
            For Each fMem As cFamilyMember In Me.cFamilyMemberList
                If fMem.IsEndorser Then
                    currendorser = fMem
                    Exit For
                End If
            Next
            Return currendorser
        End Get

    End Property
    ''' <summary>
    ''' Returns Active Additional Endorser(Co-parent) if any
    ''' </summary>
    ''' <value>cFamilyMember</value>
    ''' <remarks></remarks>
    Public ReadOnly Property AdditionalEndorser() As cFamilyMember
        Get
            ' First member with IsAdditionalEndorser in list order; GetSignees, by contrast, lists
            ' every additional endorser.
            Dim addlEndorser As cFamilyMember = Nothing
            For Each fMem As cFamilyMember In Me.cFamilyMemberList
                If fMem.IsAdditionalEndorser Then
                    addlEndorser = fMem
                    Exit For
                End If
            Next
            Return addlEndorser
        End Get

    End Property
    ''' <summary>
    ''' Returns proxy if exists
    ''' </summary>
    ''' <value>cFamilyMember</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Proxy() As cFamilyMember
        Get
            ' First member flagged as proxy, or Nothing; GetSignees lists all proxies sorted by
            ' name.
            Dim fmProxy As cFamilyMember = Nothing
            For Each fMem As cFamilyMember In Me.cFamilyMemberList
                If fMem.IsProxy Then
                    fmProxy = fMem
                    Exit For
                End If
            Next
            Return fmProxy
        End Get

    End Property

    ''' <summary>
    ''' Returns Nothing rather than an empty string when the family has no endorser, and the same
    ''' holds for the other Endorser* name properties.
    ''' </summary>
    Public ReadOnly Property EndorserFirstAndLastName() As String
        Get
            Dim endorserName As String = Nothing
            If Me.Endorser IsNot Nothing Then
                endorserName = Me.Endorser.FirstAndLastName
            End If
            Return endorserName
        End Get
    End Property

    Public ReadOnly Property EndorserFirstMiddleAndLastName() As String
        Get
            Dim endorserName As String = Nothing
            If Me.Endorser IsNot Nothing Then
                endorserName = Me.Endorser.FirstMiddleAndLastName
            End If
            Return endorserName
        End Get
    End Property


    ''' <summary>
    ''' Returns Endorser's full name, first name first.
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public ReadOnly Property EndorserFullNameFirstNameFirst() As String
        Get
            Dim endorserName As String = Nothing
            If Me.Endorser IsNot Nothing Then
                endorserName = Me.Endorser.FullNameFirstNameFirst
            End If
            Return endorserName
        End Get

    End Property

    Public ReadOnly Property EndorserFullNameExcludingMnemonics() As String
        Get
            Dim endorserName As String = Nothing
            If Me.Endorser IsNot Nothing Then
                endorserName = Me.Endorser.FullNameFirstNameFirst
            End If
            ' Doubles each ampersand so a Windows Forms label shows it literally instead of
            ' treating it as an access-key marker: "Ann & Bob Lee" becomes "Ann && Bob Lee". The
            ' name is the first-name-first form.
            If Not endorserName Is Nothing AndAlso endorserName.Contains("&") Then
                endorserName = endorserName.Replace("&", "&&")

            End If
            Return endorserName
        End Get
    End Property

    Public ReadOnly Property EndorserFullNameLastNameFirst() As String
        Get
            Dim endorserName As String = Nothing
            If Me.Endorser IsNot Nothing Then
                endorserName = Me.Endorser.FullNameLastNameFirst
            End If
            Return endorserName
        End Get

    End Property
    ''' <summary>
    ''' Returns current Residency record
    ''' </summary>
    ''' <value>cResidency</value>
    ''' <remarks></remarks>
    Public ReadOnly Property CurrentResidency() As cResidency
        Get
            ' Select the current residency record
            Dim currResidence As cResidency = Nothing

            ' Keeps the residency with the latest RecordedDt date; for the same date, a record
            ' with an equal or later InsertDt wins, so among exact ties the one later in the list
            ' is returned. An empty list returns Nothing.
            For Each res As cResidency In Me.cResidencyList
                If currResidence Is Nothing Then
                    currResidence = res
                ElseIf res.RecordedDt.Date > currResidence.RecordedDt.Date Then
                    currResidence = res
                ElseIf res.RecordedDt.Date = currResidence.RecordedDt.Date AndAlso res.InsertDt >= currResidence.InsertDt Then
                    currResidence = res
                End If
            Next

            Return currResidence

        End Get
    End Property

    ''' <summary>
    ''' Returns the current Physical Address record
    ''' </summary>
    ''' <value>Physical Address record for the current family object</value>
    ''' <returns>cFamilyAddress</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CurrentPhysicalAddress() As cFamilyAddress
        Get
            Dim hlist As New Hashtable
            hlist.Add("AddressTypeCd", "P")
            ' Matches AddressTypeCd "P" only among CurrentAddresses, so ended and future-dated
            ' physical addresses are never candidates.
            Dim cFamAddressList As ClientList(Of cFamilyAddress) = Me.CurrentAddresses.FindIntheList(hlist)

            Dim currAddress As cFamilyAddress = Nothing
            Dim latestEffectiveDate As Date? = Nothing
            Dim toDay As Date = Date.Now

            cFamAddressList.SortList("EffectiveDt", System.ComponentModel.ListSortDirection.Descending)

            ' After the descending sort, the first address sets the threshold to midnight of its
            ' local effective day; each address on or after that threshold replaces the pick, so
            ' the result is the last address in sorted order that falls on the latest effective
            ' day.
            For Each cFamPhysicalAddress In cFamAddressList
                If latestEffectiveDate Is Nothing Then
                    latestEffectiveDate = cFamPhysicalAddress.EffectiveDt.LocalDateTime.Date
                End If
                If cFamPhysicalAddress.EffectiveDt.ToLocalTime >= latestEffectiveDate Then
                    currAddress = cFamPhysicalAddress
                    latestEffectiveDate = cFamPhysicalAddress.EffectiveDt.LocalDateTime.Date
                End If
            Next
            Return currAddress
        End Get
    End Property
    ''' <summary>
    ''' Returns current family's mailing address
    ''' </summary>
    ''' <value>cFamilyAddress</value>
    ''' <returns>cFamilyAddress</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CurrentMailingAddress() As cFamilyAddress
        Get
            Dim hlist As New Hashtable
            hlist.Add("AddressTypeCd", "M")
            ' Matches AddressTypeCd "M" among CurrentAddresses; the tie-breaking below runs only
            ' among addresses sharing the latest effective date.
            Dim cFamAddressList As ClientList(Of cFamilyAddress) = Me.CurrentAddresses.FindIntheList(hlist)
            Dim currAddress As cFamilyAddress = Nothing
            Dim toDay As Date = Date.Now

            For Each cFamMailingAddress In cFamAddressList
                'Get max effective dt
                If currAddress Is Nothing Then
                    currAddress = cFamMailingAddress
                ElseIf currAddress.EffectiveDt.Date < cFamMailingAddress.EffectiveDt.Date Then
                    currAddress = cFamMailingAddress
                ElseIf currAddress.EffectiveDt.Date = cFamMailingAddress.EffectiveDt.Date Then
                    'IF Effective Date equals for a person then pick the one not terminated or 
                    'terminated with max end date or recorded last
                    If cFamMailingAddress.EndDt IsNot Nothing Then
                        ' When both addresses are end-dated, the later EndDt wins, and for equal
                        ' end dates an equal or later InsertDt wins. When only the candidate is
                        ' end-dated, the open-ended current pick is kept.
                        If currAddress.EndDt IsNot Nothing Then
                            If currAddress.EndDt.Value.Date < cFamMailingAddress.EndDt.Value.Date Then
                                currAddress = cFamMailingAddress
                            ElseIf currAddress.EndDt.Value.Date = cFamMailingAddress.EndDt.Value.Date AndAlso currAddress.InsertDt <= cFamMailingAddress.InsertDt Then
                                currAddress = cFamMailingAddress
                            End If
                        End If
                    Else
                        ' An open-ended candidate beats an end-dated current pick. When both are
                        ' open-ended, an equal or later InsertDt wins, e.g. two open addresses
                        ' effective 1 May with inserts at 09:00 and 11:00 yield the 11:00 one.
                        If currAddress.EndDt IsNot Nothing Then
                            currAddress = cFamMailingAddress
                        ElseIf currAddress.InsertDt <= cFamMailingAddress.InsertDt Then
                            currAddress = cFamMailingAddress
                        End If
                    End If
                End If
            Next
            Return currAddress
        End Get
    End Property
    ''' <summary>
    ''' Returns all family addresses excluding the ones for which Effective date is greater than today or end date
    ''' is set and equals or less than today. 
    ''' </summary>
    ''' <value>ClientList(Of cFamilyAddress)</value>
    ''' <remarks>No sorting was requested on this. Address can be sorted at UI.</remarks>
    Public ReadOnly Property CurrentAddresses() As ClientList(Of cFamilyAddress)
        Get
            Dim tmpCfamAddressList As New ClientList(Of cFamilyAddress)
            Dim currentDate As Date = Date.Now
            ' Builds a fresh filtered list; cFamilyAddressList itself is never altered.
            For Each cFamAddress As cFamilyAddress In Me.cFamilyAddressList
                'If end date exists and is less than or equals today ignore
                If cFamAddress.EndDt IsNot Nothing AndAlso cFamAddress.EndDt.Value.Date <= currentDate.Date Then
                    ' An address ending today already counts as ended: with today 10 June, an
                    ' EndDt of 10 June excludes it and an EndDt of 11 June keeps it.
                    Continue For
                End If

                ' Includes an address effective today and excludes future ones; only the date
                ' parts are compared, so the time of day does not matter.
                If cFamAddress.EffectiveDt.Date <= currentDate.Date Then
                    tmpCfamAddressList.Add(cFamAddress)
                End If
            Next
            Return tmpCfamAddressList
        End Get
    End Property

    ''' <summary>
    ''' Returns Family Clinic information for a given date
    ''' </summary>
    ''' <param name="asOfDate"></param>
    ''' <value>Date</value>
    ''' <returns>cFamilyClinic</returns>
    ''' <remarks>No Filter, No Sort needed except recent Effective Date (already have code for that).</remarks>
    Public ReadOnly Property CurrentFamilyClinicAsOf(ByVal asOfDate As DateTime) As cFamilyClinic
        Get
            Dim currFamClinic As cFamilyClinic = Nothing

            Dim tmpSortList As New ClientList(Of cFamilyClinic)
            tmpSortList.AddRange(Me.cFamilyClinicList)
            ' Sorts a copy so cFamilyClinicList keeps its order; descending order lets the first
            ' qualifying entry be the latest one.
            tmpSortList.SortList("EffectiveDt", System.ComponentModel.ListSortDirection.Descending)


            For Each famClinic As cFamilyClinic In tmpSortList
                If famClinic.EffectiveDt.Date <= asOfDate.Date Then
                    ' An EndDt equal to asOfDate still counts as in effect here, whereas
                    ' CurrentFamilyClinics treats an EndDt on the process date as ended. So with
                    ' asOfDate 10 June, a clinic ending 10 June is found here but not by
                    ' CurrentFamilyClinic on that day.
                    If famClinic.EndDt.HasValue AndAlso famClinic.EndDt.Value.Date < asOfDate.Date Then
                        Continue For
                    End If
                    ' The loop stops at the first match, which is the most recent one in
                    ' descending EffectiveDt order.
                    currFamClinic = famClinic
                    Exit For

                End If
            Next
            Return currFamClinic
        End Get
    End Property

    ''' <summary>
    ''' Returns current family clinic information based on current date
    ''' </summary>
    ''' <value></value>
    ''' <returns>cFamilyClinic</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CurrentFamilyClinic() As cFamilyClinic
        Get
            Dim currFamClinic As cFamilyClinic = Nothing

            'Get the last effective dt record
            Dim tmpSortList As New ClientList(Of cFamilyClinic)
            ' Pre-filters with CurrentFamilyClinics, so only clinics that have started and have
            ' not ended as of today's local date remain.
            tmpSortList.AddRange(Me.cFamilyClinicList.FindAll(AddressOf CurrentFamilyClinics))
            tmpSortList.SortList("EffectiveDt", System.ComponentModel.ListSortDirection.Descending)

            For Each famClinic As cFamilyClinic In tmpSortList
                If currFamClinic Is Nothing Then
                    currFamClinic = famClinic
                Else
                    ' Even after sorting, the loop re-checks local effective times, and for equal
                    ' times an equal or later InsertDt wins; with no current clinics the result is
                    ' Nothing, which Validate reports.
                    If famClinic.EffectiveDt.ToLocalTime.CompareTo(currFamClinic.EffectiveDt.ToLocalTime) > 0 Then
                        currFamClinic = famClinic
                    ElseIf famClinic.EffectiveDt.ToLocalTime.CompareTo(currFamClinic.EffectiveDt.ToLocalTime) = 0 Then
                        If famClinic.InsertDt.CompareTo(currFamClinic.InsertDt) >= 0 Then
                            currFamClinic = famClinic

                        End If
                    End If
                End If

            Next

            Return currFamClinic
        End Get
    End Property
    ''' <summary>
    ''' Returns most recent appointment history
    ''' </summary>
    ''' <value>cAppointmentHistoryReadOnly object</value>
    ''' <returns>cAppointmentHistoryReadOnly object</returns>
    ''' <remarks>No Filter, No Sort needed except recent Effective Date (already have code for that).</remarks>

    Public ReadOnly Property CurrentAppointmentHistory() As cAppointmentHistoryReadOnly
        Get
            Dim currAppHistory As cAppointmentHistoryReadOnly = Nothing
            Dim mostRecentAppDateTime As Date? = Nothing
            Dim allAppHists As New ClientList(Of cAppointmentHistoryReadOnly)
            allAppHists.AddRange(Me.cAppointmentHistoryReadOnlyList)
            ' Sorts a copy descending by StartTime, so the first entry passing the date filter is
            ' the latest one allowed.
            allAppHists.SortList("StartTime", System.ComponentModel.ListSortDirection.Descending)
            For Each resApp As cAppointmentHistoryReadOnly In allAppHists
                ' DateTime.Now.Date is today's midnight, so only appointments starting at or
                ' before midnight today qualify; on 10 June, an appointment at 09:00 on 10 June is
                ' skipped and one on 9 June is used.
                If mostRecentAppDateTime Is Nothing AndAlso resApp.StartTime <= DateTime.Now.Date Then
                    ' The threshold is taken from the first entry after the descending sort
                    ' that passes the date filter below.
                    mostRecentAppDateTime = resApp.StartTime.LocalDateTime
                End If
                If resApp.StartTime <= DateTime.Now.Date Then
                    ' After the first pick, only an entry with the same start time can pass this
                    ' test, so among exact ties the last one in sorted order is returned.
                    If resApp.StartTime.ToLocalTime >= mostRecentAppDateTime Then
                        currAppHistory = resApp
                        mostRecentAppDateTime = resApp.StartTime.LocalDateTime
                    End If

                End If


            Next
            Return currAppHistory
        End Get
    End Property
    ''' <summary>
    ''' Returns most recent family referral
    ''' </summary>
    ''' <value>cFamilyReferral object </value>
    ''' <returns>cFamilyReferral object</returns>
    ''' <remarks>No Filter, No Sort needed except recent Effective Date (already have code for that).</remarks>
    Public ReadOnly Property CurrentFamilyReferral() As cFamilyReferral
        Get
            Dim currFamReferral As cFamilyReferral = Nothing
            Dim mostRecentReferralDateTime As Date? = Nothing
            Dim allRefers As New ClientList(Of cFamilyReferral)
            allRefers.AddRange(Me.cFamilyReferralList)
            ' Descending RecordedDt order makes the first entry the latest, and the check below
            ' then keeps that first entry.
            allRefers.SortList("RecordedDt", System.ComponentModel.ListSortDirection.Descending)
            For Each fRef As cFamilyReferral In allRefers
                If mostRecentReferralDateTime Is Nothing Then
                    ' The threshold is the start of the latest RecordedDt day, and once an
                    ' entry is picked later ones do not replace it, so the newest is returned.
                    mostRecentReferralDateTime = fRef.RecordedDt.LocalDateTime.Date
                End If
                If currFamReferral Is Nothing AndAlso fRef.RecordedDt.ToLocalTime >= mostRecentReferralDateTime Then
                    currFamReferral = fRef
                    mostRecentReferralDateTime = fRef.RecordedDt.LocalDateTime.Date
                End If

            Next
            Return currFamReferral
        End Get
    End Property




    ''' <summary>
    ''' Returns Current Motor Voter Registration
    ''' </summary>
    ''' <value>cMotorVoter</value>
    ''' <returns>cMotorVoter</returns>
    ''' <remarks>No special filtes, No sort needed</remarks>
    Public ReadOnly Property CurrentMotorVoter() As cMotorVoter
        Get
            Dim currMotorVoter As cMotorVoter = Nothing
            Dim mostRecentRecDateTime As Date? = Nothing
            Dim allmv As New ClientList(Of cMotorVoter)
            allmv.AddRange(Me.cMotorVoterList)
            allmv.SortList("RecordedDt", System.ComponentModel.ListSortDirection.Descending)
            For Each mv As cMotorVoter In allmv
                If mostRecentRecDateTime Is Nothing Then
                    ' The threshold is the full local timestamp, not midnight, so only a record
                    ' with exactly the same RecordedDt as the newest can replace the pick, and the
                    ' last such tie in sorted order wins.
                    mostRecentRecDateTime = mv.RecordedDt.LocalDateTime
                End If
                If mv.RecordedDt.ToLocalTime >= mostRecentRecDateTime Then
                    currMotorVoter = mv
                    mostRecentRecDateTime = mv.RecordedDt.LocalDateTime
                End If

            Next
            Return currMotorVoter
        End Get
    End Property
    ''' <summary>
    ''' Returns the current endorser's income family 
    ''' </summary>
    ''' <value></value>
    ''' <returns>cIncomeFamily</returns>
    ''' <remarks>Foster children may belong to different income families. This property returns the income family to which the current economic unit belongs to</remarks>
    Public ReadOnly Property CurrentEndorserIncomeFamily() As cIncomeFamily
        Get
            'Need to find endorser's Income Family
            Dim tmpCurIncFamily As cIncomeFamily = Nothing

            If Endorser IsNot Nothing Then
                ' With an endorser, resolves the income family by the endorser's first-name-first
                ' name via GetIncomeFamily(String), which truncates to 40 characters, ignores case
                ' and trailing spaces, and returns only an income family that has not ended.
                tmpCurIncFamily = GetIncomeFamily(Endorser.FullNameFirstNameFirst)
            Else
                ' Without an endorser, starts from every income family and removes each one whose
                ' Description matches a foster child's name; the result is set only if exactly one
                ' is left.
                Dim incomefamlist As New ClientList(Of cIncomeFamily)
                Dim tempHash As New Hashtable
                incomefamlist.AddRange(cIncomeFamilyList)
                For Each incFam As cIncomeFamily In Me.cIncomeFamilyList
                    tempHash.Clear()
                    For Each tmpParticipant As cParticipant In AllParticipants
                        If tmpParticipant.IsFosterChild Then
                            ' Names longer than 40 characters are cut to their first 40 before
                            ' comparing. This comparison is exact and case-sensitive, with no
                            ' trimming, unlike GetIncomeFamily(String).
                            If tmpParticipant.FullNameFirstNameFirst.Length > 40 Then
                                If incFam.Description = tmpParticipant.FullNameFirstNameFirst.Substring(0, 40) Then
                                    tempHash.Add("ID", incFam.ID)
                                    ' Looks the income family up again by ID in cIncomeFamilyList
                                    ' and removes that object from the working copy; Exit For
                                    ' moves on to the next income family once one foster child
                                    ' matches.
                                    incomefamlist.Remove(Me.cIncomeFamilyList.FindFirstInTheList(tempHash))
                                    Exit For
                                End If
                            Else
                                If incFam.Description = tmpParticipant.FullNameFirstNameFirst Then
                                    tempHash.Add("ID", incFam.ID)
                                    incomefamlist.Remove(Me.cIncomeFamilyList.FindFirstInTheList(tempHash))
                                    Exit For
                                End If
                            End If

                        End If

                    Next

                Next
                ' With three income families, two named after foster children, the remaining one
                ' is returned; if none, or two or more, are left, the result stays Nothing.
                If incomefamlist.Count = 1 Then


                    tmpCurIncFamily = incomefamlist(0)
                End If
            End If


            Return tmpCurIncFamily
        End Get
    End Property

    ''' <summary>
    ''' Returns Active Head of Household Label
    ''' </summary>
    ''' <value>string</value>
    ''' <returns>string</returns>
    ''' <remarks>No special filtes, No sort needed</remarks>
    Public Property HeadOfHouseholdLabel() As String
        Get
            Return _headOfHouseholdLabel
        End Get
        Set(ByVal value As String)
            _headOfHouseholdLabel = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the first-name-first name of the member with the given ID, or String.Empty when no
    ''' member has that ID.
    ''' </summary>
    Public Function GetSignee(ByVal fMemId As Guid) As String
        Dim strSignee As String = String.Empty
        Dim oHash As New Hashtable
        oHash.Add("ID", fMemId)
        Dim fMem As cFamilyMember = Me.cFamilyMemberList.FindFirstInTheList(oHash)
        If fMem IsNot Nothing Then
            strSignee = fMem.FullNameFirstNameFirst
        End If
        oHash.Clear()
        oHash = Nothing
        fMem = Nothing
        Return strSignee
    End Function

    ''' <summary>
    ''' The purpose of this function is to determine the signee type (e.g. endorser, additional endorser, proxy)
    ''' </summary>
    ''' <param name="fMemId">The familymember Id for which you are getting the Signee type.</param>
    ''' <returns>Signee Type as string</returns>
    ''' <remarks>This function is being used on SignatureCapturePrompt form and BenefitFamily.Form.Signature.vb file
    ''' If any change is made on this function please verify any impact that change may have to the other places as mentioned
    ''' above.
    ''' </remarks>
    Public Function GetSigneeType(ByVal fMemId As Guid, ByVal endorserLabel As String) As String
        Dim strSigneeType As String = String.Empty
        Dim oHash As New Hashtable
        oHash.Add("ID", fMemId)
        Dim fMem As cFamilyMember = Me.cFamilyMemberList.FindFirstInTheList(oHash)
        If fMem Is Nothing = False Then

            ' Select Case True picks the first True case, so a member flagged as both endorser and
            ' proxy is labelled with the endorser label.
            Select Case True
                Case fMem.IsEndorser
                    strSigneeType = endorserLabel
                Case fMem.IsAdditionalEndorser
                    ' Builds the label from the caller's text: with endorserLabel "Parent" an
                    ' additional endorser gets "Additional Parent", while a proxy always gets the
                    ' fixed "Proxy".
                    strSigneeType = "Additional " & endorserLabel
                Case fMem.IsProxy
                    strSigneeType = "Proxy"
                Case Else
                    strSigneeType = String.Empty
            End Select

        End If
        oHash.Clear()
        oHash = Nothing
        fMem = Nothing
        Return strSigneeType
    End Function

    ''' <summary>
    ''' The purpose of this function is to return the list of Signees for a BenefitFamily in the following order
    ''' Endorser
    ''' Other Endorsers
    ''' Proxy
    ''' 
    ''' </summary>
    ''' <returns>An Client List of type Signee</returns>
    ''' <remarks>This function is being used on SignatureCapture.Form.Signature.vb,BenefitFamily.Form.Signature.vb,  
    ''' Appointment.Form.Signature.vb files. It is also being used in the 
    ''' PrintManager.vb and SignatureCapturePrompt file.
    ''' 
    ''' If any change is made on this function please verify any impact that change may have to other places as mentioned
    ''' above.
    ''' </remarks>
    Public Function GetSignees() As ClientList(Of Signee)
        ' Reuses the existing _signees instance and clears it, so a list already handed out
        ' through Signees or an earlier call is emptied and refilled, not replaced.
        If _signees Is Nothing Then
            _signees = New ClientList(Of Signee)
        Else
            _signees.Clear()
        End If

        Dim tmpSignee As New Signee

        ' A blank signee with Guid.Empty and an empty name is added first, so the returned list
        ' has at least one entry even for a family with no signers.
        tmpSignee.Id = Guid.Empty
        tmpSignee.Name = String.Empty
        _signees.Add(tmpSignee)

        'build clientlist here and then return it
        For Each fMem As cFamilyMember In Me.cFamilyMemberList
            'Signatures will be captured real endorser, additional endorser and proxy
            If fMem.IsEndorser Then
                ' Endorsers are added in family-member order with no sorting. Each role is checked
                ' in its own pass, so a member with two role flags appears once per role.
                tmpSignee = New Signee
                tmpSignee.Id = fMem.ID
                tmpSignee.Name = fMem.FullNameFirstNameFirst
                _signees.Add(tmpSignee)
            End If
        Next

        'Sort for additional endorsers
        Dim tmpFamMem As New ClientList(Of cFamilyMember)
        ' Collects additional endorsers into a working list so they can be sorted by last name
        ' before being added.
        For Each fMem As cFamilyMember In Me.cFamilyMemberList
            'Signatures will be captured real endorser, additional endorser and proxy
            'Get additional endorsers
            If fMem.IsAdditionalEndorser Then
                tmpFamMem.Add(fMem)
            End If
        Next
        If tmpFamMem.Count > 0 Then
            ' Sorting uses the last-name-first form while the displayed Name is first-name-first,
            ' so "Ann Zeller" comes after "Bob Adams".
            tmpFamMem.SortList("FullNameLastNameFirst", System.ComponentModel.ListSortDirection.Ascending)
            For Each tmpFM As cFamilyMember In tmpFamMem
                tmpSignee = New Signee
                tmpSignee.Id = tmpFM.ID
                tmpSignee.Name = tmpFM.FullNameFirstNameFirst
                _signees.Add(tmpSignee)
            Next
            ' Clearing the working list lets the proxy pass below reuse it without carrying over
            ' additional endorsers.
            tmpFamMem.Clear()
        End If

        'Sort for proxy
        For Each fMem As cFamilyMember In Me.cFamilyMemberList
            'Get proxy
            If fMem.IsProxy Then
                tmpFamMem.Add(fMem)
            End If
        Next
        If tmpFamMem.Count > 0 Then
            ' Proxies go after all endorsers and additional endorsers, sorted by last-name-first
            ' like the additional endorsers.
            tmpFamMem.SortList("FullNameLastNameFirst", System.ComponentModel.ListSortDirection.Ascending)
            For Each tmpFM As cFamilyMember In tmpFamMem
                tmpSignee = New Signee
                tmpSignee.Id = tmpFM.ID
                tmpSignee.Name = tmpFM.FullNameFirstNameFirst
                _signees.Add(tmpSignee)
            Next
            tmpFamMem.Clear()
        End If
        ' Returns the shared field itself, which is also what the Signees property returns
        ' afterwards.
        Return _signees
    End Function
    ''' <summary>
    ''' Gets the income family object and is looking for matching by economic unit number.
    ''' </summary>
    ''' <param name="id">Long value.</param>
    ''' <returns>cIncomeFamily</returns>
    Public Function GetIncomeFamily(ByVal id As Long) As cIncomeFamily
        ' Matches on EconomicUnitNr and returns the first income family in list order, or Nothing;
        ' ended income families are included.
        Return Me.cIncomeFamilyList.FirstOrDefault(Function(incFamily) incFamily.EconomicUnitNr.Equals(id))
    End Function
    ''' <summary>
    ''' Gets the income family object and is looking for matching ID.
    ''' </summary>
    ''' <param name="id">Guid value.</param>
    ''' <returns>cIncomeFamily</returns>
    Public Function GetIncomeFamily(ByVal id As Guid) As cIncomeFamily
        ' Matches on the entity ID, ignoring end dates, and returns Nothing when no income family
        ' has that ID.
        Return Me.cIncomeFamilyList.FirstOrDefault(Function(incFamily) incFamily.ID.Equals(id))
    End Function
    ''' <summary>
    ''' Gets the income family object and at most is looking for only first 40 charaters.
    ''' </summary>
    ''' <param name="fullName"></param>
    ''' <returns>cIncomeFamily</returns>
    Public Function GetIncomeFamily(ByVal fullName As String) As cIncomeFamily
        ' Only the first 40 characters of the name are used, so a 45-character name is compared by
        ' its first 40.
        If fullName.Length > 40 Then
            fullName = fullName.Substring(0, 40)
        End If
        ' Comparison ignores trailing spaces on both sides and ignores case under the current
        ' culture, and only open-ended income families (no EndDt, or EndDt on Date.MinValue's
        ' date) can match.
        Return Me.cIncomeFamilyList.FirstOrDefault(Function(thisIncF) thisIncF.Description.TrimEnd.Equals(fullName.TrimEnd, StringComparison.CurrentCultureIgnoreCase) AndAlso (Not thisIncF.EndDt.HasValue OrElse (thisIncF.EndDt.Value.Date.Equals(Date.MinValue.Date))))
    End Function

    ''' <summary>
    ''' Gets the income family object and does not consider endDate.
    ''' </summary>
    ''' <param name="fullName"></param>
    ''' <returns>cIncomeFamily</returns>
    Public Function GetAnyIncomeFamily(ByVal fullName As String) As cIncomeFamily
        ' Uses the same 40-character truncation as GetIncomeFamily(String).
        If fullName.Length > 40 Then
            fullName = fullName.Substring(0, 40)
        End If
        ' Unlike GetIncomeFamily(String), there is no trailing-space trim and end dates are
        ' ignored, so an ended income family can be returned.
        Return Me.cIncomeFamilyList.FirstOrDefault(Function(thisIncF) thisIncF.Description.Equals(fullName, StringComparison.CurrentCultureIgnoreCase))
    End Function
    ''' <summary>
    ''' Provides get access to the local agency Id of the current clinic
    ''' </summary>
    ''' <value></value>
    ''' <returns>Local agency Id (Guid)</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LocalAgencyId() As Guid
        Get
            Dim locAgencyId As Guid
            ' Returns Guid.Empty when there is no current clinic or its Cln_ID is empty; otherwise
            ' each read asks LocalAgencyService for the clinic and returns its LA_ID.
            If Me.CurrentFamilyClinic IsNot Nothing AndAlso Me.CurrentFamilyClinic.Cln_ID <> Guid.Empty Then

                locAgencyId = (New LAClinicCountiesController.Services.LocalAgencyService).GetClinic(CurrentFamilyClinic.Cln_ID).LA_ID
            End If
            Return locAgencyId
        End Get
    End Property

    ''' <summary>
    ''' Provide get access to Cln Id property
    ''' </summary>
    ''' <value></value>
    ''' <returns>cln Id (Guid)</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ClinicId() As Guid
        Get
            ' Returns Guid.Empty when no family clinic is current; unlike LocalAgencyId, no
            ' service call is made.
            Dim locClinicId As Guid

            If Me.CurrentFamilyClinic IsNot Nothing Then
                locClinicId = CurrentFamilyClinic.Cln_ID
            End If

            Return locClinicId

        End Get
    End Property


    Public ReadOnly Property LAClinicId() As String
        Get
            Dim laClinicIdText As String = Nothing
            ' Each read creates a LocalAgencyService, loads the clinic and then its local agency,
            ' and joins the two external IDs with " - ", e.g. agency 12 and clinic 034 give "12 -
            ' 034". Returns Nothing without a current clinic.
            If CurrentFamilyClinic IsNot Nothing AndAlso CurrentFamilyClinic.Cln_ID <> Guid.Empty Then

                Dim ls As New LAClinicCountiesController.Services.LocalAgencyService
                Dim clinic As LAClinicCountiesController.Interface.BusinessEntities.cClinicList = ls.GetClinic(CurrentFamilyClinic.Cln_ID)
                With ls.GetLocalAgency(clinic.LA_ID)
                    laClinicIdText = .FFLocalAgencyID & " - " & clinic.FFClinicID
                End With
            End If
            Return laClinicIdText
        End Get
    End Property

    Public ReadOnly Property LAClinicIdCompact() As String
        Get
            Dim laClinicIdText As String = Nothing
            If CurrentFamilyClinic IsNot Nothing AndAlso CurrentFamilyClinic.Cln_ID <> Guid.Empty Then

                Dim ls As New LAClinicCountiesController.Services.LocalAgencyService
                Dim clinic As LAClinicCountiesController.Interface.BusinessEntities.cClinicList = ls.GetClinic(CurrentFamilyClinic.Cln_ID)
                With ls.GetLocalAgency(clinic.LA_ID)
                    ' Same lookup as LAClinicId but joined without spaces, so the same example
                    ' gives "12-034".
                    laClinicIdText = .FFLocalAgencyID & "-" & clinic.FFClinicID
                End With
            End If
            Return laClinicIdText
        End Get
    End Property


    Public ReadOnly Property LAClinicIdAndName() As String
        Get
            Dim laClinicIdText As String = Nothing
            If CurrentFamilyClinic IsNot Nothing AndAlso CurrentFamilyClinic.Cln_ID <> Guid.Empty Then

                Dim ls As New LAClinicCountiesController.Services.LocalAgencyService
                Dim clinic As LAClinicCountiesController.Interface.BusinessEntities.cClinicList = ls.GetClinic(CurrentFamilyClinic.Cln_ID)
                Dim la As LAClinicCountiesController.Interface.BusinessEntities.cLocalAgency = ls.GetLocalAgency(clinic.LA_ID)
                With la
                    ' Appends a space and the clinic name to the LAClinicId text, e.g. "12 - 034
                    ' Main Street".
                    laClinicIdText = .FFLocalAgencyID & " - " & clinic.FFClinicID & " " & clinic.Name
                End With
            End If
            Return laClinicIdText
        End Get
    End Property

    Public ReadOnly Property LAClinicIdAndNameExcludingMnemonics() As String
        Get
            Dim laClinicIdText As String = Nothing
            If CurrentFamilyClinic IsNot Nothing AndAlso CurrentFamilyClinic.Cln_ID <> Guid.Empty Then

                Dim ls As New LAClinicCountiesController.Services.LocalAgencyService
                Dim clinic As LAClinicCountiesController.Interface.BusinessEntities.cClinicList = ls.GetClinic(CurrentFamilyClinic.Cln_ID)
                Dim la As LAClinicCountiesController.Interface.BusinessEntities.cLocalAgency = ls.GetLocalAgency(clinic.LA_ID)
                With la
                    laClinicIdText = .FFLocalAgencyID & " - " & clinic.FFClinicID & " " & clinic.Name
                End With
            End If
            If Not laClinicIdText Is Nothing AndAlso laClinicIdText.Contains("&") Then
                ' Doubles ampersands as EndorserFullNameExcludingMnemonics does, so a clinic name
                ' such as "Mother & Child" shows literally on a label.
                laClinicIdText = laClinicIdText.Replace("&", "&&")

            End If
            Return laClinicIdText
        End Get
    End Property

    Public ReadOnly Property LAName() As String
        Get
            Dim laNameText As String = Nothing
            If CurrentFamilyClinic IsNot Nothing AndAlso CurrentFamilyClinic.Cln_ID <> Guid.Empty Then
                Dim ls As New LAClinicCountiesController.Services.LocalAgencyService
                Dim clinic As LAClinicCountiesController.Interface.BusinessEntities.cClinicList = ls.GetClinic(CurrentFamilyClinic.Cln_ID)
                ' Returns the local agency's name for the current clinic, or Nothing when no
                ' clinic is current or its Cln_ID is empty.
                laNameText = ls.GetLocalAgency(clinic.LA_ID).Name

            End If
            Return laNameText
        End Get
    End Property

    Public ReadOnly Property ClinicName() As String
        Get
            Dim clinicNameText As String = Nothing
            If CurrentFamilyClinic IsNot Nothing AndAlso CurrentFamilyClinic.Cln_ID <> Guid.Empty Then
                Dim ls As New LAClinicCountiesController.Services.LocalAgencyService
                Dim clinic As LAClinicCountiesController.Interface.BusinessEntities.cClinicList = ls.GetClinic(CurrentFamilyClinic.Cln_ID)
                Dim la As LAClinicCountiesController.Interface.BusinessEntities.cLocalAgency = ls.GetLocalAgency(clinic.LA_ID)
                ' Returns the clinic's own name from the service lookup, or Nothing under the same
                ' conditions as LAName.
                clinicNameText = clinic.Name

            End If
            Return clinicNameText
        End Get
    End Property
    ''' <summary>
    ''' Predicate for FindAll in CurrentFamilyClinic.
    ''' </summary>
    Private Function CurrentFamilyClinics(ByVal familyClinic As cFamilyClinic) As Boolean
        Dim isCurrentClinic As Boolean = False
        Dim processDate As Date = Date.Now.Date
        'Family clinic has not yet ended or is in the future and is not yet effective
        If Not ((familyClinic.EndDt IsNot Nothing AndAlso familyClinic.EndDt.Value.ToLocalTime.Date <= processDate) OrElse familyClinic.EffectiveDt.ToLocalTime.Date > processDate) Then
            ' A clinic is current when it has no EndDt or its local EndDt date is after today, and
            ' its local effective date is today or earlier. With today 10 June, an EndDt of 10
            ' June or an EffectiveDt of 11 June makes it not current.
            isCurrentClinic = True
        End If

        Return isCurrentClinic

    End Function

    ''' <summary>
    ''' Called by the Enterprise Library self-validation framework with the shared
    ''' ValidationResults; each failed rule adds a WICValidationResult carrying a list of column
    ''' captions, a message code, this object and a target name.
    ''' </summary>
    <Validators.SelfValidation()> _
      Public Sub Validate(ByVal results As ValidationResults)

        'Is there at least one Endorser
        Dim endorserExists As Boolean = False
        ' Only the presence of an endorser is checked; having several endorsers does not add a
        ' result.
        For Each fm As cFamilyMember In Me.cFamilyMemberList
            If fm.IsEndorser Then
                endorserExists = True
                Exit For
            End If
        Next
        If Not endorserExists Then
            Dim columnName As New List(Of String)
            ' The caption comes from HeadOfHouseholdLabel, which this class never sets, so it
            ' holds whatever the caller assigned before validating.
            columnName.Add(Me.HeadOfHouseholdLabel)
            columnName.Add("Family")
            Dim result As WICValidationResult = New WICValidationResult(columnName, "9057", Me, "BenefitFamily", Nothing, Nothing)
            results.AddResult(result)
        End If

        ' participant validations 
        For Each famMember As cFamilyMember In Me.cFamilyMemberList
            For Each currParticipant As cParticipant In famMember.cParticipantList
                ' Adds one result per participant lacking an issuance code, so three such
                ' participants add three identical results.
                If String.IsNullOrEmpty(currParticipant.FIIssuanceCd) Then
                    Dim columnName As New List(Of String)

                    columnName.Add("Participant FB Issuance")
                    Dim result As WICValidationResult = New WICValidationResult(columnName, "9001", Me, "BenefitFamily", Nothing, Nothing)
                    results.AddResult(result)
                End If
            Next
        Next

        'Mother's Ed level
        If String.IsNullOrEmpty(Me._MotherEducationCd) Then
            ' A missing mother's education code and the value "PRTL" report under different
            ' message codes, so the two cases stay apart.
            Dim columnName As New List(Of String)
            columnName.Add("Mother's Ed Level")
            Dim result As WICValidationResult = New WICValidationResult(columnName, "9001", Me, "BenefitFamily", Nothing, Nothing)
            results.AddResult(result)

        ElseIf Me._MotherEducationCd.IsEqual("PRTL") Then
            Dim columnName As New List(Of String)
            columnName.Add("Mother's Ed Level")
            Dim result As WICValidationResult = New WICValidationResult(columnName, "9033", Me, "BenefitFamily", Nothing, Nothing)
            results.AddResult(result)

        End If

        'Output language 
        If String.IsNullOrEmpty(Me._OutputLanguageCd) Then
            ' New entities get "ENGL" from the constructor, so this fires only when the code has
            ' been cleared or the entity was loaded without one.
            Dim columnName As New List(Of String)
            columnName.Add("Printouts Language")
            Dim result As WICValidationResult = New WICValidationResult(columnName, "9001", Me, "BenefitFamily", Nothing, Nothing)
            results.AddResult(result)
        End If

        'Spoken language 
        'Is interpreter needed
        If String.IsNullOrEmpty(Me._SpokenLanguageCd) AndAlso Me.NeedInterpreterIn Then
            ' A spoken language is required only when NeedInterpreterIn is True; without the
            ' interpreter flag an empty code passes.
            Dim columnName As New List(Of String)
            columnName.Add("Preferred Spoken Language")
            Dim result As WICValidationResult = New WICValidationResult(columnName, "9001", Me, "BenefitFamily", Nothing, Nothing)
            results.AddResult(result)
        End If

        'Clinic 
        If CurrentFamilyClinic Is Nothing Then
            ' Uses CurrentFamilyClinic, so a family whose clinics have all ended or are only
            ' future-dated fails this check even though cFamilyClinicList is not empty.
            Dim columnName As New List(Of String)
            columnName.Add("Clinic")
            Dim result As WICValidationResult = New WICValidationResult(columnName, "9001", Me, "BenefitFamily", Nothing, Nothing)
            results.AddResult(result)
        End If

        For Each thisClinic As cFamilyClinic In Me.cFamilyClinicList
            ' Exit For caps this at one result even if several clinic rows lack a clinic ID, and
            ' this result carries "Clinic" as its target name instead of "BenefitFamily".
            If thisClinic.Cln_ID.Equals(Guid.Empty) Then
                Dim columnName As New List(Of String)
                columnName.Add("Clinic")
                Dim result As WICValidationResult = New WICValidationResult(columnName, "9001", Me, "Clinic", Nothing, Nothing)
                results.AddResult(result)
                Exit For
            End If
        Next

        'Referred to WIC by code(mandatory check)
        If String.IsNullOrWhiteSpace(Me._ReferredToWICCd) Then
            Dim columnName As New List(Of String)
            columnName.Add("Referred To WIC By")
            Dim result As WICValidationResult = New WICValidationResult(columnName, "9001", Me, "BenefitFamily", Nothing, Nothing)
            results.AddResult(result)
            ' The referral checks come last and each stops validation at its first failure, so all
            ' earlier results are already recorded and at most one referral error is reported.
            Exit Sub
        End If

        'Referred to WIC By can be partially loaded only when its status is earlier than PR (pre-registration)
        'And at this point the status is always PA (pre-approval) for new family so the referred to wic cd for a new family cannot be partially loaded
        'and the CAC returns an error (e.g. invalid value)
        If _ReferredToWICCd.IsEqual("PRTL") Then
            Dim columnName As New List(Of String)
            columnName.Add("Referred To WIC By")
            Dim result As WICValidationResult = New WICValidationResult(columnName, "9033", Me, "BenefitFamily", Nothing, Nothing)
            results.AddResult(result)
            ' A "PRTL" referral code is rejected here and the outreach and other-description
            ' checks below are skipped.
            Exit Sub
        End If

        'org type cd mandatory check when the referral code is OUTR - Outreach org
        If _ReferredToWICCd.IsEqual("OUTR") AndAlso String.IsNullOrWhiteSpace(Me._OrganizationTypeCd) Then
            Dim columnName As New List(Of String)
            columnName.Add("Referred To WIC By - Outreach Org Type")
            Dim result As WICValidationResult = New WICValidationResult(columnName, "9001", Me, "BenefitFamily", Nothing, Nothing)
            results.AddResult(result)
            ' For "OUTR" an organization type is required; the IsEqual comparison here is the
            ' extension method, not the trimmed case-insensitive test IsOutreachOrganization uses.
            Exit Sub
        End If
        'Referral Other description mandatory if the referral code is OTHR
        If _ReferredToWICCd.IsEqual("OTHR") AndAlso String.IsNullOrWhiteSpace(Me._ReferralOther) Then
            ' For "OTHR" a free-text description in ReferralOther is required; this is the final
            ' rule, so no Exit Sub is needed after it.
            Dim columnName As New List(Of String)
            columnName.Add("Referred To WIC By - Other Description")
            Dim result As WICValidationResult = New WICValidationResult(columnName, "9001", Me, "BenefitFamily", Nothing, Nothing)
            results.AddResult(result)
        End If

    End Sub
    ''' <summary>
    ''' The Purpose of this function is to return the most recent family appointment which is a certification or recertification.
    ''' </summary>
    ''' <returns>cAppointmentHistoryReadonly object type</returns>
    ''' <remarks>Currently this function is called from BenefitFamily.form.ProofOfResidency.vb file</remarks>
    Function MostRecentCertOrRecertAppointment() As cAppointmentHistoryReadOnly
        ' Returns Nothing when no appointment has the trimmed type code "0".
        Dim mostRecentAppCertOrRecer As cAppointmentHistoryReadOnly = Nothing
        Dim mostRecentAppDateTime As Date? = Nothing

        For Each resApp As cAppointmentHistoryReadOnly In Me.cAppointmentHistoryReadOnlyList
            ' The threshold starts from the first type "0" appointment in list order, and the list
            ' is not sorted. A type "0" appointment earlier than that first one is never chosen.
            If mostRecentAppDateTime Is Nothing AndAlso resApp.AppointmentTypeCd.Trim = "0" Then
                mostRecentAppDateTime = resApp.StartTime.DateTime
            End If
            If resApp.AppointmentTypeCd.Trim = "0" Then
                ' An appointment replaces the pick only when it starts at or after the current
                ' threshold, so among type "0" entries at or after the first one, the latest wins,
                ' and for equal start times the later one in the list.
                If resApp.StartTime >= mostRecentAppDateTime Then
                    mostRecentAppCertOrRecer = resApp
                    mostRecentAppDateTime = resApp.StartTime.DateTime
                End If
            End If

        Next
        Return mostRecentAppCertOrRecer


    End Function

#End Region


#Region "UnModified Generated Code"
    ''' <summary>
    ''' Leaves all fields at their defaults and skips the isNew setup, so ID stays Guid.Empty;
    ''' CloneMe uses this constructor and then copies each field.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    'strongly typed primary key property
    Public Overridable Property ID() As Guid
        Get
            ' Primary key; for a new entity it is set by the Boolean constructor, and CloneMe
            ' copies it, so a clone carries the same ID.
            Return _ID
        End Get
        Set(ByVal Value As Guid)

            _ID = Value


        End Set
    End Property
    'strongly typed primary key property
    Public Overridable Property FFFamilyID() As Int32
        Get
            ' Assigned by the two-argument constructor only for a new entity; otherwise it is set
            ' through this property.
            Return _FFFamilyID
        End Get
        Set(ByVal Value As Int32)

            _FFFamilyID = Value


        End Set
    End Property

    Public Overridable Property HomePhoneAreaCd() As String
        Get
            ' The three-character area code half of the home phone; HomePhoneNumber writes it and
            ' HomePhoneNumberExist checks its length.
            Return _HomePhoneAreaCd
        End Get
        Set(ByVal Value As String)

            _HomePhoneAreaCd = Value


        End Set
    End Property

    Public Overridable Property HomePhoneNr() As String
        Get
            Return _HomePhoneNr
        End Get
        Set(ByVal Value As String)

            _HomePhoneNr = Value


        End Set
    End Property

    Public Overridable Property EmailAddress() As String
        Get
            Return _EmailAddress
        End Get
        Set(ByVal Value As String)

            _EmailAddress = Value


        End Set
    End Property

    Public Overridable Property DoNotCallIn() As Boolean?
        Get
            ' The stored flag that AllowCallIn inverts; assigning here directly changes what
            ' AllowCallIn reads next.
            Return _DoNotCallIn
        End Get
        Set(ByVal Value As Boolean?)

            _DoNotCallIn = Value


        End Set
    End Property

    Public Overridable Property DoNotMailIn() As Boolean?
        Get
            Return _DoNotMailIn
        End Get
        Set(ByVal Value As Boolean?)

            _DoNotMailIn = Value


        End Set
    End Property

    Public Overridable Property AltPhoneAreaCd() As String
        Get
            Return _AltPhoneAreaCd
        End Get
        Set(ByVal Value As String)

            _AltPhoneAreaCd = Value


        End Set
    End Property

    Public Overridable Property AltPhoneNr() As String
        Get
            Return _AltPhoneNr
        End Get
        Set(ByVal Value As String)

            _AltPhoneNr = Value


        End Set
    End Property

    Public Overridable Property AltPhoneOwnerCd() As String
        Get
            Return _AltPhoneOwnerCd
        End Get
        Set(ByVal Value As String)

            _AltPhoneOwnerCd = Value


        End Set
    End Property

    Public Overridable Property InvestigatorCd() As String
        Get
            Return _InvestigatorCd
        End Get
        Set(ByVal Value As String)

            _InvestigatorCd = Value


        End Set
    End Property

    Public Overridable Property OutputLanguageCd() As String
        Get
            ' Defaults to "ENGL" for new entities, and Validate reports it when empty.
            Return _OutputLanguageCd
        End Get
        Set(ByVal Value As String)

            _OutputLanguageCd = Value


        End Set
    End Property

    Public Overridable Property MotherEducationCd() As String
        Get
            Return _MotherEducationCd
        End Get
        Set(ByVal Value As String)

            _MotherEducationCd = Value


        End Set
    End Property

    Public Overridable Property SpokenLanguageCd() As String
        Get
            Return _SpokenLanguageCd
        End Get
        Set(ByVal Value As String)

            _SpokenLanguageCd = Value


        End Set
    End Property

    Public Overridable Property Educator_ID() As Guid?
        Get
            Return _Educator_ID
        End Get
        Set(ByVal Value As Guid?)

            _Educator_ID = Value


        End Set
    End Property

    Public Overridable Property BFPC_ID() As Guid?
        Get
            Return _BFPC_ID
        End Get
        Set(ByVal Value As Guid?)

            _BFPC_ID = Value


        End Set
    End Property

    Public Overridable Property NeedInterpreterIn() As Boolean
        Get
            ' Decides whether Validate demands a spoken language code.
            Return _NeedInterpreterIn
        End Get
        Set(ByVal Value As Boolean)

            _NeedInterpreterIn = Value


        End Set
    End Property

    Public Overridable Property RefOrg_ID() As Guid?
        Get
            Return _RefOrg_ID
        End Get
        Set(ByVal Value As Guid?)

            _RefOrg_ID = Value


        End Set
    End Property

    Public Overridable Property ReferralOther() As String
        Get
            Return _ReferralOther
        End Get
        Set(ByVal Value As String)

            _ReferralOther = Value


        End Set
    End Property

    Public Overridable Property PreferredAppointmentTimeCd() As String
        Get
            Return _PreferredAppointmentTimeCd
        End Get
        Set(ByVal Value As String)

            _PreferredAppointmentTimeCd = Value


        End Set
    End Property

    Public Overridable Property PreferredAppointmentDayCd() As String
        Get
            Return _PreferredAppointmentDayCd
        End Get
        Set(ByVal Value As String)

            _PreferredAppointmentDayCd = Value


        End Set
    End Property

    Public Overridable Property PreferredStaffPerson() As String
        Get
            Return _PreferredStaffPerson
        End Get
        Set(ByVal Value As String)

            _PreferredStaffPerson = Value


        End Set
    End Property

    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As Guid)

            _InsertStfpID = Value


        End Set
    End Property

    Public Overridable Property InsertDt() As DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As DateTime)

            _InsertDt = Value


        End Set
    End Property

    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal Value As Guid)

            _ModifyStfpID = Value


        End Set
    End Property

    Public Overridable Property ModifyDt() As DateTime
        Get
            Return _ModifyDt
        End Get
        Set(ByVal Value As DateTime)

            _ModifyDt = Value


        End Set
    End Property

    Public Overridable Property ReferredToWICCd() As String
        Get
            ' The raw referral code; IsOutreachOrganization, IsReferralOther and the last Validate
            ' rules all read the backing field directly.
            Return _ReferredToWICCd
        End Get
        Set(ByVal Value As String)

            _ReferredToWICCd = Value


        End Set
    End Property

    Public Overridable Property OrganizationTypeCd() As String
        Get
            Return _OrganizationTypeCd
        End Get
        Set(ByVal Value As String)

            _OrganizationTypeCd = Value


        End Set
    End Property

    Public Overridable Property HomePhoneTypeIn() As Boolean?
        Get
            ' False here means mobile for IsMobile; the HomePhoneNumber setter resets it to
            ' Nothing when the number is incomplete.
            Return _HomePhoneTypeIn
        End Get
        Set(ByVal Value As Boolean?)

            _HomePhoneTypeIn = Value


        End Set
    End Property

    Public Overridable Property DoNotTextHomeIn() As Boolean?
        Get
            Return _DoNotTextHomeIn
        End Get
        Set(ByVal Value As Boolean?)

            _DoNotTextHomeIn = Value


        End Set
    End Property

    Public Overridable Property AltPhoneTypeIn() As Boolean?
        Get
            Return _AltPhoneTypeIn
        End Get
        Set(ByVal Value As Boolean?)

            _AltPhoneTypeIn = Value


        End Set
    End Property

    Public Overridable Property DoNotCallAlternateIn() As Boolean?
        Get
            Return _DoNotCallAlternateIn
        End Get
        Set(ByVal Value As Boolean?)

            _DoNotCallAlternateIn = Value


        End Set
    End Property

    Public Overridable Property DoNotTextAlternateIn() As Boolean?
        Get
            Return _DoNotTextAlternateIn
        End Get
        Set(ByVal Value As Boolean?)

            _DoNotTextAlternateIn = Value


        End Set
    End Property

   

    Public Overridable Property cFamilyClinicList() As ClientList(Of cFamilyClinic)
        Get
            ' Source for CurrentFamilyClinic, CurrentFamilyClinicAsOf and the clinic-name
            ' properties; assigning Nothing makes those and CheckIfSaveNeeded fail when they
            ' enumerate it.
            Return _cFamilyClinicList
        End Get
        Set(ByVal value As ClientList(Of cFamilyClinic))
            _cFamilyClinicList = value
        End Set
    End Property
    Public Overridable Property cFamilyClinicDeletedList() As ClientList(Of cFamilyClinic)
        Get
            ' Holds removed clinic rows; any entry makes CheckIfSaveNeeded return True, and
            ' RemoveUnchanged drops the ones flagged new.
            Return _cFamilyClinicDeletedList
        End Get
        Set(ByVal value As ClientList(Of cFamilyClinic))
            _cFamilyClinicDeletedList = value
        End Set
    End Property

    Public Overridable Property cFamilyReferralList() As ClientList(Of cFamilyReferral)
        Get
            Return _cFamilyReferralList
        End Get
        Set(ByVal value As ClientList(Of cFamilyReferral))
            _cFamilyReferralList = value
        End Set
    End Property
    Public Overridable Property cFamilyReferralDeletedList() As ClientList(Of cFamilyReferral)
        Get
            Return _cFamilyReferralDeletedList
        End Get
        Set(ByVal value As ClientList(Of cFamilyReferral))
            _cFamilyReferralDeletedList = value
        End Set
    End Property

    Public Overridable Property cFamilyAddressList() As ClientList(Of cFamilyAddress)
        Get
            Return _cFamilyAddressList
        End Get
        Set(ByVal value As ClientList(Of cFamilyAddress))
            _cFamilyAddressList = value
        End Set
    End Property
    Public Overridable Property cFamilyAddressDeletedList() As ClientList(Of cFamilyAddress)
        Get
            Return _cFamilyAddressDeletedList
        End Get
        Set(ByVal value As ClientList(Of cFamilyAddress))
            _cFamilyAddressDeletedList = value
        End Set
    End Property

    Public Overridable Property cFamilyCarePlanList() As ClientList(Of cFamilyCarePlan)
        Get
            Return _cFamilyCarePlanList
        End Get
        Set(ByVal value As ClientList(Of cFamilyCarePlan))
            _cFamilyCarePlanList = value
        End Set
    End Property
    Public Overridable Property cFamilyCarePlanDeletedList() As ClientList(Of cFamilyCarePlan)
        Get
            Return _cFamilyCarePlanDeletedList
        End Get
        Set(ByVal value As ClientList(Of cFamilyCarePlan))
            _cFamilyCarePlanDeletedList = value
        End Set
    End Property

    Public Overridable Property cFamilyMemberList() As ClientList(Of cFamilyMember)
        Get
            ' The root for every participant query, endorser and proxy lookup, and signee list in
            ' this class.
            Return _cFamilyMemberList
        End Get
        Set(ByVal value As ClientList(Of cFamilyMember))
            _cFamilyMemberList = value
        End Set
    End Property
    Public Overridable Property cFamilyMemberDeletedList() As ClientList(Of cFamilyMember)
        Get
            Return _cFamilyMemberDeletedList
        End Get
        Set(ByVal value As ClientList(Of cFamilyMember))
            _cFamilyMemberDeletedList = value
        End Set
    End Property

    Public Overridable Property cCustomerServiceList() As ClientList(Of cCustomerService)
        Get
            Return _cCustomerServiceList
        End Get
        Set(ByVal value As ClientList(Of cCustomerService))
            _cCustomerServiceList = value
        End Set
    End Property
    Public Overridable Property cCustomerServiceDeletedList() As ClientList(Of cCustomerService)
        Get
            Return _cCustomerServiceDeletedList
        End Get
        Set(ByVal value As ClientList(Of cCustomerService))
            _cCustomerServiceDeletedList = value
        End Set
    End Property

    Public Overridable Property cIncomeFamilyList() As ClientList(Of cIncomeFamily)
        Get
            ' Searched by GetIncomeFamily, GetAnyIncomeFamily, ActiveIncomeFamilyList and
            ' CurrentEndorserIncomeFamily.
            Return _cIncomeFamilyList
        End Get
        Set(ByVal value As ClientList(Of cIncomeFamily))
            _cIncomeFamilyList = value
        End Set
    End Property
    Public Overridable Property cIncomeFamilyDeletedList() As ClientList(Of cIncomeFamily)
        Get
            Return _cIncomeFamilyDeletedList
        End Get
        Set(ByVal value As ClientList(Of cIncomeFamily))
            _cIncomeFamilyDeletedList = value
        End Set
    End Property

    Public Overridable Property cMotorVoterList() As ClientList(Of cMotorVoter)
        Get
            Return _cMotorVoterList
        End Get
        Set(ByVal value As ClientList(Of cMotorVoter))
            _cMotorVoterList = value
        End Set
    End Property
    Public Overridable Property cMotorVoterDeletedList() As ClientList(Of cMotorVoter)
        Get
            Return _cMotorVoterDeletedList
        End Get
        Set(ByVal value As ClientList(Of cMotorVoter))
            _cMotorVoterDeletedList = value
        End Set
    End Property

    Public Overridable Property cResidencyList() As ClientList(Of cResidency)
        Get
            Return _cResidencyList
        End Get
        Set(ByVal value As ClientList(Of cResidency))
            _cResidencyList = value
        End Set
    End Property
    Public Overridable Property cResidencyDeletedList() As ClientList(Of cResidency)
        Get
            Return _cResidencyDeletedList
        End Get
        Set(ByVal value As ClientList(Of cResidency))
            _cResidencyDeletedList = value
        End Set
    End Property

    Public Overridable Property cSignatureImageList() As ClientList(Of cSignatureImage)
        Get
            Return _cSignatureImageList
        End Get
        Set(ByVal value As ClientList(Of cSignatureImage))
            _cSignatureImageList = value
        End Set
    End Property
    Public Overridable Property cSignatureImageDeletedList() As ClientList(Of cSignatureImage)
        Get
            Return _cSignatureImageDeletedList
        End Get
        Set(ByVal value As ClientList(Of cSignatureImage))
            _cSignatureImageDeletedList = value
        End Set
    End Property

    Public Overridable Property cAppointmentHistoryReadOnlyList() As ClientList(Of cAppointmentHistoryReadOnly)
        Get
            ' Read by CurrentAppointmentHistory, which sorts a copy, and
            ' MostRecentCertOrRecertAppointment, which scans it in stored order.
            Return _cAppointmentHistoryReadOnlyList
        End Get
        Set(ByVal value As ClientList(Of cAppointmentHistoryReadOnly))
            _cAppointmentHistoryReadOnlyList = value
        End Set
    End Property
    Public Overridable Property cAppointmentHistoryReadOnlyDeletedList() As ClientList(Of cAppointmentHistoryReadOnly)
        Get
            Return _cAppointmentHistoryReadOnlyDeletedList
        End Get
        Set(ByVal value As ClientList(Of cAppointmentHistoryReadOnly))
            _cAppointmentHistoryReadOnlyDeletedList = value
        End Set
    End Property

    Public Overridable Property cScannedDocumentList() As ClientList(Of cScannedDocument)
        Get
            Return _cScannedDocumentList
        End Get
        Set(ByVal value As ClientList(Of cScannedDocument))
            _cScannedDocumentList = value
        End Set
    End Property
    Public Overridable Property cScannedDocumentDeletedList() As ClientList(Of cScannedDocument)
        Get
            Return _cScannedDocumentDeletedList
        End Get
        Set(ByVal value As ClientList(Of cScannedDocument))
            _cScannedDocumentDeletedList = value
        End Set
    End Property


    ''' <summary>
    ''' Returns True when this entity is new or changed, when any child in any list reports a needed
    ''' save, or when any deleted list holds entries.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Dim bNeeded As Boolean
        ' isNew and isChanged come from the base class; once bNeeded is True, every later child
        ' loop is skipped and only the OrElse count checks run, without changing the result.
        bNeeded = (Me.isNew OrElse Me.isChanged)

        If Not bNeeded Then
            For Each entity As cFamilyClinic In Me._cFamilyClinicList
                ' Each child's own CheckIfSaveNeeded is consulted, so a change deep in the graph,
                ' such as in a family member's data, makes the whole family need saving.
                bNeeded = entity.CheckIfSaveNeeded()
                If bNeeded Then Exit For
            Next
        End If
        ' A non-empty deleted list alone is enough to require a save, even if nothing else
        ' changed.
        bNeeded = bNeeded OrElse Me._cFamilyClinicDeletedList.Count > 0


        If Not bNeeded Then
            For Each entity As cFamilyReferral In Me._cFamilyReferralList
                bNeeded = entity.CheckIfSaveNeeded()
                If bNeeded Then Exit For
            Next
        End If
        bNeeded = bNeeded OrElse Me._cFamilyReferralDeletedList.Count > 0


        If Not bNeeded Then
            For Each entity As cFamilyAddress In Me._cFamilyAddressList
                bNeeded = entity.CheckIfSaveNeeded()
                If bNeeded Then Exit For
            Next
        End If
        bNeeded = bNeeded OrElse Me._cFamilyAddressDeletedList.Count > 0


        If Not bNeeded Then
            For Each entity As cFamilyCarePlan In Me._cFamilyCarePlanList
                bNeeded = entity.CheckIfSaveNeeded()
                If bNeeded Then Exit For
            Next
        End If
        bNeeded = bNeeded OrElse Me._cFamilyCarePlanDeletedList.Count > 0


        If Not bNeeded Then
            For Each entity As cFamilyMember In Me._cFamilyMemberList
                bNeeded = entity.CheckIfSaveNeeded()
                If bNeeded Then Exit For
            Next
        End If
        bNeeded = bNeeded OrElse Me._cFamilyMemberDeletedList.Count > 0


        If Not bNeeded Then
            For Each entity As cCustomerService In Me._cCustomerServiceList
                bNeeded = entity.CheckIfSaveNeeded()
                If bNeeded Then Exit For
            Next
        End If
        bNeeded = bNeeded OrElse Me._cCustomerServiceDeletedList.Count > 0


        If Not bNeeded Then
            For Each entity As cIncomeFamily In Me._cIncomeFamilyList
                bNeeded = entity.CheckIfSaveNeeded()
                If bNeeded Then Exit For
            Next
        End If
        bNeeded = bNeeded OrElse Me._cIncomeFamilyDeletedList.Count > 0


        If Not bNeeded Then
            For Each entity As cMotorVoter In Me._cMotorVoterList
                bNeeded = entity.CheckIfSaveNeeded()
                If bNeeded Then Exit For
            Next
        End If
        bNeeded = bNeeded OrElse Me._cMotorVoterDeletedList.Count > 0


        If Not bNeeded Then
            For Each entity As cResidency In Me._cResidencyList
                bNeeded = entity.CheckIfSaveNeeded()
                If bNeeded Then Exit For
            Next
        End If
        bNeeded = bNeeded OrElse Me._cResidencyDeletedList.Count > 0


        If Not bNeeded Then
            For Each entity As cSignatureImage In Me._cSignatureImageList
                bNeeded = entity.CheckIfSaveNeeded()
                If bNeeded Then Exit For
            Next
        End If
        bNeeded = bNeeded OrElse Me._cSignatureImageDeletedList.Count > 0


        If Not bNeeded Then
            For Each entity As cAppointmentHistoryReadOnly In Me._cAppointmentHistoryReadOnlyList
                bNeeded = entity.CheckIfSaveNeeded()
                If bNeeded Then Exit For
            Next
        End If
        bNeeded = bNeeded OrElse Me._cAppointmentHistoryReadOnlyDeletedList.Count > 0


        If Not bNeeded Then
            For Each entity As cScannedDocument In Me._cScannedDocumentList
                bNeeded = entity.CheckIfSaveNeeded()
                If bNeeded Then Exit For
            Next
        End If
        bNeeded = bNeeded OrElse Me._cScannedDocumentDeletedList.Count > 0


        Return bNeeded

    End Function

    ''' <summary>
    ''' Prunes children that report nothing to save and returns True only when this entity is
    ''' neither new nor changed and every child and deleted list ended up empty.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean
        Dim bEmpty As Boolean
        ' Starts as True only for an unchanged, non-new entity; any child that remains sets it to
        ' False.
        bEmpty = Not (Me.isNew OrElse Me.isChanged)

        Dim i As Int32 = 0
        ' The count is re-read on every pass because removal shrinks the list.
        While i <= Me._cFamilyClinicList.Count - 1
            If Me._cFamilyClinicList(i).RemoveUnchanged Then
                Dim tempEntity As cFamilyClinic = Me._cFamilyClinicList(i)
                ' After RemoveAt, the next item shifts into index i, so the index advances only
                ' when the item is kept; a removed child is disposed at once.
                Me._cFamilyClinicList.RemoveAt(i)
                tempEntity.Dispose()
            Else
                i += 1
                bEmpty = False
            End If
        End While
        Dim j As Int32 = 0
        While j <= Me._cFamilyClinicDeletedList.Count - 1
            ' In the deleted lists, entries flagged new are dropped and disposed; any other
            ' deleted entry stays and keeps the parent non-empty.
            If Me._cFamilyClinicDeletedList(j).isNew Then
                Dim tempEntity As cFamilyClinic = Me._cFamilyClinicDeletedList(j)
                Me._cFamilyClinicDeletedList.RemoveAt(j)
                tempEntity.Dispose()
            Else
                j += 1
                bEmpty = False
            End If
        End While

        Dim k As Int32 = 0
        While k <= Me._cFamilyReferralList.Count - 1
            If Me._cFamilyReferralList(k).RemoveUnchanged Then
                Dim tempEntity As cFamilyReferral = Me._cFamilyReferralList(k)
                Me._cFamilyReferralList.RemoveAt(k)
                tempEntity.Dispose()
            Else
                k += 1
                bEmpty = False
            End If
        End While
        Dim l As Int32 = 0
        While l <= Me._cFamilyReferralDeletedList.Count - 1
            If Me._cFamilyReferralDeletedList(l).isNew Then
                Dim tempEntity As cFamilyReferral = Me._cFamilyReferralDeletedList(l)
                Me._cFamilyReferralDeletedList.RemoveAt(l)
                tempEntity.Dispose()
            Else
                l += 1
                bEmpty = False
            End If
        End While

        Dim m As Int32 = 0
        While m <= Me._cFamilyAddressList.Count - 1
            If Me._cFamilyAddressList(m).RemoveUnchanged Then
                Dim tempEntity As cFamilyAddress = Me._cFamilyAddressList(m)
                Me._cFamilyAddressList.RemoveAt(m)
                tempEntity.Dispose()
            Else
                m += 1
                bEmpty = False
            End If
        End While
        Dim n As Int32 = 0
        While n <= Me._cFamilyAddressDeletedList.Count - 1
            If Me._cFamilyAddressDeletedList(n).isNew Then
                Dim tempEntity As cFamilyAddress = Me._cFamilyAddressDeletedList(n)
                Me._cFamilyAddressDeletedList.RemoveAt(n)
                tempEntity.Dispose()
            Else
                n += 1
                bEmpty = False
            End If
        End While

        Dim o As Int32 = 0
        While o <= Me._cFamilyCarePlanList.Count - 1
            If Me._cFamilyCarePlanList(o).RemoveUnchanged Then
                Dim tempEntity As cFamilyCarePlan = Me._cFamilyCarePlanList(o)
                Me._cFamilyCarePlanList.RemoveAt(o)
                tempEntity.Dispose()
            Else
                o += 1
                bEmpty = False
            End If
        End While
        Dim p As Int32 = 0
        While p <= Me._cFamilyCarePlanDeletedList.Count - 1
            If Me._cFamilyCarePlanDeletedList(p).isNew Then
                Dim tempEntity As cFamilyCarePlan = Me._cFamilyCarePlanDeletedList(p)
                Me._cFamilyCarePlanDeletedList.RemoveAt(p)
                tempEntity.Dispose()
            Else
                p += 1
                bEmpty = False
            End If
        End While

        Dim q As Int32 = 0
        While q <= Me._cFamilyMemberList.Count - 1
            If Me._cFamilyMemberList(q).RemoveUnchanged Then
                Dim tempEntity As cFamilyMember = Me._cFamilyMemberList(q)
                Me._cFamilyMemberList.RemoveAt(q)
                tempEntity.Dispose()
            Else
                q += 1
                bEmpty = False
            End If
        End While
        Dim r As Int32 = 0
        While r <= Me._cFamilyMemberDeletedList.Count - 1
            If Me._cFamilyMemberDeletedList(r).isNew Then
                Dim tempEntity As cFamilyMember = Me._cFamilyMemberDeletedList(r)
                Me._cFamilyMemberDeletedList.RemoveAt(r)
                tempEntity.Dispose()
            Else
                r += 1
                bEmpty = False
            End If
        End While

        Dim s As Int32 = 0
        While s <= Me._cCustomerServiceList.Count - 1
            If Me._cCustomerServiceList(s).RemoveUnchanged Then
                Dim tempEntity As cCustomerService = Me._cCustomerServiceList(s)
                Me._cCustomerServiceList.RemoveAt(s)
                tempEntity.Dispose()
            Else
                s += 1
                bEmpty = False
            End If
        End While
        Dim t As Int32 = 0
        While t <= Me._cCustomerServiceDeletedList.Count - 1
            If Me._cCustomerServiceDeletedList(t).isNew Then
                Dim tempEntity As cCustomerService = Me._cCustomerServiceDeletedList(t)
                Me._cCustomerServiceDeletedList.RemoveAt(t)
                tempEntity.Dispose()
            Else
                t += 1
                bEmpty = False
            End If
        End While

        Dim u As Int32 = 0
        While u <= Me._cIncomeFamilyList.Count - 1
            If Me._cIncomeFamilyList(u).RemoveUnchanged Then
                Dim tempEntity As cIncomeFamily = Me._cIncomeFamilyList(u)
                Me._cIncomeFamilyList.RemoveAt(u)
                tempEntity.Dispose()
            Else
                u += 1
                bEmpty = False
            End If
        End While
        Dim v As Int32 = 0
        While v <= Me._cIncomeFamilyDeletedList.Count - 1
            If Me._cIncomeFamilyDeletedList(v).isNew Then
                Dim tempEntity As cIncomeFamily = Me._cIncomeFamilyDeletedList(v)
                Me._cIncomeFamilyDeletedList.RemoveAt(v)
                tempEntity.Dispose()
            Else
                v += 1
                bEmpty = False
            End If
        End While

        Dim w As Int32 = 0
        While w <= Me._cMotorVoterList.Count - 1
            If Me._cMotorVoterList(w).RemoveUnchanged Then
                Dim tempEntity As cMotorVoter = Me._cMotorVoterList(w)
                Me._cMotorVoterList.RemoveAt(w)
                tempEntity.Dispose()
            Else
                w += 1
                bEmpty = False
            End If
        End While
        Dim x As Int32 = 0
        While x <= Me._cMotorVoterDeletedList.Count - 1
            If Me._cMotorVoterDeletedList(x).isNew Then
                Dim tempEntity As cMotorVoter = Me._cMotorVoterDeletedList(x)
                Me._cMotorVoterDeletedList.RemoveAt(x)
                tempEntity.Dispose()
            Else
                x += 1
                bEmpty = False
            End If
        End While

        Dim y As Int32 = 0
        While y <= Me._cResidencyList.Count - 1
            If Me._cResidencyList(y).RemoveUnchanged Then
                Dim tempEntity As cResidency = Me._cResidencyList(y)
                Me._cResidencyList.RemoveAt(y)
                tempEntity.Dispose()
            Else
                y += 1
                bEmpty = False
            End If
        End While
        Dim z As Int32 = 0
        While z <= Me._cResidencyDeletedList.Count - 1
            If Me._cResidencyDeletedList(z).isNew Then
                Dim tempEntity As cResidency = Me._cResidencyDeletedList(z)
                Me._cResidencyDeletedList.RemoveAt(z)
                tempEntity.Dispose()
            Else
                z += 1
                bEmpty = False
            End If
        End While

        Dim aa As Int32 = 0
        While aa <= Me._cSignatureImageList.Count - 1
            If Me._cSignatureImageList(aa).RemoveUnchanged Then
                Dim tempEntity As cSignatureImage = Me._cSignatureImageList(aa)
                Me._cSignatureImageList.RemoveAt(aa)
                tempEntity.Dispose()
            Else
                aa += 1
                bEmpty = False
            End If
        End While
        Dim ab As Int32 = 0
        While ab <= Me._cSignatureImageDeletedList.Count - 1
            If Me._cSignatureImageDeletedList(ab).isNew Then
                Dim tempEntity As cSignatureImage = Me._cSignatureImageDeletedList(ab)
                Me._cSignatureImageDeletedList.RemoveAt(ab)
                tempEntity.Dispose()
            Else
                ab += 1
                bEmpty = False
            End If
        End While

        Dim ac As Int32 = 0
        While ac <= Me._cAppointmentHistoryReadOnlyList.Count - 1
            If Me._cAppointmentHistoryReadOnlyList(ac).RemoveUnchanged Then
                Dim tempEntity As cAppointmentHistoryReadOnly = Me._cAppointmentHistoryReadOnlyList(ac)
                Me._cAppointmentHistoryReadOnlyList.RemoveAt(ac)
                tempEntity.Dispose()
            Else
                ac += 1
                bEmpty = False
            End If
        End While
        Dim ad As Int32 = 0
        While ad <= Me._cAppointmentHistoryReadOnlyDeletedList.Count - 1
            If Me._cAppointmentHistoryReadOnlyDeletedList(ad).isNew Then
                Dim tempEntity As cAppointmentHistoryReadOnly = Me._cAppointmentHistoryReadOnlyDeletedList(ad)
                Me._cAppointmentHistoryReadOnlyDeletedList.RemoveAt(ad)
                tempEntity.Dispose()
            Else
                ad += 1
                bEmpty = False
            End If
        End While

        Dim ae As Int32 = 0
        While ae <= Me._cScannedDocumentList.Count - 1
            If Me._cScannedDocumentList(ae).RemoveUnchanged Then
                Dim tempEntity As cScannedDocument = Me._cScannedDocumentList(ae)
                Me._cScannedDocumentList.RemoveAt(ae)
                tempEntity.Dispose()
            Else
                ae += 1
                bEmpty = False
            End If
        End While
        Dim af As Int32 = 0
        While af <= Me._cScannedDocumentDeletedList.Count - 1
            If Me._cScannedDocumentDeletedList(af).isNew Then
                Dim tempEntity As cScannedDocument = Me._cScannedDocumentDeletedList(af)
                Me._cScannedDocumentDeletedList.RemoveAt(af)
                tempEntity.Dispose()
            Else
                af += 1
                bEmpty = False
            End If
        End While

        ' Returns True only when nothing was left to persist at any level of this family.
        Return bEmpty

    End Function

    ''' <summary>
    ''' Copies every persisted scalar field through its property setter and deep-copies each child
    ''' list through the children's CloneMe. Deleted lists, signees, signature images, the Allow*
    ''' caches, the referral-selection flags, HeadOfHouseholdLabel and DefaultPhoneNumber are not
    ''' copied.
    ''' </summary>
    Public Overridable Function CloneMe() As cBenefitFamily

        Dim result As New cBenefitFamily
        ' The copy keeps the same ID, so it represents the same family record rather than a new
        ' one.
        result.ID = _ID
        result.FFFamilyID = _FFFamilyID
        result.HomePhoneAreaCd = _HomePhoneAreaCd
        result.HomePhoneNr = _HomePhoneNr
        result.EmailAddress = _EmailAddress
        ' The DoNot* flags are copied directly, so the clone's Allow* properties read the same
        ' permissions without copying their cached fields.
        result.DoNotCallIn = _DoNotCallIn
        result.DoNotMailIn = _DoNotMailIn
        result.AltPhoneAreaCd = _AltPhoneAreaCd
        result.AltPhoneNr = _AltPhoneNr
        result.AltPhoneOwnerCd = _AltPhoneOwnerCd
        result.InvestigatorCd = _InvestigatorCd
        result.OutputLanguageCd = _OutputLanguageCd
        result.MotherEducationCd = _MotherEducationCd
        result.SpokenLanguageCd = _SpokenLanguageCd
        result.Educator_ID = _Educator_ID
        result.BFPC_ID = _BFPC_ID
        result.NeedInterpreterIn = _NeedInterpreterIn
        result.RefOrg_ID = _RefOrg_ID
        result.ReferralOther = _ReferralOther
        result.PreferredAppointmentTimeCd = _PreferredAppointmentTimeCd
        result.PreferredAppointmentDayCd = _PreferredAppointmentDayCd
        result.PreferredStaffPerson = _PreferredStaffPerson
        result.InsertStfpID = _InsertStfpID
        result.InsertDt = _InsertDt
        result.ModifyStfpID = _ModifyStfpID
        result.ModifyDt = _ModifyDt
        result.ReferredToWICCd = _ReferredToWICCd
        result.OrganizationTypeCd = _OrganizationTypeCd
        result.HomePhoneTypeIn = _HomePhoneTypeIn
        result.DoNotTextHomeIn = _DoNotTextHomeIn
        result.AltPhoneTypeIn = _AltPhoneTypeIn
        result.DoNotCallAlternateIn = _DoNotCallAlternateIn
        result.DoNotTextAlternateIn = _DoNotTextAlternateIn
       
        
        
        ' Children are added to the lists the new object already created in its field
        ' initializers, one CloneMe per child, so the copy shares no child instances with the
        ' original.
        For Each tmpcFamilyClinic As cFamilyClinic In Me._cFamilyClinicList
            result.cFamilyClinicList.Add(tmpcFamilyClinic.CloneMe)
        Next
        For Each tmpcFamilyReferral As cFamilyReferral In Me._cFamilyReferralList
            result.cFamilyReferralList.Add(tmpcFamilyReferral.CloneMe)
        Next
        For Each tmpcFamilyAddress As cFamilyAddress In Me._cFamilyAddressList
            result.cFamilyAddressList.Add(tmpcFamilyAddress.CloneMe)
        Next
        For Each tmpcFamilyCarePlan As cFamilyCarePlan In Me._cFamilyCarePlanList
            result.cFamilyCarePlanList.Add(tmpcFamilyCarePlan.CloneMe)
        Next
        For Each tmpcFamilyMember As cFamilyMember In Me._cFamilyMemberList
            result.cFamilyMemberList.Add(tmpcFamilyMember.CloneMe)
        Next
        For Each tmpcCustomerService As cCustomerService In Me._cCustomerServiceList
            result.cCustomerServiceList.Add(tmpcCustomerService.CloneMe)
        Next
        For Each tmpcIncomeFamily As cIncomeFamily In Me._cIncomeFamilyList
            result.cIncomeFamilyList.Add(tmpcIncomeFamily.CloneMe)
        Next
        For Each tmpcMotorVoter As cMotorVoter In Me._cMotorVoterList
            result.cMotorVoterList.Add(tmpcMotorVoter.CloneMe)
        Next
        For Each tmpcResidency As cResidency In Me._cResidencyList
            result.cResidencyList.Add(tmpcResidency.CloneMe)
        Next
        For Each tmpcSignatureImage As cSignatureImage In Me._cSignatureImageList
            result.cSignatureImageList.Add(tmpcSignatureImage.CloneMe)
        Next
        For Each tmpcAppointmentHistoryReadOnly As cAppointmentHistoryReadOnly In Me._cAppointmentHistoryReadOnlyList
            result.cAppointmentHistoryReadOnlyList.Add(tmpcAppointmentHistoryReadOnly.CloneMe)
        Next
        For Each tmpcScannedDocument As cScannedDocument In Me._cScannedDocumentList
            result.cScannedDocumentList.Add(tmpcScannedDocument.CloneMe)
        Next
        ' The clone is built with the parameterless constructor, so its new/changed state comes
        ' from there rather than from this instance.
        Return result
    End Function

    ''' <summary>
    ''' Backs DefaultPhoneNumber; nothing in this class assigns it.
    ''' </summary>
    Private _maskPhNoWithAreaCode As String
    Private _laClinicId As String
    Private _laClinicIdAndName As String
    Private _headOfHouseholdLabel As String
    Private _organizationReferralSelected As Boolean
    Private _otherReferralSelected As Boolean
    ''' <summary>
    ''' Initialized to an empty list so AllSignatureImages is never Nothing unless a caller assigns
    ''' Nothing.
    ''' </summary>
    Private _allSignatureImages As New ClientList(Of TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities.Custom.SignatureImage)
    ''' <summary>
    ''' Starts as Nothing; GetSignees creates it on first use and afterwards clears and refills the
    ''' same instance.
    ''' </summary>
    Private _signees As ClientList(Of Signee)
    ''' <summary>
    ''' This and the three fields below only cache the last value read or written by their Allow*
    ''' properties; each getter recomputes it from the matching DoNot* flag.
    ''' </summary>
    Private _allowCallIn As Boolean?
    Private _allowTextAlternateIn As Boolean?
    Private _allowCallAlternateIn As Boolean?
    Private _allowTextIn As Boolean?

    ''' <summary>
    ''' Holds Guid.Empty until the Boolean constructor with isNew True, the ID setter or CloneMe
    ''' assigns it.
    ''' </summary>
    Private _ID As Guid
    Private _FFFamilyID As Integer

    Private _HomePhoneAreaCd As String

    Private _HomePhoneNr As String

    Private _EmailAddress As String

    Private _DoNotCallIn As Boolean?

    Private _DoNotMailIn As Boolean?

    Private _AltPhoneAreaCd As String

    Private _AltPhoneNr As String

    Private _AltPhoneOwnerCd As String

    Private _InvestigatorCd As String

    Private _OutputLanguageCd As String

    Private _MotherEducationCd As String

    Private _SpokenLanguageCd As String

    Private _Educator_ID As Guid?

    Private _BFPC_ID As Guid?

    Private _NeedInterpreterIn As Boolean

    Private _RefOrg_ID As Guid?

    Private _ReferralOther As String

    Private _PreferredAppointmentTimeCd As String

    Private _PreferredAppointmentDayCd As String

    Private _PreferredStaffPerson As String

    Private _InsertStfpID As Guid

    Private _InsertDt As DateTime

    Private _ModifyStfpID As Guid

    Private _ModifyDt As DateTime

    Private _ReferredToWICCd As String

    Private _OrganizationTypeCd As String

    Private _HomePhoneTypeIn As Boolean?

    Private _DoNotTextHomeIn As Boolean?

    Private _AltPhoneTypeIn As Boolean?

    Private _DoNotCallAlternateIn As Boolean?

    Private _DoNotTextAlternateIn As Boolean?

    ''' <summary>
    ''' Each child list is paired with a deleted list, both created empty here, which lets
    ''' CheckIfSaveNeeded, RemoveUnchanged and CloneMe enumerate them without null checks.
    ''' </summary>
    Private _cFamilyClinicList As New ClientList(Of cFamilyClinic)
    Private _cFamilyClinicDeletedList As New ClientList(Of cFamilyClinic)

    Private _cFamilyReferralList As New ClientList(Of cFamilyReferral)
    Private _cFamilyReferralDeletedList As New ClientList(Of cFamilyReferral)

    Private _cFamilyAddressList As New ClientList(Of cFamilyAddress)
    Private _cFamilyAddressDeletedList As New ClientList(Of cFamilyAddress)

    Private _cFamilyCarePlanList As New ClientList(Of cFamilyCarePlan)
    Private _cFamilyCarePlanDeletedList As New ClientList(Of cFamilyCarePlan)

    Private _cFamilyMemberList As New ClientList(Of cFamilyMember)
    Private _cFamilyMemberDeletedList As New ClientList(Of cFamilyMember)

    Private _cCustomerServiceList As New ClientList(Of cCustomerService)
    Private _cCustomerServiceDeletedList As New ClientList(Of cCustomerService)

    Private _cIncomeFamilyList As New ClientList(Of cIncomeFamily)
    Private _cIncomeFamilyDeletedList As New ClientList(Of cIncomeFamily)

    Private _cMotorVoterList As New ClientList(Of cMotorVoter)
    Private _cMotorVoterDeletedList As New ClientList(Of cMotorVoter)

    Private _cResidencyList As New ClientList(Of cResidency)
    Private _cResidencyDeletedList As New ClientList(Of cResidency)

    Private _cSignatureImageList As New ClientList(Of cSignatureImage)
    Private _cSignatureImageDeletedList As New ClientList(Of cSignatureImage)

    Private _cAppointmentHistoryReadOnlyList As New ClientList(Of cAppointmentHistoryReadOnly)
    Private _cAppointmentHistoryReadOnlyDeletedList As New ClientList(Of cAppointmentHistoryReadOnly)

    Private _cScannedDocumentList As New ClientList(Of cScannedDocument)
    Private _cScannedDocumentDeletedList As New ClientList(Of cScannedDocument)
#End Region

End Class
