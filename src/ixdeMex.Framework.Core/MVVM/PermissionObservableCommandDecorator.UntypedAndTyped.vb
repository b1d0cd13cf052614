' Decorates a command so that it is enabled only while a permission object grants access, and
' exposes that permission's HasAccess and Message. IsEnabled is a cached value equal to the
' wrapped command's IsEnabled AndAlso HasAccess, recomputed whenever either side reports a change.
' Because the base CanExecute reads IsEnabled, CanExecute follows the combined value. The typed
' class only forwards typed calls to the untyped one.
Imports System.ComponentModel
Imports System.Reactive
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.MVVM

Namespace MVVM
    Friend Class PermissionObservableCommandDecorator(Of TParameter)
        Inherits PermissionObservableCommandDecorator
        Implements IPermissionObservableCommand(Of TParameter)

        Friend Sub New(source As IObservableCommand(Of TParameter), requiredPermission As IPermissionRequired)
            MyBase.New(source, requiredPermission)
        End Sub

        Protected Overloads Function CanExecute(parameter As TParameter) As Boolean Implements ICommand(Of TParameter).CanExecute
            Return MyBase.CanExecute(parameter)
        End Function

        Protected Overloads Sub Execute(parameter As TParameter) Implements ICommand(Of TParameter).Execute
            MyBase.Execute(parameter)
        End Sub

        Public Overloads Function ExecuteAsync(parameter As TParameter) As Task Implements IObservableCommand(Of TParameter).ExecuteAsync
            Return MyBase.ExecuteAsync(parameter)
        End Function
    End Class

    Friend Class PermissionObservableCommandDecorator
        Inherits ObservableCommandDecorator
        Implements IPermissionObservableCommand

        Friend Sub New(source As IObservableCommand, requiredPermission As IPermissionRequired)
            MyBase.New(source)

            ' Runs after the base constructor and before the field is stored, because HasAccess
            ' and the subscription below both read the permission.
            If requiredPermission Is Nothing Then Throw New ArgumentNullException("requiredPermission")

            _RequiredPermission = requiredPermission
            ' _IsEnabled starts as False, so this first update raises IsEnabled only when the
            ' combined value is True.
            UpdateIsEnabled()

            requiredPermission.WhenAnyPropertyChanged(Function(x) x.HasAccess, Function(x) x.Message).ObserveOn(Scheduler).Subscribe(Sub(x)
                                                                                                                                         ' Only a HasAccess change can alter the combined
                                                                                                                                         ' enabled state; a Message change is only re-raised
                                                                                                                                         ' so bindings refresh the text.
                                                                                                                                         If x.EventArgs.PropertyName = "HasAccess" Then UpdateIsEnabled()
                                                                                                                                         Me.RaisePropertyChanged(x.EventArgs.PropertyName)
                                                                                                                                     End Sub).DisposeWith(Me)
        End Sub

        Private ReadOnly _RequiredPermission As IPermissionRequired

        Public ReadOnly Property HasAccess As Boolean Implements IPermissionObservableCommand.HasAccess
            Get
                Return _RequiredPermission.HasAccess
            End Get
        End Property

        Public ReadOnly Property Message As String Implements IPermissionObservableCommand.Message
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
            ' For example, if the wrapped command is enabled but HasAccess is False, the result is
            ' False; if both are True, the result is True.
            Dim tIsEnabled = MyBase.IsEnabled AndAlso HasAccess

            ' Compares with the cached value, so IsEnabled is raised only when the value actually
            ' changes.
            If IsEnabled <> tIsEnabled Then
                _IsEnabled = tIsEnabled
                Me.RaisePropertyChanged("IsEnabled")
            End If
        End Sub

        Protected Overrides Sub OnSourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' The wrapped command's IsEnabled is not forwarded directly, because it can differ
            ' from the combined value; other property names pass through to the base.
            If e.PropertyName = "IsEnabled" Then
                UpdateIsEnabled()
            Else
                MyBase.OnSourcePropertyChanged(sender, e)
            End If
        End Sub
    End Class
End Namespace
