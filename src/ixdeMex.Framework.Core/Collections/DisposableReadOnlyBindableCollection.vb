Imports System.Collections.ObjectModel

Namespace Collections
  ''' <summary>
  ''' Read-only view over a BindableCollection that also owns the disposables given to it and
  ''' releases them on Dispose.
  ''' </summary>
  Public Class DisposableReadOnlyBindableCollection(Of T)
    Inherits ReadOnlyObservableCollection(Of T)
    Implements IDisposable
    Implements IManagedCollection(Of T)


    Private _Disposables As IDisposable()
    Private _Items As BindableCollection(Of T)

    Public Sub New(list As BindableCollection(Of T), ParamArray disposables As IDisposable())
      MyBase.New(list)
      _Disposables = disposables
      _Items = list
    End Sub


#Region "IDisposable Support"


    Private disposedValue As Boolean ' To detect redundant calls

    Private Sub Unload()
      ' The array is cleared after the first run and the disposedValue flag is set, so repeated
      ' Dispose calls do nothing.
      If _Disposables Is Nothing Then Return

      For Each disposable As IDisposable In _Disposables
        disposable.Dispose()
      Next

      _Disposables = Nothing
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
      If disposedValue Then Return

      If disposing Then
        Unload()
      End If

      disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
      Dispose(True)
    End Sub

#End Region
  End Class


End Namespace
