' Represents one EBT benefit issuance: persisted keys, a proration code, create/first-use/last-use
' dates each held as offset, as-saved and date-only values, an issue type code, a child list of
' issued foods and a list of foods taken off. It also carries in-memory display state (participant
' name, package, Issued/Removed flags, FoodItems) that CloneMe does not carry over.
' TreeViewDescription builds a display label from the issue state, package name, proration code
' and create date. It consults the FI.ProrateAllowed system parameter through a lazily built
' SystemParameterService. CheckIfSaveNeeded, RemoveUnchanged and CloneMe extend the base
' isNew/isChanged logic to the child food lists.
Imports TALMEBEX.ClinicServicesDataModule.[Interface].BusinessEntities
Imports TALMEBEX.SystemParameterController.Services
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports TALMEBEX.SystemParameterController.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.ClinicServicesDataModule.[Interface].BusinessEntities.Custom

<Serializable(), HasSelfValidation()>
Public Class cParticipantEBTIssuance
    Inherits cWICBusinessObject

#Region "Member variables"
    Private _participantReference As cParticipant
    ''' <summary>
    ''' Stays Nothing until a caller assigns it; no method in this class reads it.
    ''' </summary>
    Private _originalIssuanceReference As cParticipantEBTIssuance = Nothing
    Private _participantPersonID As String = String.Empty
    Private _participantName As String = String.Empty
    Private _issued As Boolean
    ''' <summary>
    ''' _sRxID and _pRxName back StatePackageID and PackageName; _pRxName starts every
    ''' TreeViewDescription label.
    ''' </summary>
    Private _sRxID As Guid
    Private _pRxName As String
    ''' <summary>
    ''' Starts as an empty list, so FoodItems is not Nothing unless a caller assigns Nothing; it is
    ''' separate from cParticipantEBTIssueFoodList, and CloneMe does not copy it.
    ''' </summary>
    Private _foodItems As New ClientList(Of FIFoodQty)
    Private _newPackage As Boolean
    Private _mail As Boolean = False
    Private _foodRuleAmtExceeded As Boolean = False
    ''' <summary>
    ''' Caches the FI.ProrateAllowed parameter after the first lookup that finds it; while the
    ''' parameter is missing it stays Nothing, so every read of ProrateAllowed queries again.
    ''' </summary>
    Private _prorationAllowed As cSystemParameter = Nothing
    ''' <summary>
    ''' Created on first use by the SystemParameterService property, one per issuance instance.
    ''' </summary>
    Private _sysParamsService As SystemParameterService
    Private _derivedProfileID As Guid
    ''' <summary>
    ''' Read by TreeViewDescription: on an unsaved issuance True forces the "Removing Benefits"
    ''' label even when EBTIssueTypeCd is not REMO.
    ''' </summary>
    Private _removed As Boolean
#End Region

#Region "Internal Properties"
    ''' <summary>
    ''' Creates the service on first access and reuses it for the lifetime of this issuance.
    ''' </summary>
    Private ReadOnly Property SystemParameterService() As SystemParameterService
        Get
            If _sysParamsService Is Nothing Then
                _sysParamsService = New SystemParameterService()
            End If

            Return _sysParamsService
        End Get
    End Property

    ''' <summary>
    ''' Returns either the stored parameter text or "No"; callers compare it after Trim and ToLower,
    ''' as TreeViewDescription does.
    ''' </summary>
    Friend ReadOnly Property ProrateAllowed() As String
        Get
            If _prorationAllowed Is Nothing Then
                _prorationAllowed = SystemParameterService.GetSystemParameter("FI.ProrateAllowed")

                If _prorationAllowed Is Nothing Then
                    Return "No"
                End If

                ' Trimmed, case-insensitive test: " Yes " passes and is returned untouched, spaces
                ' included, while "Y" or "no" is overwritten with "No" on the cached object, so
                ' later reads return "No" without rechecking.
                If _prorationAllowed.CharacterValue.Trim.ToLower <> "yes" Then
                    _prorationAllowed.CharacterValue = "No"
                End If
            End If

            Return _prorationAllowed.CharacterValue
        End Get
    End Property

    ''' <summary>
    ''' Maps the trimmed ProrationCd to a byte: "1" gives 1, "2" gives 2, and anything else,
    ''' including "F", gives 0.
    ''' </summary>
    Public ReadOnly Property ProrationCodeValue() As Byte
        Get
            Select Case ProrationCd.Trim()
                Case "1"
                    Return 1
                Case "2"
                    Return 2
                Case Else
                    Return 0
            End Select
        End Get
    End Property
#End Region

#Region "Public Properties"
    Public Property ParticipantReference() As cParticipant
        Get
            Return _participantReference
        End Get
        Set(ByVal value As cParticipant)
            _participantReference = value
        End Set
    End Property

    Public Property OriginalIssuanceReference() As cParticipantEBTIssuance
        Get
            Return _originalIssuanceReference
        End Get
        Set(ByVal value As cParticipantEBTIssuance)
            _originalIssuanceReference = value
        End Set
    End Property

    Public Property ParticipantPersonID() As String
        Get
            Return _participantPersonID
        End Get
        Set(ByVal value As String)
            _participantPersonID = value
        End Set
    End Property

    Public Property ParticipantName() As String
        Get
            Return _participantName
        End Get
        Set(ByVal value As String)
            _participantName = value
        End Set
    End Property

    Public Property Issued() As Boolean
        Get
            Return _issued
        End Get
        Set(ByVal value As Boolean)
            _issued = value
        End Set
    End Property

    Public Property Removed() As Boolean
        Get
            Return _removed
        End Get
        Set(ByVal value As Boolean)
            _removed = value
        End Set
    End Property

    Public Property DerivedProfileID() As Guid
        Get
            Return _derivedProfileID
        End Get
        Set(ByVal value As Guid)
            _derivedProfileID = value
        End Set
    End Property

    Public Property StatePackageID() As Guid
        Get
            Return _sRxID
        End Get
        Set(ByVal value As Guid)
            _sRxID = value
        End Set
    End Property

    Public Property PackageName() As String
        Get
            Return _pRxName
        End Get
        Set(ByVal value As String)
            _pRxName = value
        End Set
    End Property

    Public Property FoodItems() As ClientList(Of FIFoodQty)
        Get
            Return _foodItems
        End Get
        Set(ByVal value As ClientList(Of FIFoodQty))
            _foodItems = value
        End Set
    End Property

    Public Property NewPackage() As Boolean
        Get
            Return _newPackage
        End Get
        Set(ByVal value As Boolean)
            _newPackage = value
        End Set
    End Property

    Public Property FoodRuleAmtExceeded() As Boolean
        Get
            Return _foodRuleAmtExceeded
        End Get
        Set(ByVal value As Boolean)
            _foodRuleAmtExceeded = value
        End Set
    End Property

    Public ReadOnly Property TreeViewDescription() As String
        Get
            Dim fi As Boolean = True
            Dim description As String = String.Empty
            Dim authorization As String = String.Empty
            Dim proration As String = String.Empty
            Dim issuanceType As String = String.Empty

            ' The proration prefix is added only when ProrateAllowed reads "yes". Because the code
            ' is lowercased, "F" also gives "Full, ", and any code other than f, 2 or 1 adds no
            ' prefix.
            If ProrateAllowed.Trim.ToLower = "yes" Then
                Select Case _ProrationCd.Trim.ToLower
                    Case "f"
                        proration = "Full, "
                    Case "2"
                        proration = "2/3, "
                    Case "1"
                        proration = "1/3, "
                End Select
            End If

            ' Unsaved issuances are labelled by intent: removal if flagged Removed or typed REMO,
            ' otherwise "Authorized".
            If isNew Then
                If Removed = True Or EBTIssueTypeCd = "REMO" Then
                    issuanceType = "Removing Benefits"
                Else
                    issuanceType = "Authorized"
                End If

                ' The spaces on both sides give labels like "PkgA (New)  (Authorized)", with two
                ' spaces before the parenthesis.
                If _newPackage Then authorization = " (New) "
            Else
                ' Saved issuances are labelled only by EBTIssueTypeCd; REIS, RELO and REMO match
                ' case-sensitively, and any other code, Nothing included, shows "Issued".
                Select Case EBTIssueTypeCd
                    Case "REIS"
                        issuanceType = "Reissued"
                    Case "RELO"
                        issuanceType = "Reloaded"
                    Case "REMO"
                        issuanceType = "Removed"
                    Case Else
                        issuanceType = "Issued"
                End Select

            End If

            ' fi is always True, so this just tests isNew: unsaved issuances get no date, and
            ' saved ones append CreateDt, which then must have a value or .Value throws.
            If fi = isNew Then
                description = _pRxName & authorization & " (" & _
                    proration & issuanceType & ")"
            Else
                ' A CreateDt whose clock time is exactly midnight (milliseconds ignored) is shown
                ' as the short date of its own clock date with no zone shift. Any other time is
                ' converted to local time with seconds and AM/PM, e.g. "PkgA (2/3, Reissued)
                ' MM/dd/yyyy hh:mm:ss PM".
                If _CreateDt.Value.TimeOfDay.Hours = 0 AndAlso _CreateDt.Value.TimeOfDay.Minutes = 0 AndAlso _CreateDt.Value.TimeOfDay.Seconds = 0 Then
                    description = _pRxName & " (" & _
                                       proration & issuanceType & ") " & _CreateDt.Value.DateTime.ToShortDateString
                Else
                    description = _pRxName & " (" & _
                    proration & issuanceType & ") " & _CreateDt.Value.ToLocalTime.ToString("MM/dd/yyyy hh:mm:ss tt")

                End If

            End If


            Return description
        End Get
    End Property

    Public ReadOnly Property FirstMonthUse() As String
        Get
            Dim monthUse As String = String.Empty
            ' Full month name and four-digit year in the current culture, from FirstUseDt's own
            ' clock date; throws when FirstUseDt is Nothing.
            monthUse = _FirstUseDt.Value.ToString("MMMM, yyyy")
            Return monthUse
        End Get
    End Property

    ''' <summary>
    ''' The year the issued benefits start in (FirstUseDt), 0 without a first use date.
    ''' </summary>
    Public ReadOnly Property FiscalYearNR() As Integer
        Get
            ' Uses the offset's own clock date with no conversion to local time.
            Return If(_FirstUseDt.HasValue, _FirstUseDt.Value.Year, 0)
        End Get
    End Property

    ''' <summary>
    ''' Leaves every field at its default; CloneMe starts from it.
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

#Region "Properties"

    Private _ID As System.Guid
    Public Overridable Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As System.Guid)
            _ID = value
        End Set
    End Property

    Private _Cln_ID As System.Guid
    Public Overridable Property Cln_ID() As System.Guid
        Get
            Return _Cln_ID
        End Get
        Set(ByVal value As System.Guid)
            _Cln_ID = value
        End Set
    End Property

    Private _SFI_ID As System.Guid
    Public Overridable Property SFI_ID() As System.Guid
        Get
            Return _SFI_ID
        End Get
        Set(ByVal value As System.Guid)
            _SFI_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other keys, Part_ID is nullable, so an issuance can carry no participant ID;
    ''' CloneMe copies Nothing as is.
    ''' </summary>
    Private _Part_ID As System.Nullable(Of System.Guid)
    Public Overridable Property Part_ID() As System.Nullable(Of System.Guid)
        Get
            Return _Part_ID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
            _Part_ID = value
        End Set
    End Property

    Private _PRx_ID As System.Guid
    Public Overridable Property PRx_ID() As System.Guid
        Get
            Return _PRx_ID
        End Get
        Set(ByVal value As System.Guid)
            _PRx_ID = value
        End Set
    End Property

    Private _InsertStfpID As System.Guid
    Public Overridable Property InsertStfpID() As System.Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal value As System.Guid)
            _InsertStfpID = value
        End Set
    End Property

    Private _InsertDt As System.DateTime
    Public Overridable Property InsertDt() As System.DateTime
        Get
            Return _InsertDt
        End Get
        Set(ByVal value As System.DateTime)
            _InsertDt = value
        End Set
    End Property

    Private _ProrationCd As String
    Public Overridable Property ProrationCd() As String
        Get
            Return _ProrationCd
        End Get
        Set(ByVal value As String)
            _ProrationCd = value
        End Set
    End Property

    ''' <summary>
    ''' CreateDt, FirstUseDt and LastUseDt each have an AsSaved and a date-only companion. This
    ''' class never keeps the three in step, so they agree only if whoever sets one sets the others.
    ''' </summary>
    Private _CreateDt As System.Nullable(Of System.DateTimeOffset)
    Public Overridable Property CreateDt() As System.Nullable(Of System.DateTimeOffset)
        Get
            Return _CreateDt
        End Get
        Set(ByVal value As System.Nullable(Of System.DateTimeOffset))
            _CreateDt = value
        End Set
    End Property

    Private _CreateDtAsSaved As System.Nullable(Of System.DateTimeOffset)
    Public Overridable Property CreateDtAsSaved() As System.Nullable(Of System.DateTimeOffset)
        Get
            Return _CreateDtAsSaved
        End Get
        Set(ByVal value As System.Nullable(Of System.DateTimeOffset))
            _CreateDtAsSaved = value
        End Set
    End Property

    Private _CreateDtDate As System.Nullable(Of System.DateTime)
    Public Overridable Property CreateDtDate() As System.Nullable(Of System.DateTime)
        Get
            Return _CreateDtDate
        End Get
        Set(ByVal value As System.Nullable(Of System.DateTime))
            _CreateDtDate = value
        End Set
    End Property

    Private _FirstUseDt As System.Nullable(Of System.DateTimeOffset)
    Public Overridable Property FirstUseDt() As System.Nullable(Of System.DateTimeOffset)
        Get
            Return _FirstUseDt
        End Get
        Set(ByVal value As System.Nullable(Of System.DateTimeOffset))
            _FirstUseDt = value
        End Set
    End Property

    Private _FirstUseDtAsSaved As System.Nullable(Of System.DateTimeOffset)
    Public Overridable Property FirstUseDtAsSaved() As System.Nullable(Of System.DateTimeOffset)
        Get
            Return _FirstUseDtAsSaved
        End Get
        Set(ByVal value As System.Nullable(Of System.DateTimeOffset))
            _FirstUseDtAsSaved = value
        End Set
    End Property

    Private _FirstUseDtDate As System.Nullable(Of System.DateTime)
    Public Overridable Property FirstUseDtDate() As System.Nullable(Of System.DateTime)
        Get
            Return _FirstUseDtDate
        End Get
        Set(ByVal value As System.Nullable(Of System.DateTime))
            _FirstUseDtDate = value
        End Set
    End Property

    Private _LastUseDt As System.Nullable(Of System.DateTimeOffset)
    Public Overridable Property LastUseDt() As System.Nullable(Of System.DateTimeOffset)
        Get
            Return _LastUseDt
        End Get
        Set(ByVal value As System.Nullable(Of System.DateTimeOffset))
            _LastUseDt = value
        End Set
    End Property

    Private _LastUseDtAsSaved As System.Nullable(Of System.DateTimeOffset)
    Public Overridable Property LastUseDtAsSaved() As System.Nullable(Of System.DateTimeOffset)
        Get
            Return _LastUseDtAsSaved
        End Get
        Set(ByVal value As System.Nullable(Of System.DateTimeOffset))
            _LastUseDtAsSaved = value
        End Set
    End Property

    Private _LastUseDtDate As System.Nullable(Of System.DateTime)
    Public Overridable Property LastUseDtDate() As System.Nullable(Of System.DateTime)
        Get
            Return _LastUseDtDate
        End Get
        Set(ByVal value As System.Nullable(Of System.DateTime))
            _LastUseDtDate = value
        End Set
    End Property

    Private _EBTIssueTypeCd As String
    Public Overridable Property EBTIssueTypeCd() As String
        Get
            Return _EBTIssueTypeCd
        End Get
        Set(ByVal value As String)
            _EBTIssueTypeCd = value
        End Set
    End Property

    ''' <summary>
    ''' Child foods owned by this issuance; CheckIfSaveNeeded, RemoveUnchanged and CloneMe all walk
    ''' it.
    ''' </summary>
    Private _cParticipantEBTIssueFoodList As New ClientList(Of cParticipantEBTIssueFood)
    Public Overridable Property cParticipantEBTIssueFoodList() As ClientList(Of cParticipantEBTIssueFood)
        Get
            Return _cParticipantEBTIssueFoodList
        End Get
        Set(ByVal value As ClientList(Of cParticipantEBTIssueFood))
            _cParticipantEBTIssueFoodList = value
        End Set
    End Property
    ''' <summary>
    ''' Foods taken off this issuance; any entry makes CheckIfSaveNeeded True, and RemoveUnchanged
    ''' drops the entries that are new.
    ''' </summary>
    Private _cParticipantEBTIssueFoodDeletedList As New ClientList(Of cParticipantEBTIssueFood)
    Public Overridable Property cParticipantEBTIssueFoodDeletedList() As ClientList(Of cParticipantEBTIssueFood)
        Get
            Return _cParticipantEBTIssueFoodDeletedList
        End Get
        Set(ByVal value As ClientList(Of cParticipantEBTIssueFood))
            _cParticipantEBTIssueFoodDeletedList = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Combines the issuance's own flags, the first child reporting a pending save, and whether any
    ''' foods are queued as deleted.
    ''' </summary>
    Public Overridable Function CheckIfSaveNeeded() As Boolean

        Dim IsSaveNeeded As Boolean = isNew OrElse _
              isChanged

        If IsSaveNeeded = False Then
            ' Entered only when the issuance itself is unchanged; exits at the first child that
            ' needs saving, so the flag never falls back to False.
            For Each cParticipantEBTIssueFoodObj As cParticipantEBTIssueFood In _cParticipantEBTIssueFoodList
                IsSaveNeeded = cParticipantEBTIssueFoodObj.CheckIfSaveNeeded()
                If IsSaveNeeded = True Then
                    Exit For
                End If
            Next
        End If

        ' A non-empty deleted list alone forces True, even when no row changed.
        Return IsSaveNeeded OrElse _
        _cParticipantEBTIssueFoodDeletedList.Count > 0

    End Function

    ''' <summary>
    ''' Prunes children that have nothing to save and returns True only when neither the issuance
    ''' nor any remaining child or deleted entry needs saving.
    ''' </summary>
    Public Overridable Function RemoveUnchanged() As Boolean

        Dim IsRemoved As Boolean = Not (isNew OrElse _
            isChanged)

        Dim i As Integer = 0

        ' i advances only when an item is kept, because RemoveAt shifts the next item into slot i.
        ' E.g. [unchanged, changed, unchanged] removes index 0, keeps the changed one at 0, moves
        ' to 1 and removes the last.
        While i <= _cParticipantEBTIssueFoodList.Count - 1
            If _cParticipantEBTIssueFoodList.Item(i).RemoveUnchanged = True Then
                Dim oItem As cParticipantEBTIssueFood = _cParticipantEBTIssueFoodList.Item(i)
                _cParticipantEBTIssueFoodList.RemoveAt(i)
                ' Disposed right after leaving the list, so no other holder should keep using it.
                oItem.Dispose()
            Else
                i = i + 1
                ' One kept child makes the whole issuance report False, even if the issuance
                ' itself is unchanged.
                IsRemoved = False
            End If

        End While

        i = 0

        While i <= _cParticipantEBTIssueFoodDeletedList.Count - 1
            ' Deleted entries flagged isNew are dropped and disposed; any other deleted entry
            ' stays and keeps the result False.
            If _cParticipantEBTIssueFoodDeletedList.Item(i).isNew Then
                Dim oItem As cParticipantEBTIssueFood = _cParticipantEBTIssueFoodDeletedList.Item(i)
                _cParticipantEBTIssueFoodDeletedList.RemoveAt(i)
                oItem.Dispose()
            Else
                i = i + 1
                IsRemoved = False
            End If

        End While

        Return IsRemoved

    End Function

    ''' <summary>
    ''' Copies the persisted fields and rebuilds the food list; the deleted list, FoodItems,
    ''' references and display fields keep their defaults on the copy.
    ''' </summary>
    Public Overridable Function CloneMe() As cParticipantEBTIssuance

        Dim Obj As New cParticipantEBTIssuance()

        With Obj
            .ID = _ID
            .Cln_ID = _Cln_ID
            .SFI_ID = _SFI_ID
            .Part_ID = _Part_ID
            .PRx_ID = _PRx_ID
            .InsertStfpID = _InsertStfpID
            .InsertDt = _InsertDt
            .ProrationCd = _ProrationCd
            .CreateDt = _CreateDt
            .CreateDtAsSaved = _CreateDtAsSaved
            .CreateDtDate = _CreateDtDate
            .FirstUseDt = _FirstUseDt
            .FirstUseDtAsSaved = _FirstUseDtAsSaved
            .FirstUseDtDate = _FirstUseDtDate
            .LastUseDt = _LastUseDt
            .LastUseDtAsSaved = _LastUseDtAsSaved
            .LastUseDtDate = _LastUseDtDate
            .EBTIssueTypeCd = _EBTIssueTypeCd

            ' The copy gets its own list filled with whatever each child's CloneMe returns, so
            ' adding or removing foods on one issuance does not change the other's list.
            For Each itm As cParticipantEBTIssueFood In _cParticipantEBTIssueFoodList
                .cParticipantEBTIssueFoodList.Add(itm.CloneMe)
            Next

        End With

        Return Obj

    End Function

#End Region



End Class
