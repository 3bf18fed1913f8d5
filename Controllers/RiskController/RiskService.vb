Imports TALMEBEX.RiskController.Interface.BusinessEntities

Namespace RiskController.Services

    ''' <summary>
    ''' The nutrition risk codes, from Data\RiskCodes.txt (lines "code TAB DisplaySeqNr TAB name";
    ''' the name is for the reader; lines starting with # are comments).
    ''' </summary>
    Public Class RiskService

        Private Shared _displaySeqNrs As Dictionary(Of String, Integer)

        ''' <summary>
        ''' The risk of that code (compared without surrounding spaces), or Nothing when there is none.
        ''' </summary>
        Public Function GetRisk(ByVal participantRiskCd As String) As cParticipantRiskCode
            Dim displaySeqNr As Integer
            If participantRiskCd Is Nothing OrElse Not DisplaySeqNrs.TryGetValue(participantRiskCd.Trim, displaySeqNr) Then Return Nothing
            Dim risk As New cParticipantRiskCode
            risk.ParticipantRiskCd = participantRiskCd.Trim
            risk.DisplaySeqNr = displaySeqNr
            Return risk
        End Function

        Private Shared ReadOnly Property DisplaySeqNrs() As Dictionary(Of String, Integer)
            Get
                If _displaySeqNrs Is Nothing Then
                    Dim table As New Dictionary(Of String, Integer)
                    For Each fields() As String In ReadRows(DataFilePath("RiskCodes.txt"))
                        table.Add(fields(0).Trim, Integer.Parse(fields(1)))
                    Next
                    _displaySeqNrs = table
                End If
                Return _displaySeqNrs
            End Get
        End Property

    End Class

End Namespace
