Namespace RiskController.Interface.BusinessEntities

    ''' <summary>
    ''' A nutrition risk code and the order risks are displayed in.
    ''' </summary>
    Public Class cParticipantRiskCode

        Private _participantRiskCd As String
        Private _displaySeqNr As Integer

        ''' <summary>
        ''' Set by GetRisk to the looked-up code without surrounding spaces, so " A1 " asked for
        ''' comes back as "A1".
        ''' </summary>
        Public Property ParticipantRiskCd() As String
            Get
                Return _participantRiskCd
            End Get
            Set(ByVal value As String)
                _participantRiskCd = value
            End Set
        End Property

        ''' <summary>
        ''' The second field of the code's line in RiskCodes.txt; 0 on a new object.
        ''' </summary>
        Public Property DisplaySeqNr() As Integer
            Get
                Return _displaySeqNr
            End Get
            Set(ByVal value As Integer)
                _displaySeqNr = value
            End Set
        End Property

    End Class

End Namespace
