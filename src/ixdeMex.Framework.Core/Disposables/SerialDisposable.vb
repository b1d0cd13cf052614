Imports System.Reactive.Disposables

Namespace Disposables
''' <summary>
''' An extended implementation of a serial disposable class that supports a strict typing.
''' </summary>
''' <typeparam name="T">Type of the disposable objects</typeparam>
Public Class SerialDisposable(Of T As System.IDisposable)
    Implements ICancelable

#Region " Constructor "
    Public Sub New()
        Me._Inner = New System.Reactive.Disposables.SerialDisposable()
    End Sub
#End Region

#Region " IDisposable "
    Private ReadOnly _Inner As System.Reactive.Disposables.SerialDisposable

    Public ReadOnly Property IsDisposed As Boolean Implements ICancelable.IsDisposed
        Get
            Return Me._Inner.IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Return the inner object.
    ''' </summary>
    Public Property Disposable As T
        Get
            ' DirectCast of Nothing gives Nothing, so reading before any assignment returns
            ' Nothing.
            Return DirectCast(Me._Inner.Disposable, T)
        End Get
        Set(value As T)
            ' Assigning disposes the previous value. Once this object is disposed, any new value
            ' is disposed immediately.
            Me._Inner.Disposable = value
        End Set
    End Property

    ''' <summary>
    ''' Disposes the underlying disposable.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me._Inner.Dispose()
    End Sub

#End Region

End Class
End Namespace
