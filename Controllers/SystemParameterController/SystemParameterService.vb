Imports System.Globalization
Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities
Imports TALMEBEX.SystemParameterController.Interface.Services

Namespace SystemParameterController.Services

    ''' <summary>
    ''' Reads the state's settings from a tab-separated file, by default Data\SystemParameters.txt:
    ''' one line per setting, "Name TAB CharacterValue TAB DecimalValue TAB IntegerValue TAB PairMin
    ''' TAB PairMax", an empty field meaning no value; lines starting with # are comments.
    ''' </summary>
    Public Class SystemParameterService
        Implements ISystemParameterService

        Private Shared ReadOnly _filesRead As New Dictionary(Of String, Dictionary(Of String, String()))
        Private Shared _dataFilePath As String
        Private ReadOnly _parameters As Dictionary(Of String, String())

        ''' <summary>
        ''' The file every service made with New() reads; Data\SystemParameters.txt unless set.
        ''' Setting it gives later services other settings (e.g. those of a state using FIs).
        ''' </summary>
        Public Shared Property DataFilePath() As String
            Get
                If _dataFilePath Is Nothing Then
                    _dataFilePath = ControllerData.DataFilePath("SystemParameters.txt")
                End If
                Return _dataFilePath
            End Get
            Set(ByVal value As String)
                _dataFilePath = value
            End Set
        End Property

        ''' <summary>
        ''' A service over the settings in the file DataFilePath names; each file is read once.
        ''' </summary>
        Public Sub New()
            Dim path As String = DataFilePath
            SyncLock _filesRead
                If Not _filesRead.TryGetValue(path, _parameters) Then
                    _parameters = New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
                    For Each fields() As String In ReadRows(path)
                        _parameters(fields(0).Trim) = fields
                    Next
                    _filesRead.Add(path, _parameters)
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' A new object each call, as callers may change the one they get.
        ''' </summary>
        Public Function GetSystemParameter(ByVal name As String) As cSystemParameter Implements ISystemParameterService.GetSystemParameter
            Dim fields() As String = Nothing
            If name Is Nothing OrElse Not _parameters.TryGetValue(name.Trim, fields) Then Return Nothing
            Dim parameter As New cSystemParameter
            parameter.Name = fields(0).Trim
            parameter.CharacterValue = Field(fields, 1)
            If Field(fields, 2) IsNot Nothing Then parameter.DecimalValue = Decimal.Parse(Field(fields, 2), CultureInfo.InvariantCulture)
            If Field(fields, 3) IsNot Nothing Then parameter.IntegerValue = Integer.Parse(Field(fields, 3), CultureInfo.InvariantCulture)
            If Field(fields, 4) IsNot Nothing Then parameter.PairMin = Decimal.Parse(Field(fields, 4), CultureInfo.InvariantCulture)
            If Field(fields, 5) IsNot Nothing Then parameter.PairMax = Decimal.Parse(Field(fields, 5), CultureInfo.InvariantCulture)
            Return parameter
        End Function

        Private Shared Function Field(ByVal fields() As String, ByVal index As Integer) As String
            If index >= fields.Length OrElse fields(index).Length = 0 Then Return Nothing
            Return fields(index)
        End Function

    End Class

End Namespace
