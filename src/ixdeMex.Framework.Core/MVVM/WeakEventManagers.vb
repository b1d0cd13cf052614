' Declares three internal specializations of the generic WeakEventManager, one each for ICommand,
' INotifyPropertyChanged and INotifyCollectionChanged sources with their matching handler and
' argument types. They add no members, so all of their behavior is inherited.
Namespace MVVM
Friend Class CanExecuteChangedEventManager
   Inherits WeakEventManager(Of System.Windows.Input.ICommand, EventHandler, EventArgs)

        End Class

Friend Class PropertyChangedEventManager
   Inherits WeakEventManager(Of System.ComponentModel.INotifyPropertyChanged, System.ComponentModel.PropertyChangedEventHandler, System.ComponentModel.PropertyChangedEventArgs)

        End Class

Friend Class CollectionChangedEventManager
   Inherits WeakEventManager(Of System.Collections.Specialized.INotifyCollectionChanged, System.Collections.Specialized.NotifyCollectionChangedEventHandler, System.Collections.Specialized.NotifyCollectionChangedEventArgs)

        End Class
    End Namespace
