Namespace LoginController.Interface.Services

    ''' <summary>
    ''' The staff member signed in to this client, the session of that sign-in, and the display
    ''' names of the staff.
    ''' </summary>
    Public Interface ILoginService

        ''' <summary>
        ''' Id of the signed-in staff member; Guid.Empty before sign-in.
        ''' </summary>
        Function GetStfpID() As Guid

        ''' <summary>
        ''' Id of the current session, new at each sign-in; Guid.Empty before sign-in.
        ''' </summary>
        Function GetSessionID() As Guid

        ''' <summary>
        ''' Staff id to display name, for every staff member.
        ''' </summary>
        Function GetUserNames() As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Display name of one staff member; an empty string for an unknown id.
        ''' </summary>
        Function GetUserName(ByVal stfpId As Guid) As String

    End Interface

End Namespace
