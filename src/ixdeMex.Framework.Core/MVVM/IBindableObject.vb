Imports System.ComponentModel

Namespace MVVM

    ''' <summary>
    ''' represents an object that can raise property change notifications
    ''' </summary>
    Public Interface IBindableObject
        Inherits INotifyPropertyChanged

        ''' <summary>
        ''' raises the property changed event with the given arguments
        ''' </summary>
        ''' <param name="args">event arguments</param>
        Sub RaisePropertyChanged(args As PropertyChangedEventArgs)

    End Interface

End Namespace
