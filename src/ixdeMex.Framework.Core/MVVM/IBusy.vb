Imports System
Imports System.ComponentModel
Imports Microsoft.VisualBasic

Namespace MVVM

    ''' <summary>
    ''' represents a busy state
    ''' </summary>
    Public Interface IBusy
        Inherits INotifyPropertyChanged

        ''' <summary>
        ''' defines if the object ie busy
        ''' </summary>
        ReadOnly Property IsBusy As Boolean

    End Interface

End Namespace
