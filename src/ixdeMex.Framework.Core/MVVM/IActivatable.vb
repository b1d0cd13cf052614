Imports System
Imports System.ComponentModel
Imports Microsoft.VisualBasic

Namespace MVVM

    ''' <summary>
    ''' represents an activatable object
    ''' </summary>
    Public Interface IActivatable
        Inherits INotifyPropertyChanged

        ''' <summary>
        ''' defines if the active state changed
        ''' </summary>
        ''' <returns></returns>
        Property IsActive As Boolean

    End Interface

End Namespace
