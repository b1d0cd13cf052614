' Turns changes of an IModel's Model property into an observable stream. The private helper
' listens to PropertyChanged and emits the current Model whenever that property is named. The
' public extension assigns the given model first and then prefixes the stream with it.
Imports System.ComponentModel
Imports System.Reactive.Linq

Namespace MVVM
Public Module IModelExtensions

#Region "methods"

   Private Function WhenModelUpdated(Of TModel)(ByVal viewModel As IModel(Of TModel)) As IObservable(Of TModel)
      Dim element = TryCast(viewModel, System.ComponentModel.INotifyPropertyChanged)
      If element Is Nothing Then
         Throw New InvalidOperationException("type must implement INotifyPropertyChanged")
      Else
         Return _
            Observable.FromEventPattern(Of PropertyChangedEventHandler, PropertyChangedEventArgs)(
               Sub(x)
                  AddHandler element.PropertyChanged, x
               End Sub,
               Sub(x)
                  RemoveHandler element.PropertyChanged, x
               End Sub).Where(Function(x) x.EventArgs.PropertyName = NameOf(viewModel.Model)).Select(Function(x) viewModel.Model)
      End If
   End Function

   <System.Runtime.CompilerServices.Extension()>
   Public Function WhenModelUpdated(Of TModel)(ByVal viewModel As IModel(Of TModel), ByVal model As TModel) As IObservable(Of TModel)
      If model Is Nothing Then Throw New ArgumentNullException(NameOf(model))
      viewModel.Model = model
      ' Model is set before anyone subscribes, so that assignment's notification is not observed;
      ' StartWith delivers the value instead, exactly once.
      Return WhenModelUpdated(viewModel).StartWith(model)
   End Function

#End Region

End Module
End Namespace
