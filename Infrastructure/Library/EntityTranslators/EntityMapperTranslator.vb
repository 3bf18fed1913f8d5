Imports TALMEBEX.Infrastructure.Interface.Services

Namespace Library.EntityTranslators

    ''' <summary>
    ''' A translator between a business entity and a service object, both ways.
    ''' </summary>
    Public MustInherit Class EntityMapperTranslator(Of TBusiness, TService)
        Implements IEntityTranslator

        Protected Sub New()
        End Sub

        Public Function CanTranslate(ByVal targetType As Type, ByVal sourceType As Type) As Boolean Implements IEntityTranslator.CanTranslate
            Return (targetType Is GetType(TService) AndAlso GetType(TBusiness).IsAssignableFrom(sourceType)) OrElse
                   (targetType Is GetType(TBusiness) AndAlso GetType(TService).IsAssignableFrom(sourceType))
        End Function

        Public Function Translate(ByVal service As IEntityTranslatorService, ByVal targetType As Type, ByVal source As Object) As Object Implements IEntityTranslator.Translate
            If targetType Is GetType(TService) AndAlso TypeOf source Is TBusiness Then Return BusinessToService(service, DirectCast(source, TBusiness))
            Return ServiceToBusiness(service, DirectCast(source, TService))
        End Function

        Protected MustOverride Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As TBusiness) As TService

        Protected MustOverride Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TService) As TBusiness

    End Class

    ''' <summary>
    ''' The translator service the shell registers: it keeps the translators registered on it and finds the one
    ''' for each translation. Arrays and lists are translated element by element into arrays.
    ''' </summary>
    Public Class EntityTranslatorService
        Implements IEntityTranslatorService

        Private ReadOnly _translators As New List(Of IEntityTranslator)

        ''' <summary>
        ''' Adds a translator; the latest registered for a pair of types is the one used.
        ''' </summary>
        Public Sub RegisterEntityTranslator(ByVal translator As IEntityTranslator) Implements IEntityTranslatorService.RegisterEntityTranslator
            SyncLock _translators
                _translators.Add(translator)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Removes that translator, or, for an instance never registered, the latest one of its class.
        ''' </summary>
        Public Sub RemoveEntityTranslator(ByVal translator As IEntityTranslator) Implements IEntityTranslatorService.RemoveEntityTranslator
            SyncLock _translators
                If Not _translators.Remove(translator) Then
                    Dim index As Integer = _translators.FindLastIndex(Function(t) t.GetType() Is translator.GetType())
                    If index >= 0 Then _translators.RemoveAt(index)
                End If
            End SyncLock
        End Sub

        Public Function Translate(Of TTarget)(ByVal source As Object) As TTarget Implements IEntityTranslatorService.Translate
            Return DirectCast(Translate(GetType(TTarget), source), TTarget)
        End Function

        ''' <summary>
        ''' Nothing gives Nothing, except that an array target gets an empty array.
        ''' </summary>
        Private Function Translate(ByVal targetType As Type, ByVal source As Object) As Object
            If targetType.IsArray Then
                Dim elementType As Type = targetType.GetElementType()
                Dim items As New List(Of Object)
                If source IsNot Nothing Then
                    For Each item As Object In DirectCast(source, IEnumerable)
                        items.Add(Translate(elementType, item))
                    Next
                End If
                Dim result As Array = Array.CreateInstance(elementType, items.Count)
                For i As Integer = 0 To items.Count - 1
                    result.SetValue(items(i), i)
                Next
                Return result
            End If
            If source Is Nothing Then Return Nothing
            Dim translator As IEntityTranslator
            SyncLock _translators
                translator = _translators.LastOrDefault(Function(t) t.CanTranslate(targetType, source.GetType()))
            End SyncLock
            If translator Is Nothing Then
                Throw New InvalidOperationException(String.Format("No translator is registered from {0} to {1}.", source.GetType().FullName, targetType.FullName))
            End If
            Return translator.Translate(Me, targetType, source)
        End Function

    End Class

End Namespace
