Imports System
Imports System.ComponentModel

Namespace MVVM

    ''' <summary>
    ''' represents an inteface with permissions to view a particular page
    ''' </summary>
    Public Interface IPermissionRequired
        Inherits INotifyPropertyChanged

        ''' <summary>
        ''' defines if the user has access to a defined scope
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property HasAccess As Boolean

        ''' <summary>
        ''' message in case the user doesn't have access
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Message As String

    End Interface

End Namespace
