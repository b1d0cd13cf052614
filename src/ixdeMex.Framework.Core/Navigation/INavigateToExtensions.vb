' Runs a target's OnNavigate while keeping its ILoadable flags in step, and tells a target it was
' left. Before the call IsLoaded is cleared and IsLoading set. IsLoaded becomes True only when
' OnNavigate finishes without throwing, and IsLoading is cleared on every path. LoadNavigateNotify
' turns a failure into an error notification when the target is an INotifier.
Imports ixdeMex.Framework.Core.MVVM
Imports ixdeMex.Framework.Core.Data

Namespace Navigation

    Public Module INavigateToExtensions

        <System.Runtime.CompilerServices.Extension>
        Public Async Function LoadNavigate(target As INavigateTo) As Task
            ' A target that is not ILoadable still navigates, and all flag updates are skipped.
            Dim loadable As ILoadable = TryCast(target, ILoadable)
            If loadable IsNot Nothing Then
                loadable.IsLoaded = False
                loadable.IsLoading = True
            End If

            Try
                Await target.OnNavigate()
                ' A throwing OnNavigate leaves IsLoaded False, since this line is skipped.
                If loadable IsNot Nothing Then loadable.IsLoaded = True
            Finally
                If loadable IsNot Nothing Then loadable.IsLoading = False
            End Try
        End Function

        <System.Runtime.CompilerServices.Extension>
        Public Async Function LoadNavigateNotify(target As INavigateTo) As Task
            Dim loadable As ILoadable = TryCast(target, ILoadable)
            Dim notifier As INotifier = TryCast(target, INotifier)
            If loadable IsNot Nothing Then
                loadable.IsLoaded = False
                loadable.IsLoading = True
            End If

            Try
                Await target.OnNavigate()
                If loadable IsNot Nothing Then loadable.IsLoaded = True
            Catch ex As Exception
                ' The error is absorbed only when the target is an INotifier; otherwise it reaches
                ' the caller.
                If notifier IsNot Nothing Then notifier.Notification = New NotificationMessage(ex.Message, NotificationMessageType.Error) Else Throw ex
            Finally
                If loadable IsNot Nothing Then loadable.IsLoading = False
            End Try
        End Function

        ''' <summary>
        ''' Tells the target that it is navigated away from.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension>
        Public Sub PerformNavigateFrom(target As INavigateFrom)
            target.OnNavigatedFrom()
        End Sub

    End Module
End Namespace
