' Carries one row of a dual participant search result: family and member identifiers, name parts,
' birth date and the participant type and WIC status codes. Name builds a display string from the
' name parts in one of two orders, chosen by DisplayName. Category and WICStatus turn the stored
' codes into descriptions through a new CodeService on every read. The save-tracking and clone
' members rely on the isNew and isChanged flags of cWICBusinessObject.
Imports TALMEBEX.CodeController.Services
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
<Serializable()> _
<HasSelfValidation()> _
Public Class cDualParticipantSearch
    Inherits cWICBusinessObject

    Sub New()
    End Sub
#Region "Private Variables"

    Private _displayName As String
    Private _ParticipantTypeCd As String
    Private _FamilyID As System.Guid
    Private _FFFamilyID As System.Nullable(Of Integer)
    Private _FamilyMemberID As System.Guid
    Private _FFMemberID As System.Nullable(Of Integer)
    Private _FirstName As String
    Private _MiddleName As String
    Private _LastName As String
    Private _LastNameSuffix As String
    Private _EndorserName As String
    Private _BirthDt As System.Nullable(Of Date)
    Private _WICStatusCd As String

#End Region

#Region "Public Properties"


    ''' <summary>
    ''' Only the exact text "Yes" selects first-name-first order in Name; any other value, including
    ''' Nothing, selects last-name-first.
    ''' </summary>
    Public Property DisplayName() As String
        Get
            Return _displayName
        End Get
        Set(ByVal value As String)
            _displayName = value
        End Set
    End Property

    ''' <summary>
    ''' First-name-first adds ",Suffix" only when a suffix exists, while last-name-first always
    ''' inserts the comma. Example: Ann, no middle name, Lee and no suffix give "Ann  Lee" with
    ''' "Yes" and "Lee, Ann " otherwise, because parts that are Nothing join as empty text.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Dim _Name As String = String.Empty
            If _displayName = "Yes" Then
                _Name = _FirstName + " " + _MiddleName + " " + _LastName
                If Not String.IsNullOrEmpty(_LastNameSuffix) Then
                    _Name = _Name + "," + _LastNameSuffix
                End If
            Else
                _Name = _LastName + "," + _LastNameSuffix + " " + _FirstName + " " + _MiddleName
            End If
            Return _Name
        End Get
    End Property

    ''' <summary>
    ''' Each read creates a CodeService and does a fresh lookup, and nothing is cached.
    ''' </summary>
    Public ReadOnly Property Category() As String
        Get
            Dim desc As String = String.Empty
            Return New CodeService().GetCodeDescription(CodeIdentifier.Participant_Type_Code, _ParticipantTypeCd)
        End Get
    End Property

    Public ReadOnly Property WICStatus() As String
        Get
            Dim desc As String = String.Empty
            Return New CodeService().GetCodeDescription(CodeIdentifier.WIC_Status_Code, _WICStatusCd)
        End Get
    End Property

#End Region

#Region "cDualParticipantSearch"

    Public Overridable Property ParticipantTypeCd() As String
        Get
            Return _ParticipantTypeCd
        End Get
        Set(ByVal value As String)
            _ParticipantTypeCd = value
        End Set
    End Property

    Public Overridable Property FamilyID() As System.Guid
        Get
            Return _FamilyID
        End Get
        Set(ByVal value As System.Guid)
            _FamilyID = value
        End Set
    End Property


    Public Overridable Property FFFamilyID() As System.Nullable(Of Integer)
        Get
            Return _FFFamilyID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _FFFamilyID = value
        End Set
    End Property
    Public Overridable Property FamilyMemberID() As System.Guid
        Get
            Return _FamilyMemberID
        End Get
        Set(ByVal value As System.Guid)
            _FamilyMemberID = value
        End Set
    End Property
    Public Overridable Property FFMemberID() As System.Nullable(Of Integer)
        Get
            Return _FFMemberID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            _FFMemberID = value
        End Set
    End Property

    Public Overridable Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal value As String)
            _FirstName = value
        End Set
    End Property

    Public Overridable Property MiddleName() As String
        Get
            Return _MiddleName
        End Get
        Set(ByVal value As String)
            _MiddleName = value
        End Set
    End Property

    Public Overridable Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)
            _LastName = value
        End Set
    End Property

    Public Overridable Property LastNameSuffix() As String
        Get
            Return _LastNameSuffix
        End Get
        Set(ByVal value As String)
            _LastNameSuffix = value
        End Set
    End Property
    Public Overridable Property EndorserName() As String
        Get
            Return _EndorserName
        End Get
        Set(ByVal value As String)
            _EndorserName = value
        End Set
    End Property

    Public Overridable Property BirthDt() As System.Nullable(Of Date)
        Get
            Return _BirthDt
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            _BirthDt = value
        End Set
    End Property

    Public Overridable Property WICStatusCd() As String
        Get
            Return _WICStatusCd
        End Get
        Set(ByVal value As String)
            _WICStatusCd = value
        End Set
    End Property

#End Region

#Region "cWICBusinessObject"

    ''' <summary>
    ''' True when the base class marks the row as new or changed; the dataset entity uses this to
    ''' decide whether a save is needed.
    ''' </summary>
    Public Overridable Overloads Function CheckIfSaveNeeded() As Boolean
        Return (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Exact inverse of CheckIfSaveNeeded; a True result lets the dataset entity drop and dispose
    ''' the row.
    ''' </summary>
    Public Overridable Overloads Function RemoveUnchanged() As Boolean
        Return Not (isNew OrElse isChanged)
    End Function

    ''' <summary>
    ''' Copies every stored field except DisplayName, so the clone's Name uses last-name-first order
    ''' until DisplayName is set to "Yes".
    ''' </summary>
    Public Overridable Overloads Function CloneMe() As cDualParticipantSearch
        Dim objDupeDualParticipantSearch As New cDualParticipantSearch
        With objDupeDualParticipantSearch
            .ParticipantTypeCd = _ParticipantTypeCd
            .FamilyID = _FamilyID
            .FFFamilyID = _FFFamilyID
            .FamilyMemberID = _FamilyMemberID
            .FFMemberID = _FFMemberID
            .FirstName = _FirstName
            .MiddleName = _MiddleName
            .LastName = _LastName
            .LastNameSuffix = _LastNameSuffix
            .EndorserName = _EndorserName
            .BirthDt = _BirthDt
            .WICStatusCd = _WICStatusCd
        End With
        Return objDupeDualParticipantSearch
    End Function

#End Region

End Class
