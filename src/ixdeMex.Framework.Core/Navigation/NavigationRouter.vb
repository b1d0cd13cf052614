Imports System.Reflection
Imports System.Threading.Tasks
Imports ixdeMex.Framework.Core.MVVM

Namespace Navigation

    ''' <summary>
    ''' Calls the OnNavigate of the target instance that takes the given parameters: INavigateTo
    ''' without parameters, else the INavigateTo(Of ...) whose parameter types accept them, an exact
    ''' type match first.
    ''' </summary>
    Public Class NavigationRouter
        Implements INavigationRouter

        ''' <summary>
        ''' These are the open generic INavigateTo definitions with one to five type arguments; a
        ''' closed interface of the target qualifies when its generic definition is one of these.
        ''' </summary>
        Private Shared ReadOnly _NavigateToTypes As Type() = {GetType(INavigateTo(Of )), GetType(INavigateTo(Of ,)), GetType(INavigateTo(Of ,,)), GetType(INavigateTo(Of ,,,)), GetType(INavigateTo(Of ,,,,))}

        Public Function RouteAsync(targetInstance As Object, parameters() As Object) As Task Implements INavigationRouter.RouteAsync
            If targetInstance Is Nothing Then Throw New ArgumentNullException(NameOf(targetInstance))
            ' A Nothing array is treated as no parameters.
            Dim args = If(parameters, New Object() {})

            ' The non-generic INavigateTo is used only when there are no arguments; with any
            ' argument it is never chosen.
            If args.Length = 0 AndAlso TypeOf targetInstance Is INavigateTo Then
                Return DirectCast(targetInstance, INavigateTo).OnNavigate()
            End If

            ' A candidate needs an OnNavigate with exactly as many parameters as arguments, each
            ' argument fitting its parameter type.
            Dim candidates = From itf In targetInstance.GetType().GetInterfaces()
                             Where itf.IsGenericType AndAlso _NavigateToTypes.Contains(itf.GetGenericTypeDefinition())
                             Let method = itf.GetMethod("OnNavigate")
                             Let types = method.GetParameters().Select(Function(p) p.ParameterType).ToArray()
                             Where types.Length = args.Length AndAlso Enumerable.Range(0, args.Length).All(Function(i) Accepts(types(i), args(i)))
                             Order By Enumerable.Range(0, args.Length).Count(Function(i) args(i) IsNot Nothing AndAlso args(i).GetType() Is types(i)) Descending
                             Select method

            ' Candidates are ranked by how many arguments have exactly the declared type: for args
            ' {"a", 5}, OnNavigate(String, Integer) scores 2 and OnNavigate(Object, Integer)
            ' scores 1, so the first wins; Nothing arguments never add to the score.
            Dim onNavigate As MethodInfo = candidates.FirstOrDefault()
            If onNavigate Is Nothing Then
                ' This and the null check above throw synchronously rather than returning a
                ' faulted task.
                Throw New NavigationException($"{targetInstance.GetType().Name} can't be navigated to with {args.Length} parameter(s)")
            End If
            Try
                ' OnNavigate is expected to return a Task; an exception it throws synchronously
                ' comes back wrapped by reflection and is returned as a faulted task, so callers
                ' see it only on Await.
                Return DirectCast(onNavigate.Invoke(targetInstance, args), Task)
            Catch ex As TargetInvocationException
                Return Task.FromException(ex.InnerException)
            End Try
        End Function

        Private Shared Function Accepts(type As Type, value As Object) As Boolean
            ' Nothing fits reference types and Nullable types but no plain value type: it is
            ' rejected for Integer and accepted for Integer?.
            If value Is Nothing Then Return Not type.IsValueType OrElse Nullable.GetUnderlyingType(type) IsNot Nothing
            ' Derived types and implementations also fit, so a derived argument matches a
            ' base-typed parameter, though only an exact type counts in the ranking.
            Return type.IsInstanceOfType(value)
        End Function

    End Class

    ''' <summary>
    ''' Marks a loadable target (IsLoaded off, IsLoading on) while the inner router navigates it;
    ''' IsLoaded is set when that succeeds and IsLoading is always reset.
    ''' </summary>
    Public Class LoadableNavigationRouter
        Implements INavigationRouter

        ''' <summary>
        ''' The router that actually calls OnNavigate; this class only adds the loading flags around
        ''' it.
        ''' </summary>
        Private ReadOnly _Inner As INavigationRouter

        Public Sub New(inner As INavigationRouter)
            If inner Is Nothing Then Throw New ArgumentNullException(NameOf(inner))
            _Inner = inner
        End Sub

        Public Async Function RouteAsync(targetInstance As Object, parameters() As Object) As Task Implements INavigationRouter.RouteAsync
            Dim loadable = TryCast(targetInstance, ILoadable)
            If loadable IsNot Nothing Then
                ' IsLoaded is cleared first, so a page navigated again reports as not loaded while
                ' it reloads.
                loadable.IsLoaded = False
                loadable.IsLoading = True
            End If
            Try
                Await _Inner.RouteAsync(targetInstance, parameters)
                ' Reached only when the inner routing finishes without fault, so a failed
                ' navigation leaves IsLoaded False.
                If loadable IsNot Nothing Then loadable.IsLoaded = True
            Finally
                ' IsLoading is reset whether routing succeeded or failed, and any exception still
                ' propagates to the caller.
                If loadable IsNot Nothing Then loadable.IsLoading = False
            End Try
        End Function

    End Class

End Namespace
