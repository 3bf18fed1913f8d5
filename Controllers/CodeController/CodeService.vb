Namespace CodeController.Services

    ''' <summary>
    ''' Display texts of the coded values, by code category, from Data\Codes.txt (lines
    ''' "category TAB code TAB description"; lines starting with # are comments).
    ''' </summary>
    Public Class CodeService

        Private Shared _descriptions As Dictionary(Of String, String)

        ''' <summary>
        ''' The description of the code in that category. Codes are compared without surrounding
        ''' spaces and regardless of case. An unknown or empty code gives an empty string.
        ''' </summary>
        ''' <param name="codeCategory">The code category (table) number; the code enums widen to it.</param>
        ''' <param name="code">The stored code.</param>
        Public Function GetCodeDescription(ByVal codeCategory As Integer, ByVal code As String) As String
            Dim description As String = Nothing
            If code IsNot Nothing AndAlso Descriptions.TryGetValue(Key(codeCategory, code), description) Then
                Return description
            End If
            Return String.Empty
        End Function

        Private Shared Function Key(ByVal codeCategory As Integer, ByVal code As String) As String
            Return codeCategory.ToString & ControlChars.Tab & code.Trim.ToUpperInvariant
        End Function

        Private Shared ReadOnly Property Descriptions() As Dictionary(Of String, String)
            Get
                If _descriptions Is Nothing Then
                    Dim table As New Dictionary(Of String, String)
                    For Each fields() As String In ReadRows(DataFilePath("Codes.txt"))
                        table.Add(Key(Integer.Parse(fields(0)), fields(1)), fields(2).Trim)
                    Next
                    _descriptions = table
                End If
                Return _descriptions
            End Get
        End Property

    End Class

End Namespace
