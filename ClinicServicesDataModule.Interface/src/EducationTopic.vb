Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services


#Region "Education topic"

'Instance of EducationTopic for an EducationPoint & EducationSubtopic combination

'Example ~ Education Topics ~ Topic

'      Education Points   SubTopic
'                               Subtopic1
'                               SubTopic 2

'      Education SubTopics (Same as Education points)

'Example ~ Education Topics ~ SubTopic

'  SubTopic 1,Subtopic 2 .... subtopic n

Public Class EducationTopic
    'Education Point
    Private _point As String
    'Topic 
    Private _topic As String
    'Subtopic
    Private _subtopic As String


    ''' <summary>
    ''' Plain holder: all three fields start as Nothing, and nothing here requires any of them
    ''' to be set.
    ''' </summary>
    Public Sub New()

    End Sub

    'Property Topic 
    Public Property Topic() As String
        Get
            Return _topic
        End Get
        Set(ByVal value As String)
            _topic = value
        End Set
    End Property

    'Property Point
    Public Property point() As String
        Get
            Return _point
        End Get
        Set(ByVal value As String)
            _point = value
        End Set
    End Property

    'Property SubTopic
    Public Property SubTopic() As String
        Get
            Return _subtopic
        End Get
        Set(ByVal value As String)
            _subtopic = value
        End Set
    End Property

End Class

#End Region
