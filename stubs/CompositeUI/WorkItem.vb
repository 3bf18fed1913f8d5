' Stand-in for the Composite UI Application Block: WorkItem, State and ModuleInit
' (Microsoft.Practices.CompositeUI). Only the members the module calls, for one root work item.

Imports Microsoft.Practices.ObjectBuilder

Namespace Microsoft.Practices.CompositeUI

    ''' <summary>
    ''' The container a module works in: its state, its services, its event topics and the objects built
    ''' through it. The program uses one root work item; there are no child work items.
    ''' </summary>
    Public Class WorkItem

        Private ReadOnly _state As New State()
        Private ReadOnly _services As ServiceCollection
        Private ReadOnly _eventTopics As New EventTopicCollection()
        Private ReadOnly _items As ItemCollection

        Public Sub New()
            _services = New ServiceCollection(Me)
            _items = New ItemCollection(Me)
        End Sub

        ''' <summary>
        ''' Named values shared by everything that works in this work item.
        ''' </summary>
        Public ReadOnly Property State() As State
            Get
                Return _state
            End Get
        End Property

        ''' <summary>
        ''' The services registered on this work item.
        ''' </summary>
        Public ReadOnly Property Services() As ServiceCollection
            Get
                Return _services
            End Get
        End Property

        ''' <summary>
        ''' The event topics of this work item, by name; a topic is created on first use.
        ''' </summary>
        Public ReadOnly Property EventTopics() As EventTopicCollection
            Get
                Return _eventTopics
            End Get
        End Property

        ''' <summary>
        ''' The objects built through this work item.
        ''' </summary>
        Public ReadOnly Property Items() As ItemCollection
            Get
                Return _items
            End Get
        End Property

        ''' <summary>
        ''' Builds an object of the given type with its dependencies injected and its events wired.
        ''' </summary>
        Friend Function BuildNew(typeToBuild As Type) As Object
            Return Builder.BuildNew(typeToBuild, Me)
        End Function

    End Class

    ''' <summary>
    ''' The state bag of a work item: values by key, Nothing for a key never set.
    ''' </summary>
    Public Class State

        Private ReadOnly _values As New Dictionary(Of String, Object)

        Default Public Property Item(key As String) As Object
            Get
                Dim value As Object = Nothing
                _values.TryGetValue(key, value)
                Return value
            End Get
            Set(value As Object)
                _values(key) = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Base of a module's initializer: the shell calls AddServices, then Load.
    ''' </summary>
    Public MustInherit Class ModuleInit

        ''' <summary>
        ''' Registers the services the module provides.
        ''' </summary>
        Public Overridable Sub AddServices()
        End Sub

        ''' <summary>
        ''' Runs when the module is loaded.
        ''' </summary>
        Public Overridable Sub Load()
        End Sub

    End Class

End Namespace
