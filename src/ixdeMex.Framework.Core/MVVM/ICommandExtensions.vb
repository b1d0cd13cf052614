' Runs a command only when CanExecute allows it, and returns whether Execute was called.
Namespace MVVM

	Public Module ICommandExtensions

		<Runtime.CompilerServices.Extension>
		Public Function TryExecute(Of T)(target As ICommand(Of T),
											Optional parameter As T = Nothing) As Boolean
			If target.CanExecute(parameter) Then
				target.Execute(parameter)
				Return True
			Else
				Return False
			End If
		End Function

		<Runtime.CompilerServices.Extension>
		Public Function TryExecute(target As System.Windows.Input.ICommand,
									Optional parameter As Object = Nothing) As Boolean
			If target.CanExecute(parameter) Then
				target.Execute(parameter)
				Return True
			Else
				Return False
			End If
		End Function

	End Module
End Namespace
