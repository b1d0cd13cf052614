' Base for pages that take a parameter and hand back a result. Callers await GetResultAsync, the
' page completes ResultSource, and closing the page cancels the task unless it already ran to
' completion.
Imports System.Threading.Tasks
Imports ixdeMex.Framework.Core.Navigation

Namespace MVVM
    Public MustInherit Class ResultPageViewModel(Of TParam, TResult)
        Inherits PageViewModel
        Implements INavigateTo(Of TParam, TResult)

        Protected Sub New()
            MyBase.New(Nothing)
        End Sub

        Public MustOverride Function OnNavigate(parameter As TParam) As Task Implements INavigateTo(Of TParam, TResult).OnNavigate

        ''' <summary>
        ''' One completion source per page instance, created with it; it is protected so subclasses
        ''' can set the result.
        ''' </summary>
        Protected ReadOnly Property ResultSource As New TaskCompletionSource(Of TResult)()
        Public Function GetResultAsync() As Task(Of TResult) Implements INavigateTo(Of TParam, TResult).GetResultAsync
            Return Me.ResultSource.Task
        End Function

        Protected Overrides Sub OnClose()
            MyBase.OnClose()
            If Me.ResultSource.Task.Status <> TaskStatus.RanToCompletion Then Me.ResultSource.SetCanceled()
        End Sub
    End Class
End Namespace
