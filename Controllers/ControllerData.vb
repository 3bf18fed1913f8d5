Imports System.IO

''' <summary>
''' Reads the tab-separated data files kept in Data\ beside this assembly.
''' </summary>
Friend Module ControllerData

    ''' <summary>
    ''' The path of a file in Data\ beside this assembly.
    ''' </summary>
    Friend Function DataFilePath(ByVal fileName As String) As String
        Return Path.Combine(Path.GetDirectoryName(GetType(ControllerData).Assembly.Location), "Data", fileName)
    End Function

    ''' <summary>
    ''' The fields of each line of the file, split at tabs; blank lines and lines starting with # are left out.
    ''' </summary>
    Friend Function ReadRows(ByVal path As String) As List(Of String())
        Return File.ReadAllLines(path).Where(Function(line) line.Trim().Length > 0 AndAlso Not line.StartsWith("#")).
            Select(Function(line) line.Split(ControlChars.Tab)).ToList()
    End Function

End Module
