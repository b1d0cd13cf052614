Imports System.Windows
Imports System.Windows.Threading

Namespace Core.Events
    ''' <summary>
    ''' IDispatcherFacade that posts delegates onto the dispatcher of the current WPF application.
    ''' </summary>
    Public Class DefaultDispatcher
        Implements IDispatcherFacade

        ' Methods
        Public Sub New()
        End Sub

        Public Sub BeginInvoke(ByVal method As [Delegate], ByVal arg As Object) Implements IDispatcherFacade.BeginInvoke
            ' With no WPF Application the call is silently dropped; otherwise the delegate is
            ' queued at Normal priority, and this returns without waiting.
            If Application.Current IsNot Nothing Then
                Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Normal, method, arg)
            End If
        End Sub
    End Class
End Namespace
