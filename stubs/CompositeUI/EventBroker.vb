' Stand-in for the Composite UI Application Block event broker (Microsoft.Practices.CompositeUI.EventBroker):
' event topics, publication and subscription attributes. Scope is accepted; every topic lives on the one root work item.

Imports System.Linq.Expressions
Imports System.Reflection

Namespace Microsoft.Practices.CompositeUI.EventBroker

    ''' <summary>
    ''' How far a publication reaches.
    ''' </summary>
    Public Enum PublicationScope
        [Global] = 0
        WorkItem = 1
        Descendants = 2
    End Enum

    ''' <summary>
    ''' Marks a public event whose raising is published to the named topic.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Event, AllowMultiple:=True)>
    Public NotInheritable Class EventPublicationAttribute
        Inherits Attribute

        Private ReadOnly _topic As String
        Private ReadOnly _scope As PublicationScope

        Public Sub New(topic As String)
            Me.New(topic, PublicationScope.Global)
        End Sub

        Public Sub New(topic As String, scope As PublicationScope)
            _topic = topic
            _scope = scope
        End Sub

        Friend ReadOnly Property Topic() As String
            Get
                Return _topic
            End Get
        End Property

        Friend ReadOnly Property Scope() As PublicationScope
            Get
                Return _scope
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Marks a public Sub (sender As Object, e As some EventArgs) that is called for every publication on the named topic.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public NotInheritable Class EventSubscriptionAttribute
        Inherits Attribute

        Private ReadOnly _topic As String

        Public Sub New(topic As String)
            _topic = topic
        End Sub

        Friend ReadOnly Property Topic() As String
            Get
                Return _topic
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A named topic: firing it calls each of its subscribers in the order they subscribed.
    ''' </summary>
    Public Class EventTopic

        Private ReadOnly _subscribers As New List(Of Action(Of Object, EventArgs))

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Calls every subscriber with sender and e. workItem and scope are accepted and not used.
        ''' </summary>
        Public Sub Fire(sender As Object, e As EventArgs, workItem As WorkItem, scope As PublicationScope)
            For Each subscriber In _subscribers.ToArray()
                subscriber(sender, e)
            Next
        End Sub

        ''' <summary>
        ''' Subscribes method (sender, e) of target; e is converted to the method's own EventArgs type.
        ''' </summary>
        Friend Sub AddSubscriber(target As Object, method As MethodInfo)
            Dim parameters = method.GetParameters()
            Dim sender = Expression.Parameter(GetType(Object), "sender")
            Dim e = Expression.Parameter(GetType(EventArgs), "e")
            Dim invoke = Expression.Call(Expression.Constant(target), method,
                                         Expression.Convert(sender, parameters(0).ParameterType),
                                         Expression.Convert(e, parameters(1).ParameterType))
            _subscribers.Add(Expression.Lambda(Of Action(Of Object, EventArgs))(invoke, sender, e).Compile())
        End Sub

    End Class

    ''' <summary>
    ''' Hooks an object's published events and subscribed methods to the topics of a work item.
    ''' </summary>
    Friend NotInheritable Class EventWiring

        Private ReadOnly _topic As EventTopic
        Private ReadOnly _workItem As WorkItem
        Private ReadOnly _scope As PublicationScope

        Private Sub New(topic As EventTopic, workItem As WorkItem, scope As PublicationScope)
            _topic = topic
            _workItem = workItem
            _scope = scope
        End Sub

        ''' <summary>
        ''' Handler bound to a published event (any delegate whose arguments are (Object, an EventArgs)).
        ''' </summary>
        Public Sub Publish(sender As Object, e As EventArgs)
            _topic.Fire(sender, e, _workItem, _scope)
        End Sub

        Friend Shared Sub Wire(instance As Object, workItem As WorkItem)
            Dim type = instance.GetType()
            Dim publish = GetType(EventWiring).GetMethod("Publish")
            For Each info In type.GetEvents()
                For Each publication As EventPublicationAttribute In info.GetCustomAttributes(GetType(EventPublicationAttribute), True)
                    Dim relay As New EventWiring(workItem.EventTopics(publication.Topic), workItem, publication.Scope)
                    info.AddEventHandler(instance, [Delegate].CreateDelegate(info.EventHandlerType, relay, publish))
                Next
            Next
            For Each method In type.GetMethods(BindingFlags.Public Or BindingFlags.Instance)
                For Each subscription As EventSubscriptionAttribute In method.GetCustomAttributes(GetType(EventSubscriptionAttribute), True)
                    workItem.EventTopics(subscription.Topic).AddSubscriber(instance, method)
                Next
            Next
        End Sub

    End Class

End Namespace
