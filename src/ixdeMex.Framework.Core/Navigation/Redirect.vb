' An immutable navigation redirect that holds a target type, an optional parameter and an optional
' context. The generic To factories take the target from a type argument constrained to
' INavigateTo. A widening conversion lets a Redirect be returned where a Task is expected.
Imports System
Imports System.Threading.Tasks

Namespace Navigation
Public Class Redirect
    Public Sub New(target As Type, parameter As Object, Optional context As NavigationContext = Nothing)
        Me.Target = target
        Me.Parameter = parameter
        Me.Context = context
    End Sub


    Public ReadOnly Property Target As Type


    Public ReadOnly Property Parameter As Object


    Public ReadOnly Property Context As NavigationContext

    Public Function AsTask() As Task
        ' Task.FromResult(Me) produces an already-completed Task(Of Redirect), which is returned
        ' as a plain Task.
        Return Task.FromResult(Me)
    End Function

    Public Shared Function [To](Of T As INavigateTo)(context As NavigationContext) As Redirect
        Return New Redirect(GetType(T), Nothing, context)
    End Function

    Public Shared Function [To](Of TTarget As INavigateTo(Of TParam), TParam)(context As NavigationContext, param As TParam) As Redirect
        Return New Redirect(GetType(TTarget), param, context)
    End Function

    Public Shared Widening Operator CType(r As Redirect) As Task
        Return Task.FromResult(r)
    End Operator
End Class
End Namespace
