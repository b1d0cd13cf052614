Imports System.Reactive.Disposables

Namespace MVVM

    ''' <summary>
    ''' The subscriptions that feed the items of T of the current page; Clear ends them before the
    ''' next page is loaded and leaves the object usable.
    ''' </summary>
    Public Class SharedSubscription(Of T)

        Private ReadOnly _Subscriptions As New CompositeDisposable

        Public Sub Add(subscription As IDisposable)
            _Subscriptions.Add(subscription)
        End Sub

        Public Sub Clear()
            _Subscriptions.Clear()
        End Sub

    End Class

End Namespace
