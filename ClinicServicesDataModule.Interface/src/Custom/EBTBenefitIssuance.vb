' Holds EBT issuance data grouped two ways. An EBTBenefitIssuance holds an issuance period and
' month with its participants and packages. An EBTParticipant is built from a cParticipant and
' holds its own issuances and packages. Both types expose their lists as read-only properties over
' lists created with the object, so callers fill them by adding items rather than replacing them.
' EBTParticipant.TreeviewParticipantName reads the isNew, Removed and EBTIssueTypeCd values of the
' packages in its list to decorate the participant name for display.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace Custom

Public Class EBTBenefitIssuance
    Private _issuancePeriod As String
    Private _issuanceMonth As Integer
    Private _FDTU As DateTime
    ''' <summary>
    ''' Created with the object and never reassigned, so Packages and Participants never return
    ''' Nothing.
    ''' </summary>
    Private _packages As New ClientList(Of cParticipantEBTIssuance)
    Private _participants As New ClientList(Of EBTParticipant)

    Public Sub New(ByVal issuancePeriod As String, ByVal issuanceMonth As Integer, ByVal FDTU As DateTime)
        _issuancePeriod = issuancePeriod
        _issuanceMonth = issuanceMonth
        _FDTU = FDTU
    End Sub

    Public Property IssuancePeriod() As String
        Get
            Return _issuancePeriod
        End Get
        Set(ByVal Value As String)
            _issuancePeriod = Value
        End Set
    End Property
    Public Property IssuanceMonth() As Integer
        Get
            Return _issuanceMonth
        End Get
        Set(ByVal Value As Integer)
            _issuanceMonth = Value
        End Set
    End Property
    Public Property FDTU() As DateTime
        Get
            Return _FDTU
        End Get
        Set(ByVal Value As DateTime)
            _FDTU = Value
        End Set
    End Property
    Public ReadOnly Property Participants() As ClientList(Of EBTParticipant)
        Get
            Return _participants
        End Get
    End Property

    Public ReadOnly Property Packages() As ClientList(Of cParticipantEBTIssuance)
        Get
            Return _packages
        End Get
    End Property

End Class


Public Class EBTParticipant
    Private _ID As Guid
    Private _familyMember As cFamilyMember
    Private _name As String
    Private _BirthDt As DateTime?
    Private _FIIssuanceCd As String
    Private _WICStatusDesc As String
    Private _issuances As New ClientList(Of EBTBenefitIssuance)
    Private _packages As New ClientList(Of cParticipantEBTIssuance)
    ''' <summary>
    ''' Kept alongside the copied fields so callers can reach the full source record; the copied
    ''' name, date, code and status values do not follow later changes made to it.
    ''' </summary>
    Private _theParticipant As cParticipant

    Public ReadOnly Property ID() As Guid
        Get
            Return _ID
        End Get
    End Property
    Public ReadOnly Property FamilyMember() As cFamilyMember
        Get
            Return _familyMember
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property BirthDt() As DateTime?
        Get
            Return _BirthDt
        End Get
    End Property
    Public ReadOnly Property FIIssuanceCd() As String
        Get
            Return _FIIssuanceCd
        End Get
    End Property
    Public ReadOnly Property CurrentWicStatusDesc() As String
        Get
            Return _WICStatusDesc
        End Get
    End Property
    Public ReadOnly Property Issuances() As ClientList(Of EBTBenefitIssuance)
        Get
            Return _issuances
        End Get
    End Property
    Public ReadOnly Property Packages() As ClientList(Of cParticipantEBTIssuance)
        Get
            Return _packages
        End Get
    End Property

    Public ReadOnly Property TheParticipant() As cParticipant
        Get
            Return _theParticipant
        End Get
    End Property

    ''' <summary>
    ''' Builds the display label by reading type codes and the removal flag only on new packages,
    ''' while counting old ones. Any new package that is Removed or coded REMO gives Removing
    ''' Benefits. Otherwise, a mix of new and old packages gives Reload Balance when a new one is
    ''' coded RELO, and Reissue when none is. Otherwise, a new ISSU package gives New Issue, and
    ''' with none of these the bare name is returned. Example: one old package plus one new ISSU
    ''' package yields Reissue - New Food Package, not New Issue, because the mixed case is checked
    ''' first.
    ''' </summary>
    Public ReadOnly Property TreeviewParticipantName() As String
        Get
            Dim retVal As String = _name

            'if participant has new packages in the package list
            'then mark this participant has relo
            Dim isRelo As Boolean = False
            Dim isNewIssue As Boolean = False
            Dim isDeleted As Boolean = False

            If Not _packages Is Nothing AndAlso _packages.Count > 0 Then
                'record the total number of new packages
                Dim totalNewPackageCount As Byte = 0
                Dim totalOldPackageCount As Byte = 0
                For Each packageIssuance As cParticipantEBTIssuance In _packages
                    If (packageIssuance.isNew) Then
                        totalNewPackageCount += 1
                        If packageIssuance.EBTIssueTypeCd = "RELO" Then
                            'ask relo x amount and add x amount
                            isRelo = True
                        End If
                        If packageIssuance.EBTIssueTypeCd = "ISSU" Then
                            isNewIssue = True
                        End If
                        ' Removal is only looked at on new packages; an old package flagged
                        ' Removed adds nothing to the label.
                        If packageIssuance.Removed Or packageIssuance.EBTIssueTypeCd = "REMO" Then
                            isDeleted = True
                        End If
                    Else
                        totalOldPackageCount += 1
                    End If
                Next
                If isDeleted Then
                    retVal = retVal & " (Removing Benefits)"
                ElseIf totalNewPackageCount > 0 And totalOldPackageCount > 0 Then
                    'ask relo x amount and add x amount
                    If isRelo Then
                        retVal = retVal & " (Reload Balance)"
                    Else
                        retVal = retVal & " (Reissue - New Food Package)"
                    End If
                ElseIf isNewIssue Then
                    retVal = retVal & " (New Issue)"
                End If
            End If
            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Leaves every field at its default, and with no setters Name stays Nothing and ID stays
    ''' Guid.Empty.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Takes a snapshot of the participant's family member, birth date, first-name-first full name,
    ''' issuance code, ID and current status description; participant must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal participant As cParticipant)
        _familyMember = participant.FamilyMember
        _BirthDt = participant.BirthDtDate
        _name = participant.FullNameFirstNameFirst
        _FIIssuanceCd = participant.FIIssuanceCd
        _ID = participant.ID
        _WICStatusDesc = participant.CurrentWicStatusDescription
        _theParticipant = participant
    End Sub

End Class

End Namespace
