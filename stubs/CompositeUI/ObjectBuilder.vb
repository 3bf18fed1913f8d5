' Stand-in for ObjectBuilder (Microsoft.Practices.ObjectBuilder) and the Composite UI Application Block's
' ServiceDependencyAttribute: building an object for a work item with constructor and property injection.

Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports Microsoft.Practices.CompositeUI.Utility

Namespace Microsoft.Practices.CompositeUI

    ''' <summary>
    ''' Marks a constructor parameter or a property that receives a service of its type from the work item
    ''' (a WorkItem parameter or property receives the work item itself).
    ''' </summary>
    <AttributeUsage(AttributeTargets.Parameter Or AttributeTargets.Property)>
    Public NotInheritable Class ServiceDependencyAttribute
        Inherits Attribute
    End Class

End Namespace

Namespace Microsoft.Practices.ObjectBuilder

    ''' <summary>
    ''' Marks the constructor used to build an object.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Constructor)>
    Public NotInheritable Class InjectionConstructorAttribute
        Inherits Attribute
    End Class

    ''' <summary>
    ''' Builds objects for a work item: constructor injection, then property injection, then event wiring.
    ''' </summary>
    Friend NotInheritable Class Builder

        Private Sub New()
        End Sub

        Friend Shared Function BuildNew(typeToBuild As Type, workItem As WorkItem) As Object
            Dim constructor = ChooseConstructor(typeToBuild)
            Dim arguments = constructor.GetParameters().Select(Function(p) Resolve(p.ParameterType, workItem)).ToArray()
            Dim instance As Object = Nothing
            Try
                instance = constructor.Invoke(arguments)
            Catch ex As TargetInvocationException
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            End Try
            For Each dependency In ServiceDependencyProperties(typeToBuild)
                dependency.SetValue(instance, Resolve(dependency.PropertyType, workItem))
            Next
            EventWiring.Wire(instance, workItem)
            Return instance
        End Function

        ''' <summary>
        ''' The public constructor marked InjectionConstructor, else the parameterless one, else the only one.
        ''' </summary>
        Private Shared Function ChooseConstructor(typeToBuild As Type) As ConstructorInfo
            Dim constructors = typeToBuild.GetConstructors()
            Dim chosen = constructors.FirstOrDefault(Function(c) c.IsDefined(GetType(InjectionConstructorAttribute), False))
            If chosen Is Nothing Then chosen = constructors.FirstOrDefault(Function(c) c.GetParameters().Length = 0)
            If chosen Is Nothing AndAlso constructors.Length = 1 Then chosen = constructors(0)
            If chosen Is Nothing Then
                Throw New InvalidOperationException("No constructor to build " & typeToBuild.FullName & " with.")
            End If
            Return chosen
        End Function

        Private Shared Function Resolve(dependencyType As Type, workItem As WorkItem) As Object
            If dependencyType Is GetType(WorkItem) Then Return workItem
            Return workItem.Services.Get(dependencyType, True)
        End Function

    End Class

End Namespace
