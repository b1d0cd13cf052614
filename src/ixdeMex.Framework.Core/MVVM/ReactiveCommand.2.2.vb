Namespace MVVM
   Public Partial Class ReactiveCommand(Of TResult)
      Inherits ReactiveCommand(Of Global.System.Reactive.Unit, TResult)
      Implements IReactiveCommand(Of TResult)
   End Class
End Namespace
