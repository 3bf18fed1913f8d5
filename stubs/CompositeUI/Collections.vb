' Stand-in for the Composite UI Application Block: the collections of a WorkItem (ServiceCollection and the
' Items and EventTopics collections). Only the members the module and its shell call.

Imports Microsoft.Practices.CompositeUI.EventBroker

Namespace Microsoft.Practices.CompositeUI

    ''' <summary>
    ''' The services of a work item, by the type they are registered as. A service added on demand is built
    ''' (with injection) on the first Get and the same instance is returned afterwards.
    ''' </summary>
    Public Class ServiceCollection

        Private ReadOnly _workItem As WorkItem
        Private ReadOnly _instances As New Dictionary(Of Type, Object)
        Private ReadOnly _onDemand As New Dictionary(Of Type, Type)

        Friend Sub New(workItem As WorkItem)
            _workItem = workItem
        End Sub

        ''' <summary>
        ''' Registers a ready instance as TService.
        ''' </summary>
        Public Sub Add(Of TService)(serviceInstance As TService)
            _instances(GetType(TService)) = serviceInstance
        End Sub

        ''' <summary>
        ''' Registers TService as TRegisterAs, to be built on the first request.
        ''' </summary>
        Public Sub AddOnDemand(Of TService As TRegisterAs, TRegisterAs)()
            _onDemand(GetType(TRegisterAs)) = GetType(TService)
        End Sub

        ''' <summary>
        ''' Returns the service registered as TService, or Nothing when there is none.
        ''' </summary>
        Public Function [Get](Of TService)() As TService
            Return [Get](Of TService)(False)
        End Function

        ''' <summary>
        ''' Returns the service registered as TService. When there is none it returns Nothing, or throws when
        ''' ensureExists is True.
        ''' </summary>
        Public Function [Get](Of TService)(ensureExists As Boolean) As TService
            Return CType([Get](GetType(TService), ensureExists), TService)
        End Function

        Friend Function [Get](serviceType As Type, ensureExists As Boolean) As Object
            Dim instance As Object = Nothing
            If _instances.TryGetValue(serviceType, instance) Then Return instance
            Dim typeToBuild As Type = Nothing
            If _onDemand.TryGetValue(serviceType, typeToBuild) Then
                instance = _workItem.BuildNew(typeToBuild)
                _onDemand.Remove(serviceType)
                _instances(serviceType) = instance
                Return instance
            End If
            If ensureExists Then
                Throw New InvalidOperationException("Service " & serviceType.FullName & " is not available in the work item.")
            End If
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' The objects built through a work item.
    ''' </summary>
    Public Class ItemCollection

        Private ReadOnly _workItem As WorkItem
        Private ReadOnly _items As New List(Of Object)

        Friend Sub New(workItem As WorkItem)
            _workItem = workItem
        End Sub

        ''' <summary>
        ''' Builds a T with its dependencies injected and its events wired, keeps it and returns it.
        ''' </summary>
        Public Function AddNew(Of T)() As T
            Dim item As T = CType(_workItem.BuildNew(GetType(T)), T)
            _items.Add(item)
            Return item
        End Function

    End Class

    ''' <summary>
    ''' The event topics of a work item, by name.
    ''' </summary>
    Public Class EventTopicCollection

        Private ReadOnly _topics As New Dictionary(Of String, EventTopic)

        ''' <summary>
        ''' The topic with this name, created on first use.
        ''' </summary>
        Default Public ReadOnly Property Item(topicName As String) As EventTopic
            Get
                Dim topic As EventTopic = Nothing
                If Not _topics.TryGetValue(topicName, topic) Then
                    topic = New EventTopic()
                    _topics.Add(topicName, topic)
                End If
                Return topic
            End Get
        End Property

    End Class

End Namespace
