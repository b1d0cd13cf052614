Imports System.Runtime.CompilerServices

Namespace MVVM
	<Extension>
	Public Module IPermissionObservableCommandExtensions

		''' <summary>
		''' Lets any IObservableCommand be written as command.RequiresPermission(permission).
		''' </summary>
		<Extension>
		Public Function RequiresPermission(target As IObservableCommand, requiredPermission As IPermissionRequired) As IPermissionObservableCommand
			' Each call builds a new decorator around the target and permission; no instance is
			' cached or shared.
			Return New PermissionObservableCommandDecorator(target, requiredPermission)
		End Function

	End Module
End Namespace
