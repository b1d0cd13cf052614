' Wraps an observable list together with a CompositeDisposable so that a single Dispose call
' releases both. Every IObservableList member forwards to the wrapped list unchanged, and the
' class adds only the combined disposal. At construction, the caller hands over ownership of both
' arguments.
Imports System.Reactive.Disposables
Imports DynamicData

Namespace Reactive
Friend Class CompositeDisposableObservableList(Of TObject)
    Implements IObservableList(Of TObject)

    Private ReadOnly _Source As IObservableList(Of TObject)
    Private ReadOnly _Disposables As CompositeDisposable


    ''' <summary>
    ''' Both arguments are required. If either is Nothing, an ArgumentNullException naming that
    ''' argument is thrown.
    ''' </summary>
    Public Sub New(ByVal source As IObservableList(Of TObject), ByVal disposables As CompositeDisposable)
        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If

        If disposables Is Nothing Then
            Throw New ArgumentNullException("disposables")
        End If

        Me._Source = source
        Me._Disposables = disposables
    End Sub


    Public ReadOnly Property CountChanged As System.IObservable(Of Integer) Implements IObservableList(Of TObject).CountChanged
        Get
            Return Me._Source.CountChanged
        End Get
    End Property


    Public ReadOnly Property Items As IEnumerable(Of TObject) Implements IObservableList(Of TObject).Items
        Get
            Return Me._Source.Items
        End Get
    End Property


    Public ReadOnly Property Count As Integer Implements IObservableList(Of TObject).Count
        Get
            Return Me._Source.Count
        End Get
    End Property


    Public Function Connect(Optional ByVal predicate As Func(Of TObject, Boolean) = Nothing) As System.IObservable(Of IChangeSet(Of TObject)) Implements IObservableList(Of TObject).Connect
        Return Me._Source.Connect(predicate)
    End Function


    Public Function Preview(Optional ByVal predicate As Func(Of TObject, Boolean) = Nothing) As System.IObservable(Of IChangeSet(Of TObject)) Implements IObservableList(Of TObject).Preview
        Return Me._Source.Preview(predicate)
    End Function


    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' The wrapped list is disposed first and the composite second. If the list's Dispose
        ' throws, the composite's items are not disposed.
        Me._Source.Dispose()
        Me._Disposables.Dispose()
    End Sub
End Class
End Namespace
