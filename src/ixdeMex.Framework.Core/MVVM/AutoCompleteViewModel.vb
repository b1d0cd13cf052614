' Provides an autocomplete view model whose candidate items come from an asynchronous factory. The
' base class receives the filter, the can-execute stream and the reset stream. When the base class
' invokes LoadResultsAsync, the factory is awaited and its items are copied into AllItems.
Namespace MVVM
Public Class AutoCompleteViewModel(Of T)
   Inherits AutoCompleteViewModelBase(Of T)

#Region "Fields"

   Private ReadOnly _ResultsFactory As Func(Of Task(Of IEnumerable(Of T)))

#End Region

#Region "Constructors"

   Public Sub New(resultsFactory As Func(Of Task(Of IEnumerable(Of T))),
                  resultsFilter As Func(Of T, String, Boolean),
                  canExecuteSource As IObservable(Of Boolean),
                  resetFilter As IObservable(Of System.Reactive.Unit),
                  addNewItemFactory As Func(Of String, T))

      MyBase.New(resultsFilter, canExecuteSource, resetFilter)
      If resultsFactory Is Nothing Then Throw New ArgumentNullException(NameOf(resultsFactory))
      _ResultsFactory = resultsFactory
      Me.AddNewItemFactory = addNewItemFactory
   End Sub

#End Region

#Region "methods"

   ''' <summary>
   '''    Loads the results from the results factory
   ''' </summary>
   Protected Overrides Async Function LoadResultsAsync() As Task
      Dim result = Await _ResultsFactory()
      ' ToList materialises the awaited sequence once, so AllItems holds a snapshot rather than a
      ' query that is evaluated again later.
      AllItems = result.ToList
   End Function

#End Region

End Class
End Namespace
