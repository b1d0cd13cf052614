' Wraps an observable command so it is enabled only when the wrapped command is enabled and the
' permission grants access. Permission HasAccess and Message changes are observed on the
' decorator's Scheduler and re-raised as its own property changes, and that subscription ends with
' the decorator's disposal.
Imports System.Reactive
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Namespace MVVM
Friend Class PermissionObservableCommandDecorator
  Inherits ObservableCommandDecorator
  Implements IPermissionObservableCommand

  Friend Sub New(source As IObservableCommand, requiredPermission As IPermissionRequired)
    MyBase.New(source)
    If requiredPermission Is Nothing Then Throw New ArgumentNullException("requiredPermission")
    _RequiredPermission = requiredPermission
    ' Runs before subscribing; _IsEnabled starts False, so an enabled source with access raises
    ' IsEnabled once here.
    UpdateIsEnabled()
    requiredPermission _
      .WhenAnyPropertyChanged(Function(x) x.HasAccess, Function(x) x.Message) _
      .ObserveOn(Scheduler) _
      .Subscribe(Sub(x)
                   If x.EventArgs.PropertyName = NameOf(IPermissionRequired.HasAccess) Then UpdateIsEnabled()
                   Me.RaisePropertyChanged(x.EventArgs.PropertyName)
                 End Sub) _
      .DisposeWith(Me)
  End Sub

  Private ReadOnly _RequiredPermission As IPermissionRequired
  Public ReadOnly Property HasAccess As Boolean Implements IPermissionRequired.HasAccess
    Get
      Return _RequiredPermission.HasAccess
    End Get
  End Property

  Public ReadOnly Property Message As String Implements IPermissionRequired.Message
    Get
      Return _RequiredPermission.Message
    End Get
  End Property

  Private _IsEnabled As Boolean
  Public Overrides ReadOnly Property IsEnabled As Boolean
    Get
      Return _IsEnabled
    End Get
  End Property

  Private Sub UpdateIsEnabled()
    Dim newValue = MyBase.IsEnabled AndAlso HasAccess
    ' Raises only on a real change: source enabled with HasAccess False gives False, silent if
    ' already False.
    If IsEnabled = newValue Then Return
    _IsEnabled = newValue
    Me.RaisePropertyChanged(NameOf(IsEnabled))
  End Sub

  Protected Overrides Sub OnSourcePropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
    ' A source IsEnabled change is not forwarded, since the combined value may stay the same.
    If e.PropertyName = NameOf(IsEnabled) Then
      UpdateIsEnabled()
    Else
      MyBase.OnSourcePropertyChanged(sender, e)
    End If
  End Sub

End Class
End Namespace
