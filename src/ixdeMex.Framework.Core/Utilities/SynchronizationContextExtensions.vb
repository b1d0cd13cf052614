Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Threading

Namespace Utilities
<HideModuleName()>
Public Module SynchronizationContextExtensions

    ''' <summary>
    ''' Gets the result of the given <see cref="Task"/> without knowing the return type.
    ''' </summary>
    ''' <param name="target">The target to get the result of.</param>
    ''' <returns>An object containing the result of the <see cref="Task"/>.</returns>
    ''' <remarks>
    ''' This method is similar to using <see cref="Task(Of TResult).Result"/>, but
    ''' useful when we don't know the return type of our <see cref="Task"/> at compile
    ''' time. This method is only to be used when we have previously checked for the
    ''' <see cref="Task"/> to be a type of <see cref="Task(Of TResult)"/> where we do not
    ''' know the type parameter but need to get it's value.
    ''' </remarks>
    <Extension()>
    Function GetUnknownResult(target As Task) As Object
        Dim oType = target.GetType
        If oType.IsGenericType Then
            ' Any generic type is assumed to expose Result. Reading it waits for the task to
            ' finish. A non-generic Task gives Nothing.
            Return oType.GetProperty("Result").GetValue(target)
        Else
            Return Nothing
        End If
    End Function

    <Extension()>
    Public Sub PostIfRequired(ByVal context As SynchronizationContext, ByVal action As Action)
        '''  <param name="context">SynchronizationContext to execute delegate in</param>
        '''  <param name="action">Delegate to execute</param>

        If context Is Nothing OrElse SynchronizationContext.Current Is context Then
            action()
        Else
            context.Post(Sub() action(), Nothing)
        End If
    End Sub

End Module
End Namespace
