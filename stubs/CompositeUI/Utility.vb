' Stand-in for the Composite UI Application Block utilities (Microsoft.Practices.CompositeUI.Utility):
' the reflection lookup the builder uses.

Imports System.Reflection

Namespace Microsoft.Practices.CompositeUI.Utility

    Friend Module ReflectionLookup

        ''' <summary>
        ''' The properties marked ServiceDependency on a type and its base types, public or not.
        ''' </summary>
        Friend Function ServiceDependencyProperties(type As Type) As List(Of PropertyInfo)
            Dim found As New List(Of PropertyInfo)
            Dim current = type
            Do While current IsNot Nothing
                found.AddRange(current.GetProperties(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly) _
                    .Where(Function(p) p.IsDefined(GetType(ServiceDependencyAttribute), False)))
                current = current.BaseType
            Loop
            Return found
        End Function

    End Module

End Namespace
