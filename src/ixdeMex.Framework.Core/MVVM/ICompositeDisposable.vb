Imports System.Reactive.Disposables

Namespace MVVM

    ''' <summary>
    ''' represents a disposable object that disposes the items of its Disposables with itself
    ''' </summary>
    Public Interface ICompositeDisposable
        Inherits IDisposable

        ReadOnly Property Disposables As CompositeDisposable

    End Interface

End Namespace
