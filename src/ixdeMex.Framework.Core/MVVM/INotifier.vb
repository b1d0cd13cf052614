Imports System.ComponentModel
Imports ixdeMex.Framework.Core.Data

Namespace MVVM

    ''' <summary>
    ''' represents an object that shows one notification message at a time
    ''' </summary>
    Public Interface INotifier
        Inherits INotifyPropertyChanged

        Property Notification As NotificationMessage

    End Interface

End Namespace
