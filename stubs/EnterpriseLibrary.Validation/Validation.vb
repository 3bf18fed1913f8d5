' Stand-in for Enterprise Library Validation: the results collection the entities' self-validation rules fill,
' and Validation.Validate, which runs those rules on an object.
Imports System.Reflection
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

Namespace Global.Microsoft.Practices.EnterpriseLibrary.Validation

    ''' <summary>
    ''' Base of the validators that may be named on a result; the entities always pass Nothing.
    ''' </summary>
    Public MustInherit Class Validator
    End Class

    ''' <summary>
    ''' One failed rule: its message, the object and key it concerns, a tag and the validator that found it.
    ''' </summary>
    Public Class ValidationResult

        Public Sub New(ByVal message As String, ByVal target As Object, ByVal key As String, ByVal tag As String, ByVal validator As Validator)
            Me.Message = message
            Me.Target = target
            Me.Key = key
            Me.Tag = tag
            Me.Validator = validator
        End Sub

        Public Property Message As String
        Public Property Target As Object
        Public Property Key As String
        Public Property Tag As String
        Public Property Validator As Validator

    End Class

    ''' <summary>
    ''' The results a validation run collects; valid while it holds none.
    ''' </summary>
    Public Class ValidationResults
        Implements IEnumerable(Of ValidationResult)

        Private ReadOnly _results As New List(Of ValidationResult)

        Public Sub AddResult(ByVal result As ValidationResult)
            _results.Add(result)
        End Sub

        Public ReadOnly Property IsValid As Boolean
            Get
                Return _results.Count = 0
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _results.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of ValidationResult) Implements IEnumerable(Of ValidationResult).GetEnumerator
            Return _results.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _results.GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' Runs the rules of an object whose class is marked HasSelfValidation.
    ''' </summary>
    Public NotInheritable Class Validation

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Calls each SelfValidation method of the target once and returns what they added. An override
        ''' stands in for the method it overrides; the base rule runs only where the override calls MyBase.
        ''' </summary>
        Public Shared Function Validate(ByVal target As Object) As ValidationResults
            Dim results As New ValidationResults()
            If target Is Nothing OrElse Not target.GetType().IsDefined(GetType(HasSelfValidationAttribute), True) Then Return results
            Dim done As New HashSet(Of MethodInfo)
            Dim t As Type = target.GetType()
            While t IsNot Nothing
                For Each m As MethodInfo In t.GetMethods(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                    If m.IsDefined(GetType(SelfValidationAttribute), False) AndAlso done.Add(m.GetBaseDefinition()) Then
                        m.Invoke(target, New Object() {results})
                    End If
                Next
                t = t.BaseType
            End While
            Return results
        End Function

    End Class

End Namespace

Namespace Global.Microsoft.Practices.EnterpriseLibrary.Validation.Validators

    ''' <summary>
    ''' Marks a class whose SelfValidation methods Validation.Validate runs.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, Inherited:=True)>
    Public NotInheritable Class HasSelfValidationAttribute
        Inherits Attribute
    End Class

    ''' <summary>
    ''' Marks a Sub (results As ValidationResults) holding an object's own rules.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public NotInheritable Class SelfValidationAttribute
        Inherits Attribute
    End Class

End Namespace
