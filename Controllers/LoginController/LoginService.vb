' Stand-in for sign-in: the real client signs staff in against the state system. Here the start-up
' code calls LoginService.SignIn with the staff member from its settings; every LoginService then
' answers for that staff member and that session. Staff names come from Data\Staff.txt.
Imports TALMEBEX.LoginController.Interface.Services

Namespace LoginController.Services

    ''' <summary>
    ''' Answers who is signed in, the session id, and staff names.
    ''' </summary>
    Public Class LoginService
        Implements ILoginService

#Region "Shared sign-in state"

        Private Shared _stfpId As Guid = Guid.Empty
        Private Shared _sessionId As Guid = Guid.Empty
        Private Shared _userNames As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Signs in the staff member given, starting a new session. The id must be one of the staff
        ''' in Data\Staff.txt.
        ''' </summary>
        Public Shared Sub SignIn(ByVal stfpId As Guid)
            If Not UserNames.ContainsKey(stfpId) Then
                Throw New ArgumentException(String.Format("Staff member {0} is not known.", stfpId), "stfpId")
            End If
            _stfpId = stfpId
            _sessionId = Guid.NewGuid()
        End Sub

        ''' <summary>
        ''' Staff id to name, read once from Data\Staff.txt (lines "id TAB name").
        ''' </summary>
        Private Shared ReadOnly Property UserNames() As Dictionary(Of Guid, String)
            Get
                If _userNames Is Nothing Then
                    Dim names As New Dictionary(Of Guid, String)
                    For Each fields() As String In ReadRows(DataFilePath("Staff.txt"))
                        names.Add(New Guid(fields(0).Trim), fields(1).Trim)
                    Next
                    _userNames = names
                End If
                Return _userNames
            End Get
        End Property

#End Region

#Region "ILoginService"

        Public Function GetStfpID() As Guid Implements ILoginService.GetStfpID
            Return _stfpId
        End Function

        Public Function GetSessionID() As Guid Implements ILoginService.GetSessionID
            Return _sessionId
        End Function

        ''' <summary>
        ''' A copy of the staff names, so a caller's changes stay its own.
        ''' </summary>
        Public Function GetUserNames() As Dictionary(Of Guid, String) Implements ILoginService.GetUserNames
            Return New Dictionary(Of Guid, String)(UserNames)
        End Function

        Public Function GetUserName(ByVal stfpId As Guid) As String Implements ILoginService.GetUserName
            Dim name As String = Nothing
            If UserNames.TryGetValue(stfpId, name) Then Return name
            Return String.Empty
        End Function

#End Region

    End Class

End Namespace
