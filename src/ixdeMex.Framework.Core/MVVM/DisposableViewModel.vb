' Adds owned, lazily created disposal to a view model. A CompositeDisposable is made on first
' access to Disposables. Commands built through ParamlessCommand or ExecuteCommand are registered
' in it, so they are released together when Dispose runs. Dispose acts only once: it sets
' IsDisposed first, disposes the collection if one was ever created and drops the reference. The
' widening conversion lets an instance be passed wherever a CompositeDisposable is expected.
Imports System.Reactive.Disposables

Namespace MVVM
''' <summary>
'''    Disposable ViewModel
''' </summary>
Public Class DisposableViewModel
   Inherits ViewModel
   Implements ICompositeDisposable, ICancelable

#Region "Fields"

   Private _Disposables As CompositeDisposable
   Private _IsDisposed As Boolean

#End Region

#Region "Properties"

   Protected ReadOnly Property Disposables As CompositeDisposable Implements ICompositeDisposable.Disposables
      Get
         If _Disposables Is Nothing Then
            _Disposables = New CompositeDisposable
         End If
         Return _Disposables
      End Get
   End Property

   Public ReadOnly Property IsDisposed As Boolean Implements ICancelable.IsDisposed
      Get
         Return _IsDisposed
      End Get
   End Property

#End Region

#Region "methods"

   Public Sub Dispose() Implements IDisposable.Dispose
      If Not IsDisposed Then
         _IsDisposed = True
         ' The null-conditional call is needed because the collection exists only if Disposables
         ' was read at least once.
         _Disposables?.Dispose()
         _Disposables = Nothing
      End If
   End Sub

   ''' <summary>
   ''' A command without parameter that reports its errors on this view model and is disposed
   ''' with it.
   ''' </summary>
   Protected Function ParamlessCommand(execute As Action, Optional canExecuteSource As IObservable(Of Boolean) = Nothing) As IObservableCommand
      Return Me.CreateCommand(execute, canExecuteSource).DisposeWith(Disposables)
   End Function

   ''' <summary>
   ''' As ParamlessCommand, for an asynchronous action.
   ''' </summary>
   Protected Function ExecuteCommand(execute As Func(Of Task), Optional canExecuteSource As IObservable(Of Boolean) = Nothing) As IObservableCommand
      Return Me.CreateCommand(execute, canExecuteSource).DisposeWith(Disposables)
   End Function

   Public Shared Widening Operator CType(viewModel As DisposableViewModel) As CompositeDisposable
      ' This goes through the property, so converting also creates the collection if none existed
      ' yet.
      Return viewModel.Disposables
   End Operator

#End Region

End Class
End Namespace
