Imports TALMEBEX

''' <summary>
''' This interface class declares properties that need to be implemented for all Interview and Evaluation classes
''' </summary>
Public Interface IInterviewEvaluation
    ''' <summary>
    ''' InterviewEvaluation implements these members, backing each one with a plain field.
    ''' </summary>
    Property Status As String

    Property PartType As String
    Property XMLFileName As String
    Property Category As String
    Property RelationshipName As String
    Property DefaultSectionName As String
    Property SectionList As List(Of String)
End Interface
