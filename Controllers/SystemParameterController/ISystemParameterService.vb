Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities

Namespace SystemParameterController.Interface.Services

    ''' <summary>
    ''' The state's settings, by name.
    ''' </summary>
    Public Interface ISystemParameterService

        ''' <summary>
        ''' The setting of that name, or Nothing when there is none.
        ''' </summary>
        Function GetSystemParameter(ByVal name As String) As cSystemParameter

    End Interface

End Namespace
