' A command whose fluent helpers return the same instance for chaining. Its parameterless Execute
' and CanExecute forward Nothing as the parameter to the base members.
Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports DynamicData.Binding

Namespace MVVM

Public Class RelayCommand
    Inherits RelayCommandBase

    Public Function ObservesProperty(Of T)(propertyExpression As Expression(Of Func(Of T))) As RelayCommand
        Me.ObservesPropertyInternal(propertyExpression)
        Return Me
    End Function

    Public Function OnError(method As Action(Of Exception)) As RelayCommand
        Me.OnErrorInternal(method)
        Return Me
    End Function

    ''' <summary>
    ''' This uses Shadows, so a caller holding a RelayCommandBase reference reaches the base member
    ''' instead.
    ''' </summary>
    Public Shadows Function Execute() As Task
        Return MyBase.Execute(Nothing)
    End Function
    Public Shadows Function CanExecute() As Boolean
        Return MyBase.CanExecute(Nothing)
    End Function

End Class

End Namespace
