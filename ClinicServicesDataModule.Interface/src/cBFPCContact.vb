' Adds the hand-written part of cBFPCContact: a constructor that seeds a new contact, an empty
' self-validation hook, and display and link properties that CloneMe does not copy.
' RecordedDtString and NotesNull derive text from the stored fields on each read, while PrevBFPC,
' NextBFPC, PrevBFPCContact and BFPCName only hold what callers assign.
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

<HasSelfValidation()> _
Partial Public Class cBFPCContact
    Inherits cWICBusinessObject


#Region "Constructor"
    Public Sub New(ByVal isNew As Boolean)
        MyBase.New()

        ' With isNew False nothing is set here, so every Guid stays empty and every date keeps its
        ' default. ContactDt and RecordedDt take local time through DateTime's widening to
        ' DateTimeOffset, which keeps the local offset, while ModifyDt is in UTC.
        If isNew Then
            _ID = Guid.NewGuid()
            _ContactDt = DateTime.Now
            _RecordedDt = DateTime.Now
            _ModifyStfpID = Guid.NewGuid()
            _ModifyDt = DateTime.UtcNow()
            Me._cBFPCDocumentationList = New ClientList(Of cBFPCDocumentation)()
            If MyBase.isChanged Then
                _ModifyStfpID = Guid.NewGuid()
                _ModifyDt = DateTime.UtcNow()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Enterprise Library calls this because of HasSelfValidation; it adds no results.
    ''' </summary>
    <SelfValidation()> _
    Public Sub Validate(ByVal results As ValidationResults)

    End Sub



#End Region

#Region "Properties"
    Private _recordeddtstring As String
    Private _nextcontactdate As DateTime
    Private _bFPCName As Object
    Private _bFPCTopics As New System.Collections.ArrayList
    Private _notesnull As String


    Public Property RecordedDtString As String
        Get
            ' DateTimeOffset.ToString never returns an empty string, so each read reformats
            ' _RecordedDt as two-digit month, two-digit day and four-digit year, with the slashes
            ' following the current culture's date separator.
            If _RecordedDt.ToString <> String.Empty Then
                _recordeddtstring = _RecordedDt.ToString("MM/dd/yyyy")
            End If
            Return _recordeddtstring
        End Get
        Set(ByVal value As String)
            _recordeddtstring = value
        End Set
    End Property

    Public Property BFPCName As Object
        Get
            Return _bFPCName
        End Get
        Set(ByVal value As Object)
            _bFPCName = value
        End Set
    End Property



    Public Property BFTopics As System.Collections.ArrayList
        Get
            Return _bFPCTopics
        End Get
        Set(ByVal value As System.Collections.ArrayList)

        End Set
    End Property

    Public Property NotesNull As String
        Get
            ' VB's string = treats Nothing and an empty string as equal, so both give NA; any
            ' other text comes back unchanged.
            If _Notes = Nothing Then
                _notesnull = "NA"
            ElseIf _Notes.ToString = String.Empty Then
                _notesnull = "NA"
            Else
                _notesnull = _Notes
            End If


            Return _notesnull
        End Get
        Set(ByVal value As String)
            _notesnull = value
        End Set
    End Property

    Private _prevBFPCContact As Guid
    Public Property PrevBFPCContact() As Guid
        Get
            Return _prevBFPCContact
        End Get
        Set(ByVal value As Guid)
            _prevBFPCContact = value
        End Set
    End Property

    Private _prevBFPC As cBFPCContact
    Public Property PrevBFPC() As cBFPCContact
        Get
            Return _prevBFPC
        End Get
        Set(ByVal value As cBFPCContact)
            _prevBFPC = value
        End Set
    End Property


    Private _nextBFPC As cBFPCContact
    Public Property NextBFPC() As cBFPCContact
        Get
            Return _nextBFPC
        End Get
        Set(ByVal value As cBFPCContact)
            _nextBFPC = value
        End Set
    End Property

#End Region

End Class
