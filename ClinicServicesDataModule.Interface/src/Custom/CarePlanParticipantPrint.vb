' Carries four values for a care plan print: a participant GUID, left and right header strings and
' a date. Each is exposed through an overridable get/set property that stores and returns its
' field unchanged, with no other logic.
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface


Namespace Custom

    ''' <summary>
    ''' Serializable lets instances be serialized. HasSelfValidation marks the type for Enterprise
    ''' Library self-validation.
    ''' </summary>
    <Serializable(), _
     HasSelfValidation()> _
    Public Class CarePlanParticipantPrint
       
#Region " Public Properties "

        ''' <summary>
        ''' Until a value is set, the ID is Guid.Empty, the headers are Nothing and the date is
        ''' DateTime.MinValue.
        ''' </summary>
        Private _participantID As Guid
        Private _leftHeader As String
        Private _rightHeader As String
        Private _currentDate As DateTime

        ''' <summary>
        ''' Participant ID
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Property ParticipantID() As Guid
            Get
                Return _participantID
            End Get
            Set(ByVal Value As Guid)
                _participantID = Value
            End Set
        End Property
        ''' <summary>
        ''' Left Header
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Property LeftHeader() As String
            Get
                Return _leftHeader
            End Get
            Set(ByVal Value As String)
                _leftHeader = Value
            End Set
        End Property
        ''' <summary>
        ''' Right Header
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Property RightHeader() As String
            Get
                Return _rightHeader
            End Get
            Set(ByVal Value As String)
                _rightHeader = Value
            End Set
        End Property
        ''' <summary>
        ''' Current Date
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Property CurrentDate() As DateTime
            Get
                Return _currentDate
            End Get
            Set(ByVal Value As DateTime)
                _currentDate = Value
            End Set
        End Property
#End Region
      
    End Class

End Namespace
