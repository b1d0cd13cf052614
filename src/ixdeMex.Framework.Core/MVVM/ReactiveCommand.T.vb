' Wraps the parameter-taking reactive command as a parameterless one: every call passes the single
' Unit.Default value, so only the result type matters.
Imports System.Reactive.Linq
Imports System.Reactive

Namespace MVVM
''' <summary>
''' Represends a <see cref="ReactiveCommand(Of TParam, TResult)"/> that has a return-value
''' </summary>
Public Class ReactiveCommand(Of TResult)
	Inherits ReactiveCommand(Of Unit, TResult)
	Implements IReactiveCommand(Of TResult)

	Friend Sub New(execute As Func(Of Global.System.Threading.CancellationToken, Task(Of TResult)), canExecute As IObservable(Of Boolean))
		' The adapter lambda drops the base's Unit parameter and forwards only the cancellation
		' token to the caller's delegate.
		MyBase.New(Function(ct, param) execute(ct), canExecute)
	End Sub

	Overloads Function Execute() As IObservable(Of TResult)
		Return MyBase.Execute(Unit.Default)
	End Function

	''' <summary>
	''' Also satisfies the interface's parameterless ExecuteAsync.
	''' </summary>
	Public Overloads Function ExecuteAsync() As Task(Of TResult) Implements IReactiveCommand(Of TResult).ExecuteAsync
		Return MyBase.ExecuteAsync(Unit.Default)
	End Function

End Class
End Namespace
